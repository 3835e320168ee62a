' Mohr-Coulomb elastoplastic material point: from a strain increment it builds an elastic trial
' stress, ranks its principal values, and returns it to the yield surface on the main plane, on
' one of two edges, or at the apex, with an optional tension cutoff afterwards. Plane-strain
' vectors are ordered xx, yy, xy, zz, and shear strain increments are halved on entry. A stress
' call writes only the Temp arrays and the fields state, right, dg, dgb, eetr and strp. The
' tangent routines read those fields, so they must follow the stress call for the same increment,
' and update then commits the Temp arrays. imposeStressStatePlainStrain instead writes the
' committed stress and elastic strain directly, and spec2D supplies the in-plane eigenvalues and
' eigenprojections for the plane-strain routines and getPrincStress.
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics
Imports MathNet.Numerics.LinearAlgebra.Double
Imports System.Math
Public Class MohrCoulombOpt
    Inherits constitutiveLawOpt
    Public ModelType As String = "MohrCoulomb"
    Dim E As Double
    Dim v As Double
    Dim G As Double
    ''' <summary>
    ''' co enters the yield value as the 2·cos(phi)·co term, phi sets the slope of the yield
    ''' condition and psi the direction of plastic flow.
    ''' </summary>
    Dim co As Double
    Dim psi As Double
    Dim phi As Double
    Dim K As Double
    ''' <summary>
    ''' Yield threshold: the normalized yield value phi2 must exceed it before any plastic
    ''' correction, and the tension cutoff recheck compares its raw yield value against it.
    ''' </summary>
    Dim tol As Double = 0.000001
    Dim sinphi As Double
    Dim cosphi As Double
    Dim sinpsi As Double
    ''' <summary>
    ''' Multiplier of the last return: the main-plane or first-edge multiplier, or a volumetric
    ''' amount for the apex and the tension cutoff. The finite-difference tangent reuses it.
    ''' </summary>
    Dim dg As Double
    ''' <summary>
    ''' Second edge multiplier, written only by the two-vector branch, so other cases leave the
    ''' previous value in place.
    ''' </summary>
    Dim dgb As Double
    ''' <summary>
    ''' Return case of the last stress call: 0 elastic, 1 main plane, 2 edge, 3 apex. The tangent
    ''' routines branch on it.
    ''' </summary>
    Dim state As Integer
    ''' <summary>
    ''' True when the edge return paired the main plane with the plane of largest and middle stress,
    ''' False when it used the middle and smallest pair. The tangent picks its formulas from it.
    ''' </summary>
    Dim right As Boolean
    ''' <summary>
    ''' When True, every plastic return is followed by a shift of the mean principal stress toward
    ''' Pt (0 by default).
    ''' </summary>
    Dim TensionCUTOFF As Boolean = False
    Dim Pt As Double = 0

    ''' <summary>
    ''' Committed vectors in xx, yy, xy, zz order: ee elastic strain, etot total strain, stot
    ''' stress. eetr is the trial elastic strain of the last plane-strain call, and strp holds the
    ''' ranked trial principal stresses (largest, middle, smallest).
    ''' </summary>
    Dim ee(3), etot(3), eetr(3), stot(3), strp(2) As Double
    ''' <summary>
    ''' Results of the latest stress call; only update copies them into the committed arrays.
    ''' </summary>
    Dim eeTemp(3), etotTemp(3), stotTemp(3) As Double
    ''' <summary>
    ''' Factor by which co and tan(phi) are currently reduced; 1 means unreduced.
    ''' </summary>
    Dim fsActual As Double = 1
    ''' <summary>
    ''' Returns a copy made with Clone, so writes by the caller leave the committed total strain
    ''' alone.
    ''' </summary>
    Public Function getetot()
        Return etot.Clone
    End Function

    ''' <summary>
    ''' Parameters are untyped. phi and psi go straight into Sin and Cos, so they are in radians.
    ''' </summary>
    Public Sub New(MATid, E, v, co, phi, psi, Kw)
        Me.Kw = Kw
        Me.MATid = MATid
        Me.E = E
        Me.v = v
        ' Shear and bulk moduli. For example, E = 100 and v = 0.25 give G = 40 and K = 66.67; v =
        ' 0.5 makes the denominator of K zero.
        G = E / 2 / (1 + v)
        K = E / 3 / (1 - 2 * v)
        Me.co = co
        Me.psi = psi
        Me.phi = phi


        ' The trigonometric values are cached here and rebuilt only by changeMaterialsStrength, so
        ' any change to phi or psi must refresh them.
        sinphi = Sin(phi)
        cosphi = Cos(phi)
        sinpsi = Sin(psi)
    End Sub

    ''' <summary>
    ''' Plane-strain stress update: de holds (dxx, dyy, engineering dxy) and Sn receives (sxx, syy,
    ''' sxy, szz). It always starts from the committed ee and etot, so repeated calls before update
    ''' redo the increment from the same start.
    ''' </summary>
    Public Overrides Sub CalculationSnPlaneStrain(ByRef de() As Double, ByRef Sn() As Double)

        '  spectral decomposition of stress predictor

        Dim str(2) As Double
        Dim st(2, 1) As Double
        Dim cylindrical As Boolean
        Dim ncorner As Integer
        Dim icorMax As Integer
        Dim icorMin As Integer
        Dim IEIGd2 As Integer
        Dim larg As Double
        Dim lad As Double
        Dim smax As Double
        Dim sm As Double
        Dim smin As Double
        Dim corner1 As Double
        Dim corner2 As Double
        Dim corner3 As Double
        Dim aux As Double
        Dim phi1 As Double
        Dim phi2 As Double
        Dim phi3 As Double
        Dim trs As Double
        Dim FI As Double
        Dim Fcor1 As Double
        Dim Fcor2 As Double
        Dim Fcor3 As Double
        Dim y As Double
        Dim b As Double
        Dim db As Double
        Dim riduzstr As Double
        Dim eetr_vol As Double
        Dim trialstress As Double
        Dim threeK As Double
        Dim meanStress As Double
        Dim dTens As Double

        ' Trial elastic strain: the committed elastic strain plus the increment, with de(2) halved
        ' to tensor shear. The out-of-plane component gets no increment in plane strain. The
        ' result is kept in the field for the tangent.
        eetr(0) = ee(0) + de(0)
        eetr(1) = ee(1) + de(1)
        eetr(2) = ee(2) + de(2) / 2
        eetr(3) = ee(3)

        ' trs = K·tr(eetr) is the trial mean stress. The shear slot is not part of the trace.
        trs = K * (ee(0) + de(0) + ee(1) + de(1) + ee(3))

        Dim sTrial(3) As Double
        ' Each normal trial component is 2G times its deviatoric strain plus trs; the xy component
        ' is 2G times tensor shear.
        sTrial(0) = 2 * G * (ee(0) + de(0) - (ee(0) + de(0) + ee(1) + de(1) + ee(3)) / 3) + trs
        sTrial(1) = 2 * G * (ee(1) + de(1) - (ee(0) + de(0) + ee(1) + de(1) + ee(3)) / 3) + trs
        sTrial(2) = 2 * G * (ee(2) + de(2) / 2)
        sTrial(3) = 2 * G * (ee(3) - (ee(0) + de(0) + ee(1) + de(1) + ee(3)) / 3) + trs
        ' The in-plane principal values go to str(0) ≥ str(1) with their projections in st, and
        ' cylindrical flags values that are nearly equal.
        spec2D(sTrial(0), sTrial(1), sTrial(2), str, st, cylindrical)

        ' In plane strain szz is itself principal, so it fills the third slot.
        str(2) = sTrial(3)

        ncorner = 0
        icorMax = 0
        icorMin = 0

        ' Ranks the three values. For str = (5, -2, 1) the loop ends with icorMax = 0 and icorMin
        ' = 1, and the checks below make ncorner = 2, the index that is neither.
        larg = str(icorMax)
        lad = str(icorMin)
        For IEIGd2 = 1 To 2
            If (str(IEIGd2) >= larg) Then
                icorMax = IEIGd2
                larg = str(icorMax)
            End If
            If (str(IEIGd2) <= lad) Then
                icorMin = IEIGd2
                lad = str(icorMin)
            End If
        Next
        ' With all three values equal both indices land on the same entry; keep them distinct.
        If icorMax = icorMin Then
            icorMin = 0
        End If
        ' ncorner becomes whichever of indices 1 and 2 is neither largest nor smallest; if both
        ' are taken it stays 0.
        If ((Not icorMax = 1) And (Not icorMin = 1)) Then

            ncorner = 1
        End If
        If ((Not icorMax = 2) And (Not icorMin = 2)) Then
            ncorner = 2
        End If
        smax = str(icorMax)
        sm = str(ncorner)
        smin = str(icorMin)
        ' The ranked trial values are kept for the finite-difference tangent, which replays the
        ' main-plane return from them.
        strp(0) = smax
        strp(1) = sm
        strp(2) = smin

        ' Tension-positive yield value f = smax - smin + (smax + smin)·sin(phi) - 2·co·cos(phi).
        ' Only the extreme principal values enter it.
        aux = smax - smin + (smax + smin) * sinphi

        phi1 = aux - 2 * cosphi * co
        phi2 = phi1
        ' Dividing by |co| makes the test relative. With co = 10, a raw excess of 1e-4 gives 1e-5,
        ' which is above tol; with co = 0 the raw value is compared.
        If (Not (co = 0)) Then
            phi2 = phi2 / Abs(co)
        End If

        If (phi2 > tol) Then


            ' With linear elasticity, the main-plane yield value drops by FI per unit dg, so dg =
            ' phi1 / FI brings it exactly to zero.
            FI = 4 * G * (1 + sinphi * sinpsi / 3) + 4 * K * sinphi * sinpsi
            dg = phi1 / FI


            ' Stress change per unit multiplier on the largest, middle and smallest values for
            ' flow with dilation sin(psi). The largest decreases by Fcor1 and the other two shift
            ' by Fcor2 and Fcor3.
            Fcor1 = 2 * G * (1 + sinpsi / 3) + 2 * K * sinpsi
            Fcor2 = (4 * G / 3 - 2 * K) * sinpsi
            Fcor3 = 2 * G * (1 - sinpsi / 3) - 2 * K * sinpsi


            corner1 = smax - Fcor1 * dg
            corner2 = sm + Fcor2 * dg
            corner3 = smin + Fcor3 * dg
            ' The order check tolerates 1e-6 of the largest returned magnitude, so values equal up
            ' to rounding still count as ordered.
            riduzstr = Max(Max(Abs(corner1), Abs(corner2)), Abs(corner3)) * 0.000001
            ' If the corrected values keep largest ≥ middle ≥ smallest, the main-plane return
            ' stands. Otherwise the return crossed an edge and two planes must be active.
            If ((corner1 + riduzstr >= corner2) And (corner2 + riduzstr >= corner3)) Then
                state = 1
            Else
                ' The sign of this sin(psi)-weighted combination of the trial values picks the
                ' edge: non-negative selects the right edge, negative the left one.
                If (smax * (1 - sinpsi) - 2 * sm + smin * (1 + sinpsi)) >= 0 Then
                    right = True
                Else
                    right = False
                End If
                dg = 0

                If right = True Then
                    ' y is the yield value on the second active plane, built from the pair that
                    ' shares the chosen edge, and b couples the two multipliers.
                    y = smax - sm + (smax + sm) * sinphi
                    b = 2 * G * (1 + sinphi + sinpsi - sinphi * sinpsi / 3) + 4 * K * sinphi * sinpsi
                Else
                    y = sm - smin + (sm + smin) * sinphi
                    b = 2 * G * (1 - sinphi - sinpsi - sinphi * sinpsi / 3) + 4 * K * sinphi * sinpsi
                End If

                phi3 = y - 2 * cosphi * co

                db = 4 * G * (1 + sinphi * sinpsi / 3) + 4 * K * sinphi * sinpsi

                ' Solves [db b; b db]·(dg, dgb) = (phi1, phi3) by explicit inverse with
                ' determinant db² - b². Example: db = 10, b = 4, phi1 = 21 and phi3 = 0 give dg =
                ' 2.5 and dgb = -1; check: 10·2.5 + 4·(-1) = 21 and 4·2.5 + 10·(-1) = 0.
                dg = (db / (db ^ 2 - b ^ 2)) * phi1 - (b / (db ^ 2 - b ^ 2)) * phi3

                dgb = -(b / (db ^ 2 - b ^ 2)) * phi1 + (db / (db ^ 2 - b ^ 2)) * phi3

                ' Each multiplier carries its own flow vector, so each principal value collects
                ' terms from both planes. Which coefficient pairs with which value differs between
                ' the right and left edges.
                If right = True Then
                    corner1 = smax - Fcor1 * (dg + dgb)
                    corner2 = sm + Fcor2 * dg + Fcor3 * dgb
                    corner3 = smin + Fcor3 * dg + Fcor2 * dgb
                Else
                    corner1 = smax - Fcor1 * dg + Fcor2 * dgb
                    corner2 = sm + Fcor2 * dg - Fcor1 * dgb
                    corner3 = smin + Fcor3 * (dg + dgb)
                End If

                riduzstr = 0.000001 * Max(Max(Abs(corner1), Abs(corner2)), Abs(corner3))

                ' If the edge result is still ordered, the case is the edge (state 2); otherwise
                ' the return goes to the apex.
                If ((corner1 + riduzstr >= corner2) And (corner2 + riduzstr >= corner3)) Then
                    state = 2
                Else

                    ' With sin(phi) or sin(psi) equal to zero, the message box is shown but
                    ' execution continues into the apex formulas below, which divide by sin(phi).
                    If (sinphi = 0) Then
                        MsgBox("apex return not possible.")
                    End If

                    If (sinpsi = 0) Then
                        MsgBox("apex return not possible.")
                    End If

                    state = 3

                    ' At the apex every principal value equals co·cot(phi), where the yield
                    ' surface meets the hydrostatic axis.
                    corner1 = cosphi / sinphi * co
                    corner2 = cosphi / sinphi * co
                    corner3 = cosphi / sinphi * co


                    ' Here dg is a volumetric amount, (p - co·cot(phi)) / K, with trs as the trial
                    ' mean p. Example: p = 50, apex at 20 and K = 60 give dg = 0.5.
                    dg = (-cosphi / sinphi * co + trs) / K

                End If
            End If
            ' Tension cutoff: dg is chosen so that subtracting 3K·dg from each trial value moves
            ' their mean to Pt. Example: trial values 40, 30, 20 with Pt = 0 have mean 30, so each
            ' drops by 30, giving 10, 0, -10.
            If TensionCUTOFF Then
                If ((corner1 + corner2 + corner3) / 3 - Pt <> 0) Then
                    meanStress = (smax + sm + smin) / 3
                    dg = (meanStress - Pt) / 3 / K
                    threeK = 3 * K
                    corner1 = smax - threeK * dg
                    corner2 = sm - threeK * dg
                    corner3 = smin - threeK * dg


                    ' If the shifted state still violates the Mohr-Coulomb condition, the shift is
                    ' combined with the earlier multipliers instead.
                    If ((corner1 - corner3 + (corner1 + corner3) * sinphi - 2 * cosphi * co) > tol) Then

                        corner1 = smax - Fcor1 * dg - threeK * dgb
                        corner2 = sm + Fcor2 * dg - threeK * dgb
                        corner3 = smin + Fcor3 * dg - threeK * dgb
                        If ((corner1 + riduzstr >= corner2) And (corner2 + riduzstr >= corner3)) Then
                            If right = True Then
                                corner1 = smax - Fcor1 * (dg + dgb) - threeK * dTens
                                corner2 = sm + Fcor2 * dg + Fcor3 * dgb - threeK * dTens
                                corner3 = smin + Fcor3 * dg + Fcor2 * dgb - threeK * dTens
                            Else
                                corner1 = smax - Fcor1 * dg + Fcor2 * dgb - threeK * dTens
                                corner2 = sm + Fcor2 * dg - Fcor1 * dgb - threeK * dTens
                                corner3 = smin + Fcor3 * (dg + dgb) - threeK * dTens
                            End If

                        End If
                    End If
                End If
            End If 'tensioncutoff

            ' Mean of the returned principal values, used below to split the new elastic strain
            ' into volumetric and deviatoric parts.
            trialstress = (corner1 + corner2 + corner3) / 3

            ' Each returned value goes back to the slot it was ranked from, so it still pairs with
            ' its own eigenprojection.
            str(icorMax) = corner1
            str(icorMin) = corner3
            str(ncorner) = corner2

            ' Cartesian in-plane stress is rebuilt as str(0)·E0 + str(1)·E1, where the columns of
            ' st hold each projection as (xx, yy, xy).
            Sn(0) = str(0) * st(0, 0) + str(1) * st(0, 1)
            Sn(1) = str(0) * st(1, 0) + str(1) * st(1, 1)
            Sn(2) = str(0) * st(2, 0) + str(1) * st(2, 1)
            Sn(3) = str(2)

            stotTemp(0) = Sn(0)
            stotTemp(1) = Sn(1)
            stotTemp(2) = Sn(2)
            stotTemp(3) = Sn(3)


            ' Inverse elasticity: each normal component gets (s - p)/(2G) + p/(3K), so the trace
            ' is p/K. The shear slot receives tensor shear s_xy/(2G).
            eetr_vol = trialstress / 3 / K

            eeTemp(0) = (Sn(0) - trialstress) / (2 * G) + eetr_vol
            eeTemp(1) = (Sn(1) - trialstress) / (2 * G) + eetr_vol
            eeTemp(2) = Sn(2) / (2 * G)
            eeTemp(3) = (Sn(3) - trialstress) / (2 * G) + eetr_vol

            ' Total strain takes the full increment whether or not the step yields, with shear
            ' halved as in eetr. The out-of-plane total strain stays fixed.
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(2) = etot(2) + de(2) / 2
            etotTemp(3) = etot(3)

            ' IsYielded together with state is what StateLocation reports.
            IsYielded = True
        Else
            ' Elastic path: the trial stress is accepted and the trial elastic strain becomes the
            ' new elastic strain.
            state = 0
            Sn(0) = sTrial(0)
            Sn(1) = sTrial(1)
            Sn(2) = sTrial(2)
            Sn(3) = sTrial(3)

            stotTemp(0) = Sn(0)
            stotTemp(1) = Sn(1)
            stotTemp(2) = Sn(2)
            stotTemp(3) = Sn(3)

            eeTemp(0) = ee(0) + de(0)
            eeTemp(1) = ee(1) + de(1)
            eeTemp(2) = ee(2) + de(2) / 2
            eeTemp(3) = ee(3)

            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(2) = etot(2) + de(2) / 2
            etotTemp(3) = etot(3)

            IsYielded = False
        End If

    End Sub

    ''' <summary>
    ''' Principal-component variant: de holds three principal strain increments and stot(0..2) is
    ''' read as principal stresses, so no rotation is involved. The return cases match the
    ''' plane-strain routine; this routine writes only the stress and total-strain Temp arrays.
    ''' </summary>
    Public Overrides Sub CalculationSnPrinc(ByRef de() As Double, ByRef Sn() As Double)


        Dim sPred(2) As Double
        Dim ths As Double


        ' Elastic predictor with the isotropic 3D matrix: E(1-v)/((1+v)(1-2v)) on the diagonal and
        ' Ev/((1+v)(1-2v)) off it. For E = 100 and v = 0.25 these are 120 and 40.
        sPred(0) = stot(0) + (1 - v) / (1 + v) / (1 - 2 * v) * E * de(0) + v / (1 + v) / (1 - 2 * v) * E * de(1) + v / (1 + v) / (1 - 2 * v) * E * de(2)
        sPred(1) = stot(1) + v / (1 + v) / (1 - 2 * v) * E * de(0) + (1 - v) / (1 + v) / (1 - 2 * v) * E * de(1) + v / (1 + v) / (1 - 2 * v) * E * de(2)
        sPred(2) = stot(2) + v / (1 + v) / (1 - 2 * v) * E * de(0) + v / (1 + v) / (1 - 2 * v) * E * de(1) + (1 - v) / (1 + v) / (1 - 2 * v) * E * de(2)

        Dim ncorner, ICORM0, ICORM1, IEIGDT As Integer


        Dim aux, sinth, phi1 As Double
        Dim afic, costh1, fcor1, fcor2, fcor3, y, phi3, coen, phi2, b, db As Double
        Dim corner1, corner2, corner3, riduzstr, meanStress, threeK, dTens As Double


        ' ths is the predictor mean stress; the apex multiplier uses it.
        ths = (sPred(0) + sPred(1) + sPred(2)) / 3
        ncorner = 0
        ICORM0 = 0
        ICORM1 = 0

        ' Ranked as in the plane-strain routine: aux ends as the largest value, afic as the
        ' smallest, and sinth as the middle one.
        aux = sPred(ICORM0)
        afic = sPred(ICORM1)

        For IEIGDT = 1 To 2
            If (sPred(IEIGDT) >= aux) Then
                ICORM0 = IEIGDT
                aux = sPred(ICORM0)

            End If
            If (sPred(IEIGDT) <= afic) Then
                ICORM1 = IEIGDT
                afic = sPred(ICORM1)

            End If

        Next
        If ICORM0 = ICORM1 Then
            ICORM1 = 0
        End If


        If ((Not ICORM0 = 1) And (Not ICORM1 = 1)) Then
            ncorner = 1
        End If

        If ((Not ICORM0 = 2) And (Not ICORM1 = 2)) Then
            ncorner = 2
        End If

        sinth = sPred(ncorner)

        strp(0) = aux
        strp(1) = sinth
        strp(2) = afic

        ' phi1 here is only the stress part of the yield value; coen subtracts the cohesion term
        ' to give the yield value itself.
        phi1 = aux - afic + (aux + afic) * sinphi
        coen = phi1 - 2 * cosphi * co
        phi2 = coen
        If (Not (co = 0)) Then
            phi2 = phi2 / Abs(co)
        End If

        If (phi2 > tol) Then


            costh1 = 4 * G * (1 + sinphi * sinpsi / 3) + 4 * K * sinphi * sinpsi
            dg = coen / costh1

            fcor1 = 2 * G * (1 + sinpsi / 3) + 2 * K * sinpsi
            fcor2 = (4 * G / 3 - 2 * K) * sinpsi
            fcor3 = 2 * G * (1 - sinpsi / 3) - 2 * K * sinpsi


            corner1 = aux - fcor1 * dg
            corner2 = sinth + fcor2 * dg
            corner3 = afic + fcor3 * dg
            riduzstr = Max(Max(Abs(corner1), Abs(corner2)), Abs(corner3)) * 0.000001
            If ((corner1 + riduzstr >= corner2) And (corner2 + riduzstr >= corner3)) Then
                state = 1
            Else
                If ((aux * (1 - sinpsi) - 2 * sinth + afic * (1 + sinpsi)) >= 0) Then
                    right = True
                Else
                    right = False
                End If

                dg = 0
                If (right = True) Then

                    y = aux - sinth + (aux + sinth) * sinphi
                    b = 2 * G * (1 + sinphi + sinpsi - sinphi * sinpsi / 3) + 4 * K * sinphi * sinpsi
                Else

                    y = sinth - afic + (sinth + afic) * sinphi
                    b = 2 * G * (1 - sinphi - sinpsi - sinphi * sinpsi / 3) + 4 * K * sinphi * sinpsi

                End If
                phi3 = y - 2 * cosphi * co

                db = 4 * G * (1 + sinphi * sinpsi / 3) + 4 * K * sinphi * sinpsi

                dg = (db / (db ^ 2 - b ^ 2)) * coen - (b / (db ^ 2 - b ^ 2)) * phi3

                dgb = -(b / (db ^ 2 - b ^ 2)) * coen + (db / (db ^ 2 - b ^ 2)) * phi3

                If right = True Then
                    corner1 = aux - fcor1 * (dg + dgb)
                    corner2 = sinth + fcor2 * dg + fcor3 * dgb
                    corner3 = afic + fcor3 * dg + fcor2 * dgb
                Else
                    corner1 = aux - fcor1 * dg + fcor2 * dgb
                    corner2 = sinth + fcor2 * dg - fcor1 * dgb
                    corner3 = afic + fcor3 * (dg + dgb)
                End If

                riduzstr = 0.000001 * Max(Max(Abs(corner1), Abs(corner2)), Abs(corner3))
                If ((corner1 + riduzstr >= corner2) And (corner2 + riduzstr >= corner3)) Then
                    state = 2
                Else

                    If (sinphi = 0) Then
                        MsgBox("apex return not possible.")
                    End If

                    If (sinpsi = 0) Then
                        MsgBox("apex return not possible.")
                    End If

                    state = 3
                    corner1 = cosphi / sinphi * co
                    corner2 = cosphi / sinphi * co
                    corner3 = cosphi / sinphi * co


                    ' Apex volumetric amount from the predictor mean ths, in the same form as the
                    ' plane-strain routine.
                    dg = (-cosphi / sinphi * co + ths) / K

                End If
            End If
            'tensile cutoff
            If TensionCUTOFF Then
                ' Same mean-stress shift toward Pt as in the plane-strain routine.
                If ((corner1 + corner2 + corner3) / 3 - Pt <> 0) Then
                    meanStress = (aux + sinth + afic) / 3
                    dg = (meanStress - Pt) / 3 / K

                    threeK = 3 * K

                    corner1 = aux - threeK * dg
                    corner2 = sinth - threeK * dg
                    corner3 = afic - threeK * dg

                    If ((corner1 - corner3 + (corner1 + corner3) * sinphi - 2 * cosphi * co) > tol) Then
                        corner1 = aux - fcor1 * dg - threeK * dgb
                        corner2 = sinth + fcor2 * dg - threeK * dgb
                        corner3 = afic + fcor3 * dg - threeK * dgb

                        If ((corner1 + riduzstr >= corner2) And (corner2 + riduzstr >= corner3)) Then
                            If right = True Then
                                corner1 = aux - fcor1 * (dg + dgb) - threeK * dTens
                                corner2 = sinth + fcor2 * dg + fcor3 * dgb - threeK * dTens
                                corner3 = afic + fcor3 * dg + fcor2 * dgb - threeK * dTens

                            Else
                                corner1 = aux - fcor1 * dg + fcor2 * dgb - threeK * dTens
                                corner2 = sinth + fcor2 * dg - fcor1 * dgb - threeK * dTens
                                corner3 = afic + fcor3 * (dg + dgb) - threeK * dTens
                            End If

                        End If
                    End If

                End If
            End If

            ' Each returned value goes back to the slot its predictor value came from.
            sPred(ICORM0) = corner1
            sPred(ICORM1) = corner3
            sPred(ncorner) = corner2
            Sn(0) = sPred(0)
            Sn(1) = sPred(1)
            Sn(2) = sPred(2)

            stotTemp(0) = Sn(0)
            stotTemp(1) = Sn(1)
            stotTemp(2) = Sn(2)
            ' de(2) is not halved here, because in this routine it is a principal component, not a
            ' shear.
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(2) = etot(2) + de(2)

            IsYielded = True

        Else

            'elastic state label
            state = 0


            Sn(0) = sPred(0)
            Sn(1) = sPred(1)
            Sn(2) = sPred(2)


            stotTemp(0) = Sn(0)
            stotTemp(1) = Sn(1)
            stotTemp(2) = Sn(2)

            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(2) = etot(2) + de(2)

            IsYielded = False

        End If

    End Sub

    ''' <summary>
    ''' Fills Dn with the isotropic elastic matrix in principal components, every entry divided by
    ''' d_vol. The result does not depend on the last return case.
    ''' </summary>
    Public Overrides Sub CalculationDnPrinc(ByRef Dn(,) As Double)
        Dim clam, gg, d_vol As Double
        Dim i, j As Integer


        clam = (1 - v) / (1 + v) / (1 - 2 * v) * E
        gg = v / (1 + v) / (1 - 2 * v) * E
        d_vol = 1.5
        For i = 0 To 2
            For j = 0 To 2
                If (i = j) Then
                    Dn(i, j) = clam / d_vol
                Else
                    Dn(i, j) = gg / d_vol
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Elastic plane-strain tangent over (xx, yy, xy): 2G times the ConstantValues.DEVPRJ table
    ''' plus K times the outer product of ConstantValues.SOPID with itself.
    ''' </summary>
    Public Overrides Sub CalculationDnPlaneStrainElastic(ByRef Dn(,) As Double)

        For i = 0 To 2
            For j = 0 To 2
                Dn(i, j) = 2 * G * ConstantValues.DEVPRJ(i, j) + K * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Tangent for the last CalculationSnPlaneStrain call. It reads state, right, eetr and stotTemp
    ''' from that call, so it must run after it and before another stress call overwrites them.
    ''' </summary>
    Public Overrides Sub CalculationDnPlaneStrain(ByRef Dn(,) As Double)

        ' consistent tangent moduli dsigma/deps for a Mohr-Coulomb material

        Dim SIC As Double


        Dim eprinc(2), str(2) As Double

        Dim st(2, 1) As Double
        Dim cylindrical As Boolean
        Dim i, j As Integer


        ' state is 0 after an elastic step and also before any stress call, since it starts at 0;
        ' both give the elastic tangent.
        If state = 0 Then  'elastic state
            For i = 0 To 2
                For j = 0 To 2
                    Dn(i, j) = 2 * G * ConstantValues.DEVPRJ(i, j) + K * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)

                Next
            Next

            Exit Sub

        End If

        ' de is the 3×3 derivative of the returned principal stresses with respect to the trial
        ' principal elastic strains, indexed by original slot through icr, sm1 and icm. Entries
        ' not set below stay 0.
        Dim de(2, 2) As Double
        Dim twoG, fourG, twoK, r1, r2 As Double

        twoG = 2 * G
        fourG = 4 * G
        twoK = 2 * K
        r1 = 2 * G / 3
        r2 = 4 * G / 3

        ' The projections come from the trial elastic strain. The isotropic trial stress shares
        ' them, and the principal return keeps them.
        spec2D(eetr(0), eetr(1), eetr(2), eprinc, st, cylindrical)

        eprinc(2) = eetr(3)

        ' Double contraction of the returned stress with each projection. The xy term counts twice
        ' because the projection stores that entry once.
        str(0) = stotTemp(0) * st(0, 0) + stotTemp(1) * st(1, 0) + 2 * stotTemp(2) * st(2, 0)
        str(1) = stotTemp(0) * st(0, 1) + stotTemp(1) * st(1, 1) + 2 * stotTemp(2) * st(2, 1)

        str(2) = stotTemp(3)

        Dim sm1, icr, icm As Integer

        Dim lad As Double
        Dim larg As Double

        sm1 = 0
        icr = 0
        icm = 0
        larg = str(icr)
        lad = str(icm)
        ' Ranks as in the stress routines: icr is the largest, icm the smallest and sm1 the middle
        ' slot.
        For i = 1 To 2
            If (str(i) >= larg) Then
                icr = i
                larg = str(icr)
            End If
            If (str(i) <= lad) Then
                icm = i
                lad = str(icm)
            End If

        Next
        If ((Not icr = 1) And (Not icm = 1)) Then
            sm1 = 1
        End If
        If ((Not icr = 2) And (Not icm = 2)) Then
            sm1 = 2

        End If

        Dim corner1, corner2, corner3, corner4 As Double
        Dim a11, a12, fc1, fc2, fc3, del As Double
        Dim FI, rFI, ac1, ac2, ac3 As Double

        ' Edge case: corner1 to corner4 are the entries of -[a11 a12; a12 a11], the negated matrix
        ' of the two-vector system, and del is the reciprocal of its determinant. a11 equals db
        ' and a12 equals b from the stress update.
        If state = 2 Then
            SIC = sinphi * sinpsi

            a11 = fourG * (1 + 1 / 3 * SIC) + 4 * K * SIC
            If right = True Then
                a12 = twoG * (1 + sinphi + sinpsi - 1 / 3 * SIC) + 4 * K * SIC

            Else
                a12 = twoG * (1 - sinphi - sinpsi - 1 / 3 * SIC) + 4 * K * SIC

            End If
            corner1 = -a11
            corner2 = -a12
            corner3 = -a12
            corner4 = -a11

            fc1 = twoG * (1 + 1 / 3 * sinpsi) + twoK * sinpsi
            fc2 = (r2 - twoK) * sinpsi
            fc3 = twoG * (1 - 1 / 3 * sinpsi) - twoK * sinpsi

            del = 1 / (corner1 * corner4 - corner2 * corner3)
            ' The right and left formulas differ in which flow coefficient pairs with which plane,
            ' mirroring the two edge stress updates.
            If right = True Then
                de(icr, icr) = K + r2 + fc1 * (-corner2 + corner4 + corner1 - corner3) * (twoG + (twoK + r1) * sinphi) * del
                de(icr, sm1) = K - r1 + fc1 * (twoG * (corner2 - corner1) + ((-corner2 + corner4 + corner1 - corner3) * (twoK + r1) + (corner3 - corner4) * twoG) * sinphi) * del
                de(icr, icm) = K - r1 + fc1 * (twoG * (corner3 - corner4) + ((-corner2 + corner4 + corner1 - corner3) * (twoK + r1) + (corner2 - corner1) * twoG) * sinphi) * del
                de(sm1, icr) = K - r1 + (fc2 * (corner2 - corner4) + fc3 * (corner3 - corner1)) * (twoG + (twoK + r1) * sinphi) * del
                de(sm1, sm1) = K + r2 + (fc2 * ((twoK * (corner2 - corner4) + (corner2 * r1 + corner4 * r2)) * sinphi - corner2 * twoG) + fc3 * (corner1 * twoG + (twoK * (corner3 - corner1) - (corner1 * r1 + corner3 * r2)) * sinphi)) * del
                de(sm1, icm) = K - r1 + (fc2 * ((twoK * (corner2 - corner4) - (corner4 * r1 + corner2 * r2)) * sinphi + corner4 * twoG) + fc3 * ((twoK * (corner3 - corner1) + (corner1 * r2 + corner3 * r1)) * sinphi - corner3 * twoG)) * del
                de(icm, icr) = K - r1 + (fc2 * (corner3 - corner1) + fc3 * (corner2 - corner4)) * ((twoK + r1) * sinphi + twoG) * del
                de(icm, sm1) = K - r1 + (fc2 * ((twoK * (corner3 - corner1) - (corner3 * r2 + corner1 * r1)) * sinphi + corner1 * twoG) + fc3 * ((twoK * (corner2 - corner4) + (corner2 * r1 + corner4 * r2)) * sinphi - corner2 * twoG)) * del
                de(icm, icm) = K + r2 + (fc2 * ((twoK * (corner3 - corner1) + (corner1 * r2 + corner3 * r1)) * sinphi - corner3 * twoG) + fc3 * ((twoK * (corner2 - corner4) - (corner2 * r2 + corner4 * r1)) * sinphi + corner4 * twoG)) * del
            Else
                de(icr, icr) = K + r2 + (fc1 * ((twoK * (corner4 - corner2) + (corner2 * r2 + corner4 * r1)) * sinphi + corner4 * twoG) + fc2 * ((twoK * (corner3 - corner1) + (corner1 * r2 + corner3 * r1)) * sinphi + corner3 * twoG)) * del
                de(icr, sm1) = K - r1 + (fc1 * ((twoK * (corner4 - corner2) - (corner2 * r1 + corner4 * r2)) * sinphi - corner2 * twoG) + fc2 * ((twoK * (corner3 - corner1) - (corner1 * r1 + corner3 * r2)) * sinphi - corner1 * twoG)) * del
                de(icr, icm) = K - r1 + (fc1 * (corner4 - corner2) + fc2 * (corner3 - corner1)) * ((twoK + r1) * sinphi - twoG) * del
                de(sm1, icr) = K - r1 + (fc1 * ((twoK * (corner1 - corner3) - (corner1 * r2 + corner3 * r1)) * sinphi - corner3 * twoG) + fc2 * ((twoK * (corner2 - corner4) - (corner2 * r2 + corner4 * r1)) * sinphi - corner4 * twoG)) * del
                de(sm1, sm1) = K + r2 + (fc1 * ((twoK * (corner1 - corner3) + (corner1 * r1 + corner3 * r2)) * sinphi + corner1 * twoG) + fc2 * ((twoK * (corner2 - corner4) + (corner2 * r1 + corner4 * r2)) * sinphi + corner2 * twoG)) * del
                de(sm1, icm) = K - r1 + (fc1 * (corner1 - corner3) + fc2 * (corner2 - corner4)) * ((twoK + r1) * sinphi - twoG) * del
                de(icm, icr) = K - r1 + fc3 * ((twoK * (corner2 - corner4 - corner1 + corner3) + (corner1 - corner2) * r2 + (corner3 - corner4) * r1) * sinphi + (corner3 - corner4) * twoG) * del
                de(icm, sm1) = K - r1 + fc3 * ((twoK * (corner2 - corner4 - corner1 + corner3) + (corner2 - corner1) * r1 + (corner4 - corner3) * r2) * sinphi + (corner2 - corner1) * twoG) * del
                de(icm, icm) = K + r2 + fc3 * (corner2 - corner4 - corner1 + corner3) * ((twoK + r1) * sinphi - twoG) * del
            End If
        ElseIf state = 1 Then

            ' Main-plane case: ac1 to ac3 are the per-multiplier stress changes divided by -FI,
            ' which is how each returned value responds through dg = f / FI.
            SIC = sinphi * sinpsi
            FI = fourG * (1 + 1 / 3 * SIC) + 4 * K * SIC
            rFI = -FI

            ac1 = (twoG * (1 + 1 / 3 * sinpsi) + twoK * sinpsi) / rFI
            ac2 = (fourG * 1 / 3 - twoK) * sinpsi / rFI
            ac3 = (twoG * (1 - 1 / 3 * sinpsi) - twoK * sinpsi) / rFI

            de(icr, icr) = twoG * (2 / 3 + ac1 * (1 + 1 / 3 * sinphi)) + K * (1 + 2 * ac1 * sinphi)
            de(icr, sm1) = 1 / 3 * (3 * K - twoG) * (1 + 2 * ac1 * sinphi)
            de(icr, icm) = twoG * (-1 / 3 - ac1 * (1 - 1 / 3 * sinphi)) + K * (1 + 2 * ac1 * sinphi)

            de(sm1, icr) = twoG * (-1 / 3 - ac2 * (1 + 1 / 3 * sinphi)) + K * (1 - 2 * ac2 * sinphi)
            de(sm1, sm1) = fourG * 1 / 3 * (1 + ac2 * sinphi) + K * (1 - 2 * ac2 * sinphi)
            de(sm1, icm) = twoG * (-1 / 3 + ac2 * (1 - 1 / 3 * sinphi)) + K * (1 - 2 * ac2 * sinphi)

            de(icm, icr) = twoG * (-1 / 3 - ac3 * (1 + 1 / 3 * sinphi)) + K * (1 - 2 * ac3 * sinphi)
            de(icm, sm1) = 1 / 3 * (3 * K - twoG) * (1 - 2 * ac3 * sinphi)
            de(icm, icm) = twoG * (2 / 3 + ac3 * (1 - 1 / 3 * sinphi)) + K * (1 - 2 * ac3 * sinphi)
        End If

        ' With equal in-plane eigenvalues the projections are not unique, so an isotropic form is
        ' built from de(0,0) and de(0,1). In state 3 no branch above filled de, so its entries are
        ' all zero here.
        If cylindrical Then
            For i = 0 To 2
                For j = 0 To 2
                    Dn(i, j) = (de(0, 0) - de(0, 1)) * ConstantValues.FOID(i, j) + de(0, 1) * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)


                Next


            Next
            Exit Sub

        End If


        Dim xdevv As Double
        ' Ratio of the principal stress gap to the principal strain gap. Stresses 10 and 4 with
        ' strains 0.003 and 0.001 give 3000. The cylindrical branch above catches equal strains,
        ' which would make the denominator zero.
        xdevv = (str(0) - str(1)) / (eprinc(0) - eprinc(1))

        For i = 0 To 2
            For j = 0 To 2
                ' Only the in-plane 2×2 block of de enters Dn, combined with outer products of the
                ' two projections and the xdevv term on the rest of FOID.
                Dn(i, j) = xdevv * (ConstantValues.FOID(i, j) - st(i, 0) * st(j, 0) - st(i, 1) * st(j, 1)) _
                + de(0, 0) * st(i, 0) * st(j, 0) + de(0, 1) * st(i, 0) * st(j, 1) + de(1, 0) * st(i, 1) * st(j, 0) _
                + de(1, 1) * st(i, 1) * st(j, 1)

            Next
        Next
    End Sub

    ''' <summary>
    ''' Same tangent as CalculationDnPlaneStrain, except that in state 1 the principal block comes
    ''' from forward finite differences of the main-plane return instead of a closed form.
    ''' </summary>
    Public Sub CalculationDnPLaneStrainFiniteDifernces(ByRef Dn(,) As Double)

        ' tangent moduli dsigma/deps for a Mohr-Coulomb material,
        ' on the plane by finite differences of the return mapping

        Dim SIC As Double


        Dim eprinc(2), str(2) As Double

        Dim st(2, 1) As Double
        Dim cylindrical As Boolean
        Dim i, j As Integer


        If state = 0 Then  'elastic state
            For i = 0 To 2
                For j = 0 To 2
                    Dn(i, j) = 2 * G * ConstantValues.DEVPRJ(i, j) + K * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)

                Next
            Next

            Exit Sub

        End If

        Dim de(2, 2) As Double
        Dim twoG, fourG, twoK, r1, r2 As Double

        twoG = 2 * G
        fourG = 4 * G
        twoK = 2 * K
        r1 = 2 * G / 3
        r2 = 4 * G / 3

        spec2D(eetr(0), eetr(1), eetr(2), eprinc, st, cylindrical)

        eprinc(2) = eetr(3)

        str(0) = stotTemp(0) * st(0, 0) + stotTemp(1) * st(1, 0) + 2 * stotTemp(2) * st(2, 0)
        str(1) = stotTemp(0) * st(0, 1) + stotTemp(1) * st(1, 1) + 2 * stotTemp(2) * st(2, 1)

        str(2) = stotTemp(3)

        Dim sm1, icr, icm As Integer

        Dim lad As Double
        Dim larg As Double

        sm1 = 0
        icr = 0
        icm = 0
        larg = str(icr)
        lad = str(icm)
        For i = 1 To 2
            If (str(i) >= larg) Then
                icr = i
                larg = str(icr)
            End If
            If (str(i) <= lad) Then
                icm = i
                lad = str(icm)
            End If

        Next
        If ((Not icr = 1) And (Not icm = 1)) Then
            sm1 = 1
        End If
        If ((Not icr = 2) And (Not icm = 2)) Then
            sm1 = 2

        End If

        Dim corner1, corner2, corner3, corner4 As Double
        Dim a11, a12, fc1, fc2, fc3, del As Double

        If state = 2 Then
            SIC = sinphi * sinpsi

            a11 = fourG * (1 + 1 / 3 * SIC) + 4 * K * SIC
            If right = True Then
                a12 = twoG * (1 + sinphi + sinpsi - 1 / 3 * SIC) + 4 * K * SIC

            Else
                a12 = twoG * (1 - sinphi - sinpsi - 1 / 3 * SIC) + 4 * K * SIC

            End If
            corner1 = -a11
            corner2 = -a12
            corner3 = -a12
            corner4 = -a11

            fc1 = twoG * (1 + 1 / 3 * sinpsi) + twoK * sinpsi
            fc2 = (r2 - twoK) * sinpsi
            fc3 = twoG * (1 - 1 / 3 * sinpsi) - twoK * sinpsi

            del = 1 / (corner1 * corner4 - corner2 * corner3)
            If right = True Then
                de(icr, icr) = K + r2 + fc1 * (-corner2 + corner4 + corner1 - corner3) * (twoG + (twoK + r1) * sinphi) * del
                de(icr, sm1) = K - r1 + fc1 * (twoG * (corner2 - corner1) + ((-corner2 + corner4 + corner1 - corner3) * (twoK + r1) + (corner3 - corner4) * twoG) * sinphi) * del
                de(icr, icm) = K - r1 + fc1 * (twoG * (corner3 - corner4) + ((-corner2 + corner4 + corner1 - corner3) * (twoK + r1) + (corner2 - corner1) * twoG) * sinphi) * del
                de(sm1, icr) = K - r1 + (fc2 * (corner2 - corner4) + fc3 * (corner3 - corner1)) * (twoG + (twoK + r1) * sinphi) * del
                de(sm1, sm1) = K + r2 + (fc2 * ((twoK * (corner2 - corner4) + (corner2 * r1 + corner4 * r2)) * sinphi - corner2 * twoG) + fc3 * (corner1 * twoG + (twoK * (corner3 - corner1) - (corner1 * r1 + corner3 * r2)) * sinphi)) * del
                de(sm1, icm) = K - r1 + (fc2 * ((twoK * (corner2 - corner4) - (corner4 * r1 + corner2 * r2)) * sinphi + corner4 * twoG) + fc3 * ((twoK * (corner3 - corner1) + (corner1 * r2 + corner3 * r1)) * sinphi - corner3 * twoG)) * del
                de(icm, icr) = K - r1 + (fc2 * (corner3 - corner1) + fc3 * (corner2 - corner4)) * ((twoK + r1) * sinphi + twoG) * del
                de(icm, sm1) = K - r1 + (fc2 * ((twoK * (corner3 - corner1) - (corner3 * r2 + corner1 * r1)) * sinphi + corner1 * twoG) + fc3 * ((twoK * (corner2 - corner4) + (corner2 * r1 + corner4 * r2)) * sinphi - corner2 * twoG)) * del
                de(icm, icm) = K + r2 + (fc2 * ((twoK * (corner3 - corner1) + (corner1 * r2 + corner3 * r1)) * sinphi - corner3 * twoG) + fc3 * ((twoK * (corner2 - corner4) - (corner2 * r2 + corner4 * r1)) * sinphi + corner4 * twoG)) * del
            Else
                de(icr, icr) = K + r2 + (fc1 * ((twoK * (corner4 - corner2) + (corner2 * r2 + corner4 * r1)) * sinphi + corner4 * twoG) + fc2 * ((twoK * (corner3 - corner1) + (corner1 * r2 + corner3 * r1)) * sinphi + corner3 * twoG)) * del
                de(icr, sm1) = K - r1 + (fc1 * ((twoK * (corner4 - corner2) - (corner2 * r1 + corner4 * r2)) * sinphi - corner2 * twoG) + fc2 * ((twoK * (corner3 - corner1) - (corner1 * r1 + corner3 * r2)) * sinphi - corner1 * twoG)) * del
                de(icr, icm) = K - r1 + (fc1 * (corner4 - corner2) + fc2 * (corner3 - corner1)) * ((twoK + r1) * sinphi - twoG) * del
                de(sm1, icr) = K - r1 + (fc1 * ((twoK * (corner1 - corner3) - (corner1 * r2 + corner3 * r1)) * sinphi - corner3 * twoG) + fc2 * ((twoK * (corner2 - corner4) - (corner2 * r2 + corner4 * r1)) * sinphi - corner4 * twoG)) * del
                de(sm1, sm1) = K + r2 + (fc1 * ((twoK * (corner1 - corner3) + (corner1 * r1 + corner3 * r2)) * sinphi + corner1 * twoG) + fc2 * ((twoK * (corner2 - corner4) + (corner2 * r1 + corner4 * r2)) * sinphi + corner2 * twoG)) * del
                de(sm1, icm) = K - r1 + (fc1 * (corner1 - corner3) + fc2 * (corner2 - corner4)) * ((twoK + r1) * sinphi - twoG) * del
                de(icm, icr) = K - r1 + fc3 * ((twoK * (corner2 - corner4 - corner1 + corner3) + (corner1 - corner2) * r2 + (corner3 - corner4) * r1) * sinphi + (corner3 - corner4) * twoG) * del
                de(icm, sm1) = K - r1 + fc3 * ((twoK * (corner2 - corner4 - corner1 + corner3) + (corner2 - corner1) * r1 + (corner4 - corner3) * r2) * sinphi + (corner2 - corner1) * twoG) * del
                de(icm, icm) = K + r2 + fc3 * (corner2 - corner4 - corner1 + corner3) * ((twoK + r1) * sinphi - twoG) * del
            End If
        ElseIf state = 1 Then

            'finite difference
            Dim dd1 As Double
            Dim fcor1, fcor2, fcor3 As Double
            Dim fd1_sigma12, fd1_sigma22, fd1_sigma32 As Double
            Dim sc1, sc2, sc3, FI, fyield, dgp As Double
            Dim sp1, sp2, sp3 As Double

            ' Each perturbation moves the trial principal stresses by 1e-10 times one column of
            ' the elastic matrix: K + 4G/3 on the perturbed slot and K - 2G/3 on the others.
            dd1 = 0.0000000001
            fcor1 = 2 * G * (1 + sinpsi / 3) + 2 * K * sinpsi
            fcor2 = (4 * G / 3 - 2 * K) * sinpsi
            fcor3 = 2 * G * (1 - sinpsi / 3) - 2 * K * sinpsi

            ' The base values replay the main-plane return from the stored ranked trial values
            ' strp and the multiplier dg of the last stress call.
            fd1_sigma12 = strp(0) - fcor1 * dg
            fd1_sigma22 = strp(1) + fcor2 * dg
            fd1_sigma32 = strp(2) + fcor3 * dg

            ' perturbation of the first principal strain
            sp1 = strp(0) + dd1 * (K + 4 / 3 * G)
            sp2 = strp(1) + dd1 * (K - 2 / 3 * G)
            sp3 = strp(2) + dd1 * (K - 2 / 3 * G)
            FI = 4 * G * (1 + sinphi * sinpsi / 3) + 4 * K * sinphi * sinpsi
            fyield = sp1 - sp3 + (sp1 + sp3) * sinphi - 2 * cosphi * co
            ' The perturbed state is returned with the main-plane formula only, without the order
            ' check.
            dgp = fyield / FI
            sc1 = sp1 - fcor1 * dgp
            sc2 = sp2 + fcor2 * dgp
            sc3 = sp3 + fcor3 * dgp
            ' These difference quotients fill column icr, the derivative with respect to the
            ' largest principal strain. The next two blocks fill columns sm1 and icm the same way.
            de(icr, icr) = (sc1 - fd1_sigma12) / dd1
            de(sm1, icr) = (sc2 - fd1_sigma22) / dd1
            de(icm, icr) = (sc3 - fd1_sigma32) / dd1

            ' perturbation of the second principal strain
            sp1 = strp(0) + dd1 * (K - 2 / 3 * G)
            sp2 = strp(1) + dd1 * (K + 4 / 3 * G)
            sp3 = strp(2) + dd1 * (K - 2 / 3 * G)
            FI = 4 * G * (1 + sinphi * sinpsi / 3) + 4 * K * sinphi * sinpsi
            fyield = sp1 - sp3 + (sp1 + sp3) * sinphi - 2 * cosphi * co
            dgp = fyield / FI
            sc1 = sp1 - fcor1 * dgp
            sc2 = sp2 + fcor2 * dgp
            sc3 = sp3 + fcor3 * dgp
            de(icr, sm1) = (sc1 - fd1_sigma12) / dd1
            de(sm1, sm1) = (sc2 - fd1_sigma22) / dd1
            de(icm, sm1) = (sc3 - fd1_sigma32) / dd1

            ' perturbation of the third principal strain
            sp1 = strp(0) + dd1 * (K - 2 / 3 * G)
            sp2 = strp(1) + dd1 * (K - 2 / 3 * G)
            sp3 = strp(2) + dd1 * (K + 4 / 3 * G)
            FI = 4 * G * (1 + sinphi * sinpsi / 3) + 4 * K * sinphi * sinpsi
            fyield = sp1 - sp3 + (sp1 + sp3) * sinphi - 2 * cosphi * co
            dgp = fyield / FI
            sc1 = sp1 - fcor1 * dgp
            sc2 = sp2 + fcor2 * dgp
            sc3 = sp3 + fcor3 * dgp
            de(icr, icm) = (sc1 - fd1_sigma12) / dd1
            de(sm1, icm) = (sc2 - fd1_sigma22) / dd1
            de(icm, icm) = (sc3 - fd1_sigma32) / dd1
        End If

        If cylindrical Then
            For i = 0 To 2
                For j = 0 To 2
                    Dn(i, j) = (de(0, 0) - de(0, 1)) * ConstantValues.FOID(i, j) + de(0, 1) * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)


                Next


            Next
            Exit Sub

        End If


        Dim xdevv As Double
        xdevv = (str(0) - str(1)) / (eprinc(0) - eprinc(1))

        For i = 0 To 2
            For j = 0 To 2
                Dn(i, j) = xdevv * (ConstantValues.FOID(i, j) - st(i, 0) * st(j, 0) - st(i, 1) * st(j, 1)) _
                + de(0, 0) * st(i, 0) * st(j, 0) + de(0, 1) * st(i, 0) * st(j, 1) + de(1, 0) * st(i, 1) * st(j, 0) _
                + de(1, 1) * st(i, 1) * st(j, 1)

            Next
        Next
    End Sub


    ''' <summary>
    ''' Commits the increment by copying the Temp arrays over the committed ones. Until this runs,
    ''' every stress call restarts from the same committed state.
    ''' </summary>
    Public Overrides Sub update()


        For i = 0 To 3
            ee(i) = eeTemp(i)
            etot(i) = etotTemp(i)
        Next

        For i = 0 To 3
            stot(i) = stotTemp(i)
        Next

        ' The excess pore value is committed together with the stress, from its Temp copy.
        SexcessPore = SexcessPoreTemp

    End Sub

    ''' <summary>
    ''' Returns 0 for an elastic step, and otherwise the return case of the last stress call: 1 main
    ''' plane, 2 edge, 3 apex.
    ''' </summary>
    Public Overrides Function StateLocation()
        If IsYielded Then
            Return state
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' The new object gets the current co and phi, including any reduction from
    ''' changeMaterialsStrength, but its fsActual is back at 1 and its strains and stresses are all
    ''' zero.
    ''' </summary>
    Public Function CopyMat()
        Return New MohrCoulombOpt(MATid, E, v, co, phi, psi, Kw)

    End Function

    ''' <summary>
    ''' Returns the committed stress array itself in xx, yy, xy, zz order; unlike getetot, it is not
    ''' cloned.
    ''' </summary>
    Public Overrides Function getStress()
        Return stot
    End Function

    ''' <summary>
    ''' Principal values of the committed stress: the two in-plane values from spec2D plus szz, then
    ''' sorted into largest, middle and smallest.
    ''' </summary>
    Public Overrides Function getPrincStress()
        Dim sinp(2) As Double
        Dim cylindrical As Boolean
        Dim st(2, 1) As Double
        spec2D(stot(0), stot(1), stot(2), sinp, st, cylindrical)
        sinp(2) = stot(3)

        Dim corner1, corner2, corner3, stotMC As Double
        corner1 = Max(Max(sinp(0), sinp(1)), sinp(2))
        corner3 = Min(Min(sinp(0), sinp(1)), sinp(2))
        corner2 = sinp(0) + sinp(1) + sinp(2) - corner1 - corner3
        stotMC = (corner1 - corner3) / 2 / ((corner1 + 13) * sinphi + co)
        ' The result holds the three sorted values, the stotMC ratio, and E.
        Return New Double() {corner1, corner2, corner3, stotMC, E}
    End Function
    ''' <summary>
    ''' Reduces strength by FS relative to the unreduced values, however many times it is called.
    ''' </summary>
    Public Overrides Sub changeMaterialsStrength(ByRef FS As Double)
        ' changes the material strength for a safety factor different from 1.0
        co = co * fsActual / FS
        phi = Atan(Tan(phi) * fsActual / FS)

        sinphi = Sin(phi)
        cosphi = Cos(phi)
        sinpsi = Sin(psi)
        fsActual = FS
    End Sub

    ''' <summary>
    ''' Returns a given Cartesian stress to the yield surface and writes the result straight into
    ''' the committed stot and ee, so no update call is needed. etot is left untouched. The
    ''' arguments map to slots xx, yy, xy, zz.
    ''' </summary>
    Public Overrides Sub imposeStressStatePlainStrain(ByRef Sxx As Double, ByRef Syy As Double, ByRef Szz As Double, ByRef Sxy As Double)
        Dim sImposed(3) As Double
        sImposed(0) = Sxx
        sImposed(1) = Syy
        sImposed(2) = Sxy
        sImposed(3) = Szz

        ' Mean of the three imposed normal stresses, used as p in the apex multiplier.
        Dim trs = (Sxx + Syy + Szz) / 3

        ' ---  spectral decomposition of stress predictor

        Dim sPrinc(2) As Double
        Dim st(2, 1) As Double
        Dim cylindrical As Boolean


        spec2D(sImposed(0), sImposed(1), sImposed(2), sPrinc, st, cylindrical)
        sPrinc(2) = sImposed(3)


        Dim ncorner, icorMax, icorMin, ieigd2 As Integer

        Dim aux, phi1, phi2 As Double
        Dim larg As Double
        Dim lad As Double
        Dim smax As Double
        Dim sm As Double
        Dim smin As Double

        Dim costh1, fcor1, fcor2, fcor3, y, corner1, phi3, corner2, corner3, b, db, fcor_eps1 As Double
        Dim meanStress, ddeps2, dss_str2, dTens, ths, eetr_vol, ss3 As Double


        ncorner = 0
        icorMax = 0
        icorMin = 0

        larg = sPrinc(icorMax)
        lad = sPrinc(icorMin)
        For ieigd2 = 1 To 2
            If sPrinc(ieigd2) >= larg Then
                icorMax = ieigd2
                larg = sPrinc(icorMax)
            End If
            If sPrinc(ieigd2) <= lad Then
                icorMin = ieigd2
                lad = sPrinc(icorMin)

            End If
        Next
        If icorMax = icorMin Then
            icorMin = 0
        End If
        If ((Not icorMax = 1) And (Not icorMin = 1)) Then
            ncorner = 1
        End If
        If ((Not icorMax = 2) And (Not icorMin = 2)) Then
            ncorner = 2
        End If
        smax = sPrinc(icorMax)
        sm = sPrinc(ncorner)
        smin = sPrinc(icorMin)


        'store the principal stresses to avoid further spectral decompositions

        strp(0) = smax
        strp(1) = sm
        strp(2) = smin

        aux = smax - smin + (smax + smin) * sinphi

        phi1 = aux - 2 * cosphi * co
        phi2 = phi1
        If (Not (co = 0)) Then
            phi2 = phi2 / Abs(co)
        End If

        ' Same cases and tolerances as CalculationSnPlaneStrain, with the imposed stress taking
        ' the place of the trial stress.
        If (phi2 > tol) Then


            costh1 = 4 * G * (1 + sinphi * sinpsi / 3) + 4 * K * sinphi * sinpsi
            dg = phi1 / costh1

            fcor1 = 2 * G * (1 + sinpsi / 3) + 2 * K * sinpsi
            fcor2 = (4 * G / 3 - 2 * K) * sinpsi
            fcor3 = 2 * G * (1 - sinpsi / 3) - 2 * K * sinpsi


            corner1 = smax - fcor1 * dg
            corner2 = sm + fcor2 * dg
            corner3 = smin + fcor3 * dg
            fcor_eps1 = Max(Max(Abs(corner1), Abs(corner2)), Abs(corner3)) * 0.000001
            If ((corner1 + fcor_eps1 >= corner2) And (corner2 + fcor_eps1 >= corner3)) Then

                state = 1

            Else

                'determination of the stress state (right or left) determining
                '   the new value of the plastic multiplier (Koiter)

                If ((smax * (1 - sinpsi) - 2 * sm + smin * (1 + sinpsi)) >= 0) Then
                    right = True
                Else
                    right = False

                End If

                dg = 0

                If right = True Then
                    y = smax - sm + (smax + sm) * sinphi
                    b = 2 * G * (1 + sinphi + sinpsi - sinphi * sinpsi / 3) + 4 * K * sinphi * sinpsi
                Else
                    y = sm - smin + (sm + smin) * sinphi
                    b = 2 * G * (1 - sinphi - sinpsi - sinphi * sinpsi / 3) + 4 * K * sinphi * sinpsi
                End If

                phi3 = y - 2 * cosphi * co

                db = (4 * G * (1 + sinphi * sinpsi / 3) + 4 * K * sinphi * sinpsi)

                '--- plastic multiplier computation

                dg = (db / (db ^ 2 - b ^ 2)) * phi1 - (b / (db ^ 2 - b ^ 2)) * phi3


                dgb = -(b / (db ^ 2 - b ^ 2)) * phi1 + (db / (db ^ 2 - b ^ 2)) * phi3

                '--principal stress update

                If (right = True) Then

                    corner1 = smax - fcor1 * (dg + dgb)
                    corner2 = sm + fcor2 * dg + fcor3 * dgb
                    corner3 = smin + fcor3 * dg + fcor2 * dgb
                Else

                    corner1 = smax - fcor1 * dg + fcor2 * dgb
                    corner2 = sm + fcor2 * dg - fcor1 * dgb
                    corner3 = smin + fcor3 * (dg + dgb)
                End If

                fcor_eps1 = 0.000001 * Max(Max(Abs(corner1), Abs(corner2)), Abs(corner3))
                If ((corner1 + fcor_eps1 >= corner2) And (corner2 + fcor_eps1 >= corner3)) Then
                    state = 2
                Else

                    If (sinphi = 0) Then
                        MsgBox("apex return not possible.")
                    End If

                    If (sinpsi = 0) Then
                        MsgBox("apex return not possible.")
                    End If

                    state = 3


                    corner1 = cosphi / sinphi * co
                    corner2 = cosphi / sinphi * co
                    corner3 = cosphi / sinphi * co

                    dg = (-cosphi / sinphi * co + trs) / K

                End If

            End If
            'tensile cutoff


            If TensionCUTOFF Then
                If ((corner1 + corner2 + corner3) / 3 - Pt <> 0) Then
                    meanStress = (smax + sm + smin) / 3
                    dg = (meanStress - Pt) / 3 / K
                    ddeps2 = 3 * K

                    corner1 = smax - ddeps2 * dg
                    corner2 = sm - ddeps2 * dg
                    corner3 = smin - ddeps2 * dg

                    dss_str2 = corner1 - corner3 + (corner1 + corner3) * sinphi - 2 * cosphi * co

                    If (dss_str2 > tol) Then

                        corner1 = smax - fcor1 * dg - ddeps2 * dgb
                        corner2 = sm + fcor2 * dg - ddeps2 * dgb
                        corner3 = smin + fcor3 * dg - ddeps2 * dgb


                        If ((corner1 + fcor_eps1 >= corner2) And (corner2 + fcor_eps1 >= corner3)) Then
                            If (right = True) Then
                                corner1 = smax - fcor1 * (dg + dgb) - ddeps2 * dTens
                                corner2 = sm + fcor2 * dg + fcor3 * dgb - ddeps2 * dTens
                                corner3 = smin + fcor3 * dg + fcor2 * dgb - ddeps2 * dTens

                            Else

                                corner1 = smax - fcor1 * dg + fcor2 * dgb - ddeps2 * dTens
                                corner2 = sm + fcor2 * dg - fcor1 * dgb - ddeps2 * dTens
                                corner3 = smin + fcor3 * (dg + dgb) - ddeps2 * dTens
                            End If
                        End If

                    End If

                End If
            End If 'tensioncutoff


            ' From here on, the result goes into the committed stot and ee rather than the Temp
            ' arrays.
            ths = (corner1 + corner2 + corner3) / 3

            ' update  principal stress
            sPrinc(icorMax) = corner1
            sPrinc(icorMin) = corner3
            sPrinc(ncorner) = corner2

            ' update Cartesian stress


            stot(0) = sPrinc(0) * st(0, 0) + sPrinc(1) * st(0, 1)
            stot(1) = sPrinc(0) * st(1, 0) + sPrinc(1) * st(1, 1)
            stot(2) = sPrinc(0) * st(2, 0) + sPrinc(1) * st(2, 1)
            stot(3) = sPrinc(2)

            eetr_vol = ths / 3 / K


            ' The elastic strain is derived from the returned stress by inverse elasticity, with
            ' ths as the mean.
            ee(0) = (stot(0) - ths) / (2 * G) + eetr_vol
            ee(1) = (stot(1) - ths) / (2 * G) + eetr_vol
            ee(2) = stot(2) / (2 * G)
            ee(3) = (stot(3) - ths) / (2 * G) + eetr_vol


            IsYielded = True
        Else

            state = 0


            stot(0) = sImposed(0)
            stot(1) = sImposed(1)
            stot(2) = sImposed(2)
            stot(3) = sImposed(3)
            IsYielded = False
            ' Elastic case: ss3 is the mean of the three normal stresses, and the elastic strain
            ' follows from the imposed stress by the same inverse elasticity.
            ss3 = (stot(0) + stot(1) + stot(3)) / 3

            eetr_vol = ss3 / 3 / K
            ee(0) = (stot(0) - ss3) / (2 * G) + eetr_vol
            ee(1) = (stot(1) - ss3) / (2 * G) + eetr_vol
            ee(2) = stot(2) / (2 * G)
            ee(3) = (stot(3) - ss3) / (2 * G) + eetr_vol
        End If

    End Sub

    ''' <summary>
    ''' Fills sp with the two eigenvalues, larger first, and eigproj with the matching projections
    ''' as (xx, yy, xy) columns. repeat is True when the eigenvalues are nearly equal.
    ''' </summary>
    Sub spec2D(ByVal sx As Double, ByVal sy As Double, ByVal sxy As Double, ByRef sp() As Double, ByRef eigproj(,) As Double, ByRef repeat As Boolean)
        '       provides the eigenvalues and the eigenprojections of
        '       a symmetric tensor in (R^2)x(R^2).

        'The eigenprojections are stored in the bidimensional real array eigproj(i,j).


        Dim ssm As Double
        Dim ct As Double
        Dim st As Double
        Dim invPrincipalDiff As Double

        ssm = sx + sy
        ' st = sqrt((sx - sy)² + 4·sxy²) equals sp(0) - sp(1) and is never negative, so sp(0) ≥
        ' sp(1). For example, sx = 3, sy = 1, sxy = 0 give st = 2 and sp = (3, 1).
        st = Sqrt((sx - sy) ^ 2 + 4 * sxy ^ 2)

        sp(0) = 0.5 * (ssm + st)
        sp(1) = 0.5 * (ssm - st)


        Dim relatdiff As Double

        '   relative difference between principal stresses

        relatdiff = sp(0) - sp(1)


        Dim aux As Double
        ' Dividing by the larger magnitude makes the gap relative. For a zero tensor aux is 0, the
        ' gap stays 0, and the repeated branch runs.
        aux = Max(Abs(sp(0)), Abs(sp(1)))
        If (Not (aux = 0)) Then
            relatdiff = relatdiff / aux
        End If

        ' Below 1e-5 the closed form would divide by a near-zero gap, since its factor is ±1/st.
        ' In that case the projections come from a numerical eigen decomposition instead.
        If (relatdiff < 0.00001) Then
            repeat = True
            Dim sn As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(2, 2)
            Dim seigv As MathNet.Numerics.LinearAlgebra.Factorization.Evd(Of Double)

            sn(0, 0) = sx
            sn(0, 1) = sxy
            sn(1, 0) = sxy
            sn(1, 1) = sy
            ' MathNet's symmetric eigen decomposition. Each eigenvector column v gives the
            ' projection v⊗v, stored as (vx², vy², vx·vy).
            seigv = sn.Evd(Symmetricity.Symmetric)
            Dim SeigD As Matrix(Of Double)

            SeigD = seigv.EigenVectors
            '     eigenvectors

            eigproj(0, 0) = SeigD(0, 0) ^ 2
            eigproj(1, 0) = SeigD(1, 0) ^ 2
            eigproj(2, 0) = SeigD(0, 0) * SeigD(1, 0)
            eigproj(0, 1) = SeigD(0, 1) ^ 2
            eigproj(1, 1) = SeigD(1, 1) ^ 2
            eigproj(2, 1) = SeigD(0, 1) * SeigD(1, 1)



        Else
            repeat = False
            '
            '     general procedure
            '
            For i = 0 To 1
                ' ct = -sp(j) and invPrincipalDiff = 1/(sp(i) - sp(j)), giving the projection (A -
                ' sp(j)·I)/(sp(i) - sp(j)). For example, sx = 3, sy = 1, sxy = 0 gives projection
                ' 0 = (1, 0, 0).
                ct = sp(i) - ssm
                invPrincipalDiff = (1 / (sp(i) + ct))


                eigproj(0, i) = invPrincipalDiff * (sx + ct)
                eigproj(1, i) = invPrincipalDiff * (sy + ct)

                eigproj(2, i) = invPrincipalDiff * sxy

            Next
        End If

    End Sub
    '---------------------------
    Sub numeric(ByVal N, ByVal A)

        ' The arrays are declared with upper bound N, so each holds indices 0 to N, matching the
        ' loops.
        Dim realipg(N), d(N, N), r(N), w(N) As Double

        Dim ri, umath As Double

        Dim input As Integer

        ' d starts as the identity, r and realipg as copies of the diagonal of A, and w as zeros.
        For i = 0 To N
            For j = 0 To N
                d(i, j) = 0
            Next
            d(i, i) = 1
        Next

        For i = 0 To N
            r(i) = A(i, i)
            realipg(i) = r(i)
            w(i) = 0
        Next


        ' ---Begin effective iteration----
        For input = 1 To 50

            ri = 0
            ' ri sums the magnitudes of the entries of A above the diagonal, for the comparison
            ' with tol.
            For j = 0 To N - 1
                For k = j + 1 To N
                    ri = ri + Abs(A(j, k))
                Next
            Next

            If Not (ri > tol) Then

                If (input <= 4) Then
                    umath = 0

                Else

                    umath = 2 * ri / N ^ 2

                End If

                For j = 0 To N - 1

                    For i = j + 1 To N

                        G = 100 * Abs(A(j, i))

                    Next
                Next
            End If

        Next

    End Sub
    '------------

End Class
