Public Class SteelConnectionTests

    ' Job: steel connections (strut stub on a waler). A stub 10 in long is welded with 0.375 in
    ' E70XX fillet welds over 4 x 10 = 40 in; its withdrawal strength by AISC 360 LRFD is
    ' 0.75 x 0.6 x 70 x 0.707 x 0.375 x 40 = 334.06 kips, so 167.03 kips use half of it. The base
    ' metal (tw 0.5 in, Fy 50 ksi) shears over half that length: 0.6 x 50 x 20 x 0.5 = 300 kips.
    ' With the service code (ASD, omega 2.00) the weld gives 445.41 / 2 = 222.705 kips.
    <Fact>
    Public Sub StubWeldWithdrawalFollowsAisc360FilletWeldStrength()
        Dim MyI As MODprojectInfo.ProjectInformation
        ModMain.ResetProjectInfo(MyI, 1)
        Dim CI As New MOD_SteelConnectionInstance.SteelConnectionInstance
        CI.Stub_L = 10.0
        CI.ConnectorWeld = 0.375
        CI.WeldDesignation = 0
        CI.ConnectorBeam.tw = 0.5
        CI.ConnectorBeam.Fy = 50.0
        Dim RES As New MOD_SteelConnectionData.SteelConnectionResults

        MOD_SteelConnectionDeep.SteelConnectionDeepCalculator.CalculateStubWeldAxialResistance(CI, RES, MyI, 4, 167.03)
        Assert.Equal(334.06, Math.Round(RES.Stub_WeldResistanceProvided, 2), 6)
        Assert.Equal(0.5, RES.Stub_WeldResistanceStressCheck, 3)
        Assert.Equal(300.0, RES.Stub_AxialShearStrength, 6)

        MOD_SteelConnectionDeep.SteelConnectionDeepCalculator.CalculateStubWeldAxialResistance(CI, RES, MyI, 3, 167.03)
        Assert.Equal(222.705, RES.Stub_WeldResistanceProvided, 6)
    End Sub

    ' Job: weld lengths of a strut welded to a waler at a skew of 30 degrees. For a strut whose web is
    ' upright (not flat) the two web welds (sides 4 and 10) run the clear web depth T unskewed, here
    ' 11.25 in, and not the full depth 14 / cos 30 = 16.17 in.
    <Fact>
    Public Sub WebWeldsOfAnUprightStrutRunTheClearWebDepth()
        Dim B As New MOD_SteelBeams.SteelBeam With {.D = 14.0, .bf = 14.5, .tf = 0.71, .tw = 0.44, .k = 1.31, .T = 11.25, .IsFlat = False}
        Dim Ang As Double = 30 * Math.PI / 180, Hmax As Double = 100
        Assert.Equal(11.25, MOD_SteelConnectionInstance.SteelConnectionGenerator.GetWeldLengthHbeam(B, 4, Ang, Hmax), 9)
        Assert.Equal(11.25, MOD_SteelConnectionInstance.SteelConnectionGenerator.GetWeldLengthHbeam(B, 10, Ang, Hmax), 9)
    End Sub

End Class
