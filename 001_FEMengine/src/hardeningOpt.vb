''' <summary>
''' Hardening soil model that can take over the state of another model (UpdateFromHSaprox): the
''' same law as hardeningSTEPBYSTEP.
''' </summary>
Public Class hardeningOpt
    Inherits hardeningSTEPBYSTEP
    ''' <summary>
    ''' Total strain handed over by UpdateFromHSaprox; getetot adds it to the strain of this law.
    ''' </summary>
    Dim etotStart(3) As Double

    Public Sub New(ByVal MATid, ByVal E50ref, ByVal Eurref, ByVal m, ByVal pref, ByVal vur, ByVal co, ByVal phi, ByVal psi, ByVal Kw)
        MyBase.New(MATid, E50ref, Eurref, m, pref, vur, co, phi, psi, Kw)
    End Sub

    Public Shadows Function CopyMat()
        Return New hardeningOpt(MATid, E50ref, Eurref, m, pref, vur, co, phi, psi, Kw)
    End Function

    ''' <summary>
    ''' Starts from the given plane strain state (xx, yy, xy, zz): the stress is imposed (the mean
    ''' stress and stiffnesses follow from it) and the total strain carried on.
    ''' </summary>
    Public Sub UpdateFromHSaprox(ByVal etot As Double(), ByVal stot As Double(), ByVal pf As Double)
        imposeStressStatePlainStrain(stot(0), stot(1), stot(3), stot(2))
        For i = 0 To 3
            etotStart(i) = etot(i)
        Next
    End Sub

    Public Shadows Function getetot()
        Dim e As Double() = MyBase.getetot()
        For i = 0 To Math.Min(3, e.GetUpperBound(0))
            e(i) += etotStart(i)
        Next
        Return e
    End Function
End Class
