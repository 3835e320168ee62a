' Hoek-Brown rock strength (GSI, mi, sci, D of a soil) as the equivalent Mohr-Coulomb friction and cohesion at a stress.
Module MOD_HoekBrown

    Public Class HoekBrownConverter
        ''' <summary>
        ''' Friction FR (radians) and cohesion C equivalent to the generalised Hoek-Brown envelope
        ''' (Hoek, Carranza-Torres and Corkum 2002) of S for confining stresses up to Sigma3:
        ''' mb = mi·e^((GSI−100)/(28−14D)), s = e^((GSI−100)/(9−3D)),
        ''' a = 1/2 + (e^(−GSI/15) − e^(−20/3))/6. tan(FR) and C are divided by F_Su when it is set.
        ''' </summary>
        Public Shared Sub SetFrictionAndCohesion(ByRef S As Soil, ByVal Sigma3 As Double, ByVal F_Su As Double, ByRef FR As Double, ByRef C As Double)
            Dim sci As Double = S.sci
            If sci <= 0 Then
                FR = S.FR * Math.PI / 180
                C = S.C
                Exit Sub
            End If
            Dim D As Double = Math.Max(0, Math.Min(S.Dhb, 1))
            Dim mb As Double = S.mi * Math.Exp((S.GSI - 100) / (28 - 14 * D))
            Dim sH As Double = Math.Exp((S.GSI - 100) / (9 - 3 * D))
            Dim a As Double = 0.5 + (Math.Exp(-S.GSI / 15) - Math.Exp(-20.0 / 3.0)) / 6
            Dim s3n As Double = Math.Max(Sigma3, 0) / sci
            Dim base As Double = Math.Max(sH + mb * s3n, 0.000000001)
            Dim t As Double = 6 * a * mb * Math.Pow(base, a - 1)
            Dim ab As Double = (1 + a) * (2 + a)
            Dim phi As Double = Math.Asin(t / (2 * ab + t))
            Dim coh As Double = sci * ((1 + 2 * a) * sH + (1 - a) * mb * s3n) * Math.Pow(base, a - 1) / (ab * Math.Sqrt(1 + t / ab))
            If F_Su > 0 AndAlso F_Su <> 1 Then
                phi = Math.Atan(Math.Tan(phi) / F_Su)
                coh /= F_Su
            End If
            FR = phi
            C = coh
        End Sub
    End Class

End Module
