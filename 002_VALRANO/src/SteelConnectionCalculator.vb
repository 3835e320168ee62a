''' <summary>
''' The data of one strut-to-wale (or wale-to-wale) steel connection for SteelConnectionCalculator:
''' the loads on the wale (PaBeam axial, Vy shear), the welds and stiffener plates, the strut and
''' wale sections and their placement, and an optional bearing (base) plate.
''' Dimensions are in the section unit (UnitD), strengths in UnitFy, forces in UnitF.
''' </summary>
Friend Class SteelConnection
    Public PaBeam As Double
    Public Vy As Double
    Public Welds As New List(Of MOD_SteelConnectionData.Weld)
    Public StiffenerPlates As New List(Of MOD_SteelConnectionData.SteelStiffener)
    ''' <summary>Fillet weld size of the strut welds.</summary>
    Public tWelds As Double
    Public UseStrutAngleAA As Boolean
    ''' <summary>Plan angle between strut and wale normal (degrees).</summary>
    Public StrutAngleAA As Double
    ''' <summary>1: strut bears with its depth, 2: with its flange width (channels and Tees).</summary>
    Public StrutAlignment As Integer = 1
    ''' <summary>Distance of the strut to the nearer wale end.</summary>
    Public XstrutLocation As Double
    ''' <summary>1 CBI results, 2 force per session, 3 load per plate.</summary>
    Public StiffenerDesignMode As Integer = 1
    Public Nplates As Integer
    ''' <summary>1 at a wale end, 3 within the wale.</summary>
    Public StrutLocationOption As Integer = 3
    Public Beam As MOD_SteelBeams.SteelBeam
    Public UseMultipleBeams As Boolean
    Public nBeams As Integer = 1
    Public ClearBetweenBeams As Double
    Public Strut As MOD_SteelBeams.SteelBeam
    Public BasePlateExists As Boolean
    Public BasePlate As New SteelBasePlate

    ''' <summary>A bearing plate: thickness T, sides B and W, yield Fy and tensile Fu, fillet weld size Weld (WeldSize).</summary>
    Public Class SteelBasePlate
        Public T As Double
        Public B As Double
        Public W As Double
        Public Fy As Double
        Public Fu As Double
        Public Weld As Double
        Public WeldSize As Double
    End Class
End Class

''' <summary>
''' Checks of a steel connection after AISC 360 (LRFD with DesignCode 4, ASD with 3): fillet welds
''' 0.6·FEXX on the throat 0.707·w (φ 0.75, Ω 2.00; E70XX or E80XX), the strut welds under the
''' normal force, both shears and the moment of the connection, the bearing plate weld, and the
''' wale web under the concentrated strut force (web local yielding J10.2, web crippling J10.3)
''' which decides whether stiffeners are required.
''' </summary>
Friend Class SteelConnectionCalculator
    ''' <summary>1: size the welds; 2: keep the weld sizes of the input and check them.</summary>
    Public WeldDesignMode As Integer = 2
    Public DesignCode As Integer = 4

    Private Const Fexx70ksi As Double = 70.0#

    Public Shared Function IsASD(ByVal CodeIndex As Integer) As Boolean
        Return CodeIndex = 3
    End Function

    ''' <summary>FEXX of weld designation 0 (E70XX) or 1 (E80XX) in the strength unit of the project.</summary>
    Public Shared Function WeldFexx(ByVal WeldDesignation As Integer, ByRef MyI As ProjectInformation) As Double
        Dim ksi As Double = If(WeldDesignation = 1, 80.0#, Fexx70ksi)
        If MyI.UnitSystem <= 1 Then Return ksi
        Return ksi * DetermineUnitConvertor(1, MyI.UnitSystem).FC
    End Function

    ''' <summary>Force of a stress (UnitFy) on an area given in UnitD² (ConvFY: ksi·in² to kips, MPa·cm² to kN ...).</summary>
    Private Shared Function ForceOf(ByVal Stress As Double, ByVal AreaD2 As Double, ByRef MyI As ProjectInformation) As Double
        Return Stress * AreaD2 * If(MyI.ConvFY > 0, MyI.ConvFY, 1.0#)
    End Function

    ''' <summary>Design (LRFD) or allowable (ASD) strength of a fillet weld of length L and size w.</summary>
    Public Shared Function WeldStrengthDesignAxialOrShear(ByVal L As Double, ByVal w As Double, ByVal WeldDesignation As Integer, ByRef MyI As ProjectInformation, ByVal CodeIndex As Integer) As Double
        Dim Rn As Double = ForceOf(0.6 * WeldFexx(WeldDesignation, MyI), 0.707 * w * L, MyI)
        Return If(IsASD(CodeIndex), Rn / 2.0#, 0.75 * Rn)
    End Function

    ''' <summary>Shear yielding of a plate of length L and thickness t: 0.6·Fy·L·t (φ 1.00, Ω 1.50).</summary>
    Public Shared Function PlateShearStrength(ByVal L As Double, ByVal t As Double, ByVal Fy As Double, ByRef MyI As ProjectInformation, ByVal CodeIndex As Integer) As Double
        Dim Rn As Double = ForceOf(0.6 * Fy, L * t, MyI)
        Return If(IsASD(CodeIndex), Rn / 1.5#, Rn)
    End Function

    ''' <summary>
    ''' Fills RES from the loads it holds (F_Normal, Vx, Vy, Myy, P_axial) for connection SC: the
    ''' weld group, the bearing plate weld and the stiffener need of the wale web.
    ''' </summary>
    Public Sub CalculateConnection(ByRef SC As SteelConnection, ByRef RES As MOD_SteelConnectionData.SteelConnectionResults, ByRef wL As BeamLoad, ByRef MyI As ProjectInformation)
        Dim ASD As Boolean = IsASD(DesignCode)
        Dim Fexx As Double = WeldFexx(0, MyI)
        Dim FwAllow As Double = If(ASD, 0.6 * Fexx / 2.0#, 0.75 * 0.6 * Fexx)
        Dim cD As Double = If(MyI.ConvDX > 0, MyI.ConvDX, 1.0#), cF As Double = If(MyI.ConvFY > 0, MyI.ConvFY, 1.0#)

        ' strut welds as lines: force per unit length from N/L + M/S and both shears over L
        Dim Lw As Double = 0
        For Each W In SC.Welds
            If W.Use Then Lw += W.L
        Next
        RES.WeldsLength = Lw
        RES.Sxwelds = Lw * Lw / 6
        RES.Sywelds = Lw * Lw / 6
        If Lw > 0 Then
            Dim qN As Double = Math.Abs(RES.F_Normal) / Lw + If(RES.Sywelds > 0, Math.Abs(RES.Myy) / (RES.Sywelds * cD), 0)
            Dim q As Double = Math.Sqrt(qN ^ 2 + (RES.Vx / Lw) ^ 2 + (RES.Vy / Lw) ^ 2)        ' UnitF per UnitD of weld
            Dim t As Double = SC.tWelds
            If WeldDesignMode = 1 OrElse t <= 0 Then t = Math.Max(t, q / (0.707 * FwAllow * cF))
            RES.WeldsStress = If(t > 0, q / (0.707 * t * cF), 0)
            RES.WeldsStressMax = FwAllow
            RES.WeldsStressRatio = If(FwAllow > 0, RES.WeldsStress / FwAllow, 0)
            RES.TweldsMin = q / (0.707 * FwAllow * cF)
            If WeldDesignMode = 1 Then SC.tWelds = t
        Else
            RES.WeldsStress = 0 : RES.WeldsStressMax = FwAllow : RES.WeldsStressRatio = 0 : RES.TweldsMin = 0
        End If

        ' bearing plate welded all round
        If SC.BasePlateExists Then
            Dim Lp As Double = 2 * (SC.BasePlate.B + SC.BasePlate.W)
            Dim w As Double = If(SC.BasePlate.WeldSize > 0, SC.BasePlate.WeldSize, SC.BasePlate.Weld)
            If Lp > 0 AndAlso w > 0 Then
                Dim q As Double = Math.Sqrt(RES.P_axial ^ 2 + RES.Vy ^ 2) / Lp
                RES.BasePlateRes.WeldStress = q / (0.707 * w * cF)
                RES.BasePlateRes.WeldStressRatio = If(FwAllow > 0, RES.BasePlateRes.WeldStress / FwAllow, 0)
            End If
        End If

        ' wale web under the strut force
        RES.STIFFEQ.Clear()
        Dim BM As MOD_SteelBeams.SteelBeam = SC.Beam
        Dim nB As Integer = If(SC.UseMultipleBeams, Math.Max(1, SC.nBeams), 1)
        Dim lb As Double = If(SC.StrutAlignment = 2, SC.Strut.bf, SC.Strut.D)
        Dim Fnormal As Double = Math.Abs(RES.F_Normal)
        Dim kDes As Double = If(BM.k > 0, BM.k, BM.tf)
        Dim AtEnd As Boolean = SC.StrutLocationOption = 1 OrElse (BM.D > 0 AndAlso SC.XstrutLocation < BM.D)
        Dim Required As Integer = 0
        If BM.tw > 0 AndAlso BM.Fy > 0 Then
            Dim RnY As Double = ForceOf(BM.Fy, BM.tw * (If(AtEnd, 2.5, 5.0) * kDes + lb), MyI) * nB
            Dim RY As Double = If(ASD, RnY / 1.5, RnY)
            Required = Math.Max(Required, AddEquation(RES, "Web local yielding (AISC J10.2)", RY, Fnormal))

            If BM.D > 0 AndAlso BM.tf > 0 AndAlso BM.E > 0 Then
                Dim E As Double = BM.E      ' UnitE is the strength unit UnitFy in every unit system
                Dim c As Double = If(AtEnd, 0.4, 0.8)
                Dim RnC As Double = c * BM.tw ^ 2 * (1 + 3 * (lb / BM.D) * (BM.tw / BM.tf) ^ 1.5) * Math.Sqrt(E * BM.Fy * BM.tf / BM.tw)
                RnC = ForceOf(RnC, 1.0#, MyI) * nB
                Dim RC As Double = If(ASD, RnC / 2.0, 0.75 * RnC)
                Required = Math.Max(Required, AddEquation(RES, "Web crippling (AISC J10.3)", RC, Fnormal))
            End If
        End If
        RES.StiffSummary.StiffenersRequired = Required
        RES.StiffSummary.OK = Required = 0 OrElse SC.Nplates >= Required

        ' stiffener plates that are there: bearing of their area on the strut force left over
        If SC.StiffenerPlates.Count > 0 Then
            Dim S0 = SC.StiffenerPlates(0)
            RES.StiffStageSummary.Hstiff = S0.Height
            RES.StiffStageSummary.Tstiff = S0.T
            RES.StiffStageSummary.Twelds = S0.Weld
            Dim Need As Double = 0
            For Each E In RES.STIFFEQ
                Need = Math.Max(Need, E.StiffenerForceReqC)
            Next
            Dim Fyp As Double = If(SC.BasePlate.Fy > 0, SC.BasePlate.Fy, BM.Fy)
            Dim Rplates As Double = ForceOf(Fyp, SC.StiffenerPlates.Sum(Function(p) p.Width * p.T), MyI)
            Rplates = If(ASD, Rplates / 1.67, 0.9 * Rplates)
            RES.StiffStageSummary.StressCheckPlates = If(Rplates > 0, Need / Rplates, 0)
            Dim Lsw As Double = SC.StiffenerPlates.Sum(Function(p) 2 * p.Height)
            Dim Rsw As Double = If(S0.Weld > 0, WeldStrengthDesignAxialOrShear(Lsw, S0.Weld, 0, MyI, DesignCode), 0)
            RES.StiffStageSummary.StressCheck = If(Rsw > 0, Need / Rsw, 0)
        End If
    End Sub

    ''' <summary>Adds one web check; returns the stiffener pairs it asks for (0 or 1).</summary>
    Private Shared Function AddEquation(ByRef RES As MOD_SteelConnectionData.SteelConnectionResults, ByVal Name As String, ByVal R As Double, ByVal F As Double) As Integer
        Dim E As New MOD_SteelConnectionData.SteelConnectionResults.StiffenerEquation
        E.EquationName = Name
        E.ResistanceProvided = R
        E.StiffenerForceReqC = Math.Max(0, F - R)
        E.StiffenerForceReqT = 0
        E.StiffenersRequired = If(F > R, 1, 0)
        RES.STIFFEQ.Add(E)
        Return E.StiffenersRequired
    End Function
End Class
