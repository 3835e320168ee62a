Imports VALRANO

Public Class UnitTests

    ' The unit conversion that the catalogue readers apply to values of another unit system
    ' (DetermineUnitConvertor over the UnitConvert table): a wall tolerance of 3 in goes to SI,
    ' reads 7.62 cm, and comes back to 3 in.
    <Fact>
    Public Sub ToleranceConvertsToSIAndBack()
        Dim US As MODprojectInfo.ProjectInformation
        ModMain.ResetProjectInfo(US, eUNIT_SYSTEM.US)
        Dim C As New ModMain.ToleranceLimits
        MOD_Walls.SetDefaultWallTolerances(C, US)
        Assert.Equal(3.0, C.TOL_MIN, 6)

        Dim ToSI = MOD_UnitConversions.DetermineUnitConvertor(MOD_UnitConversions.UnitConvert(eUNIT_SYSTEM.US - 1), MOD_UnitConversions.UnitConvert(eUNIT_SYSTEM.SI - 1))
        MOD_Walls.ModifyUnits_ToleranceLimits(C, ToSI, False)
        Assert.Equal(7.62, C.TOL_MIN, 6)

        Dim ToUS = MOD_UnitConversions.DetermineUnitConvertor(eUNIT_SYSTEM.SI, eUNIT_SYSTEM.US)
        MOD_Walls.ModifyUnits_ToleranceLimits(C, ToUS, False)
        Assert.Equal(3.0, C.TOL_MIN, 6)
    End Sub

    ' Job: a new design section's default stage methods in m/MN units: the two-step apparent
    ' pressure factors RM1 and RM2 (3.77 and 1.89 kPa/m in SI) are 0.00377 and 0.00189 MPa/m.
    <Fact>
    Public Sub TwoStepPressureDefaultsKeepTheirDigitsInMPa()
        Dim St = TestProjects.SandProject(eUNIT_SYSTEM.m_MN).DesignSections(0).Staging(0).S(0)
        Assert.Equal(0.00377, St.Drive_TwoStep_RM1, 9)
        Assert.Equal(0.00189, St.Drive_TwoStep_RM2, 9)
    End Sub

    ' Job: the same cantilever analysed in SI, in US and in cm_kN units gives the same wall moment
    ' and top deflection once converted. A sand (phi 32, 19 kN/m3 = 120.95 pcf) dug 2 and 4 m
    ' (6.56 and 13.12 ft) in front of a sheet pile of 100 cm4/m (0.734 in4/ft); each project is
    ' built in its own units (the soil's unit weights, the sheet and the digs converted through
    ' UnitConvert), and stage 2's largest moment and top deflection are converted back to kN-m/m
    ' and cm with UnitConvert's ratios. The moment is the same within 2 %; the deflection, which
    ' follows the wall stiffness E I ConvE / ConvEA of each unit system, within 4 %: the wall
    ' nodes lie 0.3 length units apart, so the US run integrates on a finer grid (hand value
    ' 1003 cm; US 997 cm, SI and cm_kN 1031 cm).
    <Fact>
    Public Sub CantileverIsTheSameInEveryUnitSystem()
        Dim Msi As Double, Dsi As Double
        CantileverResults(eUNIT_SYSTEM.SI, Msi, Dsi)
        Assert.True(Msi > 10 AndAlso Dsi > 1, "SI moment " & Msi & ", deflection " & Dsi)
        For Each MyU As Integer In {eUNIT_SYSTEM.US, eUNIT_SYSTEM.cm_kN}
            Dim M As Double, D As Double
            CantileverResults(MyU, M, D)
            Dim ToSI = MOD_UnitConversions.DetermineUnitConvertor(MyU, eUNIT_SYSTEM.SI)
            Assert.Equal(Msi, M * ToSI.M, Msi * 0.02)
            Assert.Equal(Dsi, D * ToSI.Dx, Dsi * 0.04)
        Next
    End Sub

    Private Shared Sub CantileverResults(ByVal MyU As Integer, ByRef Mmax As Double, ByRef DXtop As Double)
        Dim U = MOD_UnitConversions.DetermineUnitConvertor(eUNIT_SYSTEM.SI, MyU)
        Dim P3 = TestProjects.SandProject(MyU, New MODsoils.Soil With {.Name = "Sand", .FR = 32, .Gt = 20 * U.G, .Gd = 19 * U.G})
        P3.WallSections(0).Sheet.Ixx = 100 * U.I / U.L
        Dim DS As MOD_DesignSectionClass.DesignSection = P3.DesignSections(0)
        DS.AddStage(P3)
        DS.AddStage(P3)
        For n As Integer = 1 To 2
            Dim Dig As String = (2 * n * U.L).ToString(Globalization.CultureInfo.InvariantCulture)
            Dim Cmd As New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right " & Dig)
            MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, Cmd, P3.DesignSections, 0, n, False)
        Next
        Dim Log As New TextBox With {.Multiline = True}
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)
        Dim R = DS.Staging(0).Wres
        Mmax = Enumerable.Range(0, R.Nd + 1).Max(Function(i) Math.Abs(R.M(i, 2)))
        DXtop = Math.Abs(R.dx(0, 2))
    End Sub

End Class
