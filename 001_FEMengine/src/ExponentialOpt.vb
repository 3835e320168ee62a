' Implements a Mohr-Coulomb elastoplastic material whose elastic modulus follows a power law in
' the compressive mean stress, for plane-strain and principal-stress finite-element updates. Each
' stress call (CalculationSnPlaneStrain or CalculationSnPrinc) builds an elastic trial stress from
' the committed state and sorts the principal values. It then returns them by one of four cases
' (elastic, main plane, edge, apex), writing results only to Sn, the Temp arrays and the state and
' right fields. The tangent routines read those fields plus the trial stress in sstr, so they
' belong after the stress call and before update(), which commits the Temp arrays and recomputes
' E, G and K from the new mean stress. imposeStressStatePlainStrain runs the same return on a
' given stress and commits at once, while ModifyStrength and changeMaterialsStrength change the
' strength values.
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double
Imports MathNet.Numerics.LinearAlgebra.Factorization

'***************************************
'**        Exponential Model          **
'***************************************
Public Class ExponentialOpt
    Inherits constitutiveLawOpt
    '   Variables per Plane Strain
    '-----------------
    Public ModelType As String = "Exponential"
    ''' <summary>
    ''' Not constant: recomputed by CalcE whenever a state is committed, and G and K are recomputed
    ''' right after it in the constructor, update, ModifyStrength and imposeStressStatePlainStrain.
    ''' </summary>
    Private E As Double 'Elastic Modulus
    Private v As Double 'Poisson's coefficient 

    ''' <summary>
    ''' Derived as E/(2(1+v)), with K = E/(3(1-2v)); example: E = 1000, v = 0.25 gives G = 400 and K
    ''' ≈ 666.7.
    ''' </summary>
    Private G As Double
    Private co As Double
    ''' <summary>
    ''' psi and phi are used only through Math.Sin and Math.Cos, so they are in radians; phi shapes
    ''' the yield function, psi enters only the correction factors dp, dq and dt.
    ''' </summary>
    Private psi As Double
    Private phi As Double  'angoli
    Private K As Double
    ''' <summary>
    ''' Yield threshold for Q2; when co is nonzero Q2 is Q1/|co|, so tol is relative to co, and when
    ''' co is zero it is an absolute stress.
    ''' </summary>
    Private tol As Double = 0.000001 'tolleranza
    ''' <summary>
    ''' Cached trigonometric values; the constructor, ModifyStrength and changeMaterialsStrength
    ''' recompute all three together, and the return mapping reads only these caches.
    ''' </summary>
    Private sinphi As Double
    Private cosphi As Double
    Private sinpsi As Double
    ''' <summary>
    ''' Strength factor currently applied; changeMaterialsStrength multiplies by this value and
    ''' divides by the new one, so starting at 1.0 makes the first call scale from the constructor
    ''' values.
    ''' </summary>
    Public fs As Double = 1.0 'fs start
    ''' <summary>
    ''' Exponent of the stiffness ratio in CalcE.
    ''' </summary>
    Private m As Double = 1.0
    ''' <summary>
    ''' Passed on to hardeningOpt in HSaproxToHS; the stress and tangent routines here do not read
    ''' it.
    ''' </summary>
    Private Eurref As Double 'elastic modulus for unloading-reloading
    ''' <summary>
    ''' With Eref, sets the reference point of CalcE: when -s1 equals sref the ratio is 1 and E
    ''' equals Eref.
    ''' </summary>
    Private sref As Double
    Private Eref As Double

    Private Gc As Double
    Private Kc As Double
    ''' <summary>
    ''' Plastic multipliers of the latest return: dg for the main plane (or the apex or cutoff
    ''' value), dgb for the second plane of an edge return.
    ''' </summary>
    Private dg As Double
    Private dgb As Double
    ''' <summary>
    ''' Return case of the latest stress call: 0 elastic, 1 main plane, 2 edge, 3 apex; the tangent
    ''' routines choose their formula from it and StateLocation reports it.
    ''' </summary>
    Private state As Integer
    ''' <summary>
    ''' For an edge return, True when the second plane is the one built on p and q, False when it is
    ''' built on q and t; the tangent must see the same value the stress call set.
    ''' </summary>
    Private right As Boolean
    ''' <summary>
    ''' When True, each plastic return also compares the returned mean stress with Pt and rebuilds
    ''' the principal values from a volumetric shift; at False that block is skipped.
    ''' </summary>
    Private TensionCUTOFF As Boolean = False
    Private Pt As Double = 0
    ''' <summary>
    ''' Plane-strain layout is 0 xx, 1 yy, 2 xy, 3 zz, and etot(2) holds tensor shear (half the
    ''' engineering value); in the principal path indices 0 to 2 hold principal values. sstr keeps
    ''' the latest trial stress for the tangent.
    ''' </summary>
    Private etot(3), sstr(3), stot(3) As Double
    ''' <summary>
    ''' Committed largest principal and mean stress; pf feeds CalcE in update, so E follows the mean
    ''' stress of the last committed step.
    ''' </summary>
    Private s1f, pf As Double
    ''' <summary>
    ''' Uncommitted results of the latest stress call; only update() copies them into etot, stot,
    ''' s1f and pf, so an increment can be retried from the same committed state.
    ''' </summary>
    Private etotTemp(3), stotTemp(3) As Double
    Private s1Temp, pftemp As Double
    Public wasHardening As Boolean = False

    ''' <summary>
    ''' Builds a hardeningOpt from this material's parameters, giving it Eref/2 as its first
    ''' modulus, and hands it the committed strain, stress and mean stress so it starts from the
    ''' present state; the arrays are passed as they are.
    ''' </summary>
    Function HSaproxToHS()
        Dim GHS As hardeningOpt
        GHS = New hardeningOpt(MATid, Eref / 2, Eurref, m, sref, v, co, phi, psi, Kw)
        GHS.UpdateFromHSaprox(etot, stot, pf)
        Return GHS
    End Function

    ''' <summary>
    ''' Returns a copy through Clone, so callers cannot alter the committed strain; getStress, by
    ''' contrast, hands out the stot array itself.
    ''' </summary>
    Function getetot()

        Return etot.Clone()

    End Function

    '
    Sub New(MATid, ByVal Eref, ByVal m, ByVal sref, ByVal Eurref, ByVal v, ByVal co, ByVal phi, ByVal psi, Kw)

        ' Strength values and their sines and cosines are stored before CalcE below, because CalcE
        ' reads sinphi, cosphi and co.
        Me.Kw = Kw
        Me.MATid = MATid
        Me.co = co
        Me.psi = psi
        Me.phi = phi
        sinphi = Math.Sin(phi)
        cosphi = Math.Cos(phi)
        sinpsi = Math.Sin(psi)

        Me.m = m
        Me.Eurref = Eurref
        Me.Eref = Eref
        Me.sref = sref
        Me.v = v

        ' Initial stiffness is taken at zero stress, where CalcE uses its floor of 0.1·sref; with
        ' sinphi = 0.5, co = 0 and m = 0.5 this gives E = Eref·0.1^0.5 ≈ 0.316·Eref.
        E = CalcE(0)
        G = (E / 2.0) / (1 + v)
        K = (E / 3.0) / (1 - 2 * v)

    End Sub



    Overrides Sub ModifyStrength(ByVal cN As Double, ByVal phiN As Double, ByVal psiN As Double)
        co = cN
        psi = psiN
        phi = phiN
        sinphi = Math.Sin(phi)
        cosphi = Math.Cos(phi)
        sinpsi = Math.Sin(psi)

        Dim d(2) As Double

        ' d is the elastic strain of the committed stress from the isotropic compliance with the
        ' current E, d(2) as engineering shear 2(1+v)·sxy/E, each divided by 10 so it can be
        ' reapplied in ten equal steps.
        d(0) = ((stot(0) - stot(1) * v - stot(3) * v) / E) / 10
        d(1) = ((stot(1) - stot(0) * v - stot(3) * v) / E) / 10
        d(2) = 2.0 * (1 + v) * stot(2) / E / 10

        Dim st(3) As Double

        ' Stress and pf go to zero and E is recomputed at zero stress, so reloading starts from
        ' the stiffness of the unstressed state under the new strength.
        pf = 0.0
        stot(0) = 0.0
        stot(1) = 0.0
        stot(2) = 0.0
        stot(3) = 0.0

        E = CalcE(0)
        G = (E / 2.0) / (1.0 + v)
        K = (E / 3.0) / (1.0 - 2.0 * v)

        ' Each pass returns a tenth of the strain under the new strength and commits it at once
        ' with update(), which also refreshes E, G and K before the next tenth; etot grows by the
        ' full d across the ten passes.
        For i = 1 To 10
            CalculationSnPlaneStrain(d, st)
            update()
        Next

    End Sub

    ''' <summary>
    ''' Stress update for one plane-strain increment: de holds exx, eyy and engineering shear gxy,
    ''' and Sn receives sxx, syy, sxy and szz. Committed stot and etot are read but not written;
    ''' results go to Sn and the Temp fields only.
    ''' </summary>
    Overrides Sub CalculationSnPlaneStrain(ByRef de() As Double, ByRef Sn() As Double)
        ' The zz strain increment is zero in plane strain, so the volumetric increment uses only
        ' de(0) and de(1).
        Dim dvol As Double = de(0) + de(1)
        Dim tr As Double = K * dvol
        Dim ddev(3) As Double
        Dim tempstot(3) As Double
        Dim p, q, t As Double
        Dim pc, qc, tc As Double
        Dim sp(2) As Double
        Dim spd(2, 1) As Double
        Dim repeatedval As Boolean
        Dim F, Q1, Q2, Fb, Fy, D, D1, dF, dp, dq, dt, eps, pmean, K3, dv As Double


        'Prendo le componenti deviatoriche della tensione, ricordando che
        'la normale all'asse J1 è definita nel modo seguente:
        '  (1,1,1,0,0,0)'

        ddev(0) = de(0) - dvol / 3.0
        ddev(1) = de(1) - dvol / 3.0
        ' Halving turns engineering shear into tensor shear; ddev(3) is the deviatoric part of the
        ' zero zz strain, equal to -dvol/3.
        ddev(2) = de(2) / 2.0
        ddev(3) = -dvol / 3.0

        ' Example: de = (0.001, 0, 0), G = 400, K ≈ 666.7 gives dvol 0.001 and ddev(0) ≈ 0.000667,
        ' so tempstot(0) rises by 800·0.000667 + 0.667 ≈ 1.2 and tempstot(3) by 800·(-0.000333) +
        ' 0.667 ≈ 0.4.
        tempstot(0) = stot(0) + (2.0 * G) * ddev(0) + tr
        tempstot(1) = stot(1) + (2.0 * G) * ddev(1) + tr
        tempstot(2) = stot(2) + (2.0 * G) * ddev(2)
        tempstot(3) = stot(3) + (2.0 * G) * ddev(3) + tr

        'Calculation Trial Stress
        sstr(0) = tempstot(0)
        ' sstr keeps the trial stress for CalculationDnPlaneStrain, which derives the trial
        ' principal frame from it.
        sstr(1) = tempstot(1)
        sstr(2) = tempstot(2)
        sstr(3) = tempstot(3)

        ' spec2D gives the two in-plane principal values and their projection columns spd; szz is
        ' already principal, so it becomes the third value.
        Call spec2D(tempstot(0), tempstot(1), tempstot(2), sp, spd, repeatedval)
        sp(2) = tempstot(3)
        Dim s1pos, s1neg, s2pos As Integer
        s1pos = 0
        s1neg = 0
        s2pos = 0
        ' Finds the indices of the largest (s1pos), smallest (s1neg) and middle (s2pos) values, so
        ' the return works on p ≥ q ≥ t and can write each result back to its own slot. Example:
        ' sp = (-50, -200, -100) gives s1pos 0, s1neg 1 and s2pos 2.
        p = sp(s1pos)
        t = sp(s1neg)
        For i = 1 To 2
            If (sp(i) >= p) Then
                s1pos = i
                p = sp(s1pos)
            End If
            If (sp(i) <= t) Then
                s1neg = i
                t = sp(s1neg)
            End If
        Next

        ' s2pos is the index left over by the two tests; it stays 0 when indices 1 and 2 hold the
        ' extremes.
        If (s1pos <> 1 And s1neg <> 1) Then
            s2pos = 1
        End If
        If (s1pos <> 2 And s1neg <> 2) Then
            s2pos = 2
        End If

        q = sp(s2pos)

        ' Mohr-Coulomb function with tension positive. Example: p = -50, t = -200, sinphi = 0.5,
        ' cosphi ≈ 0.866, co = 10 gives F = 150 - 125 = 25 and Q1 ≈ 7.68, so Q2 ≈ 0.77 exceeds tol
        ' and the step is plastic.
        F = p - t + (p + t) * sinphi
        Q1 = F - 2.0 * cosphi * co
        Q2 = Q1

        ' Scaling by |co| makes the yield test relative to co; with co = 0 the raw value is
        ' compared with tol.
        If (co <> 0.0) Then
            Q2 = Q2 / Math.Abs(co)
        End If

        ' Plastic branch: the return to the main plane alone is tried first, then the edge, then
        ' the apex.
        If (Q2 > tol) Then

            'calculation of plastic multiplier
            D = 4.0 * G * (1.0 + sinphi * sinpsi / 3.0) + 4.0 * K * sinphi * sinpsi
            ' The main yield function drops by D for each unit of dg, so dg = Q1/D brings it back
            ' to zero.
            dg = Q1 / D

            ' Corrections per unit dg of the largest, middle and smallest principal values, from
            ' the flow direction set by psi; p is lowered by dp, q and t are raised by dq and dt.
            dp = 2.0 * G * (1.0 + sinpsi / 3.0) + 2.0 * K * sinpsi
            dq = (4.0 * G / 3.0 - 2.0 * K) * sinpsi
            dt = 2.0 * G * (1.0 - sinpsi / 3.0) - 2.0 * K * sinpsi

            pc = p - dp * dg
            qc = q + dq * dg
            tc = t + dt * dg

            ' eps is 1e-6 of the largest returned magnitude, so the ordering test tolerates
            ' round-off.
            eps = Math.Max(Math.Max(Math.Abs(pc), Math.Abs(qc)), Math.Abs(tc)) * 0.000001

            ' The main-plane result is accepted only if it keeps the order pc ≥ qc ≥ tc; otherwise
            ' the stress has passed an edge of the yield surface.
            If (pc + eps >= qc And qc + eps >= tc) Then
                state = 1
            Else
                ' Picks the edge from the trial values: a non-negative value selects the edge
                ' shared with the plane built on p and q (right = True), otherwise the one built
                ' on q and t.
                If (p * (1.0 - sinpsi) - 2.0 * q + t * (1.0 + sinpsi) >= 0.0) Then
                    right = True
                Else
                    right = False
                End If

                dg = 0.0

                If (right = True) Then
                    ' Second yield plane through the chosen edge; dF is the coupling term, the
                    ' change of one plane's function per unit multiplier of the other.
                    Fb = p - q + (p + q) * sinphi
                    dF = 2.0 * G * (1.0 + sinphi + sinpsi - (sinphi * sinpsi / 3.0)) + 4.0 * K * sinphi * sinpsi
                Else
                    Fb = q - t + (q + t) * sinphi
                    dF = 2.0 * G * (1.0 - sinphi - sinpsi - (sinphi * sinpsi / 3.0)) + 4.0 * K * sinphi * sinpsi
                End If

                Fy = Fb - 2.0 * cosphi * co
                D1 = 4.0 * G * (1.0 + sinphi * sinpsi / 3.0) + 4.0 * K * sinphi * sinpsi

                ' Solves [D1 dF; dF D1]·[dg; dgb] = [Q1; Fy] with the explicit inverse. Example:
                ' D1 = 4, dF = 1, Q1 = 6, Fy = 3 gives determinant 15, dg = (24 - 3)/15 = 1.4 and
                ' dgb = (-6 + 12)/15 = 0.4.
                dg = (D1 / (D1 ^ 2 - dF ^ 2)) * Q1 - (dF / (D1 ^ 2 - dF ^ 2)) * Fy
                dgb = -(dF / (D1 ^ 2 - dF ^ 2)) * Q1 + (D1 / (D1 ^ 2 - dF ^ 2)) * Fy

                ' Each multiplier applies its own plane's corrections; for the second plane dt and
                ' dq trade places on the right edge, and dp and dq trade places on the left edge.
                If (right = True) Then
                    pc = p - dp * (dg + dgb)
                    qc = q + dq * dg + dt * dgb
                    tc = t + dt * dg + dq * dgb
                Else
                    pc = p - dp * dg + dq * dgb
                    qc = q + dq * dg - dp * dgb
                    tc = t + dt * (dg + dgb)
                End If

                eps = Math.Max(Math.Max(Math.Abs(pc), Math.Abs(qc)), Math.Abs(tc)) * 0.000001

                ' If the edge result also breaks the order, the stress is returned to the apex of
                ' the surface.
                If (pc + eps >= qc And qc + eps >= tc) Then
                    state = 2
                Else
                    'The Stress State is over the vertex of the Yield Surface
                    If (sinphi = 0.0) Then

                        ' The message only reports; execution then continues into the apex
                        ' formulas, which divide by sinphi.
                        MsgBox("apex return not possible.")

                    End If
                    If (sinpsi = 0.0) Then

                        MsgBox("apex return not possible.")

                    End If

                    ' At the apex p = q = t, so the yield function reduces to 2p·sinphi -
                    ' 2co·cosphi = 0, giving co·cosphi/sinphi for all three; example: co = 10, phi
                    ' = 30° gives about 17.32.
                    state = 3

                    pc = cosphi / sinphi * co
                    qc = cosphi / sinphi * co
                    tc = cosphi / sinphi * co

                    ' dg is reset for the apex case; the principal values set just above do not
                    ' depend on it.
                    dg = (-cosphi / sinphi * co + tr) / K

                End If

            End If

            ' The shift K3·dg equals pmean - Pt, so the shifted values have mean exactly Pt; if
            ' that point still violates the yield function, the plastic corrections are combined
            ' with the shift.
            If (TensionCUTOFF) Then
                If (pc + qc + tc) / 3.0 - Pt <> 0.0 Then
                    pmean = (p + q + t) / 3.0
                    dg = (pmean - Pt) / 3.0 / K
                    K3 = 3.0 * K
                    pc = p - K3 * dg
                    qc = q - K3 * dg
                    tc = t - K3 * dg
                    If (pc - tc + (pc + tc) * sinphi - 2.0 * cosphi * co > tol) Then
                        pc = p - dp * dg - K3 * dgb
                        qc = q + dq * dg - K3 * dgb
                        tc = t + dt * dg - K3 * dgb
                        If (pc + eps >= qc And qc + eps >= tc) Then

                            If (right = True) Then
                                pc = p - dp * (dg + dgb) - K3 * dv
                                qc = q + dq * dg + dt * dgb - K3 * dv
                                tc = t + dt * dg + dq * dgb - K3 * dv
                            Else
                                pc = p - dp * dg + dq * dgb - K3 * dv
                                qc = q + dq * dg - dp * dgb - K3 * dv
                                tc = t + dt * (dg + dgb) - K3 * dv
                            End If

                        End If
                    End If
                End If
            End If

            ' Each returned value goes back to the index it came from so the reconstruction below
            ' pairs it with its own projection; s1Temp and pftemp keep the largest and mean values
            ' for update().
            s1Temp = pc
            pftemp = (pc + qc + tc) / 3.0
            dvol = (pc + qc + tc) / 3.0
            sp(s1pos) = pc
            sp(s1neg) = tc
            sp(s2pos) = qc

            ' Rebuilds the Cartesian in-plane stress as the sum of principal value times
            ' projection, each spd column holding (xx, yy, xy); szz is principal already.
            Sn(0) = sp(0) * spd(0, 0) + sp(1) * spd(0, 1)
            Sn(1) = sp(0) * spd(1, 0) + sp(1) * spd(1, 1)
            Sn(2) = sp(0) * spd(2, 0) + sp(1) * spd(2, 1)
            Sn(3) = sp(2)


            'Update of Trial State
            stotTemp(0) = Sn(0)
            stotTemp(1) = Sn(1)
            stotTemp(2) = Sn(2)
            stotTemp(3) = Sn(3)

            dvol = dvol / 3.0 / K

            'Update of Total Strain
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            ' Tensor shear: half the engineering increment, matching etot's layout; the zz strain
            ' carries over unchanged since plane strain gives it no increment.
            etotTemp(2) = etot(2) + de(2) / 2.0
            etotTemp(3) = etot(3)

            'Indicator that Yielded has Occured
            IsYielded = True

        Else

            ' Elastic step: the trial stress is kept, but its largest and mean values still go to
            ' s1Temp and pftemp so update() refreshes E.
            s1Temp = p
            pftemp = (p + q + t) / 3.0

            'The Stress State is Inside the Yield Surface (Elastic)

            state = 0

            Sn(0) = tempstot(0)
            Sn(1) = tempstot(1)
            Sn(2) = tempstot(2)
            Sn(3) = tempstot(3)

            'Update of Trial State
            stotTemp(0) = Sn(0)
            stotTemp(1) = Sn(1)
            stotTemp(2) = Sn(2)
            stotTemp(3) = Sn(3)

            'Update of Total Strain
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(2) = etot(2) + de(2) / 2.0
            etotTemp(3) = etot(3)

            IsYielded = False
        End If

    End Sub

    ''' <summary>
    ''' Fills the 3x3 in-plane elastic matrix 2G·DEVPRJ + K·SOPID⊗SOPID from the G and K of the last
    ''' commit, whatever the return case of the last step.
    ''' </summary>
    Overrides Sub CalculationDnPlaneStrainElastic(ByRef Dn(,) As Double)

        For i = 0 To 2
            For j = 0 To 2
                Dn(i, j) = 2.0 * G * ConstantValues.DEVPRJ(i, j) +
                           K * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)

            Next
        Next

    End Sub


    ''' <summary>
    ''' Tangent for the last CalculationSnPlaneStrain call, built from its sstr, stotTemp, state and
    ''' right and from the current E, G and K, so it must run after that call and before update()
    ''' changes the moduli. It takes the principal frame from the trial elastic strain, builds the
    ''' principal tangent modD for the active case and maps it back to Cartesian axes.
    ''' </summary>
    Overrides Sub CalculationDnPlaneStrain(ByRef Dn(,) As Double)

        Dim repeatedEigval As Boolean
        Dim s(3) As Double

        'Internal Parameters
        s(0) = (sstr(0) - sstr(1) * v - sstr(3) * v) / E 'Stress Direction 1
        s(1) = (sstr(1) - sstr(0) * v - sstr(3) * v) / E 'Stress Direction 2
        ' Trial elastic strain from the isotropic compliance; s(2) = (1+v)·sxy/E is tensor shear,
        ' half of the engineering value.
        s(2) = (1.0 + v) * sstr(2) / E
        s(3) = (sstr(3) - sstr(0) * v - sstr(1) * v) / E 'Stress Direction 3

        ' Elastic steps get the same matrix as CalculationDnPlaneStrainElastic.
        If (state = 0) Then
            'Elastic Behaviour
            For i = 0 To 2
                For j = 0 To 2
                    Dn(i, j) = 2.0 * G * ConstantValues.DEVPRJ(i, j) +
                               K * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)

                Next
            Next
            Return
        End If

        Dim modD(2, 2) As Double

        ' Shorthands: tempG = 2G, tempK = 4G, tempL = 2K, temp05 = 2G/3, temp07 = 4G/3.
        Dim tempG As Double = 2.0 * G
        Dim tempK As Double = 4.0 * G
        Dim tempL As Double = 2.0 * K

        Dim temp02 As Double = 2.0 * cosphi
        Dim temp03 As Double = temp02 * temp02
        Dim temp05 As Double = 2.0 * G / 3.0
        Dim temp07 As Double = 4.0 * G / 3.0

        Dim vector(2) As Double
        Dim tempEigV(2) As Double
        Dim eigvx(2, 1) As Double

        'Calculate Eigenvalues and Eigenvectors of StressTensor
        Call spec2D(s(0), s(1), s(2), tempEigV, eigvx, repeatedEigval)
        ' With isotropic elasticity the trial strain and trial stress share principal axes, and
        ' the return keeps those axes, so projecting stotTemp onto eigvx gives the updated
        ' principal values; the xy term is doubled because both xy and yx entries contribute.
        tempEigV(2) = s(3)

        vector(0) = stotTemp(0) * eigvx(0, 0) + stotTemp(1) * eigvx(1, 0) + 2.0 * stotTemp(2) * eigvx(2, 0)
        vector(1) = stotTemp(0) * eigvx(0, 1) + stotTemp(1) * eigvx(1, 1) + 2.0 * stotTemp(2) * eigvx(2, 1)
        vector(2) = stotTemp(3)

        'Identification Principal Direction Stress
        Dim maxp, maxn, medp As Integer
        Dim Spmax, Spmin As Double
        maxp = 0
        maxn = 0
        medp = 0
        ' Same max, min and middle search as in the stress update, so modD rows line up with the
        ' sorted values.
        Spmax = vector(maxp)
        Spmin = vector(maxn)
        For ii = 1 To 2
            If (vector(ii) >= Spmax) Then
                maxp = ii
                Spmax = vector(maxp)
            End If
            If (vector(ii) <= Spmin) Then
                maxn = ii
                Spmin = vector(maxn)
            End If
        Next
        If (maxp <> 1 And maxn <> 1) Then
            medp = 1
        End If
        If (maxp <> 2 And maxn <> 2) Then
            medp = 2
        End If

        ' Edge tangent: a11 to a22 are the negated matrix of the 2x2 system solved in the return,
        ' temp is one over its determinant, and shear, tensC and p2 equal dp, dq and dt of the
        ' return.
        If (state = 2) Then
            'Evaluation Plastic Multipliers
            'TWOSURFACE
            Dim p1 As Double = sinphi * sinpsi

            Dim D1 As Double = tempK * (1.0 + 1.0 / 3.0 * p1) + 4.0 * K * p1
            Dim G1 As Double
            If (right = True) Then
                G1 = tempG * (1.0 + sinphi + sinpsi - 1.0 / 3.0 * p1) + 4.0 * K * p1
            Else
                G1 = tempG * (1.0 - sinphi - sinpsi - 1.0 / 3.0 * p1) + 4.0 * K * p1
            End If

            Dim a11 As Double = -D1
            Dim a12 As Double = -G1
            Dim a21 As Double = -G1
            Dim a22 As Double = -D1

            Dim shear As Double = tempG * (1.0 + 1.0 / 3.0 * sinpsi) + tempL * sinpsi
            Dim tensC As Double = (temp07 - tempL) * sinpsi
            Dim p2 As Double = tempG * (1.0 - 1.0 / 3.0 * sinpsi) - tempL * sinpsi
            Dim temp As Double = 1.0 / (a11 * a22 - a12 * a21)

            If (right = True) Then
                ' Each entry is the elastic value (K + 4G/3 on the diagonal, K - 2G/3 off it) plus
                ' the plastic correction for that pair of principal directions, placed by maxp,
                ' medp and maxn.
                modD(maxp, maxp) = K + temp07 + shear * (-a12 + a22 + a11 - a21) * (tempG + (tempL + temp05) * sinphi) * temp
                modD(maxp, medp) = K - temp05 + shear * (tempG * (a12 - a11) + ((-a12 + a22 + a11 - a21) * (tempL + temp05) + (a21 - a22) * tempG) * sinphi) * temp
                modD(maxp, maxn) = K - temp05 + shear * (tempG * (a21 - a22) + ((-a12 + a22 + a11 - a21) * (tempL + temp05) + (a12 - a11) * tempG) * sinphi) * temp

                modD(medp, maxp) = K - temp05 + (tensC * (a12 - a22) + p2 * (a21 - a11)) * (tempG + (tempL + temp05) * sinphi) * temp
                modD(medp, medp) = K + temp07 + (tensC * ((tempL * (a12 - a22) + (a12 * temp05 + a22 * temp07)) * sinphi - a12 * tempG) + p2 * (a11 * tempG + (tempL * (a21 - a11) - (a11 * temp05 + a21 * temp07)) * sinphi)) * temp
                modD(medp, maxn) = K - temp05 + (tensC * ((tempL * (a12 - a22) - (a22 * temp05 + a12 * temp07)) * sinphi + a22 * tempG) + p2 * ((tempL * (a21 - a11) + (a11 * temp07 + a21 * temp05)) * sinphi - a21 * tempG)) * temp

                modD(maxn, maxp) = K - temp05 + (tensC * (a21 - a11) + p2 * (a12 - a22)) * ((tempL + temp05) * sinphi + tempG) * temp
                modD(maxn, medp) = K - temp05 + (tensC * ((tempL * (a21 - a11) - (a21 * temp07 + a11 * temp05)) * sinphi + a11 * tempG) + p2 * ((tempL * (a12 - a22) + (a12 * temp05 + a22 * temp07)) * sinphi - a12 * tempG)) * temp
                modD(maxn, maxn) = K + temp07 + (tensC * ((tempL * (a21 - a11) + (a11 * temp07 + a21 * temp05)) * sinphi - a21 * tempG) + p2 * ((tempL * (a12 - a22) - (a12 * temp07 + a22 * temp05)) * sinphi + a22 * tempG)) * temp
            Else
                modD(maxp, maxp) = K + temp07 + (shear * ((tempL * (a22 - a12) + (a12 * temp07 + a22 * temp05)) * sinphi + a22 * tempG) + tensC * ((tempL * (a21 - a11) + (a11 * temp07 + a21 * temp05)) * sinphi + a21 * tempG)) * temp
                modD(maxp, medp) = K - temp05 + (shear * ((tempL * (a22 - a12) - (a12 * temp05 + a22 * temp07)) * sinphi - a12 * tempG) + tensC * ((tempL * (a21 - a11) - (a11 * temp05 + a21 * temp07)) * sinphi - a11 * tempG)) * temp
                modD(maxp, maxn) = K - temp05 + (shear * (a22 - a12) + tensC * (a21 - a11)) * ((tempL + temp05) * sinphi - tempG) * temp

                modD(medp, maxp) = K - temp05 + (shear * ((tempL * (a11 - a21) - (a11 * temp07 + a21 * temp05)) * sinphi - a21 * tempG) + tensC * ((tempL * (a12 - a22) - (a12 * temp07 + a22 * temp05)) * sinphi - a22 * tempG)) * temp
                modD(medp, medp) = K + temp07 + (shear * ((tempL * (a11 - a21) + (a11 * temp05 + a21 * temp07)) * sinphi + a11 * tempG) + tensC * ((tempL * (a12 - a22) + (a12 * temp05 + a22 * temp07)) * sinphi + a12 * tempG)) * temp
                modD(medp, maxn) = K - temp05 + (shear * (a11 - a21) + tensC * (a12 - a22)) * ((tempL + temp05) * sinphi - tempG) * temp

                modD(maxn, maxp) = K - temp05 + p2 * ((tempL * (a12 - a22 - a11 + a21) + (a11 - a12) * temp07 + (a21 - a22) * temp05) * sinphi + (a21 - a22) * tempG) * temp
                modD(maxn, medp) = K - temp05 + p2 * ((tempL * (a12 - a22 - a11 + a21) + (a12 - a11) * temp05 + (a22 - a21) * temp07) * sinphi + (a12 - a11) * tempG) * temp
                modD(maxn, maxn) = K + temp07 + p2 * (a12 - a22 - a11 + a21) * ((tempL + temp05) * sinphi - tempG) * temp
            End If

        ElseIf (state = 1) Then
            ' Main-plane tangent: alp1 to alp3 are dp, dq and dt divided by -D1, and each entry is
            ' the elastic value plus a rank-one correction scaled by sinphi.
            Dim p1 As Double = sinphi * sinpsi
            Dim D1 As Double = tempK * (1.0 + 1.0 / 3.0 * p1) + 4.0 * K * p1
            Dim dlod1 As Double = -D1

            Dim alp1 As Double = (tempG * (1.0 + 1.0 / 3.0 * sinpsi) + tempL * sinpsi) / dlod1
            Dim alp2 As Double = (tempK * 1.0 / 3.0 - tempL) * sinpsi / dlod1
            Dim alp3 As Double = (tempG * (1.0 - 1.0 / 3.0 * sinpsi) - tempL * sinpsi) / dlod1

            modD(maxp, maxp) = tempG * (2.0 / 3.0 + alp1 * (1.0 + 1.0 / 3.0 * sinphi)) + K * (1.0 + 2.0 * alp1 * sinphi)
            modD(maxp, medp) = 1.0 / 3.0 * (3.0 * K - tempG) * (1.0 + 2.0 * alp1 * sinphi)
            modD(maxp, maxn) = tempG * (-1.0 / 3.0 - alp1 * (1.0 - 1.0 / 3.0 * sinphi)) + K * (1.0 + 2.0 * alp1 * sinphi)

            modD(medp, maxp) = tempG * (-1.0 / 3.0 - alp2 * (1.0 + 1.0 / 3.0 * sinphi)) + K * (1.0 - 2.0 * alp2 * sinphi)
            modD(medp, medp) = tempK * 1.0 / 3.0 * (1.0 + alp2 * sinphi) + K * (1.0 - 2.0 * alp2 * sinphi)
            modD(medp, maxn) = tempG * (-1.0 / 3.0 + alp2 * (1.0 - 1.0 / 3.0 * sinphi)) + K * (1.0 - 2.0 * alp2 * sinphi)

            modD(maxn, maxp) = tempG * (-1.0 / 3.0 - alp3 * (1.0 + 1.0 / 3.0 * sinphi)) + K * (1.0 - 2.0 * alp3 * sinphi)
            modD(maxn, medp) = 1.0 / 3.0 * (3.0 * K - tempG) * (1.0 - 2.0 * alp3 * sinphi)
            modD(maxn, maxn) = tempG * (2.0 / 3.0 + alp3 * (1.0 - 1.0 / 3.0 * sinphi)) + K * (1.0 - 2.0 * alp3 * sinphi)

        End If

        ' For state 3 neither case block runs, so modD stays zero; only the in-plane block at
        ' indices 0 and 1 enters Dn below.
        If (repeatedEigval) Then
            'Eigenvalues Repeated
            For i = 0 To 2
                For j = 0 To 2
                    ' Equal in-plane eigenvalues leave the projections undefined, so an isotropic
                    ' form from modD(0,0) and modD(0,1) is used.
                    Dn(i, j) = (modD(0, 0) - modD(0, 1)) * ConstantValues.FOID(i, j) +
                               modD(0, 1) * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)
                Next
            Next
        Else
            ' ratio is the change of principal stress over the change of principal strain between
            ' the two in-plane directions and gives the stiffness of rotating axes. Example:
            ' stresses -50 and -200 with strains -0.001 and -0.004 give 150/0.003 = 50000.
            Dim ratio As Double = (vector(0) - vector(1)) / (tempEigV(0) - tempEigV(1))
            For i = 0 To 2
                For j = 0 To 2
                    Dn(i, j) = ratio * (ConstantValues.FOID(i, j) - eigvx(i, 0) * eigvx(j, 0) - eigvx(i, 1) * eigvx(j, 1)) +
                               modD(0, 0) * eigvx(i, 0) * eigvx(j, 0) + modD(0, 1) * eigvx(i, 0) * eigvx(j, 1) +
                               modD(1, 0) * eigvx(i, 1) * eigvx(j, 0) + modD(1, 1) * eigvx(i, 1) * eigvx(j, 1)
                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' Same inputs and assembly as CalculationDnPlaneStrain, but only state 2 has a case block; for
    ''' states 1 and 3 modD stays zero and Dn reduces to the ratio term, or to zero when the
    ''' eigenvalues repeat.
    ''' </summary>
    Sub CalculationDnPlaneStrainFDif(ByRef Dn(,) As Double)

        Dim repeatedEigval As Boolean
        Dim s(3) As Double

        'Internal Parameters
        s(0) = (sstr(0) - sstr(1) * v - sstr(3) * v) / E 'Stress Direction 1
        s(1) = (sstr(1) - sstr(0) * v - sstr(3) * v) / E 'Stress Direction 2
        s(2) = (1.0 + v) * sstr(2) / E
        s(3) = (sstr(3) - sstr(0) * v - sstr(1) * v) / E 'Stress Direction 3

        If (state = 0) Then
            'Elastic Behaviour
            For i = 0 To 2
                For j = 0 To 2
                    Dn(i, j) = 2.0 * G * ConstantValues.DEVPRJ(i, j) +
                               K * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)

                Next
            Next
            Return
        End If

        Dim modD(2, 2) As Double

        Dim tempG As Double = 2.0 * G
        Dim tempK As Double = 4.0 * G
        Dim tempL As Double = 2.0 * K

        Dim temp02 As Double = 2.0 * cosphi
        Dim temp03 As Double = temp02 * temp02
        Dim temp05 As Double = 2.0 * G / 3.0
        Dim temp07 As Double = 4.0 * G / 3.0

        Dim vector(2) As Double
        Dim tempEigV(2) As Double
        Dim eigvx(2, 1) As Double

        'Calculate Eigenvalues and Eigenvectors of StressTensor
        Call spec2D(s(0), s(1), s(2), tempEigV, eigvx, repeatedEigval)
        tempEigV(2) = s(3)

        vector(0) = stotTemp(0) * eigvx(0, 0) + stotTemp(1) * eigvx(1, 0) + 2.0 * stotTemp(2) * eigvx(2, 0)
        vector(1) = stotTemp(0) * eigvx(0, 1) + stotTemp(1) * eigvx(1, 1) + 2.0 * stotTemp(2) * eigvx(2, 1)
        vector(2) = stotTemp(3)

        'Identification Principal Direction Stress
        Dim maxp, maxn, medp As Integer
        Dim Spmax, Spmin As Double
        maxp = 0
        maxn = 0
        medp = 0
        Spmax = vector(maxp)
        Spmin = vector(maxn)
        For ii = 1 To 2
            If (vector(ii) >= Spmax) Then
                maxp = ii
                Spmax = vector(maxp)
            End If
            If (vector(ii) <= Spmin) Then
                maxn = ii
                Spmin = vector(maxn)
            End If
        Next
        If (maxp <> 1 And maxn <> 1) Then
            medp = 1
        End If
        If (maxp <> 2 And maxn <> 2) Then
            medp = 2
        End If

        ' These formulas match the state-2 block of CalculationDnPlaneStrain term for term; a
        ' change to one should be made in both.
        If (state = 2) Then
            'Evaluation Plastic Multipliers
            'TWOSURFACE
            Dim p1 As Double = sinphi * sinpsi

            Dim D1 As Double = tempK * (1.0 + 1.0 / 3.0 * p1) + 4.0 * K * p1
            Dim G1 As Double
            If (right = True) Then
                G1 = tempG * (1.0 + sinphi + sinpsi - 1.0 / 3.0 * p1) + 4.0 * K * p1
            Else
                G1 = tempG * (1.0 - sinphi - sinpsi - 1.0 / 3.0 * p1) + 4.0 * K * p1
            End If

            Dim a11 As Double = -D1
            Dim a12 As Double = -G1
            Dim a21 As Double = -G1
            Dim a22 As Double = -D1

            Dim shear As Double = tempG * (1.0 + 1.0 / 3.0 * sinpsi) + tempL * sinpsi
            Dim tensC As Double = (temp07 - tempL) * sinpsi
            Dim p2 As Double = tempG * (1.0 - 1.0 / 3.0 * sinpsi) - tempL * sinpsi
            Dim temp As Double = 1.0 / (a11 * a22 - a12 * a21)

            If (right = True) Then
                modD(maxp, maxp) = K + temp07 + shear * (-a12 + a22 + a11 - a21) * (tempG + (tempL + temp05) * sinphi) * temp
                modD(maxp, medp) = K - temp05 + shear * (tempG * (a12 - a11) + ((-a12 + a22 + a11 - a21) * (tempL + temp05) + (a21 - a22) * tempG) * sinphi) * temp
                modD(maxp, maxn) = K - temp05 + shear * (tempG * (a21 - a22) + ((-a12 + a22 + a11 - a21) * (tempL + temp05) + (a12 - a11) * tempG) * sinphi) * temp

                modD(medp, maxp) = K - temp05 + (tensC * (a12 - a22) + p2 * (a21 - a11)) * (tempG + (tempL + temp05) * sinphi) * temp
                modD(medp, medp) = K + temp07 + (tensC * ((tempL * (a12 - a22) + (a12 * temp05 + a22 * temp07)) * sinphi - a12 * tempG) + p2 * (a11 * tempG + (tempL * (a21 - a11) - (a11 * temp05 + a21 * temp07)) * sinphi)) * temp
                modD(medp, maxn) = K - temp05 + (tensC * ((tempL * (a12 - a22) - (a22 * temp05 + a12 * temp07)) * sinphi + a22 * tempG) + p2 * ((tempL * (a21 - a11) + (a11 * temp07 + a21 * temp05)) * sinphi - a21 * tempG)) * temp

                modD(maxn, maxp) = K - temp05 + (tensC * (a21 - a11) + p2 * (a12 - a22)) * ((tempL + temp05) * sinphi + tempG) * temp
                modD(maxn, medp) = K - temp05 + (tensC * ((tempL * (a21 - a11) - (a21 * temp07 + a11 * temp05)) * sinphi + a11 * tempG) + p2 * ((tempL * (a12 - a22) + (a12 * temp05 + a22 * temp07)) * sinphi - a12 * tempG)) * temp
                modD(maxn, maxn) = K + temp07 + (tensC * ((tempL * (a21 - a11) + (a11 * temp07 + a21 * temp05)) * sinphi - a21 * tempG) + p2 * ((tempL * (a12 - a22) - (a12 * temp07 + a22 * temp05)) * sinphi + a22 * tempG)) * temp
            Else
                modD(maxp, maxp) = K + temp07 + (shear * ((tempL * (a22 - a12) + (a12 * temp07 + a22 * temp05)) * sinphi + a22 * tempG) + tensC * ((tempL * (a21 - a11) + (a11 * temp07 + a21 * temp05)) * sinphi + a21 * tempG)) * temp
                modD(maxp, medp) = K - temp05 + (shear * ((tempL * (a22 - a12) - (a12 * temp05 + a22 * temp07)) * sinphi - a12 * tempG) + tensC * ((tempL * (a21 - a11) - (a11 * temp05 + a21 * temp07)) * sinphi - a11 * tempG)) * temp
                modD(maxp, maxn) = K - temp05 + (shear * (a22 - a12) + tensC * (a21 - a11)) * ((tempL + temp05) * sinphi - tempG) * temp

                modD(medp, maxp) = K - temp05 + (shear * ((tempL * (a11 - a21) - (a11 * temp07 + a21 * temp05)) * sinphi - a21 * tempG) + tensC * ((tempL * (a12 - a22) - (a12 * temp07 + a22 * temp05)) * sinphi - a22 * tempG)) * temp
                modD(medp, medp) = K + temp07 + (shear * ((tempL * (a11 - a21) + (a11 * temp05 + a21 * temp07)) * sinphi + a11 * tempG) + tensC * ((tempL * (a12 - a22) + (a12 * temp05 + a22 * temp07)) * sinphi + a12 * tempG)) * temp
                modD(medp, maxn) = K - temp05 + (shear * (a11 - a21) + tensC * (a12 - a22)) * ((tempL + temp05) * sinphi - tempG) * temp

                modD(maxn, maxp) = K - temp05 + p2 * ((tempL * (a12 - a22 - a11 + a21) + (a11 - a12) * temp07 + (a21 - a22) * temp05) * sinphi + (a21 - a22) * tempG) * temp
                modD(maxn, medp) = K - temp05 + p2 * ((tempL * (a12 - a22 - a11 + a21) + (a12 - a11) * temp05 + (a22 - a21) * temp07) * sinphi + (a12 - a11) * tempG) * temp
                modD(maxn, maxn) = K + temp07 + p2 * (a12 - a22 - a11 + a21) * ((tempL + temp05) * sinphi - tempG) * temp
            End If

        End If

        If (repeatedEigval) Then
            'Eigenvalues Repeated
            For i = 0 To 2
                For j = 0 To 2
                    Dn(i, j) = (modD(0, 0) - modD(0, 1)) * ConstantValues.FOID(i, j) +
                               modD(0, 1) * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)
                Next
            Next
        Else
            Dim ratio As Double = (vector(0) - vector(1)) / (tempEigV(0) - tempEigV(1))
            For i = 0 To 2
                For j = 0 To 2
                    Dn(i, j) = ratio * (ConstantValues.FOID(i, j) - eigvx(i, 0) * eigvx(j, 0) - eigvx(i, 1) * eigvx(j, 1)) +
                               modD(0, 0) * eigvx(i, 0) * eigvx(j, 0) + modD(0, 1) * eigvx(i, 0) * eigvx(j, 1) +
                               modD(1, 0) * eigvx(i, 1) * eigvx(j, 0) + modD(1, 1) * eigvx(i, 1) * eigvx(j, 1)
                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' Stress update with de as three principal strain increments and Sn as three principal
    ''' stresses; no rotation is done, but the same return cases as CalculationSnPlaneStrain apply
    ''' and results again go only to Sn and the Temp fields.
    ''' </summary>
    Overrides Sub CalculationSnPrinc(ByRef de() As Double, ByRef Sn() As Double)

        Dim tempstot(2) As Double
        Dim p, q, t As Double
        Dim pc, qc, tc As Double
        Dim s1pos, s1neg, s2pos As Integer
        Dim ptemp As Double
        Dim D, D1, Fb, Fy, dF, dp, dq, dt, eps, pmean, K3, dv As Double

        ' mtemp and ltemp are the diagonal and off-diagonal entries of the isotropic elastic
        ' matrix; example: E = 1000, v = 0.25 gives 1200 and 400.
        Dim mtemp As Double = (1.0 - v) / (1.0 + v) / (1.0 - 2.0 * v) * E
        Dim ltemp As Double = v / (1.0 + v) / (1.0 - 2.0 * v) * E

        'Calculation Trial Stress
        tempstot(0) = stot(0) + mtemp * de(0) + ltemp * de(1) + ltemp * de(2)
        tempstot(1) = stot(1) + ltemp * de(0) + mtemp * de(1) + ltemp * de(2)
        tempstot(2) = stot(2) + ltemp * de(0) + ltemp * de(1) + mtemp * de(2)

        ' Mean trial stress; it sets dg in the apex case below.
        ptemp = (tempstot(0) + tempstot(1) + tempstot(2)) / 3

        s1pos = 0
        s1neg = 0
        s2pos = 0
        p = tempstot(s1pos)
        t = tempstot(s1neg)

        'Identificazione auto valori ( I possibili casi sono tre)
        For i = 1 To 2
            If (tempstot(i) >= p) Then
                s1pos = i
                p = tempstot(s1pos)
            End If
            If (tempstot(i) <= t) Then
                s1neg = i
                t = tempstot(s1neg)
            End If
        Next

        If (s1pos <> 1 And s1neg <> 1) Then
            s2pos = 1
        End If
        If (s1pos <> 2 And s1neg <> 2) Then
            s2pos = 2
        End If

        q = tempstot(s2pos)

        'SUPERFICIE DI SNERVAMENTO
        Dim F As Double = p - t + (p + t) * sinphi
        Dim shear As Double = F - 2.0 * cosphi * co
        Dim Q2 As Double = shear

        If (co <> 0.0) Then
            Q2 = Q2 / Math.Abs(co)
        End If

        If (Q2 > tol) Then

            'calculation of plastic multiplier
            D = 4.0 * G * (1.0 + sinphi * sinpsi / 3.0) + 4.0 * K * sinphi * sinpsi
            ' Same main-plane step as in the plane-strain routine, with shear holding the value
            ' called Q1 there.
            dg = shear / D

            dp = 2.0 * G * (1.0 + sinpsi / 3.0) + 2.0 * K * sinpsi
            dq = (4.0 * G / 3.0 - 2.0 * K) * sinpsi
            dt = 2.0 * G * (1.0 - sinpsi / 3.0) - 2.0 * K * sinpsi

            pc = p - dp * dg
            qc = q + dq * dg
            tc = t + dt * dg

            eps = Math.Max(Math.Max(Math.Abs(pc), Math.Abs(qc)), Math.Abs(tc)) * 0.000001

            If (pc + eps >= qc And qc + eps >= tc) Then
                state = 1
            Else
                If (p * (1.0 - sinpsi) - 2.0 * q + t * (1.0 + sinpsi) >= 0.0) Then
                    right = True
                Else
                    right = False
                End If

                dg = 0.0

                If right = True Then
                    Fb = p - q + (p + q) * sinphi
                    dF = 2.0 * G * (1.0 + sinphi + sinpsi - sinphi * sinpsi / 3.0) + 4.0 * K * sinphi * sinpsi
                Else
                    Fb = q - t + (q + t) * sinphi
                    dF = 2.0 * G * (1.0 - sinphi - sinpsi - sinphi * sinpsi / 3.0) + 4.0 * K * sinphi * sinpsi
                End If

                Fy = Fb - 2.0 * cosphi * co
                D1 = 4.0 * G * (1.0 + sinphi * sinpsi / 3.0) + 4.0 * K * sinphi * sinpsi

                dg = (D1 / (D1 ^ 2 - dF ^ 2)) * shear - (dF / (D1 ^ 2 - dF ^ 2)) * Fy
                dgb = -(dF / (D1 ^ 2 - dF ^ 2)) * shear + (D1 / (D1 ^ 2 - dF ^ 2)) * Fy

                If (right = True) Then
                    pc = p - dp * (dg + dgb)
                    qc = q + dq * dg + dt * dgb
                    tc = t + dt * dg + dq * dgb
                Else
                    pc = p - dp * dg + dq * dgb
                    qc = q + dq * dg - dp * dgb
                    tc = t + dt * (dg + dgb)
                End If

                eps = Math.Max(Math.Max(Math.Abs(pc), Math.Abs(qc)), Math.Abs(tc)) * 0.000001

                If (pc + eps >= qc And qc + eps >= tc) Then
                    state = 2
                Else

                    'The Stress State is over the vertex of the Yield Surface
                    If (sinphi = 0.0) Then

                        MsgBox("apex return not possible.")

                    End If
                    If (sinpsi = 0.0) Then

                        MsgBox("apex return not possible.")

                    End If
                    '3. SET FINAL COORDINATES OF APEX
                    state = 3

                    pc = cosphi / sinphi * co
                    qc = cosphi / sinphi * co
                    tc = cosphi / sinphi * co

                    dg = (-cosphi / sinphi * co + ptemp) / K

                End If
            End If

            ' Same tension-cutoff block as the plane-strain routine, run only when TensionCUTOFF
            ' is True.
            If (TensionCUTOFF = True) Then
                If ((pc + qc + tc) / 3.0 - Pt <> 0.0) Then

                    pmean = (p + q + t) / 3.0
                    dg = (pmean - Pt) / 3.0 / K
                    K3 = 3.0 * K
                    pc = p - K3 * dg
                    qc = q - K3 * dg
                    tc = t - K3 * dg

                    If (pc - tc + (pc + tc) * sinphi - 2.0 * cosphi * co > tol) Then

                        pc = p - dp * dg - K3 * dgb
                        qc = q + dq * dg - K3 * dgb
                        tc = t + dt * dg - K3 * dgb

                        If (pc + eps >= qc And qc + eps >= tc) Then
                            If (right = True) Then

                                pc = p - dp * (dg + dgb) - K3 * dv
                                qc = q + dq * dg + dt * dgb - K3 * dv
                                tc = t + dt * dg + dq * dgb - K3 * dv

                            Else
                                pc = p - dp * dg + dq * dgb - K3 * dv
                                qc = q + dq * dg - dp * dgb - K3 * dv
                                tc = t + dt * (dg + dgb) - K3 * dv

                            End If

                        End If

                    End If

                End If
            End If

            s1Temp = pc
            pftemp = (pc + qc + tc) / 3.0
            ' Values are written back by index, so Sn(i) keeps the direction of de(i) rather than
            ' sorted order.
            tempstot(s1pos) = pc
            tempstot(s1neg) = tc
            tempstot(s2pos) = qc

            'Update of Trial State
            Sn(0) = tempstot(0)
            Sn(1) = tempstot(1)
            Sn(2) = tempstot(2)
            ' Only indices 0 to 2 of stotTemp and etotTemp are set here; update() still copies
            ' index 3, which keeps whatever it held before.
            stotTemp(0) = Sn(0)
            stotTemp(1) = Sn(1)
            stotTemp(2) = Sn(2)

            'Update of Total Strain 
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            ' No halving here: principal increments carry no shear, so de(2) is a normal
            ' component.
            etotTemp(2) = etot(2) + de(2)

            'Indicator that Yielded has Occured
            IsYielded = True

        Else

            s1Temp = p
            pftemp = (p + q + t) / 3.0

            'The Stress State is Inside the Yield Surface (Elastic)
            state = 0

            'Update of Trial State
            Sn(0) = tempstot(0)
            Sn(1) = tempstot(1)
            Sn(2) = tempstot(2)
            stotTemp(0) = Sn(0)
            stotTemp(1) = Sn(1)
            stotTemp(2) = Sn(2)

            'Update of Total Strain
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(2) = etot(2) + de(2)

            IsYielded = False

        End If

    End Sub

    ''' <summary>
    ''' Isotropic elastic matrix in principal axes, mtemp on the diagonal and ltemp off it, returned
    ''' for every step whatever the return case; mtemp1 = 1 leaves the values unchanged.
    ''' </summary>
    Overrides Sub CalculationDnPrinc(ByRef Dn(,) As Double)

        Dim mtemp As Double

        mtemp = (1 - v) / (1 + v) / (1.0 - 2.0 * v) * E
        Dim ltemp As Double = v / (1 + v) / (1.0 - 2.0 * v) * E
        Dim mtemp1 As Double = 1.0

        For i = 0 To 2
            For j = 0 To 2
                If (i = j) Then
                    Dn(i, j) = mtemp / mtemp1
                Else
                    Dn(i, j) = ltemp / mtemp1
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Calcola Stress Point 
    ''' </summary>
    ''' <remarks></remarks>
    Overrides Sub update()

        'Update of Stress, Plastic Strain and Internal Variables Components   
        For i = 0 To 3

            ' Commits the last stress call, so it must follow CalculationSnPlaneStrain or
            ' CalculationSnPrinc; any tangent for that step must be taken before this, since the
            ' moduli change below.
            etot(i) = etotTemp(i)

        Next
        For i = 0 To 3
            stot(i) = stotTemp(i)

        Next
        SexcessPore = SexcessPoreTemp
        s1f = s1Temp
        ' pf is set before E is recomputed from it, so the new stiffness applies from the next
        ' increment; G and K then follow from E and the fixed v.
        pf = pftemp

        'Eventual Update of Elastic Modulus

        E = CalcE(pf)
        G = ((E) / 2.0) / (1.0 + v)
        K = (E / 3) / (1.0 - 2.0 * v)

    End Sub

    ''' <summary>
    ''' Power-law stiffness E = Eref·((sinphi·max(-s1, 0.1·sref) + co·cosphi)/(sinphi·sref +
    ''' co·cosphi))^m with compression negative; the max floors the stress term at 0.1·sref, so zero
    ''' or tensile s1 gives the floor value. Example: sinphi = 0.5, cosphi ≈ 0.866, co = 10, sref =
    ''' 100, m = 0.5, s1 = -200 gives 108.66/58.66 ≈ 1.852 and E ≈ 1.361·Eref.
    ''' </summary>
    Function CalcE(ByVal s1)
        Dim E As Double

        E = Eref * ((sinphi * Math.Max(-s1, 0.1 * sref) + co * cosphi) / (sinphi * sref + co * cosphi)) ^ m
        Return E
    End Function

    ''' <summary>
    ''' New instance from the current co, phi and psi and the stored moduli; stresses, strains,
    ''' state and fs are not carried over, and E starts again at CalcE(0).
    ''' </summary>
    Function CopyMat()
        Return New ExponentialOpt(MATid, Eref, m, sref, Eurref, v, co, phi, psi, Kw)
    End Function


    ''' <summary>
    ''' Returns the stot array itself, so a caller that writes to it changes the committed stress.
    ''' </summary>
    Overrides Function getStress()
        Return stot
    End Function

    '
    ' Subroutine to calculate Spectral Decomposition of a 
    ' Symmetric Tensor of the Second Order Defined in the Plane
    '
    '
    ' Input Data:
    '   sx         = Stress Component (Index < 1,1 >)
    '   sy         = Stress Component (Index < 2,2 >)
    '   sxy        = Stress Component (Index < 1,2 >)
    '
    '
    ' Output Data:
    '   sp       = Vector containing the Eigenvalues of the Stress Tensor
    '   eigproj  = Array containing the Eigenprojections of the Stress Tensor
    '   repeat   = True if the two eigenvalues coincide
    '


    Sub spec2D(ByVal sx As Double, ByVal sy As Double, ByVal sxy As Double, ByRef sp() As Double, ByRef eigproj(,) As Double, ByRef repeat As Boolean)

        Dim e1, temp As Double


        e1 = sx + sy
        Dim c As Double

        ' FINITA RICERCA AUTOVALORI
        c = Math.Sqrt((sx - sy) ^ 2 + 4.0 * sxy ^ 2)
        ' Closed-form eigenvalues (sx + sy ± c)/2; since c is never negative, sp(0) ≥ sp(1).
        sp(0) = 0.5 * (e1 + c)
        sp(1) = 0.5 * (e1 - c)

        'Controllo se i due autovalori principali sono ripetuti
        Dim pr1, pr2 As Double

        ' Relative gap scaled by the larger magnitude; when both eigenvalues are zero pr2 is zero,
        ' pr1 stays 0 and the pair counts as repeated.
        pr1 = sp(0) - sp(1)
        pr2 = Math.Max(Math.Abs(sp(0)), Math.Abs(sp(1)))

        If (pr2 <> 0.0) Then
            pr1 = pr1 / pr2
        End If

        ' Below a relative gap of 1e-5 the closed-form projections would divide by a near-zero
        ' difference, so MathNet's symmetric eigen-decomposition supplies the eigenvectors
        ' instead.
        If (pr1 < 0.00001) Then
            'repeated eigenvalues (two or three coincident)

            repeat = True

            Dim tensor As DenseMatrix = New DenseMatrix(2, 2)
            tensor(0, 0) = sx
            tensor(0, 1) = sxy
            tensor(1, 0) = sxy
            tensor(1, 1) = sy

            Dim evd As Evd(Of Double) = tensor.Evd(MathNet.Numerics.LinearAlgebra.Symmetricity.Symmetric)
            Dim eigenVectors As Matrix(Of Double) = evd.EigenVectors

            ' Each projection column is stored as (nx², ny², nx·ny) from a unit eigenvector n, the
            ' same layout as the closed-form branch.
            eigproj(0, 0) = eigenVectors(0, 0) ^ 2
            eigproj(1, 0) = eigenVectors(1, 0) ^ 2
            eigproj(2, 0) = eigenVectors(0, 0) * eigenVectors(1, 0)
            eigproj(0, 1) = eigenVectors(0, 1) ^ 2
            eigproj(1, 1) = eigenVectors(1, 1) ^ 2
            eigproj(2, 1) = eigenVectors(0, 1) * eigenVectors(1, 1)


            Return

        End If

        repeat = False
        For i = 0 To 1

            ' For distinct values c equals minus the other eigenvalue, so each projection is (S -
            ' λj·I)/(λi - λj). Example: sx = 3, sy = 1, sxy = 0 gives sp = (3, 1); for i = 0, c =
            ' -1, temp = 0.5, projection (1, 0, 0); for i = 1, c = -3, temp = -0.5, projection (0,
            ' 1, 0).
            c = sp(i) - e1
            temp = 1.0 / (sp(i) + c)
            eigproj(0, i) = temp * (sx + c)
            eigproj(1, i) = temp * (sy + c)
            eigproj(2, i) = temp * sxy

        Next i

        Return
    End Sub

    Sub numeric(ByVal N, ByVal A)
        Dim X(N), B(N, N), diag(N), p(N) As Double
        Dim elemod, Sum As Double
        For I = 0 To N
            For J = 0 To N
                B(I, J) = 0
            Next J
            B(I, I) = 1
        Next I
        For I = 0 To N
            diag(I) = A(I, I)
            X(I) = diag(I)
            p(I) = 0

        Next I
        For II = 1 To 50
            Sum = 0
            For I = 0 To N - 1
                For j = I + 1 To N
                    Sum = Sum + Math.Abs(A(I, j))
                Next j
            Next I
            If Not (Sum > tol) Then
                If II > 4 Then
                    elemod = 2 * Sum / N ^ 2
                Else
                    elemod = 0
                End If

                For I = 0 To N - 1
                    For j = I + 1 To N
                        G = 100 * Math.Abs(A(I, j))
                        If II > 4 And Math.Abs(X(I)) + G = Math.Abs(X(I)) Then
                        End If
                    Next j

                Next I
            End If
        Next II

    End Sub

    ''' <summary>
    ''' Reports the return case of the last stress call (1 main plane, 2 edge, 3 apex) while
    ''' IsYielded is True, otherwise 0.
    ''' </summary>
    Overrides Function StateLocation()
        If IsYielded Then
            Return state
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Sets state variables for the plain strain Case, the elastic ones and the strength paramethers from other state variables.  
    ''' </summary>
    ''' <param name="Sxx"></param>
    ''' <param name="Syy"></param>
    ''' <param name="Szz"></param>
    ''' <param name="Sxy"></param>
    ''' <remarks></remarks>
    Overrides Sub imposeStressStatePlainStrain(ByRef Sxx As Double, ByRef Syy As Double, ByRef Szz As Double, ByRef Sxy As Double)

        ' Runs the plane-strain return on the given stress itself rather than on an increment and
        ' commits straight to stot, pf and the moduli; etot, stotTemp and etotTemp are untouched,
        ' and sstr keeps the given stress for the tangent routines.
        Dim tempstot(3) As Double


        'Calculation Trial Stress
        tempstot(0) = Sxx
        tempstot(1) = Syy
        tempstot(2) = Sxy
        ' xy goes to index 2 and zz to index 3 to match stot's layout, while the argument list
        ' gives Szz before Sxy.
        tempstot(3) = Szz

        ' Mean of the given stress; it sets dg in the apex case below.
        Dim ptemp As Double = (Sxx + Syy + Szz) / 3.0  'Stress Invariant

        sstr(0) = tempstot(0)
        sstr(1) = tempstot(1)
        sstr(2) = tempstot(2)
        sstr(3) = tempstot(3)

        Dim sp(2) As Double
        Dim spd(2, 1) As Double
        Dim repeatedval As Boolean
        Call spec2D(tempstot(0), tempstot(1), tempstot(2), sp, spd, repeatedval)
        sp(2) = tempstot(3)

        Dim s1pos As Integer
        Dim s1neg As Integer
        Dim s2pos As Integer
        s1pos = 0
        s1neg = 0
        s2pos = 0
        Dim p As Double = sp(s1pos)
        Dim q As Double
        Dim t As Double = sp(s1neg)
        For i = 1 To 2
            If (sp(i) >= p) Then
                s1pos = i
                p = sp(s1pos)
            End If
            If (sp(i) <= t) Then
                s1neg = i
                t = sp(s1neg)
            End If
        Next

        If (s1pos <> 1 And s1neg <> 1) Then
            s2pos = 1
        End If
        If (s1pos <> 2 And s1neg <> 2) Then
            s2pos = 2
        End If

        q = sp(s2pos)

        Dim F As Double = p - t + (p + t) * sinphi
        Dim Q1 As Double = F - 2.0 * cosphi * co
        Dim Q2 As Double = Q1

        'il secondo è un potenziale plastico, che permette di capire se la risposta è nel vertice
        'oppure nel cono

        If (co <> 0.0) Then
            Q2 = Q2 / Math.Abs(co)
        End If

        Dim pc, qc, tc As Double
        Dim D, D1, Fb, Fy, dF, dp, dq, dt, eps, pmean, K3, dv As Double

        ' Same return cases as CalculationSnPlaneStrain, applied directly to the given stress.
        If (Q2 > tol) Then

            'calculation of plastic multiplier
            D = 4.0 * G * (1.0 + sinphi * sinpsi / 3.0) + 4.0 * K * sinphi * sinpsi
            dg = Q1 / D

            dp = 2.0 * G * (1.0 + sinpsi / 3.0) + 2.0 * K * sinpsi
            dq = (4.0 * G / 3.0 - 2.0 * K) * sinpsi
            dt = 2.0 * G * (1.0 - sinpsi / 3.0) - 2.0 * K * sinpsi

            pc = p - dp * dg
            qc = q + dq * dg
            tc = t + dt * dg

            eps = Math.Max(Math.Max(Math.Abs(pc), Math.Abs(qc)), Math.Abs(tc)) * 0.000001

            If (pc + eps >= qc And qc + eps >= tc) Then
                state = 1
            Else
                If (p * (1.0 - sinpsi) - 2.0 * q + t * (1.0 + sinpsi) >= 0.0) Then
                    right = True
                Else
                    right = False
                End If

                dg = 0.0

                If (right = True) Then
                    Fb = p - q + (p + q) * sinphi
                    dF = 2.0 * G * (1.0 + sinphi + sinpsi - (sinphi * sinpsi / 3.0)) + 4.0 * K * sinphi * sinpsi
                Else
                    Fb = q - t + (q + t) * sinphi
                    dF = 2.0 * G * (1.0 - sinphi - sinpsi - (sinphi * sinpsi / 3.0)) + 4.0 * K * sinphi * sinpsi
                End If

                Fy = Fb - 2.0 * cosphi * co
                D1 = 4.0 * G * (1.0 + sinphi * sinpsi / 3.0) + 4.0 * K * sinphi * sinpsi

                dg = (D1 / (D1 ^ 2 - dF ^ 2)) * Q1 - (dF / (D1 ^ 2 - dF ^ 2)) * Fy
                dgb = -(dF / (D1 ^ 2 - dF ^ 2)) * Q1 + (D1 / (D1 ^ 2 - dF ^ 2)) * Fy

                If (right = True) Then
                    pc = p - dp * (dg + dgb)
                    qc = q + dq * dg + dt * dgb
                    tc = t + dt * dg + dq * dgb
                Else
                    pc = p - dp * dg + dq * dgb
                    qc = q + dq * dg - dp * dgb
                    tc = t + dt * (dg + dgb)
                End If

                eps = Math.Max(Math.Max(Math.Abs(pc), Math.Abs(qc)), Math.Abs(tc)) * 0.000001

                If (pc + eps >= qc And qc + eps >= tc) Then
                    state = 2
                Else
                    'The Stress State is over the vertex of the Yield Surface
                    If (sinphi = 0.0) Then

                        MsgBox("apex return not possible.")

                    End If
                    If (sinpsi = 0.0) Then

                        MsgBox("apex return not possible.")

                    End If
                    '3. SET FINAL COORDINATES OF APEX
                    state = 3
                    pc = cosphi / sinphi * co
                    qc = cosphi / sinphi * co
                    tc = cosphi / sinphi * co

                    dg = (-cosphi / sinphi * co + ptemp) / K

                End If

            End If

            If (TensionCUTOFF = True) Then
                If ((pc + qc + tc) / 3.0 - Pt <> 0.0) Then

                    pmean = (p + q + t) / 3.0
                    dg = (pmean - Pt) / 3.0 / K
                    K3 = 3.0 * K
                    pc = p - K3 * dg
                    qc = q - K3 * dg
                    tc = t - K3 * dg

                    If (pc - tc + (pc + tc) * sinphi - 2.0 * cosphi * co > tol) Then

                        pc = p - dp * dg - K3 * dgb
                        qc = q + dq * dg - K3 * dgb
                        tc = t + dt * dg - K3 * dgb

                        If (pc + eps >= qc And qc + eps >= tc) Then

                            If (right = True) Then
                                pc = p - dp * (dg + dgb) - K3 * dv
                                qc = q + dq * dg + dt * dgb - K3 * dv
                                tc = t + dt * dg + dq * dgb - K3 * dv
                            Else
                                pc = p - dp * dg + dq * dgb - K3 * dv
                                qc = q + dq * dg - dp * dgb - K3 * dv
                                tc = t + dt * (dg + dgb) - K3 * dv
                            End If

                        End If

                    End If

                End If

            End If

            s1Temp = pc
            pftemp = (pc + qc + tc) / 3.0
            D = (pc + qc + tc) / 3
            sp(s1pos) = pc
            sp(s1neg) = tc
            sp(s2pos) = qc


            ' Written straight to stot, not to stotTemp, so no update() call is needed after this
            ' routine.
            stot(0) = sp(0) * spd(0, 0) + sp(1) * spd(0, 1)
            stot(1) = sp(0) * spd(1, 0) + sp(1) * spd(1, 1)
            stot(2) = sp(0) * spd(2, 0) + sp(1) * spd(2, 1)
            stot(3) = sp(2)

            'Update of Excess Pore Pressure
            SexcessPore = SexcessPoreTemp

            s1f = s1Temp
            ' pf is set before E is recomputed from it, as in update().
            pf = pftemp

            'Eventual Update of Elastic Modulus
            E = CalcE(pf)
            G = E / 2.0 / (1.0 + v)
            K = E / 3.0 / (1.0 - 2.0 * v)


            IsYielded = True

        Else

            ' Inside the yield surface the given stress is kept unchanged, but E, G and K are
            ' still refreshed from its mean.
            s1Temp = p
            pftemp = (p + q + t) / 3.0

            'The Stress State is Inside the Yield Surface (Elastic)

            state = 0

            'Update of Trial State
            stot(0) = tempstot(0)
            stot(1) = tempstot(1)
            stot(2) = tempstot(2)
            stot(3) = tempstot(3)

            SexcessPore = SexcessPoreTemp

            s1f = s1Temp
            pf = pftemp

            'Eventual Update of Elastic Modulus
            E = CalcE(pf)
            G = ((E) / 2.0) / (1.0 + v)
            K = (E / 3) / (1.0 - 2.0 * v)


            IsYielded = False

        End If

    End Sub

    ''' <summary>
    ''' changes the current angle of friction 
    ''' </summary>
    ''' <param name="FS">Safaty Factor or C/c', tan phi / tanphi' </param> 
    ''' <remarks></remarks>
    Overrides Sub changeMaterialsStrength(ByRef FS As Double)

        ' Scales co and tan(phi) by the old factor over the new one, so the result equals the
        ' values held at fs = 1 divided by FS. Example: a first call with FS = 1.5 gives co/1.5
        ' and tan(phi)/1.5; a later FS = 2 multiplies by 1.5/2, leaving co/2 and tan(phi)/2.
        co = co * Me.fs / FS
        phi = Math.Atan(Math.Tan(phi) * Me.fs / FS)
        sinphi = Math.Sin(phi)
        cosphi = Math.Cos(phi)
        ' psi is not scaled, so sinpsi keeps its value; E, G and K are not recomputed here, so the
        ' new strength reaches the stiffness at the next CalcE call.
        sinpsi = Math.Sin(psi)
        Me.fs = FS
    End Sub

End Class
