''' <summary>
''' Design of concrete sections reinforced with GFRP bars (AASHTO LRFD Bridge Design Guide
''' Specifications for GFRP-Reinforced Concrete): resistance factors, shear reinforcement
''' checks and the cracking-moment minimum. The sums are done in US units (in, kip, ksi) and the
''' results returned in the units of the project (MyI.UnitSystem).
''' </summary>
Module MOD_GRPD_Design_Codes
    Public Class GFRP_DesignCode

        Private Shared Function ToUS(ByRef MyI As ProjectInformation) As UnitConversion
            If MyI.UnitSystem >= 2 Then Return DetermineUnitConvertor(UnitConvert(MyI.UnitSystem - 1), UnitConvert(0))
            Return UnitConvert(0)
        End Function

        ''' <summary>Effective depth to the tension bars (top bars when OptLookAtBot is False).</summary>
        Private Shared Function Depth(ByRef C As MOD_ConcreteSections.ConcreteSection, ByVal OptLookAtBot As Boolean) As Double
            Dim S() As MOD_ConcreteSections.ReinforcementSet = If(OptLookAtBot, C.RSbot, C.RStop)
            Dim c0 As Double = If(S IsNot Nothing AndAlso S.Length > 0, S(0).C, 0)
            Return C.H - c0
        End Function

        ''' <summary>Effective shear depth dv = max(0.9 d, 0.72 h).</summary>
        Private Shared Function Dv(ByRef C As MOD_ConcreteSections.ConcreteSection, ByVal OptLookAtBot As Boolean) As Double
            Return Math.Max(0.9 * Depth(C, OptLookAtBot), 0.72 * C.H)
        End Function

        ''' <summary>Design stress of GFRP shear bars: 0.004 Ef, not above the guaranteed strength
        ''' reduced by the environmental factor (ksi).</summary>
        Private Shared Function Ffv(ByRef M As MOD_GFRP_Material.GFRP_Material) As Double
            If M Is Nothing Then Return 0
            Dim lim As Double = M.CE * M.Ffu
            If lim <= 0 Then lim = Double.MaxValue
            Return Math.Min(0.004 * M.E, lim)
        End Function

        ''' <summary>Resistance factor: 1.0 at the service limit state; strength limit state 0.55
        ''' for tension-controlled flexure, 0.75 otherwise (compression-controlled, shear).</summary>
        Public Shared Function Return_PHI_MAT(ByVal IsService As Boolean, ByVal OptTension As Boolean) As Double
            If IsService Then Return 1.0#
            If OptTension Then Return 0.55
            Return 0.75
        End Function

        ''' <summary>Concrete shear area: bv dv of a rectangle (web width Tw across the height with
        ''' LookAtX, else the height across the width), the gross area of round sections.</summary>
        Public Shared Function ReturnConcreteShearArea(ByRef C As MOD_ConcreteSections.ConcreteSection, ByVal LookAtX As Boolean, ByVal OptLookAtBot As Boolean,
                                                       ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim Av As Double
            Select Case C.Type
                Case ConcreteSectionType.Circular, ConcreteSectionType.Octagon
                    Av = Math.PI * C.H ^ 2 / 4.0#
                Case ConcreteSectionType.Round
                    Av = Math.PI * (C.H ^ 2 - C.Dinside ^ 2) / 4.0#
                Case Else
                    If LookAtX Then
                        Av = C.Tw * Dv(C, OptLookAtBot)
                    Else
                        Av = C.H * Math.Max(0, C.Tw - 2 * Math.Max(0, C.H - Depth(C, OptLookAtBot)))
                    End If
            End Select
            If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("Area for shear A", "v", Math.Round(Av, MyI.RoundA), MyI.UnitA)
            Return Av
        End Function

        ''' <summary>Shear resistance of the GFRP stirrups Vf = Afv ffv dv / s (theta 45 degrees), in
        ''' force units; Vf returns the provided area per length Afv / s.</summary>
        Public Shared Function Return_Vf_LRFD(ByRef M As MOD_GFRP_Material.GFRP_Material, ByVal PHI_MAT As Double, ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef MyI As ProjectInformation,
                                              ByVal OptLookAtBot As Boolean, ByRef MyXML As MyXML_Result, ByVal OptTreatAsSlab As Boolean, ByRef Vf As Double) As Double
            Dim U As UnitConversion = ToUS(MyI)
            Dim s As Double = C.Sv * U.Dx
            Dim Afv As Double = Math.Max(C.N_stirrup_legs, 2) * C.Rv.Ast * U.A
            If C.Type = ConcreteSectionType.Circular OrElse C.Type = ConcreteSectionType.Round Then Afv = 2 * C.Rv.Ast * U.A
            If s <= 0 OrElse Afv <= 0 Then
                Vf = 0
                Return 0
            End If
            Vf = Afv / s * U.Dx / U.A
            Dim V As Double = Afv * Ffv(M) * Dv(C, OptLookAtBot) * U.Dx / s
            If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("GFRP shear resistance V", "f", Math.Round(V / U.F, MyI.RoundF), MyI.UnitF)
            Return V / U.F
        End Function

        ''' <summary>Largest stirrup spacing: dv / 2 and 24 in.</summary>
        Public Shared Function MaxShearReinfSpacing(ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef MyI As ProjectInformation) As Double
            Dim U As UnitConversion = ToUS(MyI)
            Return Math.Min(0.5 * Dv(C, True) * U.Dx, 24.0#) / U.Dx
        End Function

        ''' <summary>True when the stirrup is at least a #3 bar (Dmin returns 0.375 in in section units).</summary>
        Public Shared Function MeetsMinShearReinfSize(ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef MyI As ProjectInformation, ByRef Dmin As Double) As Boolean
            Dim U As UnitConversion = ToUS(MyI)
            Dmin = 0.375 / U.Dx
            Return C.Rv.D >= Dmin * 0.999
        End Function

        ''' <summary>Minimum stirrup area per length Afv,min / s = 0.05 bv / ffv (ksi).</summary>
        Public Shared Function MinShearReinfArea(ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef M As MOD_GFRP_Material.GFRP_Material, ByRef MyI As ProjectInformation) As Double
            Dim U As UnitConversion = ToUS(MyI)
            Dim f As Double = Ffv(M)
            If f <= 0 Then Return 0
            Dim a As Double = 0.05 * C.Tw * U.Dx / f
            Return a * U.Dx / U.A
        End Function

        ''' <summary>The factored moment a GFRP section must at least resist, 1.6 times the cracking
        ''' moment (fr + P / Ag) Sc, with fr = 0.24 sqrt(f'c) (ksi) and P compression positive.</summary>
        Public Shared Function AASHTO_MinFactoredMoment_FromConcCracking(ByRef MCONC() As StructuralMaterial, ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef MyI As ProjectInformation,
                                                                         ByVal P As Double) As Double
            Dim U As UnitConversion = ToUS(MyI)
            Dim fc As Double = C.Fc * U.FC
            Dim Ag As Double = C.Return_Area(False, MyI) * U.A
            Dim Ig As Double = C.Return_Ixx(True, MyI) * U.Dx ^ 4
            If Ag <= 0 OrElse Ig <= 0 OrElse C.H <= 0 Then Return 0
            Dim Sc As Double = Ig / (C.H * U.Dx / 2.0#)
            Dim fr As Double = 0.24 * Math.Sqrt(Math.Max(fc, 0))
            Dim Mcr As Double = Math.Max(0, fr + P * U.F / Ag) * Sc / 12.0#
            Return 1.6 * Mcr / U.M
        End Function
    End Class
End Module
