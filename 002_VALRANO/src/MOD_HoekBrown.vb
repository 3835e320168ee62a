' Hoek-Brown rock strength (GSI, mi, sci, D of a soil) as the equivalent Mohr-Coulomb friction and cohesion at a stress.
Module MOD_HoekBrown

    Public Class HoekBrownConverter
        ''' <summary>
        ''' Friction FR (radians) and cohesion C tangent to the Hoek-Brown envelope of S at the
        ''' confining stress Sigma3, with tan(FR) and C divided by the strength factor F_Su.
        ''' </summary>
        Public Shared Sub SetFrictionAndCohesion(ByRef S As Soil, ByVal Sigma3 As Double, ByVal F_Su As Double, ByRef FR As Double, ByRef C As Double)
            Throw New NotImplementedException
        End Sub
    End Class

End Module
