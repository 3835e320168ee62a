Imports VALRANO.MOD_DesignSectionClass

Public Class SoilTests

    ' A small SI project (as in DesignSectionTests): one sand (soil 1, phi 32, gt 20, gd 19) and
    ' boring 1 of it from elevation 100, and one design section built by the wizard without its
    ' dialog: ground at 100, dig to 88, water at 95, tiebacks at 97 and 93, 6 of embedment.
    Private Shared Function NewSection(ByRef P3 As MOD_3D_Project.Project3D_Deep) As DesignSection
        P3 = TestProjects.WizardProject()
        Return P3.DesignSections(0)
    End Function

    ' Job: earth-pressure coefficients of a soil. For a soil of 30 degrees the program's formulas
    ' give the textbook values: Rankine Ka = 1/3 and Kp = 3; Coulomb, EC7 Annex C and Lancellotta
    ' fall back to Rankine on a smooth vertical wall and level ground; Coulomb with 20 degrees of
    ' wall friction gives Ka = 0.297 (textbook Coulomb tables); the
    ' at-rest coefficient of a normally consolidated sand is 1 - sin 30 = 0.5.
    <Fact>
    Public Sub EarthPressureCoefficientsMatchTextbookValues()
        Dim S As New MODsoils.Soil With {.FR = 30}
        Dim phi As Double = S.FR * Math.PI / 180
        Assert.Equal(1 / 3, MODsoils.Rankine_Ka(S.FR, False), 9)
        Assert.Equal(3.0, MODsoils.Rankine_Kp(phi, True), 9)
        Assert.Equal(1 / 3, MODsoils.Coulomb_Ka(phi, Math.PI / 2, 0, 0, True, True), 9)
        Assert.Equal(3.0, MODsoils.Coulomb_Kp(phi, 0, Math.PI / 2, 0, True, True, 0, 0), 9)
        Assert.Equal(3.0, MODsoils.EC7_Kp(phi, 0, Math.PI / 2, 0, True, True), 9)
        Assert.Equal(3.0, MODsoils.Lancellota_Kp(phi, 0, 0, True, True, 0, 0), 9)
        Assert.Equal(0.297, MODsoils.Coulomb_Ka(30, 90, 0, 20, False, False), 3)
        Assert.Equal(0.5, MODsoils.Ko_MayneKullhawy_1982_Sands(1.0, S.FR), 9)
    End Sub

    ' Job: soil layers estimated from an SPT log (MOD_DeepCommandCenter.OptimizeAndSoilsFromSPT.vb with Soil_Equations).
    ' Four tests of N = 20 in the top layer (100 to 90) give a layer whose modulus and unit weight
    ' are the SPT correlations for N = 20, and whose friction (Kulhawy and Mayne, with the 50 %
    ' value of the spread) is the mean of the estimates at the four test depths.
    <Fact>
    Public Sub LayerFromSptLogTakesTheSoilEquationValues()
        Dim P3 As MOD_3D_Project.Project3D_Deep = Nothing
        Dim DS = NewSection(P3)
        Dim B = P3.Borings(DS.BoringIndex)
        Dim SPT As New MOD_SPT.SPT_Record With {.TopEL = 100}
        ReDim SPT.DP(3)
        For k As Integer = 0 To 3
            SPT.DP(k).Z = 2 + 2 * k
            SPT.DP(k).SPT = 20
        Next
        Dim EQ As New MOD_Soil_Equations.Soil_Equations With {
            .SoilFrictionSPT_Equation = MOD_Soil_Equations.Soil_Equations.SoilFrictionSPT_Kullhawy_Mayne1990,
            .EstimateE_FromSPT = True, .RANGE_PERCENT = 50}
        Dim CC As New MOD_DeepCommandCenter.DeepCommandCenters
        Dim EL1 As Double = 100, EL2 As Double = 90, SandType As Integer = 0

        Dim L = CC.EstimateSoilLayerFromSPT(P3.Soils(1), EL1, EL2, SPT, DS, B, SandType, EQ, P3.Soils, P3.Slabs, P3)

        Assert.Equal(MODsoils.Soil_EST_E_RandolphNSPT(20, 0.4, 2), L.E, 6)
        Assert.Equal(MODsoils.Soil_EST_GT_Nspt(20, 0, 2), L.Gt, 6)
        Dim FRsum As Double = 0
        For k As Integer = 0 To 3
            Dim N As Double = 20, EL As Double = 100 - SPT.DP(k).Z
            FRsum += CC.EstimateSoilFromSPT(DS, B, SandType, EQ, N, EL, P3.Soils(1), P3.Soils, P3.Slabs, P3).FR
        Next
        Assert.Equal(FRsum / 4, L.FR, 6)
        Assert.InRange(L.FR, 30.0, 50.0)
    End Sub

    ' Job: the water pressures of a stage. In the last stage (water 95 behind the wall, dig level
    ' 88 in front) the hydrostatic mode gives gw * head on each side; the one-dimensional flow
    ' mode loses the 7 of head evenly along the 19 of path around the toe at 82, so both sides
    ' carry the same pressure there: (95 - 7 * 13 / 19 - 82) gw.
    <Fact>
    Public Sub StageWaterPressuresHydrostaticAndAroundTheToe()
        Dim P3 As MOD_3D_Project.Project3D_Deep = Nothing
        Dim DS = NewSection(P3)
        Dim n As Integer = DS.GetNumberOfStages()
        Dim ST = DS.Staging(0).S(n)
        Dim gw As Double = DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
        Dim W As New MOD_WallTemplate.WallResults
        W.x = DS.Staging(0).MyWall.X
        W.EL = New Double() {100, 95, 90, 88, 85, 82}
        ReDim W.WpresL(5, n), W.WpresR(5, n)

        ST.Water.Mode = 1
        MODwater.Calculate_WaterPressures(n, W, ST, ST.Water, Nothing, DS.ProjectInfo, P3.Soils, Nothing, DS, False, DS.Staging(0).MyWall, False, Nothing, P3)
        Assert.Equal(0.0, W.WpresL(1, n), 9)
        Assert.Equal(5 * gw, W.WpresL(2, n), 9)
        Assert.Equal(0.0, W.WpresR(2, n), 9)
        Assert.Equal(3 * gw, W.WpresR(4, n), 9)
        Assert.Equal(5 * gw, MODwater.Water_UatXYZ(n, DS, W.x - 1, 0, 90, DS.ProjectInfo), 9)

        ST.Water.Mode = 2
        MODwater.Calculate_WaterPressures(n, W, ST, ST.Water, Nothing, DS.ProjectInfo, P3.Soils, Nothing, DS, False, DS.Staging(0).MyWall, False, Nothing, P3)
        Dim uToe As Double = (95 - 7.0 * 13 / 19 - 82) * gw
        Assert.Equal(uToe, W.WpresL(5, n), 9)
        Assert.Equal(uToe, W.WpresR(5, n), 9)
        Assert.True(W.WpresL(2, n) < 5 * gw)
    End Sub

    ' Three soils, of which the sand varies in friction (STD 3 degrees, limits 2 STD below and
    ' above) and the clay in undrained strength (STD 10).
    Private Shared Function ThreeSoilProject() As MOD_3D_Project.Project3D_Deep
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        MOD_3D_Project.Project3D = P3
        ReDim P3.Soils(3)
        P3.Soils(0) = New MODsoils.Soil
        P3.Soils(1) = New MODsoils.Soil With {.Name = "Sand", .VAR_FR = True, .STD_Fr = 3, .LIMmD_Fr = 2, .LIMmU_Fr = 2}
        P3.Soils(2) = New MODsoils.Soil With {.Name = "Gravel"}
        P3.Soils(3) = New MODsoils.Soil With {.Name = "Clay", .SoilType = 1, .VAR_Su = True, .STD_Su = 10, .LIMmD_Su = 1.5, .LIMmU_Su = 2.5}
        Return P3
    End Function

    ' Opens Project -> Soil statistics... as the main window does (the dialog shows itself) and,
    ' once it is on screen, lets User work its controls (found by name); User closes it.
    Private Shared Sub UseSoilStatisticsDialog(ByVal User As Action(Of Func(Of String, Control)))
        FormTests.OnDialog(Of FRM_SoilStatistics)(Sub(F) User(Function(n As String) F.Controls.Find(n, True)(0)),
                                                  Sub()
                                                      Dim Dialog As New FRM_SoilStatistics()
                                                  End Sub)
    End Sub

    ' Job: the statistics of the project's soils (Project -> Soil statistics..., FRM_SoilStatistics).
    ' The dialog lists the three soils, shows each soil's values with only its varying rows open
    ' for input, and OK keeps them.
    <Fact>
    Public Sub SoilStatisticsDialogShowsTheStatisticsOfEachSoil()
        Dim P3 = ThreeSoilProject()
        Dim Seen As New List(Of String)
        UseSoilStatisticsDialog(
            Sub(C)
                Dim L = CType(C("SoilsList"), ListBox)
                Seen.Add(String.Join(",", L.Items.Cast(Of Object)))
                For Each k In {0, 2}
                    L.SelectedIndex = k
                    Seen.Add(String.Join(",", {"TXT_STD_fr", "TXT_LIMmD_fr", "TXT_LIMmU_fr", "TXT_STD_Su", "TXT_LIMmD_Su", "TXT_LIMmU_Su"}.Select(Function(n) C(n).Text)))
                    Seen.Add(C("TXT_STD_fr").Enabled & "," & C("TXT_STD_Su").Enabled)
                Next
                CType(C("BTNOk"), Button).PerformClick()
            End Sub)
        Assert.Equal({"Sand,Gravel,Clay", "3,2,2,0,0,0", "True,False", "0,0,0,10,1.5,2.5", "False,True"}, Seen.ToArray())
        Assert.Equal(3, MODsoils.Nsoils)
        Assert.Equal(3.0, P3.Soils(1).STD_Fr)
        Assert.Equal(10.0, P3.Soils(3).STD_Su)
    End Sub

    ' The dialog edits copies of the soils: the gravel's settings (friction varying, no values)
    ' applied to all soils and then Cancel leave the project's soils as they were.
    <Fact>
    Public Sub SoilStatisticsDialogCancelKeepsTheProjectSoils()
        Dim P3 = ThreeSoilProject()
        UseSoilStatisticsDialog(
            Sub(C)
                CType(C("SoilsList"), ListBox).SelectedIndex = 1
                CType(C("CHK_Fr"), CheckBox).Checked = True
                CType(C("Button1"), Button).PerformClick()
                CType(C("BTNCancel"), Button).PerformClick()
            End Sub)
        Assert.Equal(3.0, P3.Soils(1).STD_Fr)
        Assert.False(P3.Soils(2).VAR_FR)
        Assert.True(P3.Soils(3).VAR_Su)
        Assert.Equal(10.0, P3.Soils(3).STD_Su)
    End Sub

    ' The percentage box ticked for the gravel is kept on OK, once the user accepts the reset of the
    ' analysis results that the changed soils ask for (the project has no design section).
    <Fact>
    Public Sub SoilStatisticsDialogOkKeepsThePercentageChoice()
        Dim P3 = ThreeSoilProject()
        UseSoilStatisticsDialog(
            Sub(C)
                CType(C("SoilsList"), ListBox).SelectedIndex = 1
                CType(C("CHK_PerCent"), CheckBox).Checked = True
                Using DataTableTests.Answer("OK")
                    CType(C("BTNOk"), Button).PerformClick()
                End Using
            End Sub)
        Assert.True(P3.Soils(2).Use_Percentages)
        Assert.False(P3.Soils(1).Use_Percentages)
    End Sub

    ' Job: a soil zone (soil 2) drawn from El. 98 down to 93 in the sand from 100 takes that band of
    ' the boring at its offset: the section's boring there reads sand to 98, the zone's soil to 93,
    ' and sand again below.
    <Fact>
    Public Sub SoilZoneTakesItsBandOfTheBoring()
        Dim P3 = TestProjects.SandProject()
        ReDim Preserve P3.Soils(2)
        P3.Soils(2) = New MODsoils.Soil With {.Name = "Clay", .FR = 25, .Gt = 18, .Gd = 18}
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim Z As New MOD_SoilZone.SoilZone
        Z.SetFromLine({0.0, 10.0, 10.0, 0.0}, {98.0, 98.0, 93.0, 93.0}, 0, DS.GetNumberOfStages(), 2)
        DS.SoilZones.Add(Z)

        Dim B = ModMain.BoringAtX(0, 5.0, Nothing, DS, False, P3.Soils, P3)

        Dim Layers = B.MyLayers.Skip(1).Select(Function(L) L.EL & ":" & L.LayerIndx).ToArray()
        Assert.Equal({"100:1", "98:2", "93:1"}, Layers)
    End Sub

    ' Job: the user soil-code library of Soil codes and factors... The first combination, with "No net
    ' water" ticked and FS bearing 1.4, FS sliding 1.3 and favourable variable and permanent factors
    ' 0.9 and 0.8, is saved to the database (answering OK) and imported back (answering Yes to
    ' replace the combinations): it keeps those five settings.
    <Fact>
    Public Sub UserSoilCodeLibraryKeepsTheNetWaterBearingSlidingAndFavourableFactors()
        TestProjects.SandProject()
        MOD_SoilCodes.Set_DefaultSoilCodes(MOD_SoilCodes.SoilCodes)
        Dim Db As String = ModMain.ParentDirectory & "TXTdata\SoilCodeDatabase.txt"
        Dim Shipped() As Byte = IO.File.ReadAllBytes(Db)
        Dim Back() As Object = Nothing
        Try
            FormTests.OnDialog(Of FRM_SoilCodeSummary)(Sub(F)
                                                           Dim G = CType(F.Controls.Find("DGR", True).Single(), DataGridView)
                                                           G(42, 0).Value = True : G(43, 0).Value = 1.4 : G(44, 0).Value = 1.3 : G(45, 0).Value = 0.9 : G(46, 0).Value = 0.8
                                                           Using DataTableTests.Answer("OK")
                                                               CType(F.Controls.Find("BTN_SaveDatabase", True).Single(), Button).PerformClick()
                                                           End Using
                                                           G.Rows.Clear()
                                                           Using DataTableTests.Answer("Yes")
                                                               CType(F.Controls.Find("BTN_ImportDatabase", True).Single(), Button).PerformClick()
                                                           End Using
                                                           Back = Enumerable.Range(42, 5).Select(Function(c) G(c, 0).Value).ToArray()
                                                           F.Close()
                                                       End Sub, Sub()
                                                                    Dim F As New FRM_SoilCodeSummary(0, True)
                                                                End Sub)
        Finally
            IO.File.WriteAllBytes(Db, Shipped)
        End Try
        Assert.True(CBool(Back(0)))
        Assert.Equal({1.4, 1.3, 0.9, 0.8}, Back.Skip(1).Select(Function(v) CDbl(v)))
    End Sub

    ' Job: following a soil warning with its form (the warning list's follow action). Warning 35
    ' on the sand's total unit weight, with 23 suggested, sets it and opens the soils form, which
    ' shows the new value; OK keeps it.
    <Fact>
    Public Sub SoilWeightWarningFollowedOpensTheSoilsForm()
        Dim P3 = TestProjects.SandProject()
        Dim W As New MOD_Warnings.Warning With {.BaseID = 35, .DSindex = 0, .Index = 1, .ValueRec = "23"}
        Dim Shown As String = ""
        FormTests.OnDialog(Of SoilData)(Sub(F)
                                            Shown = CStr(F.DGV.Rows(1).Cells("Gt").Value)
                                            F.BTN_OK.PerformClick()
                                        End Sub,
                                        Sub() W.FollowAction(W, P3.DesignSections, P3.Soils, P3.Struts, Nothing, P3.Tiebacks, True, False, P3))
        Assert.Equal("23", Shown)
        Assert.True(W.IsResolved)
        Assert.Equal(23.0, P3.Soils(1).gt)
    End Sub

    ' Job: the soil statistics points. A point estimated without an SPT input has none to show:
    ' the lookup gives type -1 and value 0, which rounds with 0 digits to 0.
    <Fact>
    Public Sub MissingInputOfAStatisticsPointRoundsToZero()
        Dim P As New MOD_SoilStatPoint.SoilStatPoint
        P.InputVals.Add(New MOD_SoilStatPoint.SoilInputVal With {.Type = MOD_SoilStatPoint.SoilStatPoint.Input_Depth, .val = 3})
        Dim Q = P.ReturnInputValByType(MOD_SoilStatPoint.SoilStatPoint.Input_SPT)
        Assert.Equal(-1, Q.Type)
        Assert.Equal(0.0, Math.Round(Q.val, MOD_SoilStatPoint.SoilStatPoint.ReturnRoundDigits(Q.Type)))
    End Sub

End Class
