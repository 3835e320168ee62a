''' <summary>
''' The RC solver's design of the members a user enters (Calculate, concrete sections, members and
''' loads; then concrete elements design), through the start's default RC project.
''' </summary>
Public Class RcDesignTests

    <Fact>
    Public Sub BeamUnderSaggingMomentTakesTheAciStressBlockArea()
        ' 30 x 60 cm, bars 4 cm from the face (d = 56 cm), fc 30 MPa, fy 500 MPa, ACI 318-11 with
        ' phi 0.9: Mn = 400 / 0.9 = 444.4 kNm, a = d - sqrt(d^2 - 2 Mn / (0.85 fc b)) = 11.57 cm,
        ' As = Mn / (fy (d - a / 2)) = 17.70 cm2 at the ends and at midspan alike.
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        MOD_3D_Project.Project3D = P3
        ModMain.ResetProjectInfo(P3.GeneralInfo, eUNIT_SYSTEM.SI)
        Dim RC As New MOD_RCsolver_Calculations.RCsolver
        RC.CreateDefaultProject(eUNIT_SYSTEM.SI, P3)
        RC.Problem_Type = MOD_RCsolver_Calculations.RCsolver.Problem_Type_Beams
        Dim B As MOD_ConcreteElements.ConcreteElement = MOD_ConcreteElements.Elements_Beams(0)
        For k As Integer = 0 To 2
            B.Load_Min(k).Mxx = 400
            B.Load_Max(k).Mxx = 400
        Next
        Dim OK As Boolean

        RC.AnalyzeConcreteElementsForAllItems(False, True, OK, New MOD_XmlResults.MyXML_Result, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)

        Assert.True(B.IsCalculated)
        Assert.Equal(17.7, B.As_required_start, 1)
        Assert.Equal(17.7, B.As_required_middle, 1)
        Assert.Equal(17.7, B.As_required_End, 1)
    End Sub

    <Fact>
    Public Sub AciBeamBeyondTheBalancedBlockTakesTheSteelCoupleArea()
        ' The same beam under 650 kNm (K = 0.27, within the section's limit): a = 20.7 cm exceeds
        ' a_max = beta1 0.375 d = 0.836 * 21 = 17.55 cm, so the block 0.85 fc b a_max = 1342.6 kN
        ' (At = 1342.6 / 500 MPa = 26.85 cm2) carries phi Mc = 570.6 kNm and the steel couple the
        ' other 79.4 kNm: Ac2 = 79.4 / (0.9 * 500 MPa * (56 - 4) cm) = 3.39 cm2, As = 30.24 cm2.
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        MOD_3D_Project.Project3D = P3
        ModMain.ResetProjectInfo(P3.GeneralInfo, eUNIT_SYSTEM.SI)
        Dim RC As New MOD_RCsolver_Calculations.RCsolver
        RC.CreateDefaultProject(eUNIT_SYSTEM.SI, P3)
        RC.Problem_Type = MOD_RCsolver_Calculations.RCsolver.Problem_Type_Beams
        Dim B As MOD_ConcreteElements.ConcreteElement = MOD_ConcreteElements.Elements_Beams(0)
        For k As Integer = 0 To 2
            B.Load_Min(k).Mxx = 650
            B.Load_Max(k).Mxx = 650
        Next
        Dim OK As Boolean

        RC.AnalyzeConcreteElementsForAllItems(False, True, OK, New MOD_XmlResults.MyXML_Result, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)

        Assert.True(B.IsCalculated)
        Assert.InRange(B.As_required_middle, 30.1, 30.4)
        Assert.InRange(B.As_required_start, 30.1, 30.4)
    End Sub

    <Fact>
    Public Sub AciBeamWhoseEndCannotCarryItsMomentIsNotDesigned()
        ' The same beam with 800 kNm at both ends (K = 800 / (0.30 * 0.56^2 * 25500) = 0.33, over
        ' the 0.28 the section can take) and 100 kNm at midspan: the ends fail, so the beam is not
        ' designed, though midspan alone would pass.
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        MOD_3D_Project.Project3D = P3
        ModMain.ResetProjectInfo(P3.GeneralInfo, eUNIT_SYSTEM.SI)
        Dim RC As New MOD_RCsolver_Calculations.RCsolver
        RC.CreateDefaultProject(eUNIT_SYSTEM.SI, P3)
        RC.Problem_Type = MOD_RCsolver_Calculations.RCsolver.Problem_Type_Beams
        Dim B As MOD_ConcreteElements.ConcreteElement = MOD_ConcreteElements.Elements_Beams(0)
        For k As Integer = 0 To 2
            B.Load_Min(k).Mxx = If(k = 1, 100, 800)
            B.Load_Max(k).Mxx = B.Load_Min(k).Mxx
        Next
        Dim OK As Boolean

        RC.AnalyzeConcreteElementsForAllItems(False, True, OK, New MOD_XmlResults.MyXML_Result, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)

        Assert.True(B.As_required_middle > 0)
        Assert.False(B.IsCalculated)
    End Sub

    <Fact>
    Public Sub AciBeamMidspanIsDesignedForItsShear()
        ' The same beam under 200 kNm with a constant 300 kN shear along it: the midspan takes the
        ' shear at the centre, so its stirrups are spaced as the ends' are (7 cm), not at the d/2 =
        ' 28 cm of a section without shear.
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        MOD_3D_Project.Project3D = P3
        ModMain.ResetProjectInfo(P3.GeneralInfo, eUNIT_SYSTEM.SI)
        Dim RC As New MOD_RCsolver_Calculations.RCsolver
        RC.CreateDefaultProject(eUNIT_SYSTEM.SI, P3)
        RC.Problem_Type = MOD_RCsolver_Calculations.RCsolver.Problem_Type_Beams
        Dim B As MOD_ConcreteElements.ConcreteElement = MOD_ConcreteElements.Elements_Beams(0)
        For k As Integer = 0 To 2
            B.Load_Min(k).Mxx = 200 : B.Load_Max(k).Mxx = 200
            B.Load_Min(k).Vyy = 300 : B.Load_Max(k).Vyy = 300
        Next
        Dim OK As Boolean

        RC.AnalyzeConcreteElementsForAllItems(False, True, OK, New MOD_XmlResults.MyXML_Result, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)

        Assert.True(B.IsCalculated)
        Assert.True(B.Sections(0).Sv < 28)
        Assert.Equal(B.Sections(0).Sv, B.Sections(1).Sv, 6)
    End Sub

    <Fact>
    Public Sub Ec2BeamEndCarriesASmallShearOnTheConcrete()
        ' The same beam under EC2 with 100 kNm and 50 kN: the concrete alone carries at least
        ' VRd,c = 0.035 k^1.5 fck^0.5 bw d = 0.035 * 1.598^1.5 * 30^0.5 * 300 * 560 = 65 kN (k = 1 +
        ' sqrt(200 / 560)), so the ends need no shear reinforcement.
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        MOD_3D_Project.Project3D = P3
        ModMain.ResetProjectInfo(P3.GeneralInfo, eUNIT_SYSTEM.SI)
        Dim RC As New MOD_RCsolver_Calculations.RCsolver
        RC.CurrentConcreteCode = MOD_RCsolver_Calculations.RCsolver.Code_EC2_GENERAL
        RC.CreateDefaultProject(eUNIT_SYSTEM.SI, P3)
        RC.Problem_Type = MOD_RCsolver_Calculations.RCsolver.Problem_Type_Beams
        Dim B As MOD_ConcreteElements.ConcreteElement = MOD_ConcreteElements.Elements_Beams(0)
        For k As Integer = 0 To 2
            B.Load_Min(k).Mxx = 100 : B.Load_Max(k).Mxx = 100
            B.Load_Min(k).Vyy = 50 : B.Load_Max(k).Vyy = 50
        Next
        Dim OK As Boolean

        RC.AnalyzeConcreteElementsForAllItems(False, True, OK, New MOD_XmlResults.MyXML_Result, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)

        Assert.True(B.IsCalculated)
        Assert.Contains("Shear reinforcement is not needed", RC.Calc_progress_S_Beam_Shear_Left)
        Assert.Contains("Shear reinforcement is not needed", RC.Calc_progress_S_Beam_Shear_Right)
    End Sub


    <Fact>
    Public Sub Ec2BeamEndBeyondTheStrutCrushingCapacityIsNotAdequate()
        ' The same beam under EC2 with 100 kNm and 1000 kN: the shear exceeds VRd,max = bw z v1 fcd /
        ' (cot 45 + tan 45) = 931 kN, so the section is reported not adequate for shear and no stirrups
        ' are placed (it was taken as adequate, and the stirrups laid out at the spacing 0 stopped the
        ' design with an overflow).
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        MOD_3D_Project.Project3D = P3
        ModMain.ResetProjectInfo(P3.GeneralInfo, eUNIT_SYSTEM.SI)
        Dim RC As New MOD_RCsolver_Calculations.RCsolver
        RC.CurrentConcreteCode = MOD_RCsolver_Calculations.RCsolver.Code_EC2_GENERAL
        RC.CreateDefaultProject(eUNIT_SYSTEM.SI, P3)
        RC.Problem_Type = MOD_RCsolver_Calculations.RCsolver.Problem_Type_Beams
        Dim B As MOD_ConcreteElements.ConcreteElement = MOD_ConcreteElements.Elements_Beams(0)
        For k As Integer = 0 To 2
            B.Load_Min(k).Mxx = 100 : B.Load_Max(k).Mxx = 100
            B.Load_Min(k).Vyy = 1000 : B.Load_Max(k).Vyy = 1000
        Next
        Dim OK As Boolean, X As New MOD_XmlResults.MyXML_Result

        RC.AnalyzeConcreteElementsForAllItems(False, True, OK, X, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)

        Assert.True(OK)
        Assert.Contains("Section is not adequate for shear", String.Join("", X.MyRow))
        Assert.Null(B.ShearReinfPosition)
    End Sub

End Class
