''' <summary>
''' Computes stress for a Drucker–Prager elastoplastic material with an optional tension cutoff
''' cone, for use by a finite element engine. A stress call builds a trial elastic state from the
''' committed elastic strain plus an increment, then tests the shear cone q + eta·p − ksi·co and the
''' cutoff cone q + etat·p − ksi·ct. It returns the stress to the smooth shear cone, its apex, the
''' corner between the two cones, the cutoff cone or the cutoff apex. Results go into the Temp
''' arrays and the fields IsYielded, ReturnSurface, dg, dgb and edev, which the tangent methods then
''' read. update copies the Temp arrays into ee, etot and stot once the caller accepts the step.
''' ModifyStrength and changeMaterialsStrength change the strength parameters between steps.
''' </summary>
Public Class DruckerPragerOpt
    Inherits constitutiveLawOpt

#Region "Properties"

    ''' <summary>
    ''' Material ModelType
    ''' </summary>
    ''' <remarks>default DruckerPrager</remarks>
    Public ModelType As String = "DruckerPrager"

    ''' <summary>
    ''' Young's modulus; after construction it is used directly only by CalculationDnPrinc and
    ''' CopyMat, since the plastic paths work from G and K.
    ''' </summary>
    Private E As Double

    ''' <summary>
    ''' Poisson's ratio, used with E to build G, K and the principal elastic matrix; v = 0.5 makes K
    ''' infinite in the constructor.
    ''' </summary>
    Private v As Double

    ''' <summary>
    ''' Shear modulus E/(2(1+v)), set once in the constructor; every trial deviator is 2G times the
    ''' deviatoric strain.
    ''' </summary>
    Private G As Double ' Young's constant and Shear modulus of concrete material

    ''' <summary>
    ''' Strength term of the shear cone, entering as ksi·co. It also normalizes the yield value, and
    ''' changeMaterialsStrength divides it by the factor of safety.
    ''' </summary>
    Private co As Double ' Yield stress of concrete material

    ''' <summary>
    ''' eta is the pressure slope of the shear cone, etaBar the matching slope of the flow direction
    ''' (from psi), ksi scales co, and K is the bulk modulus. tol is the limit below which the
    ''' normalized yield value counts as elastic. When eta differs from etaBar the plastic flow is
    ''' non-associated.
    ''' </summary>
    Private eta As Double, etaBar As Double, ksi As Double, K As Double, tol As Double = 0.000001
    ''' <summary>
    ''' Plastic multipliers of the last stress call: dg for the shear cone or the cutoff cone alone,
    ''' and dgb for the cutoff part at the corner. The tangent reads them, so nothing may reset them
    ''' between the stress call and CalculationDnPlaneStrain. c2 is written only by CornerReturn.
    ''' </summary>
    Private dg As Double, dgb As Double, c2 As Double
    ''' <summary>
    ''' Return case of the last stress call: 1 smooth shear cone, 2 its apex, 3 corner of both
    ''' cones, 4 cutoff cone, 5 cutoff apex. It is read only when IsYielded is True.
    ''' </summary>
    Private ReturnSurface As Integer
    ''' <summary>
    ''' Factor of safety currently built into co and ph, so a new factor rescales from the unreduced
    ''' values instead of compounding.
    ''' </summary>
    Private fsApplied As Double = 1 'Factor of safety
#End Region

#Region "privates"
    ''' <summary>
    ''' Trial deviatoric strain of the last strain-driven call, in the order xx, yy, tensor shear
    ''' xy, zz. The tangent builds its flow direction from it.
    ''' </summary>
    Private edev(0 To 3) As Double
    ''' <summary>
    ''' Friction and dilation angles in radians, since they are passed to Math.Tan. They are kept so
    ''' that eta, ksi and etaBar can be rebuilt.
    ''' </summary>
    Private ph As Double, ps As Double
    ''' <summary>
    ''' Committed state: elastic strain ee, total strain etot and stress stot. Stress uses slots 0
    ''' to 3 as xx, yy, xy, zz. Elastic strain uses 0, 1 and 2 for the normal components and 5 for
    ''' the tensor shear.
    ''' </summary>
    Private ee(0 To 5) As Double, etot(0 To 5) As Double, stot(0 To 5) As Double
    ''' <summary>
    ''' Trial state written by each stress call and copied into the committed arrays only by update,
    ''' so a rejected iteration can restart from an unchanged ee.
    ''' </summary>
    Private eeTemp(0 To 5) As Double, etotTemp(0 To 5) As Double, stotTemp(0 To 5) As Double
#End Region
    ''' <summary>
    ''' Returns a copy made with Array.Clone, so callers cannot change the committed total strain
    ''' through it.
    ''' </summary>
    Public Function getetot()
        Return etot.Clone
    End Function
    ''' <summary>
    ''' When True, stress calls also test a second cone with slope etat and strength ct, and may
    ''' return to it or to its corner with the shear cone.
    ''' </summary>
    Public TensionCUTOFF As Boolean = False
    Public Pt As Double, etat As Double, ct As Double

#Region "Methods"
    ''' <summary>
    ''' Builds the moduli and cone constants from E, v and the angles. For E = 30000 and v = 0.2: G
    ''' = 30000/2/1.2 = 12500 and K = 30000/3/0.6 ≈ 16667. For tan(phi) = 0.75 the root is √(9 +
    ''' 6.75) ≈ 3.969, so eta ≈ 2.25/3.969 ≈ 0.567 and ksi ≈ 0.756.
    ''' </summary>
    Sub New(ByVal MATid, ByVal E, ByVal v, ByVal co, ByVal phi, ByVal psi, ByVal Kw, ByVal tensioncutoff, Optional ByVal Applyonlytension = False)
        Me.Kw = Kw
        Me.MATid = MATid
        Me.E = E
        Me.v = v


        G = E / 2 / (1 + v)
        K = E / 3 / (1 - 2 * v)
        Me.co = co

        ph = phi
        ps = psi
        eta = 3 * Math.Tan(phi) / Math.Sqrt(9 + 12 * (Math.Tan(phi)) ^ 2)
        ksi = 3 / Math.Sqrt(9 + 12 * (Math.Tan(phi)) ^ 2)
        etaBar = 3 * Math.Tan(psi) / Math.Sqrt(9 + 12 * (Math.Tan(psi)) ^ 2)

        ' With ct at zero the cutoff function reduces to q + etat·p, a cone through the origin of
        ' the p–q plane.
        ct = 0 * co

        ' Derived from eta here and again in changeMaterialsStrength with the same expression.
        etat = Math.Atan(1 + 0.5 * Math.Tan(eta))

        If (ct >= co Or co = 0) Then TensionCUTOFF = False
        TensionCUTOFF = tensioncutoff

        ' With Applyonlytension the shear cone itself takes the cutoff slope and strength. The
        ' separate cutoff test is switched off so the same cone is not checked twice.
        If Applyonlytension Then
            eta = etat
            etaBar = etat
            Me.co = ct
            TensionCUTOFF = False
        End If

    End Sub
    ''' <summary>
    ''' Replaces co and the angles and rebuilds eta, ksi and etaBar. It then runs a zero-increment
    ''' stress call and commits it, so the stored state is returned onto the new surface.
    ''' </summary>
    Public Overrides Sub ModifyStrength(ByVal cN As Double, ByVal phiN As Double, ByVal psiN As Double)

        co = cN
        ph = phiN
        ps = psiN
        eta = 3 * Math.Tan(phiN) / Math.Sqrt(9 + 12 * (Math.Tan(phiN)) ^ 2)
        ksi = 3 / Math.Sqrt(9 + 12 * (Math.Tan(phiN)) ^ 2)
        etaBar = 3 * Math.Tan(psiN) / Math.Sqrt(9 + 12 * (Math.Tan(psiN)) ^ 2)


        ' A zero increment makes the trial state equal the committed elastic strain. Sn only
        ' receives the result; the committed stot comes from update. Sn needs four slots because
        ' the plane-strain call writes Sn(3).
        Dim ee1 As Double() = {0, 0, 0}
        Dim Sn2 As Double() = {0, 0, 0, 0}
        CalculationSnPlaneStrain(ee1, Sn2)
        update()
    End Sub
#End Region

#Region "Concrete"
    ''' <summary>
    ''' Material Response for Concrete Material
    ''' </summary>
    ''' <param name="Sn"></param>
    ''' <remarks></remarks>
    Public Overrides Sub CalculationSnPlaneStrain(ByRef de() As Double, ByRef Sn() As Double)
        ' Strain-driven return mapping for plane strain. de holds the xx, yy and engineering shear
        ' xy increments, and Sn returns xx, yy, xy, zz. Every call starts from the committed ee,
        ' so repeated calls within a step share one starting point until update runs.
        Dim evol As Double, P_trial As Double, f_trial As Double, P_ret As Double
        Dim Dgp As Double, Punsc_trial As Double
        Dim val As Double, fTension As Double

        'Code is only valid for call with plane strain

        evol = ee(0) + de(0) + ee(1) + de(1) + ee(2)
        ' Pressure is positive in tension: positive volumetric strain gives a positive P_trial,
        ' and the yield value rises with it.
        P_trial = K * evol


        ' zz takes no increment in plane strain, so only ee(2) enters evol and edev(3).
        edev(0) = ee(0) + de(0) - evol / 3
        edev(1) = ee(1) + de(1) - evol / 3
        ' The engineering shear increment is halved so that edev(2) is the tensor shear strain,
        ' matching what ee(5) stores.
        edev(2) = ee(5) + de(2) / 2
        edev(3) = ee(2) - evol / 3

        Dim sdev_trial(0 To 3) As Double

        sdev_trial(0) = 2 * G * edev(0)
        sdev_trial(1) = 2 * G * edev(1)
        sdev_trial(2) = G * edev(2) * 2
        sdev_trial(3) = 2 * G * edev(3)

        Dim q_trial As Double   ' Deviator Stress
        ' Square root of J2. The shear stress counts fully and each normal deviator counts half,
        ' because the xy and yx terms both appear in the full sum.
        q_trial = Math.Sqrt((sdev_trial(2)) ^ 2 + 0.5 * ((sdev_trial(0)) ^ 2 + (sdev_trial(1)) ^ 2 + (sdev_trial(3)) ^ 2))
        ' Shear cone value; positive means the trial state lies outside the cone.
        f_trial = q_trial + eta * P_trial - ksi * co


        val = f_trial
        ' Dividing by |co| makes tol relative. For example, co = 10 and f_trial = 0.00005 give
        ' 0.000005, which counts as yielded. With co = 0 the raw value is compared.
        If Not co = 0 Then val = val / Math.Abs(co)

        ' Inside or on the shear cone; the cutoff cone may still be violated, so it is checked
        ' before the step is treated as elastic.
        If val <= tol Then
            If TensionCUTOFF And (q_trial + etat * P_trial - ksi * ct) > tol Then
                IsYielded = True
                ' One-surface multiplier for the cutoff cone: the cone value divided by its
                ' consistency derivative G + K·etat².
                dg = (q_trial + etat * P_trial - ksi * ct) / (G + K * etat * etat)
                Punsc_trial = q_trial - G * dg

                ' A negative value means the shrunk deviator would change sign, so the return
                ' passes the cone apex and the apex case is used instead.
                If Punsc_trial < 0 Then
                    ReturnSurface = 5
                    Dim muel As Double
                    muel = ksi / etat
                    Dim tt As Double

                    ' tt is the volumetric strain removed so that P_ret = ct·ksi/etat, the apex
                    ' pressure of the cutoff cone; the deviator is set to zero.
                    tt = -(ct * muel - P_trial) / K
                    P_ret = P_trial - K * tt
                    Sn(0) = P_ret
                    Sn(1) = P_ret
                    Sn(2) = 0
                    Sn(3) = P_ret


                    stotTemp(0) = Sn(0)
                    stotTemp(1) = Sn(1)
                    stotTemp(2) = Sn(2)
                    stotTemp(3) = Sn(3)

                    ' At an apex the stress is purely hydrostatic, so the elastic strain is
                    ' P_ret/(3K) in each normal direction and zero in shear.
                    Dim Eez As Double = P_ret / (K * 3)
                    eeTemp(0) = Eez
                    eeTemp(1) = Eez
                    eeTemp(2) = Eez
                    eeTemp(5) = 0

                    etotTemp(0) = etot(0) + de(0)
                    etotTemp(1) = etot(1) + de(1)
                    etotTemp(5) = etot(5) + de(2) / 2
                Else 'return to tension cutoff surface
                    ReturnSurface = 4
                    ' Smooth return on the cutoff cone: the pressure moves by K·etat·dg, and the
                    ' deviator is scaled by A = 1 − G·dg/q_trial, which keeps its direction.
                    P_ret = P_trial - K * etat * dg
                    Dim A As Double
                    If q_trial = 0 Then
                        A = 0
                    Else
                        A = 1 - G * dg / q_trial
                    End If

                    Sn(0) = A * sdev_trial(0) + P_ret
                    Sn(1) = A * sdev_trial(1) + P_ret
                    Sn(2) = A * sdev_trial(2)
                    Sn(3) = A * sdev_trial(3) + P_ret

                    stotTemp(0) = Sn(0)
                    stotTemp(1) = Sn(1)
                    stotTemp(2) = Sn(2)
                    stotTemp(3) = Sn(3)

                    ' A/(2G) turns the scaled trial deviator back into elastic deviatoric strain,
                    ' and P_ret/K gives the volumetric part, so the stored elastic strain matches
                    ' the returned stress.
                    A = A / 2 / G
                    evol = P_ret / K

                    eeTemp(0) = A * sdev_trial(0) + evol / 3
                    eeTemp(1) = A * sdev_trial(1) + evol / 3
                    eeTemp(2) = A * sdev_trial(3) + evol / 3
                    eeTemp(5) = A * sdev_trial(2)

                    etotTemp(0) = etot(0) + de(0)
                    etotTemp(1) = etot(1) + de(1)
                    etotTemp(5) = etot(5) + de(2) / 2

                End If
            Else
                ' Elastic step: the trial stress is accepted, the in-plane elastic strains take
                ' the increment, and the zz elastic strain carries over unchanged.
                Sn(0) = sdev_trial(0) + P_trial
                Sn(1) = sdev_trial(1) + P_trial
                Sn(2) = sdev_trial(2)
                Sn(3) = sdev_trial(3) + P_trial

                stotTemp(0) = Sn(0)
                stotTemp(1) = Sn(1)
                stotTemp(2) = Sn(2)
                stotTemp(3) = Sn(3)

                eeTemp(0) = ee(0) + de(0)
                eeTemp(1) = ee(1) + de(1)
                eeTemp(2) = ee(2)
                eeTemp(5) = ee(5) + de(2) / 2

                etotTemp(0) = etot(0) + de(0)
                etotTemp(1) = etot(1) + de(1)
                etotTemp(2) = etot(2)
                etotTemp(5) = etot(5) + de(2) / 2

                IsYielded = False
            End If
        Else
            IsYielded = True
            ' Multiplier for the smooth shear cone: f_trial divided by G + K·eta·etaBar. Example:
            ' G = 100, K = 200, eta = 0.5, etaBar = 0.25, ksi = 1, co = 10, q_trial = 30 and
            ' P_trial = 10 give f_trial = 25 and dg = 25/125 = 0.2.
            dg = f_trial / (G + K * eta * etaBar)
            Dgp = q_trial - G * dg

            ' Continuing the example, Dgp = 30 − 100·0.2 = 10 ≥ 0, so case 1 applies. P_ret = 10 −
            ' 200·0.25·0.2 = 0 and A = 1 − 20/30 = 1/3, which brings q down to 10. A negative Dgp
            ' would mean the deviator flips, so the apex is used instead.
            If Dgp >= 0 Then
                ReturnSurface = 1

                P_ret = P_trial - K * etaBar * dg
                ' Yield value at the returned state, 10 + 0 − 10 = 0 in the example; this method
                ' does not use it further.
                f_trial = Dgp + eta * P_ret - ksi * co

                Dim A As Double
                ' A zero q_trial means a purely hydrostatic trial state; A = 0 avoids dividing by
                ' zero and leaves no deviator.
                If q_trial = 0 Then
                    A = 0
                Else
                    A = 1 - G * dg / q_trial
                End If

                Sn(0) = A * sdev_trial(0) + P_ret
                Sn(1) = A * sdev_trial(1) + P_ret
                Sn(2) = A * sdev_trial(2)
                Sn(3) = A * sdev_trial(3) + P_ret

                stotTemp(0) = Sn(0)
                stotTemp(1) = Sn(1)
                stotTemp(2) = Sn(2)
                stotTemp(3) = Sn(3)

                A = A / 2 / G
                evol = P_ret / K

                eeTemp(0) = A * sdev_trial(0) + evol / 3
                eeTemp(1) = A * sdev_trial(1) + evol / 3
                eeTemp(2) = A * sdev_trial(3) + evol / 3
                eeTemp(5) = A * sdev_trial(2)

                etotTemp(0) = etot(0) + de(0)
                etotTemp(1) = etot(1) + de(1)
                etotTemp(5) = etot(5) + de(2) / 2

            Else 'Return to tip surface
                ReturnSurface = 2

                Dim muel As Double
                muel = ksi / eta

                Dim tt As Double
                ' Apex of the shear cone, where P_ret becomes co·ksi/eta. Example: q_trial = 5 and
                ' P_trial = 50 give f_trial = 20, dg = 0.16 and Dgp = −11, so case 2 applies. Then
                ' muel = 2, tt = (50 − 20)/200 = 0.15 and P_ret = 50 − 30 = 20.
                tt = -(co * muel - P_trial) / K
                P_ret = P_trial - K * tt

                Sn(0) = P_ret
                Sn(1) = P_ret
                Sn(2) = 0
                Sn(3) = P_ret

                stotTemp(0) = Sn(0)
                stotTemp(1) = Sn(1)
                stotTemp(2) = Sn(2)
                stotTemp(3) = Sn(3)

                Dim Eez As Double = P_ret / (K * 3)
                eeTemp(0) = Eez
                eeTemp(1) = Eez
                eeTemp(2) = Eez
                eeTemp(5) = 0

                etotTemp(0) = etot(0) + de(0)
                etotTemp(1) = etot(1) + de(1)
                etotTemp(5) = etot(5) + de(2) / 2
            End If

            ' The cutoff cone is evaluated on the trial state, independently of the shear return
            ' above; when it is violated, the results written above are overwritten.
            fTension = q_trial + etat * P_trial - ksi * ct
            If TensionCUTOFF And (fTension > tol) Then
                IsYielded = True
                ' Cutoff multiplier first. If the deviator survives and the shear cone is still
                ' violated after removing G·dg from q, both cones are active and the corner is
                ' used; otherwise the cutoff cone alone applies.
                dg = fTension / (G + K * etat * etat)

                Dgp = q_trial - G * dg
                If Dgp >= 0 Then
                    If Dgp + eta * P_trial - ksi * co > tol Then ' Return to fracture surface
                        ReturnSurface = 3
                        If etat <> eta Then ' careful here
                            ' Both cones are active: their two consistency conditions give dg and dgb.
                            CornerReturn(q_trial, P_trial)
                        Else
                            MsgBox("eta=0")
                        End If
                        ' Corner return: the pressure moves along both flow directions, etaBar for
                        ' the shear cone and etat for the cutoff cone, and the deviator shrinks by
                        ' G·(dg + dgb).
                        P_ret = P_trial - K * etaBar * dg - K * etat * dgb
                        Dgp = q_trial - G * (dg + dgb)
                        Dim A As Double
                        If q_trial = 0 Then
                            A = 0
                        Else
                            A = 1 - G * (dg + dgb) / q_trial
                        End If
                        Sn(0) = A * sdev_trial(0) + P_ret
                        Sn(1) = A * sdev_trial(1) + P_ret
                        Sn(2) = A * sdev_trial(2)
                        Sn(3) = A * sdev_trial(3) + P_ret

                        stotTemp(0) = Sn(0)
                        stotTemp(1) = Sn(1)
                        stotTemp(2) = Sn(2)
                        stotTemp(3) = Sn(3)

                        A = A / 2 / G
                        evol = P_ret / K

                        eeTemp(0) = A * sdev_trial(0) + evol / 3
                        eeTemp(1) = A * sdev_trial(1) + evol / 3
                        eeTemp(2) = A * sdev_trial(3) + evol / 3
                        eeTemp(5) = A * sdev_trial(2)

                        etotTemp(0) = etot(0) + de(0)
                        etotTemp(1) = etot(1) + de(1)
                        etotTemp(5) = etot(5) + de(2) / 2
                    Else 'Return to tension cutoff surface
                        ReturnSurface = 4
                        P_ret = P_trial - K * etat * dg
                        Dim A As Double

                        If q_trial = 0 Then
                            A = 0
                        Else
                            A = 1 - G * dg / q_trial
                        End If

                        Sn(0) = A * sdev_trial(0) + P_ret
                        Sn(1) = A * sdev_trial(1) + P_ret
                        Sn(2) = A * sdev_trial(2)
                        Sn(3) = A * sdev_trial(3) + P_ret

                        stotTemp(0) = Sn(0)
                        stotTemp(1) = Sn(1)
                        stotTemp(2) = Sn(2)
                        stotTemp(3) = Sn(3)

                        A = A / 2 / G
                        evol = P_ret / K

                        eeTemp(0) = A * sdev_trial(0) + evol / 3
                        eeTemp(1) = A * sdev_trial(1) + evol / 3
                        eeTemp(2) = A * sdev_trial(3) + evol / 3
                        eeTemp(5) = A * sdev_trial(2)

                        etotTemp(0) = etot(0) + de(0)
                        etotTemp(1) = etot(1) + de(1)
                        etotTemp(5) = etot(5) + de(2) / 2
                    End If
                Else 'Return to tip surface
                    ' Apex of the cutoff cone, reached when the cutoff multiplier alone would
                    ' collapse the deviator.
                    ReturnSurface = 5
                    Dim muel As Double
                    muel = ksi / etat

                    Dim tt As Double
                    tt = -(ct * muel - P_trial) / K
                    P_ret = P_trial - K * tt

                    Sn(0) = P_ret
                    Sn(1) = P_ret
                    Sn(2) = 0
                    Sn(3) = P_ret

                    stotTemp(0) = Sn(0)
                    stotTemp(1) = Sn(1)
                    stotTemp(2) = Sn(2)
                    stotTemp(3) = Sn(3)

                    Dim Eez As Double = P_ret / (K * 3)
                    eeTemp(0) = Eez
                    eeTemp(1) = Eez
                    eeTemp(2) = Eez
                    eeTemp(5) = 0

                    etotTemp(0) = etot(0) + de(0)
                    etotTemp(1) = etot(1) + de(1)
                    etotTemp(5) = etot(5) + de(2) / 2

                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Elastic tangent whatever the state: 2G times ConstantValues.DEVPRJ plus K times the outer
    ''' product of ConstantValues.SOPID with itself, over a 3×3 block.
    ''' </summary>
    Public Overrides Sub CalculationDnPlaneStrainElastic(ByRef Dn(,) As Double)
        Dim n As Integer = 0, m As Integer = 0

        For n = 0 To 2
            For m = 0 To 2
                Dn(n, m) = 2 * G * ConstantValues.DEVPRJ(n, m) + K * ConstantValues.SOPID(n) * ConstantValues.SOPID(m) 'Cummulative stiffness
            Next
        Next
    End Sub
    Public Overrides Sub CalculationDnPlaneStrain(ByRef Dn(,) As Double)
        Dim n As Integer = 0, m As Integer = 0

        ' Uses IsYielded, ReturnSurface, dg, dgb and edev from the latest stress call, so that
        ' call must come first.
        If IsYielded = False Then
            For n = 0 To 2
                For m = 0 To 2
                    Dn(n, m) = 2 * G * ConstantValues.DEVPRJ(n, m) + K * ConstantValues.SOPID(n) * ConstantValues.SOPID(m) 'Cummulative stiffness
                Next
            Next
        Else
            If ReturnSurface = 2 Then 'Tip
            ElseIf ReturnSurface = 1 Then
                Dim norm As Double, n_vec_N(0 To 2) As Double, i As Integer, arati As Double, A1 As Double,
                A2 As Double, B As Double, C As Double, D As Double, dgd As Double

                ' Norm of the deviatoric strain, with the tensor shear counted twice to match its
                ' two off-diagonal entries. n_vec_N is the unit flow direction, or zero when the
                ' norm is zero.
                norm = Math.Sqrt(edev(0) ^ 2 + edev(1) ^ 2 + 2 * edev(2) ^ 2 + edev(3) ^ 2)

                If norm = 0 Then
                    arati = 0
                Else
                    arati = 1 / norm
                End If

                For i = 0 To 2
                    n_vec_N(i) = edev(i) * arati
                Next

                ' dgd is the derivative of dg with respect to the trial yield value: the inverse
                ' of the denominator used in the stress return.
                dgd = 1 / (G + K * eta * etaBar)
                ' A1 is the shear stiffness reduced by the ratio of plastic shear to trial shear
                ' strain, dg/(√2·norm). B corrects the stiffness along the flow direction.
                A1 = 2 * G * (1 - dg / (Math.Sqrt(2) * norm))
                A2 = A1 / 3
                B = 2 * G * ((dg / (Math.Sqrt(2) * norm)) - G * dgd)
                ' C couples pressure and deviator. Because it is weighted by eta on one side and
                ' etaBar on the other, the matrix is non-symmetric whenever the two differ.
                C = -Math.Sqrt(2) * G * K * dgd
                ' D is the bulk stiffness reduced by the share of volumetric strain taken up by
                ' plastic flow.
                D = K * (1 - K * eta * etaBar * dgd)

                For n = 0 To 2
                    For m = 0 To 2
                        Dn(n, m) = A1 * ConstantValues.FOID(n, m) + B * n_vec_N(n) * n_vec_N(m) + C * (eta * n_vec_N(n) * ConstantValues.SOPID(m) + etaBar * ConstantValues.SOPID(n) * n_vec_N(m)) + (D - A2) * ConstantValues.SOPID(n) * ConstantValues.SOPID(m)
                    Next m
                Next n
            ElseIf ReturnSurface = 3 Then
                Dim norm As Double, n_vec_N(0 To 2) As Double, i As Integer, arati As Double, A1 As Double,
                A2 As Double, B As Double, C As Double, D As Double, Ec As Double, dgd As Double
                norm = Math.Sqrt(edev(0) ^ 2 + edev(1) ^ 2 + 2 * edev(2) ^ 2 + edev(3) ^ 2)

                If norm = 0 Then
                    arati = 0
                Else
                    arati = 1 / norm
                End If

                For i = 0 To 2
                    n_vec_N(i) = edev(i) * arati
                Next

                ' On the corner p and q are fixed, so only the direction of the deviator changes;
                ' the terms that divided by etaBar cancel to zero.
                A1 = 2 * G * (1 - (dg + dgb) / (Math.Sqrt(2) * norm))
                A2 = A1 / 3
                B = -A1
                C = 0
                D = 0
                Ec = 0

                For n = 0 To 2
                    For m = 0 To 2
                        Dn(n, m) = A1 * ConstantValues.FOID(n, m) + B * n_vec_N(n) * n_vec_N(m) + C * (n_vec_N(n) * ConstantValues.SOPID(m)) + D * (ConstantValues.SOPID(n) * n_vec_N(m)) + (Ec - A2) * ConstantValues.SOPID(n) * ConstantValues.SOPID(m)
                    Next m
                Next n
            ElseIf (ReturnSurface = 4) Then
                Dim norm As Double, n_vec_N(0 To 2) As Double, i As Integer, arati As Double, A1 As Double,
                A2 As Double, B As Double, C As Double, D As Double, dgd As Double

                norm = Math.Sqrt(edev(0) ^ 2 + edev(1) ^ 2 + 2 * edev(2) ^ 2 + edev(3) ^ 2)

                If norm = 0 Then
                    arati = 0
                Else
                    arati = 1 / norm
                End If

                For i = 0 To 2
                    n_vec_N(i) = edev(i) * arati
                Next

                ' Same form as case 1 with both slopes replaced by etat, so the coupling term here
                ' is symmetric.
                dgd = 1 / (G + K * etat * etat)
                A1 = 2 * G * (1 - dg / (Math.Sqrt(2) * norm))
                A2 = A1 / 3
                B = 2 * G * ((dg / (Math.Sqrt(2) * norm)) - G * dgd)
                C = -Math.Sqrt(2) * G * K * dgd
                D = K * (1 - K * etat * etat * dgd)

                For n = 0 To 2
                    For m = 0 To 2
                        Dn(n, m) = A1 * ConstantValues.FOID(n, m) + B * n_vec_N(n) * n_vec_N(m) + C * (etat * n_vec_N(n) * ConstantValues.SOPID(m) + etat * ConstantValues.SOPID(n) * n_vec_N(m)) + (D - A2) * ConstantValues.SOPID(n) * ConstantValues.SOPID(m)
                    Next m
                Next n
            ElseIf (ReturnSurface = 5) Then

            End If
        End If
    End Sub

    ''' <summary>
    ''' Principal-stress version of the return mapping: de holds three normal increments with no
    ''' shear, and Sn returns three stresses. The cases and formulas match the plane-strain method.
    ''' stotTemp keeps the xx, yy, xy, zz layout by storing the third stress in slot 3 and zero in
    ''' slot 2.
    ''' </summary>
    Public Overrides Sub CalculationSnPrinc(ByRef de As Double(), ByRef Sn As Double())
        Dim evol As Double, P_trial As Double, f_trial As Double, P_ret As Double
        Dim Dgp As Double, Punsc_trial As Double
        Dim val As Double, fTension As Double

        evol = (ee(0) + de(0) + ee(1) + de(1) + ee(2) + de(2))
        P_trial = K * evol

        edev(0) = ee(0) + de(0) - evol / 3
        edev(1) = ee(1) + de(1) - evol / 3
        edev(3) = ee(2) + de(2) - evol / 3

        Dim sdev_trial(0 To 3) As Double

        sdev_trial(0) = 2 * G * edev(0)
        sdev_trial(1) = 2 * G * edev(1)
        ' With no shear, q_trial depends only on the three normal deviators.
        sdev_trial(2) = 0
        sdev_trial(3) = 2 * G * edev(3)

        Dim q_trial As Double   ' Deviator Stress
        q_trial = Math.Sqrt((sdev_trial(2)) ^ 2 + 0.5 * ((sdev_trial(0)) ^ 2 + (sdev_trial(1)) ^ 2 + (sdev_trial(3)) ^ 2))
        f_trial = q_trial + eta * P_trial - ksi * co

        val = f_trial
        If Not co = 0 Then val = val / Math.Abs(co)

        If val <= tol Then
            If TensionCUTOFF And (q_trial + etat * P_trial - ksi * ct) > tol Then
                IsYielded = True
                dg = (q_trial + etat * P_trial - ksi * ct) / (G + K * etat * etat)
                Punsc_trial = q_trial - G * dg

                If Punsc_trial < 0 Then
                    ReturnSurface = 5
                    Dim muel As Double
                    muel = ksi / etat
                    Dim tt As Double

                    tt = -(ct * muel - P_trial) / K
                    P_ret = P_trial - K * tt

                    ' In principal form the apex gives three equal stresses.
                    Sn(0) = P_ret
                    Sn(1) = P_ret
                    Sn(2) = P_ret

                    stotTemp(0) = Sn(0)
                    stotTemp(1) = Sn(1)
                    stotTemp(2) = 0
                    stotTemp(3) = Sn(2)


                    Dim Eez As Double = P_ret / (K * 3)
                    eeTemp(0) = Eez
                    eeTemp(1) = Eez
                    eeTemp(2) = Eez

                    etotTemp(0) = etot(0) + de(0)
                    etotTemp(1) = etot(1) + de(1)
                    etotTemp(2) = etot(2) + de(2)
                Else 'return to tension cutoff surface
                    ReturnSurface = 4
                    P_ret = P_trial - K * etat * dg
                    Dim A As Double
                    If q_trial = 0 Then
                        A = 0
                    Else
                        A = 1 - G * dg / q_trial
                    End If

                    Sn(0) = A * sdev_trial(0) + P_ret
                    Sn(1) = A * sdev_trial(1) + P_ret
                    Sn(2) = A * sdev_trial(3) + P_ret

                    stotTemp(0) = Sn(0)
                    stotTemp(1) = Sn(1)
                    stotTemp(2) = 0
                    stotTemp(3) = Sn(2)

                    A = A / 2 / G
                    evol = P_ret / K

                    eeTemp(0) = A * sdev_trial(0) + evol / 3
                    eeTemp(1) = A * sdev_trial(1) + evol / 3
                    eeTemp(2) = A * sdev_trial(3) + evol / 3

                    etotTemp(0) = etot(0) + de(0)
                    etotTemp(1) = etot(1) + de(1)
                    etotTemp(2) = etot(2) + de(2)
                End If
            Else
                Sn(0) = sdev_trial(0) + P_trial
                Sn(1) = sdev_trial(1) + P_trial
                Sn(2) = sdev_trial(3) + P_trial

                stotTemp(0) = Sn(0)
                stotTemp(1) = Sn(1)
                stotTemp(2) = 0
                stotTemp(3) = Sn(2)

                ' Unlike plane strain, the third normal elastic strain and total strain also take
                ' de(2).
                eeTemp(0) = ee(0) + de(0)
                eeTemp(1) = ee(1) + de(1)
                eeTemp(2) = ee(2) + de(2)

                etotTemp(0) = etot(0) + de(0)
                etotTemp(1) = etot(1) + de(1)
                etotTemp(2) = etot(2) + de(2)

                IsYielded = False
            End If
        Else
            IsYielded = True
            dg = f_trial / (G + K * eta * etaBar)
            Dgp = q_trial - G * dg

            If Dgp >= 0 Then
                ReturnSurface = 1

                P_ret = P_trial - K * etaBar * dg
                f_trial = Dgp + eta * P_ret - ksi * co

                Dim A As Double
                If q_trial = 0 Then
                    A = 0
                Else
                    A = 1 - G * dg / q_trial
                End If

                Sn(0) = A * sdev_trial(0) + P_ret
                Sn(1) = A * sdev_trial(1) + P_ret
                Sn(2) = A * sdev_trial(3) + P_ret

                stotTemp(0) = Sn(0)
                stotTemp(1) = Sn(1)
                stotTemp(2) = 0
                stotTemp(3) = Sn(2)

                A = A / 2 / G
                evol = P_ret / K

                eeTemp(0) = A * sdev_trial(0) + evol / 3
                eeTemp(1) = A * sdev_trial(1) + evol / 3
                eeTemp(2) = A * sdev_trial(3) + evol / 3

                etotTemp(0) = etot(0) + de(0)
                etotTemp(1) = etot(1) + de(1)
                etotTemp(2) = etot(2) + de(2)
            Else 'Return to tip surface
                ReturnSurface = 2

                Dim muel As Double
                muel = ksi / eta

                Dim tt As Double
                tt = -(co * muel - P_trial) / K
                P_ret = P_trial - K * tt

                Sn(0) = P_ret
                Sn(1) = P_ret
                Sn(2) = P_ret

                stotTemp(0) = Sn(0)
                stotTemp(1) = Sn(1)
                stotTemp(2) = 0
                stotTemp(3) = Sn(2)

                Dim Eez As Double = P_ret / (K * 3)
                eeTemp(0) = Eez
                eeTemp(1) = Eez
                eeTemp(2) = Eez
                eeTemp(5) = 0

                etotTemp(0) = etot(0) + de(0)
                etotTemp(1) = etot(1) + de(1)
                etotTemp(2) = etot(2) + de(2)
            End If

            ' Same cutoff check as in plane strain, again applied to the trial state after the
            ' shear return.
            fTension = q_trial + etat * P_trial - ksi * ct
            If TensionCUTOFF And (fTension > tol) Then
                IsYielded = True
                dg = fTension / (G + K * etat * etat)

                Dgp = q_trial - G * dg
                If Dgp >= 0 Then
                    If Dgp + eta * P_trial - ksi * co > tol Then ' Return to fracture surface
                        ReturnSurface = 3
                        If etat <> eta Then ' careful here
                            ' Both cones are active: their two consistency conditions give dg and dgb.
                            CornerReturn(q_trial, P_trial)
                        Else
                            MsgBox("eta=0")
                        End If
                        P_ret = P_trial - K * etaBar * dg - K * etat * dgb
                        Dgp = q_trial - G * (dg + dgb)
                        Dim A As Double
                        If q_trial = 0 Then
                            A = 0
                        Else
                            A = 1 - G * (dg + dgb) / q_trial
                        End If
                        Sn(0) = A * sdev_trial(0) + P_ret
                        Sn(1) = A * sdev_trial(1) + P_ret
                        Sn(2) = A * sdev_trial(3) + P_ret

                        stotTemp(0) = Sn(0)
                        stotTemp(1) = Sn(1)
                        stotTemp(2) = 0
                        stotTemp(3) = Sn(2)

                        A = A / 2 / G
                        evol = P_ret / K

                        eeTemp(0) = A * sdev_trial(0) + evol / 3
                        eeTemp(1) = A * sdev_trial(1) + evol / 3
                        eeTemp(2) = A * sdev_trial(3) + evol / 3
                        eeTemp(5) = A * sdev_trial(2)

                        etotTemp(0) = etot(0) + de(0)
                        etotTemp(1) = etot(1) + de(1)
                        etotTemp(2) = etot(2) + de(2)
                    Else 'Return to tension cutoff surface
                        ReturnSurface = 4
                        P_ret = P_trial - K * etat * dg
                        Dim A As Double

                        If q_trial = 0 Then
                            A = 0
                        Else
                            A = 1 - G * dg / q_trial
                        End If

                        Sn(0) = A * sdev_trial(0) + P_ret
                        Sn(1) = A * sdev_trial(1) + P_ret
                        Sn(2) = A * sdev_trial(3) + P_ret

                        stotTemp(0) = Sn(0)
                        stotTemp(1) = Sn(1)
                        stotTemp(2) = 0
                        stotTemp(3) = Sn(2)

                        A = A / 2 / G
                        evol = P_ret / K

                        eeTemp(0) = A * sdev_trial(0) + evol / 3
                        eeTemp(1) = A * sdev_trial(1) + evol / 3
                        eeTemp(2) = A * sdev_trial(3) + evol / 3
                        eeTemp(5) = A * sdev_trial(2)

                        etotTemp(0) = etot(0) + de(0)
                        etotTemp(1) = etot(1) + de(1)
                        etotTemp(2) = etot(2) + de(2)
                    End If
                Else 'Return to tip surface
                    ReturnSurface = 5
                    Dim muel As Double
                    muel = ksi / etat

                    Dim tt As Double
                    tt = -(ct * muel - P_trial) / K
                    P_ret = P_trial - K * tt

                    Sn(0) = P_ret
                    Sn(1) = P_ret
                    Sn(2) = P_ret

                    stotTemp(0) = Sn(0)
                    stotTemp(1) = Sn(1)
                    stotTemp(2) = 0
                    stotTemp(3) = Sn(2)

                    Dim Eez As Double = P_ret / (K * 3)
                    eeTemp(0) = Eez
                    eeTemp(1) = Eez
                    eeTemp(2) = Eez
                    eeTemp(5) = 0

                    etotTemp(0) = etot(0) + de(0)
                    etotTemp(1) = etot(1) + de(1)
                    etotTemp(2) = etot(2) + de(2)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Elastic matrix in principal form, with A on the diagonal and B off it. For E = 100 and v =
    ''' 0.25: A = 0.75/1.25/0.5·100 = 120 and B = 0.25/1.25/0.5·100 = 40. It ignores the yield
    ''' state.
    ''' </summary>
    Public Overrides Sub CalculationDnPrinc(ByRef Dn(,) As Double)
        Dim A As Double, B As Double, c As Double
        A = (1 - v) / (1 + v) / (1 - 2 * v) * E
        B = v / (1 + v) / (1 - 2 * v) * E
        c = 1


        For n As Integer = 0 To 2
            For m As Integer = 0 To 2
                If n = m Then
                    Dn(n, m) = A / c
                Else
                    Dn(n, m) = B / c
                End If
            Next m
        Next n
    End Sub
    ''' <summary>
    ''' Commits the trial state and should be called once the step is accepted. All six slots are
    ''' copied, including any that the last stress call did not write, which keep their earlier Temp
    ''' values.
    ''' </summary>
    Public Overrides Sub update()
        Dim i As Integer
        For i = 0 To 5
            ee(i) = eeTemp(i)
            etot(i) = etotTemp(i)
            stot(i) = stotTemp(i)
        Next i

        ' The excess pore stress is committed here too, from its Temp counterpart.
        SexcessPore = SexcessPoreTemp
    End Sub
    ''' <summary>
    ''' Linear hardening: Syo + Ho·plastic strain; for example, Syo = 10, Ho = 2 and strain 0.5 give
    ''' 11. The return mapping here does not call it.
    ''' </summary>
    Public Function YieldingStress(ByRef etotalplastic, ByRef Syo, ByRef Ho)
        Return Syo + Ho * etotalplastic
    End Function
    ''' <summary>
    ''' New instance with the same parameters. The constructor sets no strains or stresses, so the
    ''' copy starts from zeroed arrays, and Applyonlytension takes its False default.
    ''' </summary>
    Public Function CopyMat()
        Return New DruckerPragerOpt(MATid, E, v, co, ph, ps, Kw, TensionCUTOFF)
    End Function

    ''' <summary>
    ''' Returns the committed stress array itself rather than a copy, unlike getetot.
    ''' </summary>
    Public Overrides Function getStress()
        Return stot
    End Function
    Public Overrides Function StateLocation() As Object
        '-----------Surface Cases (0=elastic,1=yield surface,2=Tip,3=Fracture,4=tension cut-off surface,5=tension tip)-----------------
        '----------------------------------------------------------------------------------------------------------------
        If IsYielded = True Then
            ' Tension cases 3 to 5 report 0, the same as an elastic state, so callers see only
            ' shear-cone yielding.
            If ReturnSurface > 2 Then
                StateLocation = 0
            Else
                StateLocation = ReturnSurface
            End If
        Else
            StateLocation = 0
        End If
    End Function
    Public Overrides Sub changeMaterialsStrength(ByRef FS As Double)
        ' Scales from the unreduced value. With an original co of 10, FS = 1.25 gives 8; a later
        ' FS = 1.5 gives 8·1.25/1.5 ≈ 6.67, which equals 10/1.5.
        co = co * fsApplied / FS
        ' Friction is reduced through tan(phi), the same way as co. The dilation angle ps is not
        ' reduced, so etaBar is only recomputed from it.
        ph = Math.Atan(Math.Tan(ph) * fsApplied / FS)
        eta = 3 * Math.Tan(ph) / Math.Sqrt(9 + 12 * Math.Pow(Math.Tan(ph), 2))
        ksi = 3 / Math.Sqrt(9 + 12 * Math.Pow(Math.Tan(ph), 2))
        etaBar = 3 * Math.Tan(ps) / Math.Sqrt(9 + 12 * Math.Pow(Math.Tan(ps), 2))
        ' etat follows the new eta, so the cutoff slope shifts with the reduced friction.
        etat = Math.Atan(1 + 0.5 * Math.Tan(eta))
        ' Recorded so that the next call divides out this factor first.
        fsApplied = FS
    End Sub

    ''' <summary>
    ''' Stress-driven variant. It takes a given stress, returns it with the same cases as the strain
    ''' methods, and writes the result straight into the committed stot rather than stotTemp. The
    ''' elastic strain is then back-computed from that stress.
    ''' </summary>
    Public Overrides Sub imposeStressStatePlainStrain(ByRef Sxx As Double, ByRef Syy As Double, ByRef Szz As Double, ByRef Sxy As Double)
        Dim P_trial As Double, f_trial As Double, P_ret As Double
        Dim Dgp As Double, Punsc_trial As Double
        Dim val As Double, fTension As Double
        Dim sig_trial(0 To 3) As Double
        Dim A As Double

        ' The mean stress of the input becomes the trial pressure directly, with no elastic
        ' prediction; the trial deviator is the given stress minus it.
        P_trial = (Sxx + Syy + Szz) / 3
        sig_trial(0) = Sxx - P_trial
        sig_trial(1) = Syy - P_trial
        sig_trial(2) = Sxy
        sig_trial(3) = Szz - P_trial

        Dim q_trial As Double   ' Deviator Stress
        q_trial = Math.Sqrt((sig_trial(2)) ^ 2 + 0.5 * ((sig_trial(0)) ^ 2 + (sig_trial(1)) ^ 2 + (sig_trial(3)) ^ 2))
        ' Same shear-cone test as in the strain methods; here the multipliers only set how far the
        ' given stress moves.
        f_trial = q_trial + eta * P_trial - ksi * co

        val = f_trial

        If Not co = 0 Then val = val / Math.Abs(co)

        If val <= tol Then
            If TensionCUTOFF And (q_trial + etat * P_trial - ksi * ct) > tol Then
                IsYielded = True
                dg = (q_trial + etat * P_trial - ksi * ct) / (G + K * etat * etat)
                Punsc_trial = q_trial - G * dg

                If Punsc_trial < 0 Then
                    ReturnSurface = 5
                    Dim muel As Double
                    muel = ksi / etat
                    Dim tt As Double

                    tt = -(ct * muel - P_trial) / K
                    P_ret = P_trial - K * tt

                    stot(0) = P_ret
                    stot(1) = P_ret
                    stot(2) = 0
                    stot(3) = P_ret


                    Dim Eez As Double = P_ret / (K * 3)
                    eeTemp(0) = Eez
                    eeTemp(1) = Eez
                    eeTemp(2) = Eez
                    eeTemp(5) = 0
                Else 'return to tension cutoff surface
                    ReturnSurface = 4
                    P_ret = P_trial - K * etat * dg
                    If q_trial = 0 Then
                        A = 0
                    Else
                        A = 1 - G * dg / q_trial
                    End If

                    stot(0) = A * sig_trial(0) + P_ret
                    stot(1) = A * sig_trial(1) + P_ret
                    stot(2) = A * sig_trial(2)
                    stot(3) = A * sig_trial(3) + P_ret
                    A = A / 2 / G

                    Dim Sm As Double
                    Sm = (stot(0) + stot(1) + stot(3)) / 3
                    Dim Eez As Double = Sm / 3 / K
                    ee(0) = (stot(0) - Sm) / (2 * G) + Eez
                    ee(1) = (stot(1) - Sm) / (2 * G) + Eez
                    ee(2) = (stot(2)) / (2 * G)
                    ee(3) = (stot(3) - Sm) / (2 * G) + Eez
                End If
            Else
                stot(0) = sig_trial(0) + P_trial
                stot(1) = sig_trial(1) + P_trial
                stot(2) = sig_trial(2)
                stot(3) = sig_trial(3) + P_trial
                ' Elastic strain recovered from stress: each normal deviator divided by 2G, plus
                ' Sm/(3K), so the three normal parts sum to Sm/K.
                Dim Sm As Double = (stot(0) + stot(1) + stot(3)) / 3
                Dim Eez As Double = Sm / 3 / K
                ee(0) = (stot(0) - Sm) / (2 * G) + Eez
                ee(1) = (stot(1) - Sm) / (2 * G) + Eez
                ee(2) = (stot(2)) / (2 * G)
                ee(3) = (stot(3) - Sm) / (2 * G) + Eez
                IsYielded = False
            End If
        Else
            IsYielded = True
            ' Same case selection as CalculationSnPlaneStrain, and dg and ReturnSurface are left
            ' set in the same way.
            dg = f_trial / (G + K * eta * etaBar)
            Dgp = q_trial - G * dg

            If Dgp >= 0 Then
                ReturnSurface = 1

                P_ret = P_trial - K * etaBar * dg
                f_trial = Dgp + eta * P_ret - ksi * co

                If q_trial = 0 Then
                    A = 0
                Else
                    A = 1 - G * dg / q_trial
                End If

                stot(0) = A * sig_trial(0) + P_ret
                stot(1) = A * sig_trial(1) + P_ret
                stot(2) = A * sig_trial(2)
                stot(3) = A * sig_trial(3) + P_ret


                Dim Sm As Double
                Sm = (stot(0) + stot(1) + stot(3)) / 3
                Dim Eez As Double = Sm / 3 / K
                ee(0) = (stot(0) - Sm) / (2 * G) + Eez
                ee(1) = (stot(1) - Sm) / (2 * G) + Eez
                ee(2) = (stot(2)) / (2 * G)
                ee(3) = (stot(3) - Sm) / (2 * G) + Eez
            Else 'Return to tip surface
                ReturnSurface = 2

                Dim muel As Double
                muel = ksi / eta

                Dim tt As Double = -(co * muel - P_trial) / K
                P_ret = P_trial - K * tt

                stot(0) = P_ret
                stot(1) = P_ret
                stot(2) = 0
                stot(3) = P_ret

                Dim Sm As Double
                Sm = (stot(0) + stot(1) + stot(3)) / 3

                Dim Eez As Double = Sm / 3 / K
                ee(0) = (stot(0) - Sm) / (2 * G) + Eez
                ee(1) = (stot(1) - Sm) / (2 * G) + Eez
                ee(2) = (stot(2)) / (2 * G)
                ee(3) = (stot(3) - Sm) / (2 * G) + Eez
            End If

            ' Cutoff test on the given stress, overriding the shear return when the cutoff cone is
            ' violated.
            fTension = q_trial + etat * P_trial - ksi * ct
            If TensionCUTOFF And (fTension > tol) Then
                IsYielded = True
                dg = fTension / (G + K * etat * etat)

                Dgp = q_trial - G * dg
                If Dgp >= 0 Then
                    If Dgp + eta * P_trial - ksi * co > tol Then ' Return to fracture surface
                        ReturnSurface = 3
                        If etat <> eta Then ' careful here
                            ' Both cones are active: their two consistency conditions give dg and dgb.
                            CornerReturn(q_trial, P_trial)
                        Else
                            MsgBox("eta=0")
                        End If
                        ' Corner pressure and deviator, built from the multipliers that
                        ' CornerReturn left in dg and dgb.
                        P_ret = P_trial - K * etaBar * dg - K * etat * dgb
                        Dgp = q_trial - G * (dg + dgb)

                        If q_trial = 0 Then
                            A = 0
                        Else
                            A = 1 - G * (dg + dgb) / q_trial
                        End If

                        stot(0) = A * sig_trial(0) + P_ret
                        stot(1) = A * sig_trial(1) + P_ret
                        stot(2) = A * sig_trial(2)
                        stot(3) = A * sig_trial(3) + P_ret

                        Dim Sm As Double
                        Sm = (stot(0) + stot(1) + stot(3)) / 3
                        Dim Eez As Double = Sm / 3 / K
                        ee(0) = (stot(0) - Sm) / (2 * G) + Eez
                        ee(1) = (stot(1) - Sm) / (2 * G) + Eez
                        ee(2) = (stot(2)) / (2 * G)
                        ee(3) = (stot(3) - Sm) / (2 * G) + Eez
                    Else 'Return to tension cutoff surface
                        ReturnSurface = 4
                        P_ret = P_trial - K * etat * dg

                        If q_trial = 0 Then
                            A = 0
                        Else
                            A = 1 - G * dg / q_trial
                        End If

                        stot(0) = A * sig_trial(0) + P_ret
                        stot(1) = A * sig_trial(1) + P_ret
                        stot(2) = A * sig_trial(2)
                        stot(3) = A * sig_trial(3) + P_ret

                        Dim Sm As Double
                        Sm = (stot(0) + stot(1) + stot(3)) / 3
                        Dim Eez As Double = Sm / 3 / K
                        ee(0) = (stot(0) - Sm) / (2 * G) + Eez
                        ee(1) = (stot(1) - Sm) / (2 * G) + Eez
                        ee(2) = (stot(2)) / (2 * G)
                        ee(3) = (stot(3) - Sm) / (2 * G) + Eez
                    End If
                Else 'Return to tip surface
                    ReturnSurface = 5
                    Dim muel As Double

                    muel = ksi / etat

                    Dim tt As Double = -(ct * muel - P_trial) / K
                    P_ret = P_trial - K * tt

                    stot(0) = P_ret
                    stot(1) = P_ret
                    stot(2) = 0
                    stot(3) = P_ret

                    Dim Sm As Double
                    Sm = (stot(0) + stot(1) + stot(3)) / 3
                    Dim Eez As Double = Sm / 3 / K
                    ee(0) = (stot(0) - Sm) / (2 * G) + Eez
                    ee(1) = (stot(1) - Sm) / (2 * G) + Eez
                    ee(2) = (stot(2)) / (2 * G)
                    ee(3) = (stot(3) - Sm) / (2 * G) + Eez
                End If
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' The corner of the shear cone and the tension cut-off cone: their two consistency conditions at
    ''' deviator q and pressure p give the multipliers dg and dgb.
    ''' </summary>
    Private Sub CornerReturn(ByVal q As Double, ByVal p As Double)
        ' a11 to a22 are the derivatives of each cone's value with respect to each multiplier. Row
        ' 1 is the shear cone and row 2 the cutoff cone; column 1 flows along etaBar and column 2
        ' along etat.
        Dim a11 As Double = G + eta * K * etaBar
        Dim a12 As Double = G + eta * K * etat
        Dim a21 As Double = G + etat * K * etaBar
        Dim a22 As Double = G + etat * K * etat
        ' Trial values of the two cones; each must reach zero once its row of a-terms times the
        ' multipliers is subtracted.
        Dim r1 As Double = q + eta * p - ksi * co
        Dim r2 As Double = q + etat * p - ksi * ct
        ' det expands to G·K·(etat − eta)·(etat − etaBar), so it is zero when etat equals eta, the
        ' case the callers test for before calling.
        Dim det As Double = a11 * a22 - a12 * a21
        ' c2 is stored in its field and does not enter dg or dgb.
        c2 = -etat / etaBar
        ' Cramer's rule. Example: G = 100, K = 200, eta = 0.5, etaBar = 0.25, etat = 1, ksi = 1,
        ' co = 10, ct = 0, q = 30 and p = −10 give a11 = 125, a12 = 200, a21 = 150, a22 = 300, r1
        ' = 15, r2 = 20 and det = 7500. Then dgb = (2500 − 2250)/7500 ≈ 0.0333 and dg = (4500 −
        ' 4000)/7500 ≈ 0.0667, and 15 − 125·0.0667 − 200·0.0333 = 0.
        dgb = (a11 * r2 - a21 * r1) / det
        dg = (r1 * a22 - a12 * r2) / det
    End Sub
End Class
