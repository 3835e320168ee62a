''' <summary>
''' Unit systems of a project (eUNIT_SYSTEM, 1-based) and the factors of each one. UnitConvert is
''' 0-based (UnitConvert(UnitSystem - 1)) and holds, for every unit kind, the size of that
''' system's unit in units of the US system (1 cm = 0.3937 in), so UnitConvert(0) is all ones and
''' a value goes from system a to system b times UnitConvert(a - 1).X / UnitConvert(b - 1).X.
'''   1 US        ft, in, kip/ft, kip-ft/ft, ksf, ksi, in2, pcf
'''   2 SI        m, cm, kN/m, kN-m/m, kPa, MPa, cm2, kN/m3
'''   3 tonnes    m, cm, t/m, t-m/m, t/m2, kg/cm2, cm2, t/m3
'''   4 m_MN      m, mm, MN/m, MN-m/m, MPa, MPa, mm2, kN/m3
'''   5 cm_kN     m, cm, kN/m, kN-m/m, kPa, kN/cm2, cm2, kN/m3
''' </summary>
Module MOD_UnitConversions

    Public UnitConvert() As UnitConversion = BuildUnitTable()

    Private Function Factors(L As Double, Dx As Double, F As Double, M As Double, S As Double, FC As Double, A As Double,
                             W As Double, G As Double, E As Double, Sx As Double, I As Double,
                             rL As Integer, rDx As Integer, rF As Integer, rM As Integer, rS As Integer, rFC As Integer, rA As Integer,
                             rW As Integer, rG As Integer, rE As Integer, rSx As Integer) As UnitConversion
        ' the arguments are units of the system per US unit; the table keeps the unit sizes
        Dim U As UnitConversion
        U.L = 1 / L : U.Dx = 1 / Dx : U.D = 1 / Dx : U.F = 1 / F : U.M = 1 / M : U.S = 1 / S : U.FC = 1 / FC : U.A = 1 / A
        U.W = 1 / W : U.G = 1 / G : U.E = 1 / E : U.Sx = 1 / Sx : U.I = 1 / I
        U.rL = rL : U.rDx = rDx : U.rD = rDx : U.rF = rF : U.rM = rM : U.rS = rS : U.rFC = rFC : U.rA = rA
        U.rW = rW : U.rG = rG : U.rE = rE : U.rSx = rSx
        Return U
    End Function

    Private Function BuildUnitTable() As UnitConversion()
        Const kN_per_kip As Double = 4.4482216
        Const m_per_ft As Double = 0.3048
        Const cm_per_in As Double = 2.54
        Const kPa_per_ksf As Double = 47.880259
        Const MPa_per_ksi As Double = 6.8947573
        Const kNm3_per_pcf As Double = 0.15708746
        Const kN_per_t As Double = 9.80665
        Const kgm_per_lbft As Double = 1.4881639    ' member weight: lb/ft (US) -> kg/m (all metric systems)
        Dim T(4) As UnitConversion
        '                 L          Dx             F                                M             S                    FC                 A                     W                          G                          E                  Sx                    I
        T(0) = Factors(1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1,
                       2, 2, 2, 2, 3, 2, 2, 2, 1, 0, 1)
        T(1) = Factors(m_per_ft, cm_per_in, kN_per_kip / m_per_ft, kN_per_kip, kPa_per_ksf, MPa_per_ksi, cm_per_in ^ 2,
                       kgm_per_lbft, kNm3_per_pcf, MPa_per_ksi, cm_per_in ^ 3, cm_per_in ^ 4,
                       2, 1, 1, 1, 1, 1, 1, 2, 2, 0, 0)
        T(2) = Factors(m_per_ft, cm_per_in, kN_per_kip / m_per_ft / kN_per_t, kN_per_kip / kN_per_t, kPa_per_ksf / kN_per_t, MPa_per_ksi * 1000 / kN_per_t / 10, cm_per_in ^ 2,
                       kgm_per_lbft, kNm3_per_pcf / kN_per_t, MPa_per_ksi * 1000 / kN_per_t / 10, cm_per_in ^ 3, cm_per_in ^ 4,
                       2, 1, 2, 2, 2, 1, 1, 3, 3, 0, 0)
        T(3) = Factors(m_per_ft, cm_per_in * 10, kN_per_kip / m_per_ft / 1000, kN_per_kip / 1000, kPa_per_ksf / 1000, MPa_per_ksi, (cm_per_in * 10) ^ 2,
                       kgm_per_lbft, kNm3_per_pcf, MPa_per_ksi, (cm_per_in * 10) ^ 3, (cm_per_in * 10) ^ 4,
                       2, 0, 4, 4, 4, 1, 0, 5, 2, 0, 0)
        T(4) = Factors(m_per_ft, cm_per_in, kN_per_kip / m_per_ft, kN_per_kip, kPa_per_ksf, MPa_per_ksi / 10, cm_per_in ^ 2,
                       kgm_per_lbft, kNm3_per_pcf, MPa_per_ksi / 10, cm_per_in ^ 3, cm_per_in ^ 4,
                       2, 1, 1, 1, 1, 2, 1, 2, 2, 0, 0)
        Return T
    End Function

    ''' <summary>
    ''' Factors that turn a value given in the units of From into the units of ToU (value * factor),
    ''' with the rounding digits of ToU.
    ''' </summary>
    Public Function DetermineUnitConvertor(ByVal From As UnitConversion, ByVal ToU As UnitConversion) As UnitConversion
        Dim U As UnitConversion = ToU
        U.L = From.L / ToU.L
        U.Dx = From.Dx / ToU.Dx
        U.D = From.D / ToU.D
        U.F = From.F / ToU.F
        U.M = From.M / ToU.M
        U.S = From.S / ToU.S
        U.FC = From.FC / ToU.FC
        U.A = From.A / ToU.A
        U.W = From.W / ToU.W
        U.G = From.G / ToU.G
        U.E = From.E / ToU.E
        U.Sx = From.Sx / ToU.Sx
        U.I = From.I / ToU.I
        Return U
    End Function

    ''' <summary>Same, between unit systems given by number (1-based).</summary>
    Public Function DetermineUnitConvertor(ByVal U1 As Integer, ByVal U2 As Integer) As UnitConversion
        Return DetermineUnitConvertor(UnitConvert(U1 - 1), UnitConvert(U2 - 1))
    End Function

    ''' <summary>Stress factor from unit system U1 to unit system U2 (both 1-based).</summary>
    Public Function DetermineUnitConvertorStress(ByVal U1 As Integer, ByVal U2 As Integer) As Double
        Return UnitConvert(U1 - 1).S / UnitConvert(U2 - 1).S
    End Function

End Module
