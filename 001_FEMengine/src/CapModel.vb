' Implements a pressure-dependent cone plasticity law with cohesion for plane-strain elements,
' using an elastic predictor and a closed-form return to either the cone surface or its apex.
' CalculationSnPlaneStrain computes stress for a strain increment and writes the new state only
' into the Temp fields, while recording the yield flag, apex flag, plastic multiplier and trial
' deviatoric strain. CalculationDnPlaneStrain must run after it, since it reads those values to
' build the tangent. update then commits the Temp state, so an increment can be recomputed from
' the last committed state.
Imports System.Math
Imports MathNet.Numerics
Imports MathNet.Numerics.LinearAlgebra
Public Class CapModel
    Inherits constitutiveLawOpt
    Public ModelType As String = "CapModel"
    Private E, v, G, co, eta, etaBar, ksi, K As Double
    Private tol As Double = 0.000001
    Dim dg As Double
    Dim ApexReturn As Boolean
    Dim edev(3) As Double
    Dim ph, ps As Double
    'Variables updated
    Dim etot(5) As Double
    Dim etotalplastic As Double
    Dim sDevtot(3) As Double
    Dim Ptot As Double
    ''' <summary>
    ''' Working copies filled by CalculationSnPlaneStrain and copied to the committed fields only by
    ''' update.
    ''' </summary>
    Dim etotTemp(5) As Double
    Dim etotalplasticTemp As Double
    Dim sDevtotTemp(3) As Double
    Dim PtotTemp As Double
    Public Function getetot() As Object
        Return etot.Clone()
    End Function
    Sub New(ByVal MATid, ByVal E, ByVal v, ByVal co, ByVal phi, ByVal psi, ByVal Kw)
        Me.Kw = Kw
        Me.MATid = MATid
        Me.E = E 'Young's modulus
        Me.v = v 'Poisson's coefficien
        Me.G = (E / 2) / (1 + v) 'Shear modulus
        Me.K = (E / 3) / (1 - 2 * v) 'Bulk modulus
        Me.co = co
        Me.ph = phi
        Me.ps = psi
        ' Cone constants come from tan of the friction and dilation angles; with phi = π/4, tan =
        ' 1, so eta = ksi = 3/√21 ≈ 0.655.
        eta = (3 * Tan(phi)) / (Sqrt(9 + 12 * Tan(phi) ^ 2))
        ksi = 3 / (Sqrt(9 + 12 * Tan(phi) ^ 2))
        etaBar = (3 * Tan(psi)) / (Sqrt(9 + 12 * Tan(psi) ^ 2))
    End Sub
    Public Overrides Sub CalculationSnPlaneStrain(ByRef de() As Double, ByRef Sn() As Double)
        Dim Sbar, STrNorm, Sclos, f As Double
        Dim Ptr As Double
        dg = 0
        ' de holds the two in-plane strains and engineering shear at index 2; out-of-plane strain
        ' is zero, so volumetric strain is de(0)+de(1).
        Dim eVol As Double = de(0) + de(1)
        'Elastic Stress prediction
        Ptr = Ptot + K * eVol
        'mid-plane relation must be updated
        edev(0) = de(0) - (eVol / 3)
        edev(1) = de(1) - (eVol / 3)
        ' Engineering shear is halved to tensor shear; index 3 is the out-of-plane deviatoric
        ' strain, -eVol/3, because total out-of-plane strain is zero.
        edev(2) = (de(2) / 2)
        edev(3) = -eVol / 3

        Dim sTr(3) As Double
        ' Trial deviator adds 2G times deviatoric strain; for shear, G*edev(2)*2 equals G times
        ' the engineering shear.
        sTr(0) = sDevtot(0) + 2 * G * edev(0)
        sTr(1) = sDevtot(1) + 2 * G * edev(1)
        'Engineering shear strain
        sTr(2) = sDevtot(2) + G * edev(2) * 2
        sTr(3) = sDevtot(3) + 2 * G * edev(3)
        'Engineering shear strain
        edev(0) = sTr(0) / 2 / G
        ' edev now holds the trial elastic deviatoric strain sTr/(2G), which
        ' CalculationDnPlaneStrain reads for the flow direction.
        edev(1) = sTr(1) / 2 / G
        edev(2) = sTr(2) / 2 / G
        edev(3) = sTr(3) / 2 / G
        STrNorm = Sqrt(sTr(2) ^ 2 + 0.5 * (sTr(0) ^ 2 + sTr(1) ^ 2 + sTr(3) ^ 2))
        ' f is divided by |co| so tol acts as a relative tolerance. Example: co=10, phi=π/4,
        ' STrNorm=20, Ptr=0 gives Sclos ≈ 13.45 and f ≈ 1.345 > tol, so the plastic branch runs.
        Sclos = STrNorm + eta * Ptr - ksi * co
        f = Sclos
        If co <> 0 Then
            f = f / Abs(co)
        End If

        'Elastic Stress prediction        
        If Not (f > tol) Then
            Sn(0) = sTr(0) + Ptr
            Sn(1) = sTr(1) + Ptr
            Sn(2) = sTr(2)
            Sn(3) = sTr(3) + Ptr
            sDevtotTemp(0) = sTr(0)
            sDevtotTemp(1) = sTr(1)
            sDevtotTemp(2) = sTr(2)
            sDevtotTemp(3) = sTr(3)
            PtotTemp = Ptr
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(2) = etot(2)
            etotTemp(5) = etot(5) + de(2) / 2
            etotalplasticTemp = etotalplastic
            IsYielded = False
        Else
            'The constitutive equations need to be iterated
            IsYielded = True
            ' Consistency on the smooth cone: lowering the norm by G*dg and the pressure by
            ' K*etaBar*dg drives Sclos to zero.
            dg = Sclos / (G + K * eta * etaBar)
            Sbar = (STrNorm - G * dg)
            Dim Pbar1 As Double
            ' A negative Sbar means the radial return passes the cone axis, so the stress goes to
            ' the apex instead.
            If Sbar >= 0 Then
                ApexReturn = False
                Pbar1 = Ptr - K * etaBar * dg
                Sclos = Sbar + eta * Pbar1 - ksi * co
                Dim Sfraction As Double
                If STrNorm = 0 Then
                    Sfraction = 0
                Else
                    ' Radial scaling keeps the deviator direction; a zero trial norm is guarded
                    ' against division.
                    Sfraction = 1 - ((G * dg) / STrNorm)
                End If

                Sn(0) = Sfraction * sTr(0) + Pbar1
                Sn(1) = Sfraction * sTr(1) + Pbar1
                Sn(2) = Sfraction * sTr(2)
                Sn(3) = Sfraction * sTr(3) + Pbar1
                sDevtotTemp(0) = Sfraction * sTr(0)
                sDevtotTemp(1) = Sfraction * sTr(1)
                sDevtotTemp(2) = Sfraction * sTr(2)
                sDevtotTemp(3) = Sfraction * sTr(3)
                PtotTemp = Pbar1
                Sfraction = Sfraction / 2 / G
                eVol = Pbar1 / K
                etotTemp(0) = etot(0) + de(0)
                etotTemp(1) = etot(1) + de(1)
                etotTemp(5) = etot(5) + de(2) / 2

                etotalplasticTemp = etotalplastic + dg
            Else
                ApexReturn = True
                Dim ksiOeta As Double
                ksiOeta = ksi / eta
                Dim etaAi As Double
                ' Pbar1 works out to co*ksi/eta, the apex pressure, with zero deviator; for phi =
                ' π/4 it equals co.
                etaAi = -(co * ksiOeta - Ptr) / K
                Pbar1 = Ptr - K * etaAi
                Sn(0) = Pbar1
                Sn(1) = Pbar1
                Sn(2) = 0
                Sn(3) = Pbar1
                sDevtotTemp(0) = 0
                sDevtotTemp(1) = 0
                sDevtotTemp(2) = 0
                sDevtotTemp(3) = 0
                PtotTemp = Pbar1
                eVol = Pbar1 / (K * 3)
                etotTemp(0) = etot(0) + de(0)
                etotTemp(1) = etot(1) + de(1)
                etotTemp(5) = etot(5) + de(2) / 2

                etotalplasticTemp = etotalplastic + dg

            End If
        End If
    End Sub

    Public Overrides Sub CalculationDnPlaneStrain(ByRef Dn(,) As Double)
        Dim sTrNorm, n1 As Double
        Dim alfa(2), gama, beta, teta, albeta As Double
        Dim i As Integer
        'UELasElastic
        If (Not IsYielded) Then
            For i = 0 To 2
                For j = 0 To 2
                    Dn(i, j) = 2 * G * DEVPRJ(i, j) + K * SOPID(i) * SOPID(j)
                Next j
            Next i
            Exit Sub
        End If
        'Stress state on the apex
        If ApexReturn Then
            Exit Sub
        End If
        ' This norm equals STrNorm/(√2·G), so dg/(√2·sTrNorm) equals G*dg/STrNorm and beta equals
        ' 2G times the Sfraction used for the stress.
        sTrNorm = Sqrt((edev(0) ^ 2 + edev(1) ^ 2 + 2 * (edev(2) ^ 2) + edev(3) ^ 2))

        If (sTrNorm = 0) Then
            n1 = (0)
        Else
            n1 = 1 / sTrNorm
        End If
        Dim nor(2) As Double
        'N = edev/ sTrNorm

        For i = 0 To 2
            nor(i) = (edev(i) * n1)
        Next i
        teta = (1 / (G + K * eta * etaBar))
        beta = (2 * G) * (1 - (dg / (Sqrt(2) * sTrNorm)))
        'D1
        albeta = beta / 3
        gama = (2 * G * (dg / (Sqrt(2) * sTrNorm) - G * teta))
        'D2
        alfa(0) = -Sqrt(2) * G * K * teta
        'D3
        alfa(1) = (K) * (1 - (K * eta * etaBar * teta))
        For i = 0 To 2
            For j = 0 To 2
                ' Tangent combines the scaled deviatoric part, a normal-normal correction,
                ' eta/etaBar coupling terms (not symmetric when they differ) and the volumetric
                ' term.
                Dn(i, j) = (beta * FOID(i, j) + gama * nor(i) * nor(j) +
                 alfa(0) * (eta * nor(i) * SOPID(j) + etaBar * SOPID(i) * nor(j)) +
                 (alfa(1) - albeta) * SOPID(i) * SOPID(j))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Commits the Temp state from the last CalculationSnPlaneStrain, together with the inherited
    ''' pore term.
    ''' </summary>
    Public Overrides Sub update()
        Dim i As Integer
        For i = 0 To 5
            etot(i) = etotTemp(i)
        Next i
        For i = 0 To 3
            sDevtot(i) = sDevtotTemp(i)
        Next i

        Ptot = PtotTemp
        etotalplastic = etotalplasticTemp
        SexcessPore = SexcessPoreTemp
    End Sub
    Function YieldingStress(ByRef etotalplastic, ByRef Syo, ByRef Ho)
        ' Linear hardening: initial yield stress plus Ho times accumulated plastic strain.
        YieldingStress = Syo + Ho * etotalplastic
    End Function
    Function CopyMat() As Object
        Dim q As CapModel
        ' The copy gets the same parameters but a fresh instance, so its strain and stress history
        ' start at zero.
        q = New CapModel(MATid, E, v, co, ph, ps, Kw)
        Return q
    End Function
    Public Overrides Function getStress() As Object
        ' Rebuilds total stress from the committed state: pressure is added to the three normal
        ' components, not to shear.
        Dim S(3) As Double
        S(0) = sDevtot(0) + Ptot
        S(1) = sDevtot(1) + Ptot
        S(2) = sDevtot(2)
        S(3) = sDevtot(3) + Ptot
        Return (S)
    End Function

End Class
