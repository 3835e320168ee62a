Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Shrinkage and temperature reinforcement of a wall region: returns the required steel ratio
    ''' (area over gross area) and, in FY_Av, the largest bar spacing (section units). ACI 318
    ''' 24.4.3: 0.0018 x 60 ksi / fy, not under 0.0014, bars at most 18 in apart; EC2 9.6 (code
    ''' index Icode is a Eurocode): 0.26 fctm / fyk, not under 0.0013, at most 400 mm apart; GFRP
    ''' bars (AASHTO GFRP): 0.0018 x (60 / ffu) x (Es / Ef) between 0.0014 and 0.0036. Fc and Fy are in
    ''' the strength unit of unit system MyU.
    ''' </summary>
    Public Function ShrinkageReinforcementRatio(ByVal Icode As Integer, ByVal Fy As Double, ByVal Fc As Double, ByVal MyU As Integer, ByRef FY_Av As Double,
                                                ByVal UseGFRP As Boolean, ByRef GFRP As MOD_GFRP_Material.GFRP_Material, ByRef Reb As Rebar,
                                                ByRef MyI As ProjectInformation) As Double
        Dim U As UnitConversion = UnitConvert(Math.Max(0, Math.Min(MyU - 1, UnitConvert.GetUpperBound(0))))
        Dim ToKsi As Double = If(U.FC > 0, U.FC, 1.0#)
        Dim InPerUnit As Double = If(U.Dx > 0, U.Dx, 1.0#)
        Dim FyKsi As Double = Fy * ToKsi
        Dim FcKsi As Double = Fc * ToKsi
        Dim IsEC2 As Boolean = False
        Try
            IsEC2 = ConcreteCodes(Icode).IsEC2
        Catch ex As Exception
        End Try

        Dim rho As Double
        If UseGFRP AndAlso GFRP IsNot Nothing AndAlso GFRP.Ffu > 0 AndAlso GFRP.E > 0 Then
            rho = Math.Min(0.0036, Math.Max(0.0014, 0.0018 * (60.0# / GFRP.Ffu) * (29000.0# / GFRP.E)))
            FY_Av = 12.0# / InPerUnit
        ElseIf IsEC2 Then
            Dim fckMPa As Double = FcKsi * 6.894757
            Dim fctm As Double = 0.3 * Math.Max(fckMPa, 0) ^ (2.0# / 3.0#)
            rho = If(FyKsi > 0, Math.Max(0.26 * fctm / (FyKsi * 6.894757), 0.0013), 0.0013)
            FY_Av = (400.0# / 25.4) / InPerUnit
        Else
            rho = If(FyKsi > 0, Math.Max(0.0018 * 60.0# / FyKsi, 0.0014), 0.0018)
            FY_Av = 18.0# / InPerUnit
        End If
        Return rho
    End Function

End Module
