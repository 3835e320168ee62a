Imports VALRANO.MOD_ConcreteSections

Public Class ConcreteTests

    ' A 12 x 24 in beam in US units: f'c 4 ksi, fy 60 ksi, 3 #8 bars (2.37 in2) at 2.5 in from the
    ' face to their centre (d = 21.5 in), #4 two-leg stirrups (Av = 0.40 in2) at 10 in.
    Private Shared Function Beam() As ConcreteSection
        Dim S As New ConcreteSection(1)
        S.Sh = 10
        S.Sv = 10
        Return S
    End Function

    Private Shared Function US() As ProjectInformation
        Dim MyI As New ProjectInformation
        ModMain.ResetProjectInfo(MyI, 1)
        Return MyI
    End Function

    <Fact>
    Public Sub RectangularShearCapacityThroughRCsolverMatchesACI318()
        MOD_Concrete.SetDefaultConcreteCodes()
        Dim CC As MOD_Concrete.ConcreteCode = MOD_Concrete.ConcreteCodes(MOD_RCsolver_Calculations.RCsolver.Code_ACI_318)
        Dim RC As New MOD_RCsolver_Calculations.RCsolver
        Dim MyXML As New MOD_XmlResults.MyXML_Result
        Dim MyL As New MOD_Loads.BeamLoad
        Dim S As ConcreteSection = Beam()

        Dim phiVn As Double = RC.ACI_Vcap_Rect(S, CC, MyXML, False, US(), MyL)

        ' ACI 318-11: phiVc = 0.75 * 2 sqrt(4000 psi) * 12 * 21.5 = 24.48 kip;
        ' phiVs = 0.75 * 0.40 * 60 * 21.5 / 10 = 38.70 kip (below the 4 phiVc limit).
        Dim phiVc As Double = 0.75 * 2 * Math.Sqrt(4000.0) / 1000.0 * 12 * 21.5
        Dim phiVs As Double = 0.75 * 0.4 * 60 * 21.5 / 10
        Assert.Equal(phiVc + phiVs, CDbl(phiVn), 3)
        Assert.Equal(63.18, CDbl(phiVn), 2)
    End Sub

    <Fact>
    Public Sub RectangularMomentCapacityMatchesACI318StressBlock()
        MOD_Concrete.SetDefaultConcreteCodes()
        Dim phiB As Double = MOD_Concrete.ConcreteCodes(MOD_RCsolver_Calculations.RCsolver.Code_ACI_318).Fb
        Dim S As ConcreteSection = Beam()

        Dim phiMn As Double = MOD_Concrete.Mn_Conc_Rect(S, False, phiB, 1)

        ' a = 2.37 * 60 / (0.85 * 4 * 12) = 3.485 in; Mn = 2.37 * 60 * (21.5 - a/2) = 2809.5 kip-in;
        ' phiMn = 0.9 * 2809.5 / 12 = 210.7 kip-ft.
        Dim a As Double = 2.37 * 60 / (0.85 * 4 * 12)
        Dim expected As Double = 0.9 * 2.37 * 60 * (21.5 - a / 2) / 12
        Assert.Equal(expected, phiMn, 3)
        Assert.Equal(210.71, phiMn, 2)
    End Sub

    <Fact>
    Public Sub InteractionEnvelopeGivesTheStressBlockMomentAtZeroAxialLoad()
        ' The same beam with the bottom bars only: the envelope RCsolver designs with must give the
        ' tension-controlled phiMn = 210.7 kip-ft at N = 0 (strain 0.0127 > 0.005, phi 0.9), and only
        ' a small capacity of the other sign (no top bars).
        MOD_Concrete.SetDefaultConcreteCodes()
        Dim CC As MOD_Concrete.ConcreteCode = MOD_Concrete.ConcreteCodes(MOD_RCsolver_Calculations.RCsolver.Code_ACI_318)
        Dim S As ConcreteSection = Beam()
        S.RStop(0).N = 0
        S.RStop(0).Ast = 0
        Dim MyI As ProjectInformation = US()
        Dim D As New MOD_ConcreteDetailSection.ConcreteDetailedSection
        D.SetFromConcreteSection(S, 0, True, True, True, 0, True, 1, Nothing, Nothing, MyI)
        D.GenerateEnvelope(Nothing, Nothing, S, CC, 1.0, MyI)

        Dim Mpos As Double, Mneg As Double
        D.DetermineAllowableMomentsFromEnvelope(Mpos, Mneg, 0, True)

        Assert.InRange(Mpos, 210.71 * 0.99, 210.71 * 1.01)
        Assert.True(Math.Abs(Mneg) < 0.05 * Mpos)
    End Sub
    <Fact>
    Public Sub DefaultRCprojectBeamsAreDesignedThroughAnalyzeConcreteElementsForAllItems()
        ' The start's default RC project (SI): beam section 30 x 60 cm, C30 (fc 30 MPa), fy 500 MPa,
        ' bars 4 cm from the face (d = 56 cm), designed to the default code ACI 318-11. Hogging
        ' moments of 100 kNm at the ends need less than the minimum steel, so the ends take
        ' As,min (Eq. 10-3): 3 sqrt(fc) = 3 sqrt(4351 psi) = 197.9 psi < 200 psi = 1.379 MPa, so
        ' As,min = 1.379 * 300 * 560 / 500 = 463.3 mm2 = 4.633 cm2.
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        MOD_3D_Project.Project3D = P3
        ModMain.ResetProjectInfo(P3.GeneralInfo, eUNIT_SYSTEM.SI)
        Dim RC As New MOD_RCsolver_Calculations.RCsolver
        RC.CreateDefaultProject(eUNIT_SYSTEM.SI, P3)
        RC.Problem_Type = MOD_RCsolver_Calculations.RCsolver.Problem_Type_Beams
        Dim B As MOD_ConcreteElements.ConcreteElement = MOD_ConcreteElements.Elements_Beams(0)
        B.Load_Min(0).Mxx = -100
        B.Load_Min(1).Mxx = 100
        B.Load_Min(2).Mxx = -100
        Dim OK As Boolean

        RC.AnalyzeConcreteElementsForAllItems(False, True, OK, New MOD_XmlResults.MyXML_Result, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)

        Assert.True(OK)
        Assert.True(B.IsCalculated)
        Dim AsMin As Double = 200 * 0.0068948 * 30 * 56 / 500
        Assert.Equal(AsMin, B.As_required_start, 2)
        Assert.Equal(4.633, B.As_required_End, 3)
        Assert.Equal(3, B.DetailSec.Length)
    End Sub

    <Fact>
    Public Sub BeamEndTakesTheDesignSteelWhenItExceedsTheMinimum()
        ' The default beam (30 x 60 cm, d = 56 cm, fc 30 MPa, fy 500 MPa) with a hogging end moment
        ' of 300 kNm, ACI 318-11 (phi 0.9, Whitney block): K = (300e6 / 0.9) / (300 * 560^2 * 0.85 * 30)
        ' = 0.1389, w = 1 - sqrt(1 - 2 K) = 0.1502, so As = 0.1502 * 300 * 560 * 25.5 / 500 = 1286.6 mm2,
        ' above As,min = 463.3 mm2.
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        MOD_3D_Project.Project3D = P3
        ModMain.ResetProjectInfo(P3.GeneralInfo, eUNIT_SYSTEM.SI)
        Dim RC As New MOD_RCsolver_Calculations.RCsolver
        RC.CreateDefaultProject(eUNIT_SYSTEM.SI, P3)
        RC.Problem_Type = MOD_RCsolver_Calculations.RCsolver.Problem_Type_Beams
        Dim B As MOD_ConcreteElements.ConcreteElement = MOD_ConcreteElements.Elements_Beams(0)
        B.Load_Min(0).Mxx = -300
        Dim OK As Boolean

        RC.AnalyzeConcreteElementsForAllItems(False, True, OK, New MOD_XmlResults.MyXML_Result, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)

        Assert.Equal(12.87, B.As_required_start, 2)
    End Sub

    <Fact>
    Public Sub CircularColumnShearWithTooWideHoopsHasNoCapacity()
        ' A 24 in round column (cover 2.5 in, so d = max(19, 0.8 * 24) = 19.2 in), f'c 4 ksi, #4 ties
        ' at 14 in, Vu 60 kip, ACI 318-11: Vu exceeds 0.5 phi Vc and the spacing exceeds
        ' min(d/2, 24 in) = 9.6 in, so the report sets the shear capacity to zero and so must the result.
        MOD_Concrete.SetDefaultConcreteCodes()
        Dim CC As MOD_Concrete.ConcreteCode = MOD_Concrete.ConcreteCodes(MOD_RCsolver_Calculations.RCsolver.Code_ACI_318)
        Dim RC As New MOD_RCsolver_Calculations.RCsolver
        Dim MyXML As New MOD_XmlResults.MyXML_Result
        Dim S As ConcreteSection = Beam()
        S.Type = ConcreteSectionType.Circular
        S.Sv = 14
        Dim Good As Boolean = True, MeetsSmax As Boolean = True, Smax As Double, Txt As String = ""

        Dim phiVn As Double = RC.ACI_Vu_CIRCOL(S, 0, 60, False, Good, Txt, 1, Smax, MeetsSmax, CC, 0, False, MyXML, US())

        Assert.Contains(MyXML.MyRow, Function(R) R.Contains("Shear capacity strength set to zero."))
        Assert.False(Good)
        Assert.Equal(0.0, phiVn)
    End Sub

    <Fact>
    Public Sub CircularColumnShearSteelAboveTheAci318_19LimitHasNoCapacity()
        ' The same 24 in round column (d 19.2 in, shear area 452.4 in2) with #4 ties at 1.9 in, ACI
        ' 318-19: phi Vc = 0.75 * 57.22 = 42.92 kip, phi 8 sqrt(f'c) A = 171.67 kip, so the limit is
        ' 214.59 kip; phi Vs = 0.75 * 0.4 * 60 * 19.2 / 1.9 = 181.9 kip puts phi Vn at 224.8 kip, above
        ' it, so the capacity is set to zero.
        MOD_Concrete.SetDefaultConcreteCodes()
        Dim CC As MOD_Concrete.ConcreteCode = MOD_Concrete.ConcreteCodes(MOD_RCsolver_Calculations.RCsolver.Code_ACI_318_2019)
        Dim RC As New MOD_RCsolver_Calculations.RCsolver
        Dim MyXML As New MOD_XmlResults.MyXML_Result
        Dim S As ConcreteSection = Beam()
        S.Type = ConcreteSectionType.Circular
        S.Sv = 1.9
        Dim Good As Boolean = True, MeetsSmax As Boolean = True, Smax As Double, Txt As String = ""

        Dim phiVn As Double = RC.ACI_Vu_CIRCOL_19(S, 0, 10, False, Good, Txt, 1, Smax, MeetsSmax, CC, 0, False, MyXML, US())

        Assert.False(Good)
        Assert.Equal(0.0, phiVn)
    End Sub

End Class
