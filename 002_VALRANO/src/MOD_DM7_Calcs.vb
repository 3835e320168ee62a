''' <summary>
''' Scales a passive earth pressure coefficient for an inclined wall. Eight quartic curves in the
''' friction angle are evaluated at the given angle, one for each wall inclination from -30 to 40
''' degrees in 10-degree steps, and the results are splined across inclination. The input Kp is then
''' multiplied by the ratio of that interpolated value to the zero-inclination curve.
''' Adjust_Kp_InclinedWall takes the inclination from horizontal, in radians or degrees, converts it
''' to degrees from vertical and hands off to the base routine.
''' </summary>
Module MOD_DM7_Calcs
    Public Class DM72_Calculations
        Public Function Adjust_Kp_InclinedWall(ByRef KpInit As Double, ByRef FR As Double, ByRef BETAfromHOR As Double, ByRef IsRad As Boolean) As Double
            ' The conversion works on local copies, so the caller's ByRef arguments are left
            ' unchanged.
            Dim B1 As Double = BETAfromHOR
            Dim F1 As Double = FR
            If (IsRad) Then
                ' Example: 0.5236 rad times 180/pi gives about 30 degrees. When IsRad is False the
                ' inputs must already be in degrees, because every curve below takes degrees.
                F1 = F1 * (180 / Math.PI)
                B1 = B1 * (180 / Math.PI)
            End If
            ' Inclination from horizontal becomes inclination from vertical: a wall at 90 degrees
            ' from horizontal gives 0, and a wall at 60 gives 30.
            Dim BETAfromVERT As Double = 90 - B1
            Return Adjust_Kp_InclinedWall_Base(KpInit, F1, BETAfromVERT)
        End Function

        Public Function Adjust_Kp_InclinedWall_Base(ByRef KpInit As Double, ByRef FRdeg As Double, ByRef BETAfromVert As Double) As Double

            Dim KpInFig5 As Double = DM7KpInclinedFig5_Zero(FRdeg)

            Dim KpActual As Double = Caquot_Kp_InclinedWall_HorizontalSurface(FRdeg, BETAfromVert)

            ' The ratio of the inclined-wall value to the zero-inclination curve at the same
            ' friction angle is applied to KpInit, so only the change due to inclination is
            ' carried into the result.
            Return KpInit * KpActual / KpInFig5

        End Function

        Public Function Caquot_Kp_InclinedWall_HorizontalSurface(ByRef FRdeg As Double, ByRef BETAfromVert As Double) As Double

            Dim B1 As Double = BETAfromVert
            ' The inclination is clamped to the table range -30..40. For example, an inclination
            ' of 60 is evaluated as 40, so out-of-range angles get the end-curve value instead of
            ' an extrapolation.
            B1 = Math.Max(B1, -30)
            B1 = Math.Min(B1, 40)

            Dim BE1(7) As Double
            BE1(0) = -30
            BE1(1) = -20
            BE1(2) = -10
            BE1(3) = 0
            BE1(4) = 10
            BE1(5) = 20
            BE1(6) = 30
            BE1(7) = 40

            ' KP(i) is the curve for BE1(i) at this friction angle. DM7KpInclined_BASE uses the
            ' same index order, so the two arrays must stay aligned.
            Dim KP(7) As Double
            Dim i As Integer
            For i = 0 To 7
                KP(i) = DM7KpInclined_BASE(i, FRdeg)
            Next

            ' The spline runs over inclination, not friction angle; the friction angle is already
            ' fixed by the curve evaluations above.
            Dim mySplines As New Splines(BE1, KP)

            Return mySplines.SplineValue(B1)

        End Function

        ''' <summary>
        ''' Maps table index 0..7 to the curves for -30..40 degrees. An index outside 0..7 matches
        ''' no case and returns 0, the default function value.
        ''' </summary>
        Private Function DM7KpInclined_BASE(ByRef i As Integer, ByRef FRdeg As Double) As Double
            Select Case i
                Case 0
                    DM7KpInclined_BASE = DM7KpInclinedFig5_Minus30(FRdeg)
                Case 1
                    DM7KpInclined_BASE = DM7KpInclinedFig5_Minus20(FRdeg)
                Case 2
                    DM7KpInclined_BASE = DM7KpInclinedFig5_Minus10(FRdeg)
                Case 3
                    DM7KpInclined_BASE = DM7KpInclinedFig5_Zero(FRdeg)
                Case 4
                    DM7KpInclined_BASE = DM7KpInclinedFig5_Plus10(FRdeg)
                Case 5
                    DM7KpInclined_BASE = DM7KpInclinedFig5_Plus20(FRdeg)
                Case 6
                    DM7KpInclined_BASE = DM7KpInclinedFig5_Plus30(FRdeg)
                Case 7
                    DM7KpInclined_BASE = DM7KpInclinedFig5_Plus40(FRdeg)
            End Select
        End Function

        Public Function DM7KpInclinedFig5_Minus30(ByRef Fr As Double) As Double
            Dim X As Double = Fr
            ' Each curve is a fourth-degree polynomial in the friction angle X in degrees, divided
            ' by 10000 on the next line. The curves differ only in their coefficients.
            DM7KpInclinedFig5_Minus30 = 0.2651 * X ^ 4 - 8.5436 * X ^ 3 + 156.13 * X ^ 2 - 181.59 * X + 10387.0#
            DM7KpInclinedFig5_Minus30 /= 10000.0#
        End Function

        Public Function DM7KpInclinedFig5_Minus20(ByRef Fr As Double) As Double
            Dim X As Double = Fr
            DM7KpInclinedFig5_Minus20 = 0.258 * X ^ 4 - 10.148 * X ^ 3 + 186.37 * X ^ 2 - 332.6 * X + 10511.0#
            DM7KpInclinedFig5_Minus20 /= 10000.0#
        End Function

        Public Function DM7KpInclinedFig5_Minus10(ByRef Fr As Double) As Double
            Dim X As Double = Fr
            DM7KpInclinedFig5_Minus10 = 0.2047 * X ^ 4 - 8.3853 * X ^ 3 + 153.95 * X ^ 2 - 175.56 * X + 10432.0#
            DM7KpInclinedFig5_Minus10 /= 10000.0#
        End Function

        Public Function DM7KpInclinedFig5_Zero(ByRef Fr As Double) As Double
            Dim X As Double = Fr
            ' The zero-inclination curve serves both as a table point and as the divisor in
            ' Adjust_Kp_InclinedWall_Base.
            DM7KpInclinedFig5_Zero = 0.1799 * X ^ 4 - 8.6506 * X ^ 3 + 172.17 * X ^ 2 - 438.31 * X + 10791.0#
            DM7KpInclinedFig5_Zero /= 10000.0#
        End Function

        Public Function DM7KpInclinedFig5_Plus10(ByRef Fr As Double) As Double
            Dim X As Double = Fr
            DM7KpInclinedFig5_Plus10 = 0.1448 * X ^ 4 - 7.973 * X ^ 3 + 172.25 * X ^ 2 - 642.02 * X + 11119.0#
            DM7KpInclinedFig5_Plus10 /= 10000.0#
        End Function

        Public Function DM7KpInclinedFig5_Plus20(ByRef Fr As Double) As Double
            Dim X As Double = Fr
            DM7KpInclinedFig5_Plus20 = 0.1016 * X ^ 4 - 6.236 * X ^ 3 + 149.82 * X ^ 2 - 760.68 * X + 11180.0#
            DM7KpInclinedFig5_Plus20 /= 10000.0#
        End Function

        Public Function DM7KpInclinedFig5_Plus30(ByRef Fr As Double) As Double
            Dim X As Double = Fr
            DM7KpInclinedFig5_Plus30 = 0.043 * X ^ 4 - 2.4879 * X ^ 3 + 65.779 * X ^ 2 - 325.61 * X + 10484.0#
            DM7KpInclinedFig5_Plus30 /= 10000.0#
        End Function

        Public Function DM7KpInclinedFig5_Plus40(ByRef Fr As Double) As Double
            Dim X As Double = Fr
            ' This is the last table point, and inclinations above 40 are clamped to this curve.
            DM7KpInclinedFig5_Plus40 = 0.0298 * X ^ 4 - 2.0816 * X ^ 3 + 63.516 * X ^ 2 - 513.79 * X + 10135.0#
            DM7KpInclinedFig5_Plus40 /= 10000.0#
        End Function


    End Class

End Module
