Public Class SupportTests

    Private Shared Function UsProject() As MODprojectInfo.ProjectInformation
        Dim MyI As MODprojectInfo.ProjectInformation
        ModMain.ResetProjectInfo(MyI, 1)
        Return MyI
    End Function

    ' Job: tieback capacity. A strand tieback of 4 strands of 0.217 in2 (Afree 0.868 in2) with a
    ' tendon strength of 270 ksi: the ultimate capacity with the AISC 360-16 tendon factor 0.8 is
    ' 0.8 x 270 x 0.868 = 187.49 kips, the allowable one with the ASD factor 0.6 is
    ' 0.6 x 270 x 0.868 = 140.62 kips; a 150 kip design load needs 150 / (0.8 x 270) = 0.694 in2,
    ' that is 4 strands.
    <Fact>
    Public Sub TiebackCapacityIsTendonFactorTimesStrengthTimesArea()
        Dim MyI As MODprojectInfo.ProjectInformation = UsProject()
        Dim TB As New MOD_Tiebacks.Tieback With {.Name = "4 strands", .Type = 0, .Nstrands = 4, .Afree = 4 * 0.217, .Fy = 270.0}
        Dim ULT As MOD_SteelCodes.Steel_Code = MOD_SteelCodes.SteelCodes(MOD_SteelCodes.SteelCodesListSelectable.AISC_360_16)
        Dim ALL As MOD_SteelCodes.Steel_Code = MOD_SteelCodes.SteelCodes(MOD_SteelCodes.SteelCodesListSelectableASD.AISC_2005_ASD)

        Assert.Equal(187.49, Math.Round(MOD_Tiebacks.TiebackFmax(TB, MyI, ULT.Rtb), 2), 6)
        Assert.Equal(140.62, Math.Round(MOD_Tiebacks.TiebackFmax(TB, MyI, ALL.Rtb), 2), 6)

        Dim Areq As Double = MOD_Tiebacks.Tieback_Amin(TB, 150.0, True, MyI, True, False, False, 1.0, 0, MOD_SteelCodes.SteelCodesListSelectable.AISC_360_16)
        Assert.Equal(150.0 / (0.8 * 270.0), Areq, 6)
        Assert.Equal(4.0, TB.Nstrands, 6)
    End Sub

    ' Job: support checks (steel strut). A W section of D 14, bf 14.5, tf 0.71, tw 0.44 in, A 26.5 in2,
    ' Zx 157 in3, Sx 143, Sy 49.9, Zy 75.6, rx 6.14, ry 3.70 in, E 29000 and Fy 50 ksi, 20 ft
    ' between braces (K = 1), flange braced every 10 ft, under P = 500 kips and Mx = 100 kip-ft, by
    ' AISC 360-16 LRFD:
    '   KL/r = 240 / 3.70 = 64.86, Fe = pi^2 x 29000 / 64.86^2 = 68.03 ksi,
    '   Fcr = 0.658^(50 / 68.03) x 50 = 36.76 ksi, phi Pn = 0.9 x 36.76 x 26.5 = 876.7 kips;
    '   Lb = 120 in < Lp = 1.76 x 3.70 x sqrt(29000 / 50) = 156.8 in, so phi Mn = 0.9 x 50 x 157 / 12
    '   = 588.75 kip-ft; shear phi Vn = 1.0 x 0.6 x 50 x 14 x 0.44 = 184.8 kips;
    '   P / Pc = 0.570 >= 0.2, so the check is 0.570 + 8/9 x 100 / 588.75 = 0.721.
    <Fact>
    Public Sub SteelStrutCapacityAndCheckFollowAisc360()
        Dim MyI As MODprojectInfo.ProjectInformation = UsProject()
        Dim ST As New MOD_Struts.Strut With {.Name = "W14"}
        ST.BM = New MOD_SteelBeams.SteelBeam With {.DES = "W14", .Type = 0, .D = 14.0, .bf = 14.5, .tf = 0.71, .tw = 0.44, .A = 26.5,
                                                   .Zxx = 157.0, .Sxx = 143.0, .Syy = 49.9, .Zyy = 75.6, .Ixx = 999.0, .Iyy = 362.0,
                                                   .rX = 6.14, .rY = 3.7, .J = 4.06, .E = 29000.0, .Fy = 50.0}
        Dim SS As New MOD_TimberSections.Beam_Check With {.Kx = 1, .Ky = 1, .Cb = 1, .Lx = 20, .Ly = 20, .Lb = 10, .IncludeWeight = False}
        Dim B As New MOD_Loads.BeamLoad With {.P = 500.0, .Mx = 100.0}
        Dim LL As String = ""
        MOD_SteelBeams.Check_Steel_Strut(0, SS, B, Nothing, ST, MOD_SteelCodes.SteelCodes(MOD_SteelCodes.SteelCodesListSelectable.AISC_360_16),
                                         False, False, LL, 1, 0, MyI, False, Nothing, Nothing, True, 1.0)

        Dim KLr As Double = 240.0 / 3.7
        Dim Fe As Double = Math.PI ^ 2 * 29000.0 / KLr ^ 2
        Dim PhiPn As Double = 0.9 * 0.658 ^ (50.0 / Fe) * 50.0 * 26.5
        Dim PhiMn As Double = 0.9 * 50.0 * 157.0 / 12.0
        Assert.Equal(876.7, Math.Round(PhiPn, 1), 6)
        Assert.Equal(PhiPn, SS.Pa, 6)
        Assert.Equal(PhiMn, SS.MaX, 6)
        Assert.Equal(184.8, SS.VcapXX, 6)
        Assert.Equal(500.0 / PhiPn + 8.0 / 9.0 * 100.0 / PhiMn, SS.StressCheck, 6)
        Assert.Equal(0.721, Math.Round(SS.StressCheck, 3), 6)
        Assert.StartsWith("OK", LL)
    End Sub

    ' Job: skin friction of a wall used as a pile in clay (metric defaults: adhesion 1.0 up to
    ' c = 80 kPa, falling to 0.5 at 160 kPa and staying there). A clay of exactly 160 kPa takes the
    ' factor 0.5, not 0, so its cohesive skin friction is kept.
    <Fact>
    Public Sub AdhesionAtTheUpperCohesionLimitIsTheUpperFactor()
        Dim PS As New MOD_Piles.PileSetting(2)
        Assert.Equal(PS.aC2, PS.AdhesionFactor(PS, PS.Clim2), 9)
    End Sub

    ' Job: Helical anchors... with four anchors H0 to H3 (a 5 cm shaft grouted to 10 cm, which every
    ' field accepts): the first is deleted (Yes) and OK pressed. A helical support on H2 must still
    ' be on H2, now at index 1, not on H3.
    <Fact>
    Public Sub DeletingAHelicalAnchorKeepsTheSupportsOnTheLaterOnes()
        Dim P3 = TestProjects.WizardProject()
        ModMain.IsCalculated = False
        ReDim P3.HelicalAnchors(3)
        For i As Integer = 0 To 3
            P3.HelicalAnchors(i) = New MOD_Helical.Helical_Anchor With {.Name = "H" & i, .Dp = 5, .Tp = 0.25, .ShaftGroutDiameter = 10}
        Next
        Dim Sp = P3.DesignSections(0).Supports(0)
        Sp.Type = MOD_Supports.SupportType.Anchor_Isolated : Sp.IsHelicalAnchor = True : Sp.Index = 2
        Dim Yes = DataTableTests.Answer("Yes")
        FormTests.OnDialog(Of FRM_Helical)(Sub(D)
                                               D.LST_Tiebacks.SelectedIndex = 0
                                               D.RBTN_Delete1.PerformClick()
                                               D.BTNOk.PerformClick()
                                           End Sub, Sub()
                                                        Dim E As New FRM_Helical(0, 0)
                                                    End Sub)
        Yes.Dispose()
        Assert.Equal(3, P3.HelicalAnchors.Length)
        Assert.Equal("H2", P3.HelicalAnchors(Sp.Index).Name)
    End Sub

    ' Job: plan width of a 3D strut, which places the truss ends and sizes the connectors. A
    ' hydraulic strut whose main section is an upright W beam (bf 30, D 60 cm) is as wide in plan
    ' as its flange, 0.3 m, as a steel strut of that beam is.
    <Fact>
    Public Sub HydraulicStrutOfABeamIsAsWideAsItsFlange()
        Dim P3 = TestProjects.SandProject()
        Dim BM As New MOD_SteelBeams.SteelBeam With {.Type = 0, .D = 60, .bf = 30, .tf = 2, .tw = 1}
        P3.Struts(0).BM = BM
        P3.HydraulicStruts.Add(New MOD_HydraulicStruts.HydraulicStrut With {.MainStrutSection = New MOD_Struts.Strut With {.BM = BM}})
        Dim Steel As New MOD_Struts3D.Strut3DD With {.StrutSectionType = 0, .SP_Index = 0}
        Dim Hyd As New MOD_Struts3D.Strut3DD With {.StrutSectionType = 1, .SP_Index = 0}
        Assert.Equal(0.3, Steel.PlanWidth(P3), 9)
        Assert.Equal(Steel.PlanWidth(P3), Hyd.PlanWidth(P3), 9)
    End Sub

    ' Job: Calculate > Support loads from load cells, with a strain gauge on a hydraulic waler (the project
    ' holds the waler and no hydraulic strut): the waler's force is the measured strain times the
    ' axial stiffness of the waler's main beam, 0.0005 x A 100 x E 2000 x ConvFY.
    <Fact>
    Public Sub StrainGaugeOnAHydraulicWalerGivesStrainTimesItsMainBeamEA()
        Dim P3 = TestProjects.SandProject()
        P3.HydraulicWalers.Add(New MOD_HydraulicWales.HydraulicWale With {.MainSection = New MOD_SteelBeams.SteelBeam With {.A = 100, .E = 2000}})
        P3.WaleSegments.Add(New MOD_Wales3D.WaleSegment(False, 1, Nothing) With {.Tag = "W_1", .WalerSectionType = 1, .WL_Index = 0})
        Dim SG As New MOD_TiltMeter.SensorCollection With {.TAG = "SG", .GeneralType = MOD_TiltMeter.ENUM_GENERAL_TYPE.STRAIN_GAUGE}
        SG.Readings.Add(New MOD_TiltMeter.SensorReading With {.DATE_READ = #3/1/2026#})
        SG.Readings(0).READ.Add(New MOD_TiltMeter.ChannelReading With {.DELTA = 0.0005})
        SG.ProcessedData.Add(New MOD_TiltMeter.ProcessedChannel With {.ChannelIndex = 0})
        Dim Site As New Saite
        Site.Sensors.Add(SG)
        Dim Con As New SensorToSupportConnector With {.TYPE = OBJECT_TYPE.WALE, .ITEM_TAG = "W_1"}
        Con.SENSOR_CONNECT.Add(New SensorLocationConnection With {.SensorTag = "SG", .ChannelIndex = 0})
        Assert.Equal(0.0005 * 100 * 2000 * P3.GeneralInfo.ConvFY, MOD_SensorSupportCalculator.SensorSupportCalculator.ReturnDesignForce(Con, P3, #3/1/2026#, Site), 9)
    End Sub

End Class
