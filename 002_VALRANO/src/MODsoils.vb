' Soil data of a project and the earth-pressure coefficient formulas (Rankine, Coulomb, Caquot-Kerisel, EC7, Lancellotta).
Module MODsoils

    ''' <summary>
    ''' Number of soils in the project: slot 0 of Project3D.Soils is a template, soils are 1..Nsoils.
    ''' </summary>
    Public Property Nsoils As Integer
        Get
            If Project3D Is Nothing OrElse Project3D.Soils Is Nothing Then Return 0
            Return Project3D.Soils.GetUpperBound(0)
        End Get
        Set(value As Integer)
            If Project3D Is Nothing Then Exit Property
            If Project3D.Soils Is Nothing OrElse Project3D.Soils.GetUpperBound(0) <> value Then ReDim Preserve Project3D.Soils(value)
        End Set
    End Property

    ''' <summary>The soil-statistics map drawn on the project plan.</summary>
    Public SoilStatPlanView As New SoilStatPlanMap

    Public Class Soil
        ' soil type: 0 sand, 1 clay, 2 intermediate, 3 gravel, 5 rock
        Public SoilType As Integer
        Public Name As String = ""
        Public Description As String = ""
        Public Color As Color = Color.SandyBrown
        Public DataBaseID As Integer

        ' strength (FR angles in degrees)
        Public FR As Double = 30
        Public FRu As Double
        Public FRcv As Double
        Public FRpeak As Double
        Public C As Double
        Public Su As Double
        Public SuStart As Double
        Public fClaySVEslope As Double
        Public UseClaySVEslope As Boolean
        Public IsUndrained As Boolean
        Public IsDrained As Boolean = True

        ' unit weights: total (below water) and dry
        Public Gt As Double = 20
        Public Gd As Double = 18

        ' stiffness
        Public E As Double = 20000
        Public Eu As Double
        Public v As Double = 0.3
        Public vur As Double = 0.2
        Public rEur As Double = 3
        Public m As Double = 0.5
        Public Pref As Double = 100
        Public Go As Double
        Public g70 As Double = 0.0001
        Public yAngle As Double
        Public Model As Integer
        Public FEMmodel As Integer
        Public UserDefinedFEMmodel As Boolean
        Public SpringType As Integer
        Public F As Double
        Public rKur As Double = 1
        ' permeabilities (length per second), a sand's; horizontal three times vertical as the text command's soils
        Public Kx As Double = 0.00003
        Public Kz As Double = 0.00001
        Public E50 As Double
        Public kReese As Double

        ' earth pressure
        Public OCR As Double = 1
        Public nOCR As Double = 0.5
        Public KoNC As Double
        Public KpP As Double
        Public KaP As Double
        Public KpCV As Double
        Public KaCV As Double
        Public MinSh As Double
        Public MinK As Double
        Public Coefh As Double = 1
        Public Coefv As Double
        Public pPRES_WET As Double
        Public pPRES_DRY As Double

        ' bond of grouted anchors / nails and of concrete walls
        Public Bond As Double
        Public BondConcreteWalls As Double

        ' rock (Hoek-Brown)
        Public RockStrengthModel As Integer
        Public GSI As Double = 50
        Public mi As Double = 10
        Public sci As Double
        Public Dhb As Double

        Public nSPT As Double

        ' statistics (Monte Carlo variation)
        Public UseInVariation As Boolean = True ' every soil takes the soil code's factors (the analysis reads this flag) and its variation
        Public Use_Percentages As Boolean
        Public VAR_C As Boolean, VAR_FR As Boolean, VAR_Su As Boolean, VAR_E As Boolean, VAR_K As Boolean, VAR_mE As Boolean, VAR_Rur As Boolean
        Public STD_c As Double, STD_Fr As Double, STD_Su As Double, STD_E As Double, STD_K As Double, STD_mE As Double, STD_Rur As Double
        Public LIMmD_c As Double, LIMmD_Fr As Double, LIMmD_Su As Double, LIMmD_E As Double, LIMmD_K As Double, LIMmD_mE As Double, LIMmD_Rur As Double
        Public LIMmU_c As Double, LIMmU_Fr As Double, LIMmU_Su As Double, LIMmU_E As Double, LIMmU_K As Double, LIMmU_mE As Double, LIMmU_Rur As Double
        Public LIMmL_c As Double, LIMmL_Fr As Double, LIMmL_Su As Double, LIMmL_E As Double, LIMmL_K As Double, LIMmL_mE As Double, LIMmL_Rur As Double

        Private Shared NextNegativeDBID As Integer

        ''' <summary>
        ''' Copies every field into S (a new soil when S is Nothing). With CopyDataBaseID False
        ''' S keeps its own DataBaseID.
        ''' </summary>
        Public Sub CopyTo(ByRef S As Soil, Optional ByVal CopyDataBaseID As Boolean = True)
            If S Is Nothing Then S = New Soil
            If S Is Me Then Exit Sub
            Dim KeepID As Integer = S.DataBaseID
            For Each fi In GetType(Soil).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                fi.SetValue(S, fi.GetValue(Me))
            Next
            If Not CopyDataBaseID Then S.DataBaseID = KeepID
        End Sub

        ''' <summary>True when S has the same properties as this soil (the database id aside).</summary>
        Public Function MatchesSoil(ByRef S As Soil) As Boolean
            Return SameFields(Me, S, True)
        End Function

        Friend Shared Function SameFields(ByVal A As Soil, ByVal B As Soil, ByVal IgnoreDataBaseID As Boolean) As Boolean
            If A Is Nothing OrElse B Is Nothing Then Return A Is B
            For Each fi In GetType(Soil).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                If IgnoreDataBaseID AndAlso fi.Name = "DataBaseID" Then Continue For
                Dim va As Object = fi.GetValue(A), vb As Object = fi.GetValue(B)
                If TypeOf va Is Color Then
                    If DirectCast(va, Color).ToArgb <> DirectCast(vb, Color).ToArgb Then Return False
                ElseIf Not Object.Equals(va, vb) Then
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>Gives the soil a new negative database id (a soil not yet in the database).</summary>
        Public Sub SetNextDBIDNegative()
            NextNegativeDBID += 1
            DataBaseID = -NextNegativeDBID
        End Sub

        ''' <summary>A loose relief fill: sand of 40° friction, no cohesion, in the project's units.</summary>
        Public Sub SetDefaultReliefSoil(ByRef MyI As ProjectInformation)
            SetDefaultGranular(MyI, "Relief soil", 40.0, 18.0, 19.0, 30000.0, Color.Khaki)
        End Sub

        ''' <summary>A dense granular base: 42.5° friction, no cohesion, in the project's units.</summary>
        Public Sub SetDefaultDenseBaseSoil(ByRef MyI As ProjectInformation)
            SetDefaultGranular(MyI, "Dense base soil", 42.5, 20.0, 21.0, 60000.0, Color.DarkKhaki)
        End Sub

        Private Sub SetDefaultGranular(ByRef MyI As ProjectInformation, ByVal sName As String, ByVal Phi As Double, ByVal gDry_kNm3 As Double,
                                       ByVal gTot_kNm3 As Double, ByVal E_kPa As Double, ByVal sColor As Color)
            Name = sName
            Description = sName
            Color = sColor
            SoilType = 0
            IsUndrained = False
            IsDrained = True
            FR = Phi
            FRcv = Phi
            FRpeak = Phi
            C = 0
            Su = 0
            Gd = UnitWeightFromKNm3(gDry_kNm3, MyI.UnitSystem)
            Gt = UnitWeightFromKNm3(gTot_kNm3, MyI.UnitSystem)
            E = StressFromKPa(E_kPa, MyI.UnitSystem)
            v = 0.3
            OCR = 1
            KoNC = 1 - Math.Sin(Phi * Math.PI / 180)
            Coefh = 1
            Coefv = 0
            ResetSoilsToRankine(Me)
        End Sub

        ''' <summary>
        ''' Modulus at the vertical effective stress SVE: for the stress-dependent model (Model 1)
        ''' E·(σ'p/Pref)^m with σ'p = OCR·SVE, else E.
        ''' </summary>
        Public Function GetEatSVE(ByVal OCR As Double, ByVal SVE As Double) As Double
            If Model <> 1 OrElse Pref <= 0 Then Return E
            Dim sp As Double = Math.Max(OCR, 1.0) * Math.Max(SVE, 0.0)
            If sp <= 0 Then Return E
            Return E * Math.Pow(sp / Pref, m)
        End Function
    End Class

    ' ---------------------------------------------------------------- units
    Private Function UnitSystemIndex(ByVal UnitSystem As Integer) As Integer
        If UnitSystem < 1 OrElse UnitSystem > UnitConvert.Length Then Return 1
        Return UnitSystem - 1
    End Function

    ''' <summary>A stress given in kPa in the stress unit of the unit system.</summary>
    Friend Function StressFromKPa(ByVal kPa As Double, ByVal UnitSystem As Integer) As Double
        Return kPa / UnitConvert(1).S * UnitConvert(UnitSystemIndex(UnitSystem)).S
    End Function

    ''' <summary>A unit weight given in kN/m3 in the unit-weight unit of the unit system.</summary>
    Friend Function UnitWeightFromKNm3(ByVal kNm3 As Double, ByVal UnitSystem As Integer) As Double
        Return kNm3 / UnitConvert(1).G * UnitConvert(UnitSystemIndex(UnitSystem)).G
    End Function

    ''' <summary>
    ''' A strength given in kPa in the cohesion unit of the unit system (the unit of Soil.C and
    ''' Soil.Su: the stress unit divided by the system's ConvC, e.g. psf in the US system).
    ''' </summary>
    Friend Function CohesionFromKPa(ByVal kPa As Double, ByVal UnitSystem As Integer) As Double
        Dim I As ProjectInformation
        ResetProjectInfo(I, UnitSystemIndex(UnitSystem) + 1)
        Dim c As Double = If(I.ConvC > 0, I.ConvC, 1.0)
        Return StressFromKPa(kPa, UnitSystem) / c
    End Function

    ''' <summary>Atmospheric pressure (101.325 kPa) in the stress unit of the unit system.</summary>
    Friend Function AtmosphericPressure(ByVal UnitSystem As Integer) As Double
        Return StressFromKPa(101.325, UnitSystem)
    End Function

    Private Function ToRad(ByVal A As Double, ByVal IsRad As Boolean) As Double
        If IsRad Then Return A
        Return A * Math.PI / 180.0
    End Function

    Private Sub RecordK(ByRef MyXML As MyXML_Result, ByVal Description As String, ByVal Symbol As String, ByVal K As Double)
        If MyXML Is Nothing Then Exit Sub
        MyXML.Add_SimpleEqual(Description, Symbol, Math.Round(K, 4), " ")
    End Sub

    ' ---------------------------------------------------------------- earth pressure coefficients
    ''' <summary>Rankine active coefficient tan²(45° − φ/2).</summary>
    Public Function Rankine_Ka(ByVal FR As Double, ByVal IsRad As Boolean) As Double
        Dim phi As Double = ToRad(FR, IsRad)
        Return Math.Tan(Math.PI / 4 - phi / 2) ^ 2
    End Function

    ''' <summary>Rankine passive coefficient tan²(45° + φ/2).</summary>
    Public Function Rankine_Kp(ByVal FR As Double, ByVal IsRad As Boolean) As Double
        Dim phi As Double = ToRad(FR, IsRad)
        Return Math.Tan(Math.PI / 4 + phi / 2) ^ 2
    End Function

    ''' <summary>
    ''' Coulomb active coefficient. Beta is the wall back from the horizontal (π/2 vertical),
    ''' Alpha the ground slope, DFR the wall friction. GetToHorizontal gives the horizontal
    ''' component Ka·cos(δ + π/2 − β).
    ''' </summary>
    Public Function Coulomb_Ka(ByVal FR As Double, ByVal Beta As Double, ByVal Alpha As Double, ByVal DFR As Double, ByVal IsRad As Boolean,
                               ByVal GetToHorizontal As Boolean, Optional ByRef MyXML As MyXML_Result = Nothing) As Double
        Dim phi As Double = ToRad(FR, IsRad)
        Dim b As Double = ToRad(Beta, IsRad)
        Dim a As Double = ToRad(Alpha, IsRad)
        Dim d As Double = ToRad(DFR, IsRad)
        If phi <= 0 Then Return 1.0
        Dim r As Double = 0
        If phi - a > 0 Then r = Math.Sin(phi + d) * Math.Sin(phi - a) / (Math.Sin(b - d) * Math.Sin(a + b))
        Dim K As Double = Math.Sin(b + phi) ^ 2 / (Math.Sin(b) ^ 2 * Math.Sin(b - d) * (1 + Math.Sqrt(Math.Max(r, 0))) ^ 2)
        If GetToHorizontal Then K *= Math.Cos(d + Math.PI / 2 - b)
        RecordK(MyXML, "Coulomb active earth pressure coefficient", "K.a", K)
        Return K
    End Function

    ''' <summary>
    ''' Coulomb passive coefficient, with the seismic coefficients Ax, Ay (Mononobe-Okabe).
    ''' Alpha is the ground slope, Beta the wall from the horizontal (π/2 vertical).
    ''' </summary>
    Public Function Coulomb_Kp(ByVal FR As Double, ByVal Alpha As Double, ByVal Beta As Double, ByVal DFR As Double, ByVal IsRad As Boolean,
                               ByVal GetToHorizontal As Boolean, ByVal Ax As Double, ByVal Ay As Double, Optional ByRef MyXML As MyXML_Result = Nothing) As Double
        Dim phi As Double = ToRad(FR, IsRad)
        Dim i As Double = ToRad(Alpha, IsRad)
        Dim th As Double = Math.PI / 2 - ToRad(Beta, IsRad)
        Dim d As Double = ToRad(DFR, IsRad)
        Dim psi As Double = 0
        If Ax <> 0 Then psi = Math.Atan(Ax / (1 - Ay))
        Dim r As Double = Math.Sin(phi + d) * Math.Sin(phi + i - psi) / (Math.Cos(d - th + psi) * Math.Cos(i - th))
        Dim q As Double = 1 - Math.Sqrt(Math.Max(r, 0))
        q = Math.Max(q, 0.01)
        Dim K As Double = Math.Cos(phi + th - psi) ^ 2 / (Math.Cos(psi) * Math.Cos(th) ^ 2 * Math.Cos(d - th + psi) * q * q)
        If GetToHorizontal Then K *= Math.Cos(d + th)
        RecordK(MyXML, "Coulomb passive earth pressure coefficient", "K.p", K)
        Return K
    End Function

    ''' <summary>
    ''' Passive coefficient of Lancellotta (lower-bound plasticity solution, with the seismic
    ''' angle ψ = atan(Ax/(1 − Ay))), for level ground; a ground slope scales it by the Coulomb
    ''' ratio.
    ''' </summary>
    Public Function Lancellota_Kp(ByVal FR As Double, ByVal Alpha As Double, ByVal DFR As Double, ByVal IsRad As Boolean,
                                  ByVal GetToHorizontal As Boolean, ByVal Ax As Double, ByVal Ay As Double, Optional ByRef MyXML As MyXML_Result = Nothing) As Double
        Dim phi As Double = ToRad(FR, IsRad)
        Dim d As Double = ToRad(DFR, IsRad)
        Dim psi As Double = 0
        If Ax <> 0 Then psi = Math.Atan(Ax / (1 - Ay))
        Dim K As Double = LancellottaKn(phi, d, psi) * SlopeRatioKp(phi, ToRad(Alpha, IsRad), d)
        If Not GetToHorizontal Then K /= Math.Cos(d)
        RecordK(MyXML, "Passive earth pressure coefficient (Lancellotta)", "K.p", K)
        Return K
    End Function

    ''' <summary>Normal (horizontal) passive coefficient of Lancellotta on a vertical wall, level ground.</summary>
    Private Function LancellottaKn(ByVal phi As Double, ByVal d As Double, ByVal psi As Double) As Double
        If phi <= 0 Then Return 1.0
        d = Math.Min(Math.Abs(d), phi)
        psi = Math.Min(Math.Abs(psi), phi)
        Dim sp As Double = Math.Sin(phi)
        Dim th2 As Double = Math.Asin(Math.Sin(d) / sp) - Math.Asin(Math.Sin(psi) / sp) + d - psi
        Return Math.Cos(d) / (Math.Cos(psi) * (1 - sp)) * (Math.Cos(d) + Math.Sqrt(Math.Max(sp * sp - Math.Sin(d) ^ 2, 0))) * Math.Exp(th2 * Math.Tan(phi))
    End Function

    ''' <summary>Ratio of the Coulomb passive coefficient on sloping ground to that on level ground.</summary>
    Private Function SlopeRatioKp(ByVal phi As Double, ByVal alpha As Double, ByVal d As Double) As Double
        If alpha = 0 Then Return 1.0
        Dim k0 As Double = Coulomb_Kp(phi, 0, Math.PI / 2, d, True, False, 0, 0)
        If k0 <= 0 Then Return 1.0
        Return Coulomb_Kp(phi, alpha, Math.PI / 2, d, True, False, 0, 0) / k0
    End Function

    ''' <summary>
    ''' EN 1997-1 Annex C.2 passive coefficient (normal component Kγ). Alpha is the ground slope,
    ''' Beta the wall from the horizontal (π/2 vertical), DFR the wall friction.
    ''' </summary>
    Public Function EC7_Kp(ByVal FR As Double, ByVal Alpha As Double, ByVal Beta As Double, ByVal DFR As Double, ByVal IsRad As Boolean,
                           ByVal GetToHorizontal As Boolean, Optional ByRef MyXML As MyXML_Result = Nothing) As Double
        Dim K As Double = EC7AnnexC_Kp(ToRad(FR, IsRad), ToRad(Alpha, IsRad), ToRad(Beta, IsRad), ToRad(DFR, IsRad), GetToHorizontal)
        RecordK(MyXML, "Passive earth pressure coefficient (EN 1997-1 Annex C)", "K.p", K)
        Return K
    End Function

    ''' <summary>The Annex C.2 coefficient as set out by Orr (same procedure, wall friction taken positive).</summary>
    Public Function EC7_Kp_Orr(ByVal FR As Double, ByVal Alpha As Double, ByVal Beta As Double, ByVal DFR As Double, ByVal IsRad As Boolean,
                               ByVal GetToHorizontal As Boolean, Optional ByRef MyXML As MyXML_Result = Nothing) As Double
        Dim K As Double = EC7AnnexC_Kp(ToRad(FR, IsRad), ToRad(Alpha, IsRad), ToRad(Beta, IsRad), Math.Abs(ToRad(DFR, IsRad)), GetToHorizontal)
        RecordK(MyXML, "Passive earth pressure coefficient (EN 1997-1 Annex C, Orr)", "K.p", K)
        Return K
    End Function

    Private Function EC7AnnexC_Kp(ByVal phi As Double, ByVal alpha As Double, ByVal beta As Double, ByVal d As Double, ByVal GetToHorizontal As Boolean) As Double
        If phi <= 0 Then Return 1.0
        Dim th As Double = Math.PI / 2 - beta
        Dim sp As Double = Math.Sin(phi)
        d = Math.Max(Math.Min(d, phi), -phi)
        alpha = Math.Max(Math.Min(alpha, phi), -phi)
        Dim mt2 As Double = Math.Acos(-Math.Sin(alpha) / sp) - phi - alpha
        Dim mw2 As Double = Math.Acos(Math.Sin(d) / sp) - phi - d
        Dim nu As Double = (mt2 / 2) + alpha - (mw2 / 2) - th
        Dim Kn As Double = (1 + sp * Math.Sin(mw2 + phi)) / (1 - sp * Math.Sin(mt2 + phi)) * Math.Exp(2 * nu * Math.Tan(phi))
        Dim K As Double = Kn * Math.Cos(alpha) * Math.Cos(alpha - th)
        If Not GetToHorizontal Then K /= Math.Cos(d)
        Return K
    End Function

    ''' <summary>
    ''' Log-spiral (Caquot-Kérisel) passive coefficient, from the closed-form log-spiral solution
    ''' on a vertical wall, scaled for the ground slope by the Coulomb ratio.
    ''' </summary>
    Public Function Kp_CaquotKerisel(ByVal FR As Double, ByVal DFR As Double, ByVal Alpha As Double, ByVal IsRad As Boolean,
                                     ByVal GetToHorizontal As Boolean, Optional ByRef MyXML As MyXML_Result = Nothing) As Double
        Dim phi As Double = ToRad(FR, IsRad)
        Dim d As Double = ToRad(DFR, IsRad)
        Dim K As Double = LancellottaKn(phi, d, 0) * SlopeRatioKp(phi, ToRad(Alpha, IsRad), d)
        If Not GetToHorizontal Then K /= Math.Cos(d)
        RecordK(MyXML, "Passive earth pressure coefficient (Caquot-Kerisel)", "K.p", K)
        Return K
    End Function

    Public Function Caquot_Kp(ByVal FR As Double, ByVal DFR As Double, ByVal Alpha As Double, ByVal IsRad As Boolean,
                              ByVal GetToHorizontal As Boolean, Optional ByRef MyXML As MyXML_Result = Nothing) As Double
        Return Kp_CaquotKerisel(FR, DFR, Alpha, IsRad, GetToHorizontal, MyXML)
    End Function

    ''' <summary>The passive coefficient of the French "butée" tables (Caquot-Kérisel), argument order of the tables.</summary>
    Public Function Kp_ButteeTable(ByVal Alpha As Double, ByVal DFR As Double, ByVal FR As Double, ByVal IsRad As Boolean,
                                   ByVal GetToHorizontal As Boolean, Optional ByRef MyXML As MyXML_Result = Nothing) As Double
        Return Kp_CaquotKerisel(FR, DFR, Alpha, IsRad, GetToHorizontal, MyXML)
    End Function

    ''' <summary>Seismic passive coefficient at a wall base (Coulomb / Mononobe-Okabe, horizontal component).</summary>
    Public Function Kp_Base(ByVal ST As Object, ByVal FR As Double, ByVal DFR As Double, ByVal Alpha As Double, ByVal IsRad As Boolean,
                            ByVal AH As Double, ByVal AV As Double, ByVal Beta As Double) As Double
        Return Coulomb_Kp(FR, Alpha, Beta, DFR, IsRad, True, AH, AV)
    End Function

    ''' <summary>At-rest coefficient of soil S at OCR: Ko,nc·OCR^nOCR, Ko,nc = 1 − sin φ unless KoNC is set.</summary>
    Public Function Ko_nOCR(ByRef S As Soil, ByVal OCR As Double) As Double
        Dim Konc As Double = S.KoNC
        If Konc <= 0 Then Konc = 1 - Math.Sin(S.FR * Math.PI / 180)
        Dim n As Double = S.nOCR
        If n <= 0 Then n = Math.Sin(S.FR * Math.PI / 180)
        Return Konc * Math.Pow(Math.Max(OCR, 1.0), n)
    End Function

    ''' <summary>Mayne and Kulhawy (1982): Ko = (1 − sin φ)·OCR^sin φ.</summary>
    Public Function Ko_MayneKullhawy_1982_Sands(ByVal OCR As Double, ByVal FR As Double, Optional ByVal IsRad As Boolean = False) As Double
        Dim sp As Double = Math.Sin(ToRad(FR, IsRad))
        Return (1 - sp) * Math.Pow(Math.Max(OCR, 1.0), sp)
    End Function

    ' ---------------------------------------------------------------- correlations
    ''' <summary>Young's modulus from an SPT blow count (Randolph): E = 2(1 + ν)·G with G = 0.9 MPa per blow; f is ν of the soil kind.</summary>
    Public Function Soil_EST_E_RandolphNSPT(ByVal N As Double, ByVal f As Double, ByVal UnitSystem As Integer) As Double
        Dim G_kPa As Double = 900.0 * Math.Max(N, 0)
        Return StressFromKPa(2 * (1 + f) * G_kPa, UnitSystem)
    End Function

    ''' <summary>Total unit weight from an SPT blow count; Kind 0 granular (16 to 22 kN/m3), 1 intermediate (16.5 to 21.5), 2 clay (16 to 21) as N goes from 0 to 50.</summary>
    Public Function Soil_EST_GT_Nspt(ByVal N As Double, ByVal Kind As Integer, ByVal UnitSystem As Integer) As Double
        Dim r As Double = Math.Min(Math.Max(N, 0), 50) / 50.0
        Dim g As Double
        Select Case Kind
            Case 0 : g = 16 + 6 * r
            Case 1 : g = 16.5 + 5 * r
            Case Else : g = 16 + 5 * r
        End Select
        Return UnitWeightFromKNm3(g, UnitSystem)
    End Function

    ''' <summary>Undrained shear strength from an SPT blow count (Stroud 1974): Su = 4.4 kPa·N, in the cohesion unit.</summary>
    Public Function Soil_EST_Su_Nspt(ByVal N As Double, ByVal UnitSystem As Integer) As Double
        Return CohesionFromKPa(4.4 * Math.Max(N, 0), UnitSystem)
    End Function

    ''' <summary>Critical-state friction of a clay from its plasticity index (degrees): sin φcv = 0.8 − 0.094·ln PI.</summary>
    Public Function Soil_EST_FRcvClays(ByVal PI_clay As Double) As Double
        Dim s As Double = 0.8 - 0.094 * Math.Log(Math.Max(PI_clay, 1.0))
        s = Math.Max(Math.Min(s, 0.8), 0.1)
        Return Math.Asin(s) * 180 / Math.PI
    End Function

    ''' <summary>
    ''' Grout-to-ground bond from the pressuremeter limit pressure PL (Bustamante and Doix 1985),
    ''' in the project's stress unit. SB_EST 1 repeated injection in sand and gravel, 2 single
    ''' injection in sand, 3 repeated injection in clay and silt, 4 single injection in clay.
    ''' </summary>
    Public Function Soil_EST_BondPL_Bustamante(ByVal PL As Double, ByVal UnitSystem As Integer, ByVal SB_EST As Integer) As Double
        Dim PL_MPa As Double = Math.Max(PL, 0) / StressFromKPa(1000.0, UnitSystem)
        Dim qs As Double
        Select Case SB_EST
            Case 1 : qs = Math.Min(0.05 + 0.125 * PL_MPa, 0.8)
            Case 2 : qs = Math.Min(0.04 + 0.075 * PL_MPa, 0.45)
            Case 3 : qs = Math.Min(0.04 + 0.12 * PL_MPa, 0.45)
            Case Else : qs = Math.Min(0.03 + 0.07 * PL_MPa, 0.3)
        End Select
        Return StressFromKPa(qs * 1000.0, UnitSystem)
    End Function

    ''' <summary>Pressuremeter limit pressure from an SPT blow count: N/20 MPa in sands (Ask_SB 1), N/15 MPa in clays (Ask_SB 2 or more), in the project's stress unit.</summary>
    Public Function EstimatePLfromSPT(ByVal N As Double, ByVal UnitSystem As Integer, ByVal Ask_SB As Integer) As Double
        Dim PL_MPa As Double
        If Ask_SB >= 2 Then PL_MPa = Math.Max(N, 0) / 15.0 Else PL_MPa = Math.Max(N, 0) / 20.0
        Return StressFromKPa(PL_MPa * 1000.0, UnitSystem)
    End Function

    ''' <summary>True when both soils hold the same values in every field.</summary>
    Public Function CompareSoils(ByRef S1 As Soil, ByRef S2 As Soil) As Boolean
        Return Soil.SameFields(S1, S2, False)
    End Function

    ''' <summary>Sets the reference coefficients of S (KpP, KaP, KpCV, KaCV) to the Rankine values of its peak and critical-state friction.</summary>
    Public Sub ResetSoilsToRankine(ByRef S As Soil)
        Dim frP As Double = If(S.FRpeak > 0, S.FRpeak, S.FR)
        Dim frC As Double = If(S.FRcv > 0, S.FRcv, S.FR)
        S.KpP = Rankine_Kp(frP, False)
        S.KaP = Rankine_Ka(frP, False)
        S.KpCV = Rankine_Kp(frC, False)
        S.KaCV = Rankine_Ka(frC, False)
    End Sub

    ' ---------------------------------------------------------------- statistics
    Private StatRandom As New Random()

    Private Function NormalSample(ByVal Mean As Double, ByVal STD As Double, ByVal mLow As Double, ByVal mUp As Double) As Double
        If STD <= 0 Then Return Mean
        Dim u1 As Double = 1.0 - StatRandom.NextDouble()
        Dim u2 As Double = StatRandom.NextDouble()
        Dim z As Double = Math.Sqrt(-2 * Math.Log(u1)) * Math.Cos(2 * Math.PI * u2)
        If mLow > 0 Then z = Math.Max(z, -mLow)
        If mUp > 0 Then z = Math.Min(z, mUp)
        Return Mean + z * STD
    End Function

    ''' <summary>
    ''' Monte Carlo pass: every soil of SoilsIn that is used in the variation gets, for each
    ''' property flagged VAR_, a value drawn from a normal distribution (mean the SoilsIn value,
    ''' standard deviation STD_ or, with Use_Percentages, STD_ percent of the mean), kept within
    ''' mean − LIMmD·STD and mean + LIMmU·STD. The results go to SoilsOut. Mode other than 0
    ''' copies the means.
    ''' </summary>
    Public Sub SOIL_AllSoilsStatistical(ByRef SoilsIn() As Soil, ByRef SoilsOut() As Soil, ByVal Mode As Integer)
        If SoilsIn Is Nothing OrElse SoilsOut Is Nothing Then Exit Sub
        For i As Integer = 0 To Math.Min(SoilsIn.GetUpperBound(0), SoilsOut.GetUpperBound(0))
            Dim S As Soil = SoilsIn(i)
            If S Is Nothing Then Continue For
            Dim T As Soil = SoilsOut(i)
            S.CopyTo(T)
            SoilsOut(i) = T
            If Mode <> 0 OrElse Not S.UseInVariation Then Continue For
            Dim sd = Function(mean As Double, std As Double) As Double
                         If S.Use_Percentages Then Return Math.Abs(mean) * std / 100.0
                         Return std
                     End Function
            If S.VAR_C Then T.C = Math.Max(0, NormalSample(S.C, sd(S.C, S.STD_c), S.LIMmD_c, S.LIMmU_c))
            If S.VAR_FR Then T.FR = Math.Max(0, NormalSample(S.FR, sd(S.FR, S.STD_Fr), S.LIMmD_Fr, S.LIMmU_Fr))
            If S.VAR_Su Then T.Su = Math.Max(0, NormalSample(S.Su, sd(S.Su, S.STD_Su), S.LIMmD_Su, S.LIMmU_Su))
            If S.VAR_E Then T.E = Math.Max(0, NormalSample(S.E, sd(S.E, S.STD_E), S.LIMmD_E, S.LIMmU_E))
            If S.VAR_K Then
                Dim k As Double = NormalSample(S.Kx, sd(S.Kx, S.STD_K), S.LIMmD_K, S.LIMmU_K)
                k = Math.Max(0, k)
                If S.Kx <> 0 Then T.Kz = S.Kz * k / S.Kx
                T.Kx = k
            End If
            If S.VAR_mE Then T.m = Math.Max(0, NormalSample(S.m, sd(S.m, S.STD_mE), S.LIMmD_mE, S.LIMmU_mE))
            If S.VAR_Rur Then T.rEur = Math.Max(0, NormalSample(S.rEur, sd(S.rEur, S.STD_Rur), S.LIMmD_Rur, S.LIMmU_Rur))
        Next
    End Sub

    ''' <summary>The soil at (X, Y) of stage MyN (a copy, code factors applied with ApplyCode), without slab effects.</summary>
    Public Function SoilAt_XYZ_BASE(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByRef DS As DesignSection, ByRef MyB As Boring,
                                    ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByVal ApplyCode As Boolean,
                                    ByVal UseCustomLineMode As Boolean, ByVal UseUniqueID As Boolean, ByRef P3 As Project3D_Deep) As Soil
        Return SoilAt_XYZ(MyN, X, Y, DS, MyB, MySoils, tempUserCode, ApplyCode, UseCustomLineMode, UseUniqueID, False, Nothing, P3)
    End Function

    ''' <summary>
    ''' Horizontal soil force on one side of the wall (R_Side −1 left, 1 right) of stage MyN from
    ''' node i1 down to node i2: the spring pressures R integrated by trapezoids, the pressure
    ''' below node j − 1 (J spring) with the one above node j (I spring). OnlyActive leaves out
    ''' inactive springs; ELcut other than 0 counts only what lies below ELcut.
    ''' </summary>
    Public Function SoilForceOnWallSide(ByRef MyW As WallResults, ByVal MyN As Integer, ByVal i1 As Integer, ByVal i2 As Integer, ByVal UseTotal As Boolean,
                                        ByVal R_Side As Integer, ByVal OnlyActive As Boolean, ByVal ELcut As Double) As Double
        Dim SI() As ModMain.SoilSpring, SJ() As ModMain.SoilSpring
        If R_Side = 1 Then
            SI = MyW.SpRI : SJ = MyW.SpRJ
        Else
            SI = MyW.SpLI : SJ = MyW.SpLJ
        End If
        Dim F As Double = 0
        For j As Integer = Math.Max(i1, 0) + 1 To Math.Min(i2, MyW.EL.GetUpperBound(0))
            Dim top As Double = MyW.EL(j - 1), bot As Double = MyW.EL(j)
            If ELcut <> 0 AndAlso bot >= ELcut Then Continue For
            Dim pTop As Double = SJ(j - 1).R(MyN), pBot As Double = SI(j).R(MyN)
            If OnlyActive Then
                If Not SJ(j - 1).IsActive(MyN) Then pTop = 0
                If Not SI(j).IsActive(MyN) Then pBot = 0
            End If
            If ELcut <> 0 AndAlso top > ELcut AndAlso top > bot Then
                pTop = pTop + (pBot - pTop) * (top - ELcut) / (top - bot)
                top = ELcut
            End If
            F += (top - bot) * (pTop + pBot) / 2
        Next
        Return F
    End Function

    ''' <summary>
    ''' One design section per case of soil code CodeIndex: section DSindex takes case 0 and a
    ''' copy of it (named after the case) is appended for every further case. DS is the project's
    ''' design-section array.
    ''' </summary>
    Public Sub GenerateAllSoilCodeCases(ByRef DS() As DesignSection, ByVal DSindex As Integer, ByVal CodeIndex As Integer, ByRef P3 As Project3D_Deep)
        If DS Is Nothing OrElse DSindex < 0 OrElse DSindex > DS.GetUpperBound(0) Then Exit Sub
        If CodeIndex < 0 OrElse CodeIndex > SoilCodes.GetUpperBound(0) OrElse SoilCodes(CodeIndex).S Is Nothing Then Exit Sub
        Dim Src As DesignSection = DS(DSindex)
        Dim BaseName As String = Src.Name
        Dim nCases As Integer = SoilCodes(CodeIndex).S.GetUpperBound(0)
        For c As Integer = 0 To nCases
            Dim D As DesignSection
            If c = 0 Then
                D = Src
            Else
                D = Nothing
                Src.Copy_DesignSection(D, True, True, True, True, True, True, True, True, True, False, False, True, True, P3)
                Dim n As Integer = DS.GetUpperBound(0) + 1
                ReDim Preserve DS(n)
                DS(n) = D
            End If
            D.Name = BaseName & " - " & SoilCodes(CodeIndex).S(c).Name
            For w As Integer = 0 To D.GetNumberOfWalls
                For Each ST In D.Staging(w).S
                    ST.SoilCode_Use = True
                    ST.UseMultipleCodes = False
                    ST.SoilCode_Index = CodeIndex
                    ST.SoilCode_Case = c
                Next
            Next
        Next
        If P3 IsNot Nothing Then P3.DesignSections = DS
    End Sub

    ''' <summary>
    ''' The soil-code table of all design sections: Table(column, row) with the columns design
    ''' section, stage, code and case. A section whose stages all use the same code and case gets
    ''' one row (stage −1) when Compact, else one row per stage. The Row* arrays give, per row,
    ''' the code index (−1 service, −2 user-defined multiple), the case, the section and the stage.
    ''' </summary>
    Public Sub GenerateSoilCodeTableAllDesignSections(ByRef DS() As DesignSection, ByRef Table As Object, ByVal Compact As Boolean,
                                                      ByRef RowSoilCodeIndex() As Integer, ByRef RowSoilCaseIndex() As Integer,
                                                      ByRef RowDSindex() As Integer, ByRef RowStageIndex() As Integer)
        Dim rows As New List(Of Integer())
        For d As Integer = 0 To DS.GetUpperBound(0)
            If DS(d) Is Nothing Then Continue For
            Dim S = DS(d).Staging(0).S
            Dim codes As New List(Of Integer()), same As Boolean = True
            For k As Integer = 0 To S.Count - 1
                Dim ci As Integer = If(S(k).UseMultipleCodes, -2, If(S(k).SoilCode_Use, CInt(S(k).SoilCode_Index), -1))
                codes.Add(New Integer() {ci, CInt(S(k).SoilCode_Case), d, k})
                If k > 0 AndAlso (ci <> codes(0)(0) OrElse codes(k)(1) <> codes(0)(1)) Then same = False
            Next
            If codes.Count = 0 Then Continue For
            If Compact AndAlso same Then
                rows.Add(New Integer() {codes(0)(0), codes(0)(1), d, -1})
            Else
                rows.AddRange(codes)
            End If
        Next
        Dim n As Integer = rows.Count - 1
        Dim T(3, Math.Max(n, 0)) As String
        ReDim RowSoilCodeIndex(Math.Max(n, 0)), RowSoilCaseIndex(Math.Max(n, 0)), RowDSindex(Math.Max(n, 0)), RowStageIndex(Math.Max(n, 0))
        For r As Integer = 0 To n
            Dim R1 = rows(r)
            RowSoilCodeIndex(r) = R1(0) : RowSoilCaseIndex(r) = R1(1) : RowDSindex(r) = R1(2) : RowStageIndex(r) = R1(3)
            T(0, r) = DS(R1(2)).Name
            T(1, r) = If(R1(3) < 0, "All stages", DS(R1(2)).Staging(0).S(R1(3)).Name)
            Select Case R1(0)
                Case -1
                    T(2, r) = "Service" : T(3, r) = ""
                Case -2
                    T(2, r) = "User defined (multiple)" : T(3, r) = ""
                Case Else
                    If R1(0) <= SoilCodes.GetUpperBound(0) Then
                        T(2, r) = SoilCodes(R1(0)).Name
                        If SoilCodes(R1(0)).S IsNot Nothing AndAlso R1(1) >= 0 AndAlso R1(1) <= SoilCodes(R1(0)).S.GetUpperBound(0) Then T(3, r) = SoilCodes(R1(0)).S(R1(1)).Name
                    End If
            End Select
        Next
        Table = T
    End Sub

    ''' <summary>Lays out every soil nail of the section again (its nodes from its divisions and spacing).</summary>
    Public Sub SoilNails_SetElementsAll(ByRef DS As DesignSection)
        If DS.SoilNails Is Nothing Then Exit Sub
        For Each N In DS.SoilNails
            N.ResetNailXZ(N.nDIV, N.DL)
        Next
    End Sub

    ''' <summary>Clears the results of every soil-nail facing of the section.</summary>
    Public Sub SoilNailsFacing_ResetResults(ByRef DS As DesignSection)
        If DS.SoilNailFacings Is Nothing Then Exit Sub
        For Each F As Object In DS.SoilNailFacings
            F.ResetResults()
        Next
    End Sub

    ''' <summary>Works out the capacities of every soil-nail facing of the section.</summary>
    Public Sub SoilNailFacings_CalculateCapacities(ByRef DS As DesignSection, ByVal DSindex As Integer, ByRef P3 As Project3D_Deep)
        If DS.SoilNailFacings Is Nothing Then Exit Sub
        For Each F As Object In DS.SoilNailFacings
            F.CalculateCapacities(DS, DSindex, P3)
        Next
    End Sub

    ''' <summary>
    ''' Map of an estimated soil property over the project plan: the values (VAL) of the soil
    ''' points triangulated at their plan positions, drawn as a colour gradient between MinVal and
    ''' MaxVal in steps of DIV.
    ''' </summary>
    Public Class SoilStatPlanMap
        Public IsVisible As Boolean
        Public DIV As Double = 1
        Public MinVal As Double
        Public MaxVal As Double
        Public Points As New List(Of SoilStatPoint)
        Private Lite As calnotoCad.Dtm.sDtmLite

        ''' <summary>The triangulated points (rebuilt when Rebuild or not yet built); Nothing with fewer than three points. Sets MinVal and MaxVal when they are equal.</summary>
        Public Function GetDtm(ByVal Rebuild As Boolean) As calnotoCad.Dtm.sDtmLite
            If Points Is Nothing OrElse Points.Count < 3 Then Lite = Nothing : Return Nothing
            If Lite Is Nothing OrElse Rebuild Then
                Dim D As New calnotoCad.Dtm.sDtm
                D.Initialize()
                For Each p In Points
                    D.vertexList.Add(New calnotoCad.Dtm.sDtmVertexL With {.x = p.x, .y = p.y, .z = p.VAL, .id = D.vertexList.Count})
                Next
                D.Triangulate()
                Lite = D.generateDTMlite()
            End If
            If MaxVal <= MinVal Then
                MinVal = SoilStatPoint.FindMin(Points)
                MaxVal = SoilStatPoint.FindMax(Points)
                If MaxVal > MinVal AndAlso DIV <= 0 Then DIV = (MaxVal - MinVal) / 10
            End If
            Return Lite
        End Function

        Private Shared Function GradColor(ByRef Grad As Object, ByVal V As Double) As Color
            Dim c0 As Color = Grad.MinColor, c1 As Color = Grad.MaxColor
            Dim v0 As Double = Grad.MinValue, v1 As Double = Grad.MaxValue
            Dim t As Double = If(v1 > v0, (V - v0) / (v1 - v0), 0)
            t = Math.Max(0, Math.Min(1, t))
            Return Color.FromArgb(CInt(c0.A + (CInt(c1.A) - c0.A) * t), CInt(c0.R + (CInt(c1.R) - c0.R) * t),
                                  CInt(c0.G + (CInt(c1.G) - c0.G) * t), CInt(c0.B + (CInt(c1.B) - c0.B) * t))
        End Function

        ''' <summary>A vertical bar Length pixels high and R wide at (XP, YP), coloured from the maximum (top) to the minimum, with nSteps + 1 value labels.</summary>
        Public Sub DrawGradientBarPixel(ByRef g As Graphics, ByVal Length As Integer, ByRef Grad As Object, ByVal R As Double, ByVal nSteps As Object,
                                        ByVal XP As Double, ByVal YP As Double)
            Dim n As Integer = Math.Max(CInt(nSteps), 1)
            Dim v0 As Double = Grad.MinValue, v1 As Double = Grad.MaxValue
            For k As Integer = 0 To Length - 1
                Dim V As Double = v1 - (v1 - v0) * k / Math.Max(Length - 1, 1)
                Using p As New Pen(GradColor(Grad, V))
                    g.DrawLine(p, CSng(XP), CSng(YP + k), CSng(XP + R), CSng(YP + k))
                End Using
            Next
            g.DrawRectangle(Pens.Black, CSng(XP), CSng(YP), CSng(R), CSng(Length))
            Using f As New Font("Arial", 8)
                For k As Integer = 0 To n
                    Dim V As Double = v1 - (v1 - v0) * k / n
                    g.DrawString(CStr(Math.Round(V, 3)), f, Brushes.Black, CSng(XP + R + 3), CSng(YP + Length * k / n - 6))
                Next
            End Using
        End Sub

        ''' <summary>Draws each soil point with its value.</summary>
        Public Sub DrawPTpoint(ByRef g As Graphics, ByRef F As Font, ByVal MyXo As Integer, ByVal MyYo As Integer, ByRef MyG As GraphSetting)
            If Points Is Nothing Then Exit Sub
            For Each p In Points
                Dim xp As Single = CSng(MyXo + (p.x - MyG.Xmin) * MyG.ScaleX)
                Dim yp As Single = CSng(MyYo + (MyG.Ymax - p.y) * MyG.ScaleY)
                g.FillEllipse(Brushes.DarkBlue, xp - 3, yp - 3, 6, 6)
                g.DrawString(CStr(Math.Round(p.VAL, 2)), F, Brushes.DarkBlue, xp + 4, yp - 4)
            Next
        End Sub

        ''' <summary>
        ''' Fills triangle i of DTM with the colour of its mean value; ShowTriangles outlines it,
        ''' DrawContours draws the contour lines at multiples of Grad.ValueStep across it and
        ''' DrawContourPoints marks their ends.
        ''' </summary>
        Public Shared Sub DrawTriangle(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef DTM As calnotoCad.Dtm.sDtmLite, ByVal i As Integer, ByRef Grad As Object,
                                       ByVal ShowTriangles As Boolean, ByVal DrawContours As Boolean, ByVal DrawContourPoints As Boolean,
                                       ByVal MyXo As Integer, ByVal MyYo As Integer)
            If DTM Is Nothing OrElse i < 0 OrElse i >= DTM.triangleList.Count Then Exit Sub
            Dim Tri = DTM.triangleList(i)
            Dim V() As calnotoCad.Dtm.sDtmVertexL = {DTM.vertexList(Tri.v0), DTM.vertexList(Tri.v1), DTM.vertexList(Tri.v2)}
            Dim P(2) As PointF
            For k As Integer = 0 To 2
                P(k) = New PointF(CSng(MyXo + (V(k).x - MyG.Xmin) * MyG.ScaleX), CSng(MyYo + (MyG.Ymax - V(k).y) * MyG.ScaleY))
            Next
            Using b As New SolidBrush(GradColor(Grad, (V(0).z + V(1).z + V(2).z) / 3))
                g.FillPolygon(b, P)
            End Using
            If ShowTriangles Then
                Using pn As New Pen(CType(Grad.PerimeterColor, Color))
                    g.DrawPolygon(pn, P)
                End Using
            End If
            Dim stp As Double = Grad.ValueStep
            If Not (DrawContours OrElse DrawContourPoints) OrElse stp <= 0 Then Exit Sub
            Dim zmin As Double = Math.Min(V(0).z, Math.Min(V(1).z, V(2).z)), zmax As Double = Math.Max(V(0).z, Math.Max(V(1).z, V(2).z))
            Using pn As New Pen(CType(Grad.ContourColor, Color))
                For lev As Double = Math.Ceiling(zmin / stp) * stp To zmax Step stp
                    Dim ends As New List(Of PointF)
                    For k As Integer = 0 To 2
                        Dim a = V(k), c = V((k + 1) Mod 3)
                        If (a.z - lev) * (c.z - lev) < 0 OrElse (a.z = lev AndAlso c.z <> lev) Then
                            Dim t As Double = (lev - a.z) / (c.z - a.z)
                            ends.Add(New PointF(CSng(P(k).X + t * (P((k + 1) Mod 3).X - P(k).X)), CSng(P(k).Y + t * (P((k + 1) Mod 3).Y - P(k).Y))))
                        End If
                    Next
                    If ends.Count >= 2 Then
                        If DrawContours Then g.DrawLine(pn, ends(0), ends(1))
                        If DrawContourPoints Then
                            For Each e In ends
                                g.FillEllipse(Brushes.Black, e.X - 1.5F, e.Y - 1.5F, 3, 3)
                            Next
                        End If
                    End If
                Next
            End Using
        End Sub

        ''' <summary>Draws each vertex with Prefix and its value.</summary>
        Public Shared Sub DrawPointList(ByRef g As Graphics, ByRef F As Font, ByVal MyXo As Integer, ByVal MyYo As Integer, ByRef MyG As GraphSetting,
                                        ByVal Prefix As String, ByRef Vertices As List(Of calnotoCad.Dtm.sDtmVertexL))
            If Vertices Is Nothing Then Exit Sub
            For Each v In Vertices
                Dim xp As Single = CSng(MyXo + (v.x - MyG.Xmin) * MyG.ScaleX)
                Dim yp As Single = CSng(MyYo + (MyG.Ymax - v.y) * MyG.ScaleY)
                g.FillEllipse(Brushes.Black, xp - 2, yp - 2, 4, 4)
                g.DrawString(Prefix & Math.Round(v.z, 2), F, Brushes.Black, xp + 3, yp - 3)
            Next
        End Sub
    End Class

End Module
