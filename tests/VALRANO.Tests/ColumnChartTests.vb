Imports VALRANO.MOD_ConcreteSections

Public Class ColumnChartTests

    ' A column (US units: in, kip, ksi, kip-ft; fck 4.351 ksi = 30 MPa) designed by the RC solver off the shipped
    ' charts, to EC2 with the German annex (acc 0.85, gamma_c 1.5, gamma_s 1.15: fcd 2.466 ksi). Its bars (n bars of
    ' As/n at the cover C) go through the program's own capacity check, the interaction envelope at the design axial
    ' load: the moment it carries there is the design moment, within the chart's reading (interpolation between the
    ' nu sectors 0.2 apart and between curves; found 1.03 and 1.00 of it).
    Private Shared Function MomentCapacity(ByVal Type As Integer, ByVal D As Double, ByVal C As Double, ByVal nBars As Integer,
                                           ByVal Fy As Double, ByVal Ned As Double, ByVal Med As Double, ByRef Area As Double) As Double
        MOD_Concrete.SetDefaultConcreteCodes()
        Dim CC As MOD_Concrete.ConcreteCode = MOD_Concrete.ConcreteCodes(MOD_RCsolver_Calculations.RCsolver.Code_EC2_German)
        Dim MyI As New ProjectInformation
        ModMain.ResetProjectInfo(MyI, 1)
        Dim S As New ConcreteSection(0)
        S.Type = Type : S.H = D : S.Tw = D : S.Bf = D : S.Fc = 4.351 : S.Fy = Fy
        S.RStop(0).C = C : S.RSbot(0).C = C
        Dim RC As New MOD_RCsolver_Calculations.RCsolver
        Dim Resulted As Boolean, Log As String = ""
        RC.Calc_As_col_req(S, Area, Log, MyI, CC, Resulted, New MOD_XmlResults.MyXML_Result, Ned, 0.0, Med, 0)
        Assert.True(Resulted, Log)

        Dim Bar As New MOD_Concrete.Rebar With {.Name = "As/n", .Ast = Area / nBars, .Standard = 1}
        If Type = ConcreteSectionType.Circular Then
            S.RStop(0) = New ReinforcementSet With {.R = Bar, .C = C, .N = nBars, .Ast = Area}
            S.RSbot(0) = New ReinforcementSet With {.R = Bar, .C = C, .N = 0}
        Else
            S.RStop(0) = New ReinforcementSet With {.R = Bar, .C = C, .N = nBars \ 2, .Ast = Area / 2}
            S.RSbot(0) = S.RStop(0)
        End If
        Dim Env As New MOD_ConcreteDetailSection.ConcreteDetailedSection
        Env.SetFromConcreteSection(S, 0, True, True, True, 0, False, 1, Nothing, Nothing, MyI)
        Env.GenerateEnvelope(Nothing, Nothing, S, CC, 1.0, MyI)
        Dim Mpos As Double, Mneg As Double
        Env.DetermineAllowableMomentsFromEnvelope(Mpos, Mneg, Ned, True)
        Return Mpos
    End Function

    <Fact>
    Public Sub ColumnGivenTheChartAreaCarriesItsDesignLoad()
        ' fy 72.52 ksi = 500 MPa; 16 x 16 in, bars at the four corners 1.6 in from the faces (d1/h 0.10), N 320 kip, M 140 kip-ft:
        ' nu = -320 / (16 * 16 * 2.466) = -0.507, mu = 140 * 12 / (16^3 * 2.466) = 0.166, read between the
        ' nu -0.4 and -0.6 sectors of Point_Reinf_d_h_010.
        Dim Area As Double
        Dim M As Double = MomentCapacity(ConcreteSectionType.Rectangle, 16, 1.6, 4, 72.52, 320, 140, Area)
        Assert.InRange(M, 140 * 0.98, 140 * 1.05)

        ' fy 58.02 ksi = 400 MPa (the S400 chart); circle of D 24 in, 12 bars 1.8 in from the face (d1/r 0.15), N 560 kip, M 380 kip-ft: nu = -0.502,
        ' mu = 380 * 12 / (2 pi 12^3 * 2.466) = 0.170 on Col_S400.
        M = MomentCapacity(ConcreteSectionType.Circular, 24, 1.8, 12, 58.02, 560, 380, Area)
        Assert.InRange(M, 380 * 0.98, 380 * 1.05)
    End Sub

End Class
