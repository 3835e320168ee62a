''' <summary>
''' Hardening soil model (the HardeningOpt tag of materials.txt and the soil tests): the hardening
''' soil small strain model with its small strain stiffness set to the unloading-reloading
''' stiffness, so that stiffness follows E50, Eur and the cap only. Angles in radians.
''' </summary>
Public Class hardeningSTEPBYSTEP
    Inherits hardeningSmallStrain
    Protected E50ref, Eurref, m, pref, vur, co, phi, psi As Double
    Protected fsActual As Double = 1

    Public Sub New(ByVal MATid, ByVal E50ref, ByVal Eurref, ByVal m, ByVal pref, ByVal vur, ByVal co, ByVal phi, ByVal psi, ByVal Kw)
        MyBase.New(MATid, E50ref, Eurref, CDbl(Eurref) / 2 / (1 + CDbl(vur)), 1.0, m, pref, vur, co, phi, psi, Kw)
        Me.E50ref = E50ref
        Me.Eurref = Eurref
        Me.m = m
        Me.pref = pref
        Me.vur = vur
        Me.co = co
        Me.phi = phi
        Me.psi = psi
    End Sub

    ''' <summary>
    ''' A fresh copy with the current (reduced) strength and no stress or strain history.
    ''' </summary>
    Public Shadows Function CopyMat()
        Return New hardeningSTEPBYSTEP(MATid, E50ref, Eurref, m, pref, vur, co, phi, psi, Kw)
    End Function

    ''' <summary>
    ''' c and tan(phi) divided by FS, relative to the unreduced values; psi is kept.
    ''' </summary>
    Public Overrides Sub changeMaterialsStrength(ByRef FS As Double)
        MyBase.changeMaterialsStrength(FS)
        co = co * fsActual / FS
        phi = Math.Atan(Math.Tan(phi) * fsActual / FS)
        fsActual = FS
    End Sub
End Class
