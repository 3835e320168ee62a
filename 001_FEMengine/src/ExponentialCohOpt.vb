' Drucker-Prager elastoplasticity for plane-strain elements, optionally combined with a second
' cone, with its own pressure slope, that acts as a tension cut-off. CalculationSnPlaneStrain and
' imposeStressStatePlainStrain form an elastic trial stress and project it onto one of five
' targets: the shear cone, its apex, the tension cone, its apex, or the corner where the cones
' meet. CalculationSnPlaneStrain builds the trial from the committed stress plus a strain
' increment, and imposeStressStatePlainStrain takes a given stress. Results land only in the Temp
' arrays, and update copies them into stot and etot. The tangent routine reads the trial stress
' sstr, the multipliers and ReturnSurface, so it depends on the last projection. Strength changes
' recompute the cone coefficients, and ModifyStrength also re-projects the committed stress at
' once.
Imports MathNet.Numerics.LinearAlgebra

''' <summary>
''' Drucker-prager plasticity model with cut-off tension
''' </summary>
Public Class ExponentialCohOpt
    Inherits constitutiveLawOpt

    Public ModelType As String = "DruckerPrager"

    Private E As Double
    Private v As Double
    Private G As Double
    Private co As Double
    ''' <summary>
    ''' Pressure slope of the shear cone f = q + eta*p - ksi*co, with p positive in tension, so
    ''' tensile pressure lowers the deviator the material can carry.
    ''' </summary>
    Private eta As Double
    ''' <summary>
    ''' Slope of the plastic potential, built from the dilation angle; a plastic step lowers p by
    ''' K*etaBar*dg, so when etaBar differs from eta the flow is non-associated.
    ''' </summary>
    Private etaBar As Double
    ''' <summary>
    ''' Multiplies the cohesion in both cones, so at p = 0 the admissible q is ksi*co on the shear
    ''' cone and ksi*ct on the tension cone.
    ''' </summary>
    Private ksi As Double
    Private K As Double
    ''' <summary>
    ''' Compared against the yield value divided by |co|, so it is relative to cohesion whenever co
    ''' is nonzero.
    ''' </summary>
    Private tol As Double = 0.000001
    ''' <summary>
    ''' Plastic multipliers of the last return; dgb is set only by CornerReturn, and dg is
    ''' overwritten by the tension-cone check when that check fires.
    ''' </summary>
    Private dg As Double
    Private dgb As Double
    Private c2 As Double
    ''' <summary>
    ''' Factor of safety already applied to co and ph, starting at 1, so that
    ''' changeMaterialsStrength can rescale from the unreduced values.
    ''' </summary>
    Private fsCurrent As Double = 1
    'Returned stress state
    Private ReturnSurface As Integer
    Private ph As Double
    Private ps As Double
    ''' <summary>
    ''' Committed strain: entries 0 and 1 are the normal strains, and entry 5 accumulates half the
    ''' engineering shear increment.
    ''' </summary>
    Private etot(5) As Double
    ''' <summary>
    ''' Committed stress ordered xx, yy, xy, zz; zz is carried because the out-of-plane stress is
    ''' nonzero in plane strain.
    ''' </summary>
    Private stot(5) As Double
    ''' <summary>
    ''' Full trial stress of the last CalculationSnPlaneStrain call, in the same order as stot, read
    ''' back by CalculationDnPlaneStrain to rebuild the elastic trial strain.
    ''' </summary>
    Private sstr(3) As Double

    Private pf As Double
    ''' <summary>
    ''' Working copies filled by the return mapping and committed only by update, so a rejected
    ''' iteration leaves etot and stot untouched.
    ''' </summary>
    Private etotTemp(5) As Double
    Private stotTemp(5) As Double
    Private pftemp As Double

    Public TensionCUTOFF As Boolean = False
    Public Pt As Double
    ''' <summary>
    ''' Pressure slope of the tension cut-off cone q + etat*p - ksi*ct; CornerReturn needs it to
    ''' differ from eta.
    ''' </summary>
    Public etat As Double
    ''' <summary>
    ''' Cohesion of the tension cone; the constructor sets it to zero, which places the tension apex
    ''' at p = ksi*ct/etat = 0.
    ''' </summary>
    Public ct As Double


    ''' <summary>
    ''' Returns a clone of the array, so callers cannot alter the committed strain through it.
    ''' </summary>
    Public Function getetot()
        Return etot.Clone

    End Function


    ''' <summary>
    ''' Parameters are untyped, and phi and psi go straight into Math.Tan, so they are angles in
    ''' radians.
    ''' </summary>
    Public Sub New(ByVal MATid, ByVal E, ByVal v, ByVal co, ByVal phi, ByVal psi, ByVal Kw, ByVal tensioncutoff, Optional ByVal Applyonlytension = False)
        Me.Kw = Kw
        Me.MATid = MATid
        Me.E = E
        Me.v = v
        ' Isotropic moduli: E = 200 and v = 0.25 give G = 200/2/1.25 = 80 and K = 200/3/0.5 =
        ' 133.3.
        G = E / 2 / (1 + v)
        K = E / 3 / (1 - 2 * v)
        Me.co = co
        ph = phi
        ps = psi
        ' For phi = 0, eta = 0 and ksi = 1, so f reduces to q - co; for tan(phi) = 1, eta = ksi =
        ' 3/sqrt(21), about 0.655.
        eta = 3 * Math.Tan(phi) / Math.Sqrt(9 + 12 * Math.Tan(phi) ^ 2)
        ksi = 3 / Math.Sqrt(9 + 12 * Math.Tan(phi) ^ 2)
        etaBar = 3 * Math.Tan(psi) / Math.Sqrt(9 + 12 * Math.Tan(psi) ^ 2)
        ct = 0 * co
        'Tension cut-off
        etat = Math.Atan(1 + 0.5 * Math.Tan(eta))
        TensionCUTOFF = tensioncutoff
        ' With ct fixed at zero, the test ct >= co is the same as co <= 0, so the cut-off is
        ' switched on only for a positive cohesion.
        If ct >= co Or co = 0 Then TensionCUTOFF = False
        ' Replaces the shear cone by the tension cone (both slopes set to etat and cohesion to ct)
        ' and drops the separate cut-off, leaving a single cone.
        If Applyonlytension Then
            eta = etat
            etaBar = etat
            Me.co = ct
            TensionCUTOFF = False
        End If
    End Sub

    ''' <summary>
    ''' Recomputes eta, ksi and etaBar from the new angles, then re-projects the committed stress
    ''' onto the new surface.
    ''' </summary>
    Public Overrides Sub ModifyStrength(ByVal cN As Double, ByVal phiN As Double, ByVal psiN As Double)
        co = cN
        ph = phiN
        ps = psiN
        eta = 3 * Math.Tan(phiN) / Math.Sqrt(9 + 12 * Math.Tan(phiN) ^ 2)
        ksi = 3 / Math.Sqrt(9 + 12 * Math.Tan(phiN) ^ 2)
        etaBar = 3 * Math.Tan(psiN) / Math.Sqrt(9 + 12 * Math.Tan(psiN) ^ 2)
        Dim dq(2), dSn(3) As Double
        ' The zero-filled arrays act as a zero strain increment, so the trial stress equals stot
        ' and any excess over the new cone is returned; update then commits that result.
        CalculationSnPlaneStrain(dq, dSn)
        update()
    End Sub

    ''' <summary>
    ''' Return mapping for one strain increment de = (exx, eyy, gamma_xy), engineering shear,
    ''' tension positive. Results go only to stotTemp and etotTemp; stot and etot change when update
    ''' is called. ReturnSurface, dg, dgb and c2 are kept for CalculationDnPlaneStrain, so that call
    ''' must follow this one for the same increment.
    ''' </summary>
    Public Overrides Sub CalculationSnPlaneStrain(ByRef de As Double(), ByRef Sn As Double())
        Dim dpress1, dpress2, Se(3), f2, ro, q As Double
        Dim devid(3), dgstar As Double
        ' Volumetric strain increment; in plane strain ezz = 0, so only exx and eyy contribute.
        dpress1 = de(0) + de(1)
        ' Mean stress of the committed state, including the out-of-plane zz component.
        Dim p0 As Double = (stot(0) + stot(1) + stot(3)) / 3
        ' Trial pressure: the committed mean stress plus the elastic bulk response K times the
        ' volumetric increment.
        dpress2 = p0 + K * dpress1


        devid(0) = de(0) - dpress1 / 3
        devid(1) = de(1) - dpress1 / 3
        ' Engineering shear is halved to tensor shear, and the zz entry is -dv/3 because the total
        ' zz strain increment is zero.
        devid(2) = de(2) / 2
        devid(3) = -dpress1 / 3

        ' Elastic trial deviator: the committed deviator plus 2G times the deviatoric strain
        ' increment, with p0 removed from the normal components.
        Se(0) = stot(0) - p0 + 2 * G * devid(0)
        Se(1) = stot(1) - p0 + 2 * G * devid(1)
        Se(2) = stot(2) + 2 * G * devid(2)
        Se(3) = stot(3) - p0 + 2 * G * devid(3)
        sstr(0) = Se(0) + dpress2
        sstr(1) = Se(1) + dpress2
        sstr(2) = Se(2)
        sstr(3) = Se(3) + dpress2


        ' This value is sqrt(J2) of the trial deviator, since the symmetric xy pair gives Se(2)^2
        ' twice when the half of the squared norm is taken.
        q = Math.Sqrt(Se(2) ^ 2 + 0.5 * (Se(0) ^ 2 + Se(1) ^ 2 + Se(3) ^ 2)) 'Mises equivalent stress

        'Check yield surface
        f2 = q + eta * dpress2 - ksi * co
        ' Dividing by |co| makes the yield test relative to cohesion: with co = 10 and tol = 1e-6,
        ' f may exceed zero by up to 1e-5 and still count as elastic.
        ro = f2
        If co <> 0 Then ro = ro / Math.Abs(co)
        ' The trial lies inside the shear cone, but it can still violate the tension cone, which
        ' is checked first.
        If ro <= tol Then
            If TensionCUTOFF = True And (q + etat * dpress2 - ksi * ct > tol) Then
                IsYielded = True
                'if high triaxial tension
                dg = (q + etat * dpress2 - ksi * ct) / (G + K * etat * etat)
                dgstar = q - G * dg
                ' A negative reduced deviator means the return overshoots the cone axis, so the
                ' apex is used instead.
                If dgstar >= 0 Then
                    ReturnSurface = 4
                    dpress1 = dpress2 - K * etat * dg
                    If q = 0 Then
                        ro = 0
                    Else
                        ro = 1 - G * dg / q
                    End If
                    Sn(0) = ro * Se(0) + dpress1
                    Sn(1) = ro * Se(1) + dpress1
                    Sn(2) = ro * Se(2)
                    Sn(3) = ro * Se(3) + dpress1

                    stotTemp(0) = Sn(0)
                    stotTemp(1) = Sn(1)
                    stotTemp(2) = Sn(2)
                    stotTemp(3) = Sn(3)
                    ro = ro / 2 / G
                    dpress1 = dpress1 / K
                    etotTemp(0) = etot(0) + de(0)
                    etotTemp(1) = etot(1) + de(1)
                    etotTemp(5) = etot(5) + de(2) / 2
                Else
                    ReturnSurface = 5
                    'Vertice of TENSION CUTOFF
                    Dim beta As Double = ksi / etat
                    ' This gives dpress1 = ct*ksi/etat, the tension apex pressure, which is zero
                    ' while ct is zero; the deviator is cleared.
                    Dim lambda = -(ct * beta - dpress2) / K
                    dpress1 = dpress2 - K * lambda
                    Sn(0) = dpress1
                    Sn(1) = dpress1
                    Sn(2) = 0
                    Sn(3) = dpress1
                    stotTemp(0) = Sn(0)
                    stotTemp(1) = Sn(1)
                    stotTemp(2) = Sn(2)
                    stotTemp(3) = Sn(3)
                    Dim pstar As Double = dpress1 / (K * 3.0)
                    etotTemp(0) = etot(0) + de(0)
                    etotTemp(1) = etot(1) + de(1)
                    etotTemp(5) = etot(5) + de(2) / 2
                End If

            Else
                ' Purely elastic step: the trial stress is accepted as it is and IsYielded is
                ' cleared.
                Sn(0) = Se(0) + dpress2
                Sn(1) = Se(1) + dpress2
                Sn(2) = Se(2)
                Sn(3) = Se(3) + dpress2
                stotTemp(0) = Sn(0)
                stotTemp(1) = Sn(1)
                stotTemp(2) = Sn(2)
                stotTemp(3) = Sn(3)
                etotTemp(0) = etot(0) + de(0)
                etotTemp(1) = etot(1) + de(1)
                etotTemp(2) = etot(2)
                etotTemp(5) = etot(5) + de(2) / 2
                IsYielded = False

            End If
            ' The shear-cone and cut-off returns below apply only when the trial violates the
            ' shear cone.
            Exit Sub
        End If


        IsYielded = True
        ' Consistency on the smooth cone: f - dg*(G + K*eta*etaBar) = 0. Example: G = 100, K =
        ' 200, eta = 0.5, etaBar = 0.2 and f = 30 give dg = 30/120 = 0.25.
        dg = f2 / (G + K * eta * etaBar)
        dgstar = q - G * dg


        'Corrector phase
        If dgstar >= 0 Then
            ' Smooth shear-cone return, ReturnSurface 1. Codes used throughout: 1 shear cone, 2
            ' shear apex, 3 corner of both cones, 4 tension cone, 5 tension apex.
            ReturnSurface = 1
            Dim pstar As Double
            ' Continuing the example, p drops by 200*0.2*0.25 = 10 and q by 100*0.25 = 25, so the
            ' new f = 30 - 25 - 0.5*10 = 0.
            pstar = dpress2 - K * etaBar * dg
            f2 = dgstar + eta * pstar - ksi * co
            dpress1 = pstar
            If q = 0 Then
                ro = 0
            Else
                ' Scaling the trial deviator by ro makes its sqrt(J2) equal q - G*dg while keeping
                ' its direction; with q = 0 the deviator is zero anyway.
                ro = 1 - G * dg / q
            End If
            Sn(0) = ro * Se(0) + dpress1
            Sn(1) = ro * Se(1) + dpress1
            Sn(2) = ro * Se(2)
            Sn(3) = ro * Se(3) + dpress1
            stotTemp(0) = Sn(0)
            stotTemp(1) = Sn(1)
            stotTemp(2) = Sn(2)
            stotTemp(3) = Sn(3)
            ro = ro / 2 / G
            dpress1 = dpress1 / K
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(5) = etot(5) + de(2) / 2
        Else
            ReturnSurface = 2
            Dim beta As Double = ksi / eta
            ' This resolves to dpress1 = co*ksi/eta, the pressure where the cone meets q = 0; for
            ' tan(phi) = 1 that is exactly co, and the deviator is set to zero.
            Dim lambda = -(co * beta - dpress2) / K
            dpress1 = dpress2 - K * lambda
            Sn(0) = dpress1
            Sn(1) = dpress1
            Sn(2) = 0.0
            Sn(3) = dpress1
            stotTemp(0) = Sn(0)
            stotTemp(1) = Sn(1)
            stotTemp(2) = Sn(2)
            stotTemp(3) = Sn(3)
            Dim pstar As Double = dpress1 / (K * 3.0)
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(5) = etot(5) + de(2) / 2
        End If

        'Tension cut-off
        Dim tensionYield As Double = q + etat * dpress2 - ksi * ct

        ' The cut-off test uses the trial q and trial pressure rather than the shear-returned
        ' values, so a trial outside both cones is handled here and overrides the result above.
        If TensionCUTOFF = True And (tensionYield > tol) Then
            IsYielded = True
            'if high triaxial tension
            dg = tensionYield / (G + K * etat * etat)
            ' Reduced deviator after the tension return alone; it decides between the tension cone
            ' and its apex.
            Dim dqstar = q - G * dg
            If dqstar >= 0 Then
                'Check Drucker-Prager sides
                If dqstar + eta * dpress2 - ksi * co > tol Then
                    ' The tension-return deviator, taken with the trial pressure, still lies
                    ' outside the shear cone, so both constraints are enforced together at the
                    ' corner.
                    ReturnSurface = 3
                    ' The corner system's determinant contains the factor (etat - eta), so it can
                    ' be solved only when the slopes differ.
                    If etat <> eta Then
                        'Non smooth portion, apex
                        CornerReturn(q, dpress2)

                    Else
                        MsgBox("eta=0")
                    End If
                    ' Corner state: each multiplier moves p along its own flow slope, etaBar for
                    ' the shear cone and etat for the cut-off, and both reduce q through G.
                    dpress1 = dpress2 - K * etaBar * dg - K * etat * dgb
                    dgstar = q - G * (dg + dgb)
                    If q = 0 Then
                        ro = 0
                    Else
                        ro = 1 - G * (dg + dgb) / q
                    End If
                    Sn(0) = ro * Se(0) + dpress1
                    Sn(1) = ro * Se(1) + dpress1
                    Sn(2) = ro * Se(2)
                    Sn(3) = ro * Se(3) + dpress1

                    stotTemp(0) = Sn(0)
                    stotTemp(1) = Sn(1)
                    stotTemp(2) = Sn(2)
                    stotTemp(3) = Sn(3)
                    ro = ro / 2 / G
                    dpress1 = dpress1 / K
                    etotTemp(0) = etot(0) + de(0)
                    etotTemp(1) = etot(1) + de(1)
                    etotTemp(5) = etot(5) + de(2) / 2
                Else
                    ' The shear cone is satisfied after the tension return, so only the tension
                    ' cone is active, as in the elastic-branch case 4.
                    ReturnSurface = 4
                    dpress1 = dpress2 - K * etat * dg
                    If q = 0 Then
                        ro = 0
                    Else
                        ro = 1 - G * dg / q
                    End If
                    Sn(0) = ro * Se(0) + dpress1
                    Sn(1) = ro * Se(1) + dpress1
                    Sn(2) = ro * Se(2)
                    Sn(3) = ro * Se(3) + dpress1

                    stotTemp(0) = Sn(0)
                    stotTemp(1) = Sn(1)
                    stotTemp(2) = Sn(2)
                    stotTemp(3) = Sn(3)
                    ro = ro / 2 / G
                    dpress1 = dpress1 / K
                    etotTemp(0) = etot(0) + de(0)
                    etotTemp(1) = etot(1) + de(1)
                    etotTemp(5) = etot(5) + de(2) / 2
                End If
            Else
                ReturnSurface = 5
                'Vertice of TENSION CUTOFF
                Dim beta As Double = ksi / etat
                ' As in case 5 above, the stress collapses to the hydrostatic tension apex p =
                ' ksi*ct/etat.
                Dim lambda = -(ct * beta - dpress2) / K
                dpress1 = dpress2 - K * lambda
                Sn(0) = dpress1
                Sn(1) = dpress1
                Sn(2) = 0
                Sn(3) = dpress1
                stotTemp(0) = Sn(0)
                stotTemp(1) = Sn(1)
                stotTemp(2) = Sn(2)
                stotTemp(3) = Sn(3)
                Dim pstar As Double = dpress1 / (K * 3.0)
                etotTemp(0) = etot(0) + de(0)
                etotTemp(1) = etot(1) + de(1)
                etotTemp(5) = etot(5) + de(2) / 2
            End If
        End If


    End Sub

    Public Overrides Sub CalculationDnPlaneStrainElastic(ByRef Dn As Double(,))
        For i = 0 To 2
            For j = 0 To 2
                ' Elastic 3x3 modulus for (xx, yy, xy): 2G times DEVPRJ plus K times the outer
                ' product of SOPID with itself, so shear and bulk parts are kept separate.
                Dn(i, j) = 2 * G * ConstantValues.DEVPRJ(i, j) + K * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Tangent for the last return. It reads ReturnSurface, dg, dgb and c2 left by the last stress
    ''' call. For codes 2 and 5 no branch writes Dn, so it keeps whatever the caller passed in.
    ''' </summary>
    Public Overrides Sub CalculationDnPlaneStrain(ByRef Dn As Double(,))
        Dim epstres(3), xpress, dev1(3) As Double


        'Strain predictor (trial) 
        epstres(0) = (sstr(0) - sstr(1) * v - sstr(3) * v) / E
        epstres(1) = (sstr(1) - sstr(0) * v - sstr(3) * v) / E
        ' (1+v)/E equals 1/(2G), so this is the tensor shear strain Sxy/(2G).
        epstres(2) = (1 + v) * sstr(2) / E
        epstres(3) = (sstr(3) - sstr(0) * v - sstr(1) * v) / E

        xpress = epstres(0) + epstres(1) + epstres(3)
        'Deviatoric components
        dev1(0) = epstres(0) - xpress / 3
        dev1(1) = epstres(1) - xpress / 3
        dev1(2) = epstres(2)
        dev1(3) = epstres(3) - xpress / 3

        ' The tangent follows the flag and code left by the last return; codes 2 and 5 leave Dn as
        ' the caller supplied it.
        If IsYielded = False Then
            'Elastic stiffness matrix
            For i = 0 To 2
                For j = 0 To 2
                    Dn(i, j) = 2 * G * ConstantValues.DEVPRJ(i, j) + K * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)
                Next
            Next

        Else
            If ReturnSurface = 2 Then
                'Simple shear plasticity model, apex return
            ElseIf ReturnSurface = 1 Then

                'MatConstruct, deviatoric tensor
                Dim devium, dA, dB, Cd, Cdv, Cvd, Cv As Double
                Dim Mf(2) As Double
                ' Norm of the deviatoric trial strain, with the xy term counted twice for the
                ' symmetric pair; the trial q equals sqrt(2)*G*devium.
                devium = Math.Sqrt(dev1(0) ^ 2 + dev1(1) ^ 2 + 2 * dev1(2) ^ 2 + dev1(3) ^ 2)
                If devium <> 0 Then
                    dA = 1 / devium
                Else
                    dA = 0
                End If

                For i = 0 To 2
                    ' Unit flow direction restricted to the three in-plane components; with a zero
                    ' deviator it is left at zero.
                    Mf(i) = dev1(i) * dA
                Next

                dA = 1 / (G + K * eta * etaBar)
                ' Because q = sqrt(2)*G*devium, dB equals 2G*(1 - G*dg/q), i.e. 2G times the
                ' deviator scale ro used in the stress return.
                dB = 2 * G * (1 - dg / (Math.Sqrt(2) * devium))
                Cd = dB / 3
                Cdv = 2 * G * (dg / (Math.Sqrt(2) * devium) - G * dA)
                Cvd = -(Math.Sqrt(2) * G * K * dA)
                ' Volumetric stiffness reduced by the plastic pressure drop; it equals K when
                ' eta*etaBar is zero.
                Cv = K * (1 - K * eta * etaBar * dA)

                'Elasto-plastic algorithmic moduli, Simo pag. 215
                For i = 0 To 2
                    For j = 0 To 2
                        Dn(i, j) = dB * ConstantValues.FOID(i, j) + Cdv * Mf(i) * Mf(j) + Cvd * (eta * Mf(i) * ConstantValues.SOPID(j) +
                                                                                              etaBar * ConstantValues.SOPID(i) * Mf(j)) + (Cv - Cd) * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)
                    Next
                Next

            ElseIf ReturnSurface = 3 Then

                'mat3, 10/11/2015, Tension cut-off
                Dim devium2, dA, dB, Cd, Cdv, Cvd, Cvd2, Cv As Double
                Dim Mf(2) As Double
                devium2 = Math.Sqrt(dev1(0) ^ 2 + dev1(1) ^ 2 + 2 * dev1(2) ^ 2 + dev1(3) ^ 2)
                If devium2 <> 0 Then
                    dA = 1 / devium2
                Else
                    dA = 0
                End If
                For i = 0 To 2
                    Mf(i) = dev1(i) * dA
                Next

                ' On the corner p and q are fixed, so only the direction of the deviator changes;
                ' the terms that divided by etaBar cancel to zero.
                dB = 2 * G * (1 - (dg + dgb) / (Math.Sqrt(2) * devium2))
                Cd = dB / 3
                Cdv = -dB
                Cvd = 0
                Cvd2 = 0
                Cv = 0

                'Elasto-plastic algorithmic moduli, Simo pag. 215
                For i = 0 To 2
                    For j = 0 To 2
                        Dn(i, j) = dB * ConstantValues.FOID(i, j) + Cdv * Mf(i) * Mf(j) + Cvd * (Mf(i) * ConstantValues.SOPID(j)) +
                                   Cvd2 * (ConstantValues.SOPID(i) * Mf(j)) + (Cv - Cd) * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)
                    Next
                Next
            ElseIf ReturnSurface = 4 Then
                'High tension
                Dim devium3, dA, dB, Cd, Cdv, Cvd, Cv As Double
                Dim Mf(2) As Double
                devium3 = Math.Sqrt(dev1(0) ^ 2 + dev1(1) ^ 2 + 2 * dev1(2) ^ 2 + dev1(3) ^ 2)
                If devium3 <> 0 Then
                    dA = 1 / devium3
                Else
                    dA = 0
                End If
                For i = 0 To 2
                    Mf(i) = dev1(i) * dA
                Next

                ' Same structure as code 1, with both eta and etaBar replaced by etat, because the
                ' flow on the tension cone is associated.
                dA = 1 / (G + K * etat * etat)
                dB = 2 * G * (1 - dg / (Math.Sqrt(2) * devium3))
                Cd = dB / 3
                Cdv = 2 * G * (dg / (Math.Sqrt(2) * devium3) - G * dA)
                Cvd = -(Math.Sqrt(2) * G * K * dA)
                Cv = K * (1 - K * etat * etat * dA)

                'Elasto-plastic algorithmic moduli, Simo pag. 215
                For i = 0 To 2
                    For j = 0 To 2
                        Dn(i, j) = dB * ConstantValues.FOID(i, j) + Cdv * Mf(i) * Mf(j) + Cvd * (etat * Mf(i) * ConstantValues.SOPID(j) +
                                                                                              etat * ConstantValues.SOPID(i) * Mf(j)) + (Cv - Cd) * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)
                    Next
                Next
            ElseIf ReturnSurface = 5 Then

            End If
        End If

    End Sub

    ''' <summary>
    ''' Commits all six stress and strain entries and the excess pore pressure; call it only once
    ''' the increment is accepted, after the return mapping has filled the Temp arrays.
    ''' </summary>
    Public Overrides Sub update()
        Dim i As Integer
        For i = 0 To 5
            etot(i) = etotTemp(i)
            stot(i) = stotTemp(i)
        Next
        SexcessPore = SexcessPoreTemp
    End Sub

    Public Function YieldingStress(ByRef etotalplastic, ByRef Syo, ByRef Ho)
        ' Linear hardening: for Syo = 100, Ho = 50 and a plastic strain of 0.02 it returns 101.
        Return Syo + Ho * etotalplastic
    End Function

    Public Function CopyMat()
        ' The copy is built from the current, possibly FS-reduced, co and ph and the current
        ' cut-off flag, with fresh zero stress and strain and fsCurrent back at 1.
        Return New ExponentialCohOpt(MATid, E, v, co, ph, ps, Kw, TensionCUTOFF)


    End Function

    Public Overrides Function getStress()
        ' Returns the committed array itself, not a clone as getetot does, so writes through it
        ' change stot.
        Return stot


    End Function


    ''' <summary>
    ''' change FS
    ''' </summary>
    Public Overrides Sub changeMaterialsStrength(ByRef FS As Double)
        ' Rescaling by fsCurrent/FS keeps the reduction relative to the original values: co = 10
        ' with FS = 1.5 gives 6.667, and a later FS = 2 gives 6.667*1.5/2 = 5 = 10/2.
        co = co * fsCurrent / FS
        ph = Math.Atan(Math.Tan(ph) * fsCurrent / FS)
        eta = 3 * Math.Tan(ph) / Math.Sqrt(9 + 12 * Math.Tan(ph) ^ 2)
        ksi = 3 / Math.Sqrt(9 + 12 * Math.Tan(ph) ^ 2)
        ' The dilation angle ps is not reduced, so only etaBar's dependence on ps is re-evaluated.
        etaBar = 3 * Math.Tan(ps) / Math.Sqrt(9 + 12 * Math.Tan(ps) ^ 2)
        etat = Math.Atan(1 + 0.5 * Math.Tan(eta))
        fsCurrent = FS
    End Sub

    ''' <summary>
    ''' Takes a prescribed stress as the trial state, with no strain increment, and projects it onto
    ''' the same surfaces; the result is written only to stotTemp, and Sn and sstr are not touched.
    ''' </summary>
    Public Overrides Sub imposeStressStatePlainStrain(ByRef Sxx As Double, ByRef Syy As Double, ByRef Szz As Double, ByRef Sxy As Double)
        Dim devel1(3) As Double
        Dim dpress1 As Double
        Dim dpress2 As Double
        Dim f2, ro, q As Double
        Dim dgstar As Double
        ' Splits the given stress into its mean and deviator, and Sxy is used directly as the
        ' deviatoric shear.
        devel1(0) = Sxx - (Sxx + Syy + Szz) / 3
        devel1(1) = Syy - (Sxx + Syy + Szz) / 3
        devel1(2) = Sxy
        devel1(3) = Szz - (Sxx + Syy + Szz) / 3
        dpress1 = (Sxx + Syy + Szz) / 3
        dpress2 = dpress1
        q = Math.Sqrt(devel1(2) ^ 2 + 0.5 * (devel1(0) ^ 2 + devel1(1) ^ 2 + devel1(3) ^ 2)) 'Mises equivalent stress

        'Check yield surface
        f2 = q + eta * dpress2 - ksi * co
        ro = f2
        If co <> 0 Then ro = ro / Math.Abs(co)
        If ro <= tol Then
            If TensionCUTOFF = True And (q + etat * dpress2 - ksi * ct > tol) Then
                IsYielded = True
                'if high triaxial tension
                dg = (q + etat * dpress2 - ksi * ct) / (G + K * etat * etat)
                dgstar = q - G * dg
                If dgstar >= 0 Then
                    ReturnSurface = 4
                    dpress1 = dpress2 - K * etat * dg
                    If q = 0 Then
                        ro = 0
                    Else
                        ro = 1 - G * dg / q
                    End If
                    stotTemp(0) = ro * devel1(0) + dpress1
                    stotTemp(1) = ro * devel1(1) + dpress1
                    stotTemp(2) = ro * devel1(2)
                    stotTemp(3) = ro * devel1(3) + dpress1
                    ro = ro / 2 / G
                    ' The strains keep their committed values because no strain increment is
                    ' involved here.
                    etotTemp(0) = etot(0)
                    etotTemp(1) = etot(1)
                    etotTemp(5) = etot(5)
                Else
                    ReturnSurface = 5
                    'Vertice of TENSION CUTOFF
                    Dim beta As Double = ksi / etat
                    Dim lambda = -(ct * beta - dpress2) / K
                    dpress1 = dpress2 - K * lambda
                    stotTemp(0) = dpress1
                    stotTemp(1) = dpress1
                    stotTemp(2) = 0
                    stotTemp(3) = dpress1
                    Dim pstar As Double = dpress1 / (K * 3.0)
                    etotTemp(0) = etot(0)
                    etotTemp(1) = etot(1)
                    etotTemp(5) = etot(5)
                End If

            Else
                stotTemp(0) = devel1(0) + dpress2
                stotTemp(1) = devel1(1) + dpress2
                stotTemp(2) = devel1(2)
                stotTemp(3) = devel1(3) + dpress2
                etotTemp(0) = etot(0)
                etotTemp(1) = etot(1)
                etotTemp(2) = etot(2)
                etotTemp(5) = etot(5)
                IsYielded = False

            End If
            Exit Sub
        End If


        IsYielded = True
        dg = f2 / (G + K * eta * etaBar)
        dgstar = q - G * dg


        'Corrector phase
        If dgstar >= 0 Then
            ReturnSurface = 1
            Dim pstar As Double
            pstar = dpress2 - K * etaBar * dg
            f2 = dgstar + eta * pstar - ksi * co
            dpress1 = pstar
            If q = 0 Then
                ro = 0
            Else
                ro = 1 - G * dg / q
            End If
            stotTemp(0) = ro * devel1(0) + dpress1
            stotTemp(1) = ro * devel1(1) + dpress1
            stotTemp(2) = ro * devel1(2)
            stotTemp(3) = ro * devel1(3) + dpress1
            ro = ro / 2 / G
            etotTemp(0) = etot(0)
            etotTemp(1) = etot(1)
            etotTemp(5) = etot(5)
        Else
            ReturnSurface = 2
            Dim beta As Double = ksi / eta
            Dim lambda = -(co * beta - dpress2) / K
            dpress1 = dpress2 - K * lambda
            stotTemp(0) = dpress1
            stotTemp(1) = dpress1
            stotTemp(2) = 0.0
            stotTemp(3) = dpress1
            Dim pstar As Double = dpress1 / (K * 3.0)
            etotTemp(0) = etot(0)
            etotTemp(1) = etot(1)
            etotTemp(5) = etot(5)
        End If

        'Tension cut-off
        Dim tensionYield As Double = q + etat * dpress2 - ksi * ct

        If TensionCUTOFF = True And (tensionYield > tol) Then
            IsYielded = True
            'if high triaxial tension
            dg = tensionYield / (G + K * etat * etat)
            Dim dqstar = q - G * dg
            If dqstar >= 0 Then
                'Check Drucker-Prager sides
                If dqstar + eta * dpress2 - ksi * co > tol Then
                    ReturnSurface = 3
                    If etat <> eta Then
                        'Non smooth portion, apex
                        CornerReturn(q, dpress2)

                    Else
                        MsgBox("eta=0")
                    End If
                    dpress1 = dpress2 - K * etaBar * dg - K * etat * dgb
                    dgstar = q - G * (dg + dgb)
                    If q = 0 Then
                        ro = 0
                    Else
                        ro = 1 - G * (dg + dgb) / q
                    End If
                    stotTemp(0) = ro * devel1(0) + dpress1
                    stotTemp(1) = ro * devel1(1) + dpress1
                    stotTemp(2) = ro * devel1(2)
                    stotTemp(3) = ro * devel1(3) + dpress1
                    ro = ro / 2 / G
                    etotTemp(0) = etot(0)
                    etotTemp(1) = etot(1)
                    etotTemp(5) = etot(5)
                Else
                    ReturnSurface = 4
                    dpress1 = dpress2 - K * etat * dg
                    If q = 0 Then
                        ro = 0
                    Else
                        ro = 1 - G * dg / q
                    End If
                    stotTemp(0) = ro * devel1(0) + dpress1
                    stotTemp(1) = ro * devel1(1) + dpress1
                    stotTemp(2) = ro * devel1(2)
                    stotTemp(3) = ro * devel1(3) + dpress1
                    ro = ro / 2 / G
                    etotTemp(0) = etot(0)
                    etotTemp(1) = etot(1)
                    etotTemp(5) = etot(5)
                End If
            Else
                ReturnSurface = 5
                'Vertice of TENSION CUTOFF
                Dim beta As Double = ksi / etat
                Dim lambda = -(ct * beta - dpress2) / K
                dpress1 = dpress2 - K * lambda
                stotTemp(0) = dpress1
                stotTemp(1) = dpress1
                stotTemp(2) = 0
                stotTemp(3) = dpress1
                Dim pstar As Double = dpress1 / (K * 3.0)
                etotTemp(0) = etot(0)
                etotTemp(1) = etot(1)
                etotTemp(5) = etot(5)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The corner of the shear cone and the tension cut-off cone: their two consistency conditions at
    ''' deviator q and pressure p give the multipliers dg and dgb.
    ''' </summary>
    Private Sub CornerReturn(ByVal q As Double, ByVal p As Double)
        ' Linearised consistency of both cones: after the corner return f1 = r1 - a11*dg - a12*dgb
        ' and f2 = r2 - a21*dg - a22*dgb, and both are set to zero.
        Dim a11 As Double = G + eta * K * etaBar
        Dim a12 As Double = G + eta * K * etat
        Dim a21 As Double = G + etat * K * etaBar
        Dim a22 As Double = G + etat * K * etat
        ' Both residuals are evaluated at the trial q and p passed in, before any plastic
        ' correction.
        Dim r1 As Double = q + eta * p - ksi * co
        Dim r2 As Double = q + etat * p - ksi * ct
        ' Expanded, det = G*K*(etat - eta)*(etat - etaBar), so it is zero when etat equals eta or
        ' etaBar.
        Dim det As Double = a11 * a22 - a12 * a21
        c2 = -etat / etaBar
        ' Cramer's rule on the 2x2 system gives the two multipliers; dg goes with the shear cone
        ' and dgb with the tension cone.
        dgb = (a11 * r2 - a21 * r1) / det
        dg = (r1 * a22 - a12 * r2) / det
    End Sub
End Class
