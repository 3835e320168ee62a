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
        ' soil type: 0 sand/gravel, 1 clay, 2 silt, 3 mixed, 5 rock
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
        Public Kx As Double
        Public Kz As Double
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
        Public UseInVariation As Boolean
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

    ''' <summary>Undrained shear strength from an SPT blow count (Stroud 1974): Su = 4.4 kPa·N.</summary>
    Public Function Soil_EST_Su_Nspt(ByVal N As Double, ByVal UnitSystem As Integer) As Double
        Return StressFromKPa(4.4 * Math.Max(N, 0), UnitSystem)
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
    Public Sub SOIL_AllSoilsStatistical(ByRef SoilsOut() As Soil, ByRef SoilsIn() As Soil, ByVal Mode As Integer)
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

    Public Function SoilAt_XYZ_BASE(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByRef DS As DesignSection, ByRef MyB As Boring,
                                    ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByVal ApplyCode As Boolean,
                                    ByVal UseCustomLineMode As Boolean, ByVal UseUniqueID As Boolean, ByRef P3 As Project3D_Deep) As Soil
        Throw New NotImplementedException
    End Function

    ''' <summary>Horizontal soil force on one side of a wall between nodes i1 and i2 of stage MyN.</summary>
    Public Function SoilForceOnWallSide(ByRef MyW As WallResults, ByVal MyN As Integer, ByVal i1 As Integer, ByVal i2 As Integer, ByVal UseTotal As Boolean,
                                        ByVal R_Side As Integer, ByVal OnlyActive As Boolean, ByVal ELcut As Double) As Double
        Throw New NotImplementedException
    End Function

    Public Sub GenerateAllSoilCodeCases(ByRef DS As DesignSection, ByVal MyN As Integer, ByVal CodeIndex As Integer, ByRef P3 As Project3D_Deep)
        Throw New NotImplementedException
    End Sub

    Public Sub GenerateSoilCodeTableAllDesignSections(ByRef DS() As DesignSection, ByRef Table As Object, ByVal OnlyUsed As Boolean,
                                                      ByRef RowSoilCodeIndex() As Integer, ByRef RowSoilCaseIndex() As Integer,
                                                      ByRef RowDSindex() As Integer, ByRef RowStageIndex() As Integer)
        Throw New NotImplementedException
    End Sub

    Public Sub SoilNails_SetElementsAll(ByRef DS As DesignSection)
        Throw New NotImplementedException
    End Sub

    Public Sub SoilNailsFacing_ResetResults(ByRef DS As DesignSection)
        Throw New NotImplementedException
    End Sub

    Public Sub SoilNailFacings_CalculateCapacities(ByRef DS As DesignSection, ByVal DSindex As Integer, ByRef P3 As Project3D_Deep)
        Throw New NotImplementedException
    End Sub

    ''' <summary>
    ''' Map of an estimated soil property over the project plan: the values of the soil points
    ''' triangulated, drawn as a colour gradient between MinVal and MaxVal in steps of DIV.
    ''' </summary>
    Public Class SoilStatPlanMap
        Public IsVisible As Boolean
        Public DIV As Double = 1
        Public MinVal As Double
        Public MaxVal As Double
        Public Points As New List(Of SoilStatPoint)

        Public Function GetDtm(ByVal Rebuild As Boolean) As Object
            Throw New NotImplementedException
        End Function

        Public Sub DrawGradientBarPixel(ByRef g As Graphics, ByVal Length As Integer, ByRef Grad As Object, ByVal R As Double, ByVal nSteps As Object,
                                        ByVal XP As Double, ByVal YP As Double)
            Throw New NotImplementedException
        End Sub

        Public Sub DrawPTpoint(ByRef g As Graphics, ByRef F As Font, ByVal MyXo As Integer, ByVal MyYo As Integer, ByRef MyG As GraphSetting)
            Throw New NotImplementedException
        End Sub

        Public Shared Sub DrawTriangle(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef DTM As Object, ByVal i As Integer, ByRef Grad As Object,
                                       ByVal ShowTriangles As Boolean, ByVal DrawContours As Boolean, ByVal DrawContourPoints As Boolean,
                                       ByVal MyXo As Integer, ByVal MyYo As Integer)
            Throw New NotImplementedException
        End Sub

        Public Shared Sub DrawPointList(ByRef g As Graphics, ByRef F As Font, ByVal MyXo As Integer, ByVal MyYo As Integer, ByRef MyG As GraphSetting,
                                        ByVal Prefix As String, ByRef Vertices As Object)
            Throw New NotImplementedException
        End Sub
    End Class

End Module
