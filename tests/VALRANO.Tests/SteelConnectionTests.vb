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

    ' Job: the strut-to-waler connection set up again after the strut (W14X48 between walers at 97
    ' on wall segments 0 and 2) is turned flat. Upright, one stiffener pair sits at the strut's web;
    ' flat, a pair sits under each flange, so the existing pair is moved and a second pair added.
    <Fact>
    Public Sub ConnectionOfAStrutTurnedFlatGetsAStiffenerPairPerFlange()
        Dim P3 = TestProjects.WizardProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        MOD_Wales.SetDefaultWales(P3.WaleSections, P3)
        For Each k In {0, 2}
            P3.WallPerimeters(0).AddWalerSegment(P3.WaleSegments, True, P3)
            With P3.WaleSegments.Last
                .Name = "W" & k : .WS_Index = k : .N1 = P3.WallPerimeters(0).SEGS(k).N1 : .N2 = P3.WallPerimeters(0).SEGS(k).N2 : .Z = 97
            End With
        Next
        Dim T As New MOD_Struts3D.Strut3DD(True, P3) With {.UseWaleN1 = True, .N1 = P3.WaleSegments(0).N1, .OFFset1 = 7, .UseWaleN2 = True, .WL2_Index = 1, .N2 = P3.WaleSegments(1).N2, .OFFset2 = 7}
        T.Add_NewStrut3D(P3.Struts3D, 1, P3.DesignSections(0).GetNumberOfStages, P3)
        Dim S As MOD_Struts3D.Strut3DD = P3.Struts3D(0)
        MOD_SteelBeams.GetSteelBeamFromDataBaseNew("W14X48", P3.Struts(S.SP_Index).BM, False, 2, False)
        P3.Struts(S.SP_Index).BM.IsFlat = False
        MOD_SteelConnectionInstance.SteelConnectionGenerator.SetStartStrutConnection(P3.SteelConnections, P3.WaleSegments, S, P3.WallPerimeters, P3.GeneralInfo, P3.NODES, P3.NODES_VAR, True, P3)
        Assert.Equal(2, P3.SteelConnections(0).Stiffeners.Count)

        P3.Struts(S.SP_Index).BM.IsFlat = True
        MOD_SteelConnectionInstance.SteelConnectionGenerator.SetStartStrutConnection(P3.SteelConnections, P3.WaleSegments, S, P3.WallPerimeters, P3.GeneralInfo, P3.NODES, P3.NODES_VAR, True, P3)
        Assert.Equal(1, P3.SteelConnections.Count)
        Assert.Equal(4, P3.SteelConnections(0).Stiffeners.Count)
    End Sub

    ' Job: steel connections, a strut connection with stiffeners copied to the other connections
    ' on struts of its section (MatchStrutConnections). The walers (wall segments 0 and 2 of
    ' perimeter 0) are of the project's second wale section, bf 40 and tw 2: the stiffeners copied
    ' to the second strut are as high as that section's flange outstand, (40 - 2) / 2 = 19, not
    ' the first section's.
    <Fact>
    Public Sub MatchedConnectionTakesTheStiffenerHeightOfItsWaleSection()
        Dim P3 = TestProjects.WizardProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        MOD_Wales.SetDefaultWales(P3.WaleSections, P3)
        ReDim Preserve P3.WaleSections(1)
        P3.WaleSections(1) = P3.WaleSections(0)
        P3.WaleSections(1).BM.bf = 40 : P3.WaleSections(1).BM.tw = 2
        For Each k In {0, 2}
            P3.WallPerimeters(0).AddWalerSegment(P3.WaleSegments, True, P3)
            With P3.WaleSegments.Last
                .Name = "W" & k : .WS_Index = k : .WL_Index = 1 : .N1 = P3.WallPerimeters(0).SEGS(k).N1 : .N2 = P3.WallPerimeters(0).SEGS(k).N2 : .Z = 97
            End With
        Next
        For Each Off In {7, 10}
            Dim T As New MOD_Struts3D.Strut3DD(True, P3) With {.Name = "S" & Off, .UseWaleN1 = True, .N1 = P3.WaleSegments(0).N1, .OFFset1 = Off, .UseWaleN2 = True, .WL2_Index = 1, .N2 = P3.WaleSegments(1).N2, .OFFset2 = Off}
            T.Add_NewStrut3D(P3.Struts3D, 1, P3.DesignSections(0).GetNumberOfStages, P3)
            MOD_SteelConnectionInstance.SteelConnectionGenerator.SetStartStrutConnection(P3.SteelConnections, P3.WaleSegments, P3.Struts3D.Last, P3.WallPerimeters, P3.GeneralInfo, P3.NODES, P3.NODES_VAR, True, P3)
        Next
        Assert.True(P3.SteelConnections(0).Stiffeners.Count > 0)

        MOD_SteelConnectionInstance.SteelConnectionGenerator.MatchStrutConnections(P3.SteelConnections(0), P3.SteelConnections, P3.GeneralInfo, P3.BearingPlates, P3)
        Assert.Equal(19.0, P3.SteelConnections(1).Stiffeners(0).Height, 9)
    End Sub

End Class
