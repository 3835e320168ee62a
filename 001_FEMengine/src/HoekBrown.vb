''' <summary>
''' Models a Hoek-Brown elastoplastic material point with a Mohr-Coulomb-type plastic potential,
''' working in principal stresses with compression negative. Each stress routine builds an elastic
''' trial stress from the committed stot and a strain increment. It sorts that stress into major,
''' intermediate and minor values and tests the Hoek-Brown condition. If the condition is exceeded,
''' returnHB moves the stress back to the surface by a main-plane, edge or apex correction. Results
''' go only to etotTemp and stotTemp, and update copies them into the committed arrays, so a step
''' can be recomputed until it is accepted.
''' </summary>
Public Class HoekBrown : Inherits constitutiveLawOpt
    Public ModelType As String = "Hardening"

    ''' <summary>
    ''' v and E are the elastic inputs, and G and K are the shear and bulk moduli derived from them
    ''' in New; a, s, mb and sci enter the yield function, and changeMaterialsStrength rescales mb
    ''' and s in place.
    ''' </summary>
    Dim v, G, K, E, psi, a, s, mb, sci As Double
    ''' <summary>
    ''' Tolerance on the yield function after it is divided by |sci|, so it is relative to sci.
    ''' </summary>
    Dim tol As Double = 0.00000001
    Dim sinpsi As Double
    Dim currentFS As Double = 1
    ''' <summary>
    ''' 0 means elastic, 1 an accepted main-plane return, 2 an accepted edge return and 3 the apex
    ''' fallback; the stress routines and returnHB write it, and StateLocation reads it.
    ''' </summary>
    Dim state As Integer
    Dim right As Boolean
    ''' <summary>
    ''' Committed strain and stress and their trial copies; in plane strain slots 0..3 hold xx, yy,
    ''' xy, zz, with the shear strain stored as half the engineering value.
    ''' </summary>
    Dim etot(3), stot(3), etotTemp(3), stotTemp(3) As Double
    ''' <summary>
    ''' Returns a copy, so callers cannot change the committed strains through it, unlike getStress.
    ''' </summary>
    Public Function getetot()
        Return etot.Clone
    End Function
    Public Sub New(MATid, E, v, a, s, mb, sci, psi, Kw)
        Me.Kw = Kw
        Me.MATid = MATid
        Me.a = a
        Me.s = s
        Me.mb = mb
        Me.sci = sci
        Me.psi = psi
        ' Math.Sin works in radians, so psi is expected in radians here.
        Me.sinpsi = Math.Sin(psi)

        Me.E = E
        ' Example: E = 30000 and v = 0.25 give G = 12000 and K = 20000.
        Me.G = E / 2 / (1 + v)
        Me.K = E / 3 / (1 - 2 * v)
        Me.v = v
    End Sub
    Public Overrides Sub CalculationSnPlaneStrain(ByRef de() As Double, ByRef Sn() As Double)
        Dim dvol, Kdvol, ee(3), spT(3) As Double
        Dim repeated As Boolean
        Dim sm As Double

        ' The out-of-plane strain increment is zero, so the volumetric increment is de(0)+de(1)
        ' and the zz deviatoric strain is -dvol/3; de(2) is an engineering shear and is halved to
        ' the tensor value.
        dvol = de(0) + de(1)
        Kdvol = K * dvol
        ee(0) = de(0) - dvol / 3
        ee(1) = de(1) - dvol / 3
        ee(2) = de(2) / 2
        ee(3) = -dvol / 3
        ' The trial stress is the committed stress plus 2G times the deviatoric strain, plus
        ' K·dvol on the three normal components only.
        spT(0) = stot(0) + 2 * G * ee(0) + Kdvol
        spT(1) = stot(1) + 2 * G * ee(1) + Kdvol
        spT(2) = stot(2) + 2 * G * ee(2) + 0
        spT(3) = stot(3) + 2 * G * ee(3) + Kdvol
        Dim eigvals(2) As Double
        Dim eigprojs(2, 1) As Double
        ' spec2D gives the in-plane principal values and projections; zz is a principal direction
        ' in plane strain, so szz fills the third slot directly.
        spec2D(spT(0), spT(1), spT(2), eigvals, eigprojs, repeated)
        eigvals(2) = spT(3) ' strains so P22 = 0
        Dim i, j, kk As Integer
        Dim sigma1tr, sigma2tr, sigma3tr As Double
        ' i, j and kk receive the slots of the major, minor and intermediate values, so the
        ' corrected values can be written back to the same slots.
        findPrincCoordinates(i, j, kk, sigma1tr, sigma2tr, sigma3tr, eigvals)
        Dim sinpsim As Double = sinpsi 'MOHRCOULOMB EQUIVALENCY 

        Dim sigma1, sigma2, sigma3 As Double

        ' returnHB always produces stresses, from a plane, an edge or the apex, so a point found
        ' yielding is always marked yielded.
        If isYieldingHB(sigma1tr, sigma3tr) Then
            returnHB(sigma1tr, sigma2tr, sigma3tr, sigma1, sigma2, sigma3, sinpsim)
            IsYielded = True
        Else
            state = 0
            IsYielded = False
        End If
        If IsYielded = True Then
            sm = (sigma1 + sigma2 + sigma3) / 3
            eigvals(i) = sigma1
            eigvals(j) = sigma3
            eigvals(kk) = sigma2
            ' Cartesian stress is rebuilt as eigenvalue times eigenprojection summed over the two
            ' in-plane values (rows xx, yy, xy); zz comes from the third slot, which the
            ' correction may also have changed.
            Sn(0) = eigvals(0) * eigprojs(0, 0) + eigvals(1) * eigprojs(0, 1)
            Sn(1) = eigvals(0) * eigprojs(1, 0) + eigvals(1) * eigprojs(1, 1)
            Sn(2) = eigvals(0) * eigprojs(2, 0) + eigvals(1) * eigprojs(2, 1)
            Sn(3) = eigvals(2)
            stotTemp(0) = Sn(0)
            stotTemp(1) = Sn(1)
            stotTemp(2) = Sn(2)
            stotTemp(3) = Sn(3)
            ' Only the Temp arrays change here: etotTemp(2) accumulates the tensor shear, and the
            ' zz strain stays at its committed value.
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(2) = etot(2) + de(2) / 2
            etotTemp(3) = etot(3)

        Else
            state = 0
            Sn(0) = spT(0)
            Sn(1) = spT(1)
            Sn(2) = spT(2)
            Sn(3) = spT(3)
            stotTemp(0) = Sn(0)
            stotTemp(1) = Sn(1)
            stotTemp(2) = Sn(2)
            stotTemp(3) = Sn(3)
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(2) = etot(2) + de(2) / 2
            etotTemp(3) = etot(3)

        End If

    End Sub
    Public Overrides Sub CalculationDnPlaneStrainElastic(ByRef Dn(,) As Double)
        Dim factor As Double = 1
        Dim i, j As Integer

        For i = 0 To 2
            For j = 0 To 2
                Dn(i, j) = 2 * G * ConstantValues.DEVPRJ(i, j) + K * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)

            Next
        Next

    End Sub
    Public Overrides Sub CalculationDnPlaneStrain(ByRef Dn(,) As Double)
        Dim factor As Double = 1.2
        Dim i, j As Integer
        For i = 0 To 2
            For j = 0 To 2
                ' Uses the same elastic form divided by 1.2; it does not depend on the current
                ' stress or yield state.
                Dn(i, j) = (2 * G * ConstantValues.DEVPRJ(i, j) + K * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)) / factor
            Next
        Next

    End Sub

    Public Overrides Sub CalculationSnPrinc(ByRef de() As Double, ByRef Sn() As Double)
        Dim sp(2) As Double
        Dim sm As Double

        ' l1 and l2 are the diagonal and off-diagonal entries of the isotropic stiffness in
        ' principal axes; E = 30000 and v = 0.25 give l1 = 36000 and l2 = 12000.
        Dim l1 As Double = (1 - v) / (1 + v) / (1 - 2 * v) * E
        Dim l2 As Double = v / (1 + v) / (1 - 2 * v) * E
        Dim sxx, syy, szz As Double
        ' de and stot(0..2) are treated as principal components with no shear; stot(3) is neither
        ' read nor written on this path.
        sxx = stot(0) + l1 * de(0) + l2 * de(1) + l2 * de(2)
        syy = stot(1) + l2 * de(0) + l1 * de(1) + l2 * de(2)
        szz = stot(2) + l2 * de(0) + l2 * de(1) + l1 * de(2)

        sp(0) = sxx
        sp(1) = syy
        sp(2) = szz
        sm = (sxx + syy + szz) / 3

        Dim i, j, kk As Integer
        Dim sigma1tr, sigma2tr, sigma3tr As Double
        findPrincCoordinates(i, j, kk, sigma1tr, sigma2tr, sigma3tr, sp)
        Dim sinpsim = sinpsi
        Dim sigma1, sigma2, sigma3 As Double

        If isYieldingHB(sigma1tr, sigma3tr) Then
            returnHB(sigma1tr, sigma2tr, sigma3tr, sigma1, sigma2, sigma3, sinpsim)
            IsYielded = True
        Else
            state = 0
            IsYielded = False
        End If
        If IsYielded = True Then
            sp(i) = sigma1
            sp(j) = sigma3
            sp(kk) = sigma2
            Sn(0) = sp(0)
            Sn(1) = sp(1)
            Sn(2) = sp(2)
            stotTemp(0) = Sn(0)
            stotTemp(1) = Sn(1)
            stotTemp(2) = Sn(2)
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(2) = etot(2) + de(2)

        Else
            state = 0
            Sn(0) = sp(0)
            Sn(1) = sp(1)
            Sn(2) = sp(2)
            stotTemp(0) = Sn(0)
            stotTemp(1) = Sn(1)
            stotTemp(2) = Sn(2)
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(2) = etot(2) + de(2)

        End If

    End Sub
    Public Overrides Sub CalculationDnPrinc(ByRef Dn(,) As Double)
        Dim l1 As Double = (1 - v) / (1 + v) / (1 - 2 * v) * E
        Dim l2 As Double = v / (1 + v) / (1 - 2 * v) * E
        Dim factor As Double = 1.5
        For i = 0 To 2
            For j = 0 To 2
                If i = j Then
                    ' Principal-space elastic stiffness divided by 1.5, independent of the stress
                    ' state.
                    Dn(i, j) = l1 / factor
                Else
                    Dn(i, j) = l2 / factor
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Commits the step; the stress routines always start from stot and etot, so this is called
    ''' once a step is accepted.
    ''' </summary>
    Public Overrides Sub update()
        For i = 0 To 3
            etot(i) = etotTemp(i)
        Next
        For j = 0 To 3
            stot(j) = stotTemp(j)
        Next
        Me.SexcessPore = SexcessPoreTemp
    End Sub

    ''' <summary>
    ''' Computes s1 - s3 - sci·(mb·(-s1)/sci + s)^a, where s1 is the largest and s3 the smallest
    ''' principal stress. The bracket is clipped at zero so the fractional power never sees a
    ''' negative base. Example: sci = 10, mb = 1, s = 1, a = 0.5, s1 = -1 and s3 = -10 give 9 -
    ''' 10.49 = -1.49, so the point is elastic.
    ''' </summary>
    Function isYieldingHB(ByVal s1 As Double, ByVal s3 As Double) As Boolean
        'Returns true if yielding
        'Returns false if not yielding
        'Calculates the Hoek-Brown condition

        Dim fstr As Double = s1 - s3 - sci * (Math.Max(0.0, mb * -s1 / sci + s)) ^ a
        Dim f As Double = fstr
        ' sci = 0 leaves f unscaled.
        If sci <> 0 Then f = f / Math.Abs(sci)
        If f > tol Then

            Return True
        Else

            Return False
        End If

    End Function
    ''' <summary>
    ''' b1, b2 and b3 are the elastic stiffness applied to the potential direction (1+sinpsi, 0,
    ''' -1+sinpsi); corrected stresses are the trial stresses minus multipliers times these. The
    ''' main plane is tried first, then an edge, then the apex. The route taken is left in state,
    ''' and every path returns True.
    ''' </summary>
    Function returnHB(ByVal s1tr As Double, ByVal s2tr As Double, ByVal s3tr As Double, ByRef s1 As Double, ByRef s2 As Double, ByRef s3 As Double, ByVal sinpsiM As Double)
        'Needs:
        'b1: first coefficient for the equation (first coordinate of plastic potential derivative)
        'b3: third coefficient for the equation (third coordinate of plastic potential derivative)
        Dim b1 As Double = 2 * G * (1 + sinpsiM / 3) + 2 * K * sinpsiM
        Dim b2 As Double = -(4 * G / 3 - 2 * K) * sinpsiM
        Dim b3 As Double = 2 * G * (-1 + sinpsiM / 3) + 2 * K * sinpsiM
        ' A NaN or negative multiplier skips the If body and falls through to the apex fallback.
        Dim f As Double = SmoothHB(s1tr, s3tr, b1, b3)
        If Double.IsNaN(f) Or f < 0 Then
        Else
            s1 = s1tr - f * b1
            s2 = s2tr - f * b2
            s3 = s3tr - f * b3

            ' The ordering check allows 1e-6 of the largest stress magnitude.
            Dim tola As Double = (Math.Max(Math.Max(Math.Abs(s1), Math.Abs(s2)), Math.Abs(s3))) * 0.000001
            ' COMPARING WITH PREVIOUS STRESSES

            If s1 + tola >= s2 And s2 + tola >= s3 Then

                ' The main-plane return kept s1 >= s2 >= s3, so it is accepted.
                state = 1

                Return True
            End If
            ' RIGHT CORRECTION
            If (s1tr) * (1 - sinpsiM) - 2 * s2tr + s3tr * (1 + sinpsiM) >= 0 Then
                ' A non-negative value of s1tr(1-sinpsi) - 2·s2tr + s3tr(1+sinpsi) collapses s2
                ' onto s3; otherwise s2 is collapsed onto s1.
                right = True
            Else
                right = False
            End If
            If right Then

                Dim a10, a30 As Double
                a10 = rightHB(sinpsiM, s1tr, s2tr, s3tr, b1, b2, b3)
                ' a30 acts through a second plane, and a30 - a10 = (s2tr - s3tr)/(b3 - b2) is
                ' exactly what makes the corrected s2 equal s3.
                a30 = (s2tr - s3tr) / (-b2 + b3) + a10

                If Double.IsNaN(a10) Or a10 < 0 Then
                    GoTo failed
                End If
                If Double.IsNaN(a30) Or a30 < 0 Then
                    GoTo failed
                End If

                s1 = s1tr - (a10 + a30) * b1
                s2 = s2tr - (a10) * b2 - (a30) * b3
                s3 = s3tr - (a10) * b3 - (a30) * b2

                ' Set equal explicitly so rounding cannot leave s2 slightly away from s3.
                s2 = s3
            Else
                ' LEFT CORRECTION

                Dim a10, a30 As Double
                a10 = leftHB(sinpsiM, s1tr, s2tr, s3tr, b1, b2, b3)
                ' Mirror case: a30 - a10 = (s2tr - s1tr)/(b1 - b2) makes the corrected s2 equal
                ' s1.
                a30 = (s2tr - s1tr) / (-b2 + b1) + a10

                If Double.IsNaN(a10) Or a10 < 0 Then
                    GoTo failed
                End If
                If Double.IsNaN(a30) Or a30 < 0 Then
                    GoTo failed
                End If

                s1 = s1tr - (a10) * b1 - (a30) * b2
                s2 = s2tr - (a10) * b2 - (a30) * b1
                s3 = s3tr - (a10 + a30) * b3

                s2 = s1
            End If

            ' COMPARING WITH PREVIOUS STRESSES
            tola = (Math.Max(Math.Max(Math.Abs(s1), Math.Abs(s2)), Math.Abs(s3))) * 0.000001

            If s1 + tola >= s2 And s2 + tola >= s3 Then
                state = 2 ' CORRECTION WORKED
                Return True
            End If
        End If
failed:
        state = 3 ' CORRECTION FAILED
        ' At s1 = s2 = s3 = s·sci/mb both s1 - s3 and the Hoek-Brown bracket are zero, which is
        ' the apex of the surface.
        s1 = s * sci / mb
        s2 = s * sci / mb
        s3 = s * sci / mb


        Return True

    End Function
    ''' <summary>
    ''' Solves the condition with the exponent taken as one half, (s1-s3)^2 = s·sci^2 - sci·mb·s1,
    ''' after substituting s1 = s1tr - λb1 and s3 = s3tr - λb3. Here a0 is the λ^2 coefficient and
    ''' a2 the constant term, and the field a does not enter.
    ''' </summary>
    Public Function SmoothHB(ByVal s1tr As Double, ByVal s3tr As Double, ByVal b1 As Double, ByVal b3 As Double) As Double
        Dim a0 = (b3 - b1) ^ 2
        Dim a1 = 2 * (b3 - b1) * (s1tr - s3tr) - sci * mb * b1
        Dim a2 = (s1tr - s3tr) ^ 2 - s * sci ^ 2 + sci * mb * s1tr
        ' Rescaling so the leading coefficient becomes 100 leaves the roots unchanged.
        Dim k2 As Double = a0 / 100
        a0 = a0 / k2
        a1 = a1 / k2
        a2 = a2 / k2
        Dim d As Double

        d = a1 ^ 2 - 4 * a0 * a2

        ' With two positive roots the smaller is taken, otherwise the larger. A negative
        ' discriminant makes Sqrt NaN and the result NaN, which returnHB treats as failure.
        If (-a1 + Math.Sqrt(d)) / (2 * a0) > 0 And (-a1 - Math.Sqrt(d)) / (2 * a0) > 0 Then

            Return Math.Min((-a1 + Math.Sqrt(d)) / (2 * a0), (-a1 - Math.Sqrt(d)) / (2 * a0))
        Else
            Return Math.Max((-a1 + Math.Sqrt(d)) / (2 * a0), (-a1 - Math.Sqrt(d)) / (2 * a0))

        End If

    End Function
    ''' <summary>
    ''' With a30 = a10 + l2 substituted, s1 - s3 becomes (s1tr - s3tr + l2(b2-b1)) + a10(b3+b2-2b1)
    ''' and s1 = s1tr - (2a10+l2)b1. This gives a quadratic in a10 with leading coefficient a2,
    ''' whose root is picked as in SmoothHB.
    ''' </summary>
    Public Function rightHB(ByVal sinpsim As Double, ByVal s1tr As Double, ByVal s2tr As Double, ByVal s3tr As Double, _
                            ByVal b1 As Double, ByVal b2 As Double, ByVal b3 As Double) As Double
        Dim l2 As Double = (s2tr - s3tr) / (-b2 + b3)
        Dim a0 As Double = (s1tr - s3tr + l2 * (b2 - b1)) ^ 2 - sci ^ 2 * s + sci * mb * s1tr - sci * mb * b1 * l2
        Dim a1 As Double = 2 * (b3 + b2 - 2 * b1) * (s1tr - s3tr + l2 * (b2 - b1)) - sci * mb * b1 * 2
        Dim a2 As Double = (b3 + b2 - 2 * b1) ^ 2
        Dim k2 As Double = a2 / 100
        a2 = a2 / k2
        a1 = a1 / k2
        a0 = a0 / k2

        Dim d As Double

        d = a1 ^ 2 - 4 * a2 * a0

        If (-a1 + Math.Sqrt(d)) / (2 * a2) > 0 And (-a1 - Math.Sqrt(d)) / (2 * a2) > 0 Then

            Return Math.Min((-a1 + Math.Sqrt(d)) / (2 * a2), (-a1 - Math.Sqrt(d)) / (2 * a2))
        Else
            Return Math.Max((-a1 + Math.Sqrt(d)) / (2 * a2), (-a1 - Math.Sqrt(d)) / (2 * a2))

        End If

    End Function

    ''' <summary>
    ''' Left-edge counterpart: s1 - s3 becomes (s1tr - s3tr + l2(b3-b2)) + a10(2b3-b2-b1), and s1 is
    ''' reduced by a10·b1 + a30·b2.
    ''' </summary>
    Public Function leftHB(ByVal sinpsim As Double, ByVal s1tr As Double, ByVal s2tr As Double, ByVal s3tr As Double, ByVal b1 As Double, ByVal b2 As Double, ByVal b3 As Double) As Double
        Dim l2 As Double = (s2tr - s1tr) / (-b2 + b1)
        Dim a0 As Double = (s1tr - s3tr + l2 * (b3 - b2)) ^ 2 - sci ^ 2 * s + sci * mb * s1tr - sci * mb * b2 * l2
        Dim a1 As Double = 2 * (2 * b3 - b2 - b1) * (s1tr - s3tr + l2 * (b3 - b2)) - sci * mb * (b1 + b2)
        Dim a2 As Double = (2 * b3 - b2 - b1) ^ 2
        Dim k2 As Double = a2 / 100
        a2 = a2 / k2
        a1 = a1 / k2
        a0 = a0 / k2
        Dim d As Double

        d = a1 ^ 2 - 4 * a2 * a0

        If (-a1 + Math.Sqrt(d)) / (2 * a2) > 0 And (-a1 - Math.Sqrt(d)) / (2 * a2) > 0 Then

            Return Math.Min((-a1 + Math.Sqrt(d)) / (2 * a2), (-a1 - Math.Sqrt(d)) / (2 * a2))
        Else
            Return Math.Max((-a1 + Math.Sqrt(d)) / (2 * a2), (-a1 - Math.Sqrt(d)) / (2 * a2))

        End If

    End Function


    ''' <summary>
    ''' As state is set in this class, the apex fallback maps to 1, the main-plane return to 4, the
    ''' edge return to 5, and an elastic point to 0.
    ''' </summary>
    Public Overrides Function StateLocation()
        'Returns current yield surface state
        'Smoothing 1
        'Edge Left 2
        'Corner 0 with no smoothing (Never changes)
        'Edge Right 3
        If IsYielded Then
            If Me.state = 3 Then
                Return 1
            ElseIf Me.state = 4 Then
                Return 2
            ElseIf Me.state = 5 Then
                Return 3
            ElseIf Me.state = 1 Then
                Return 4
            ElseIf Me.state = 2 Then
                Return 5
            Else
                Return 0
            End If

        Else
            Return 0
        End If
    End Function
    Public Function CopyMat()
        ' Builds a fresh instance from the current parameters: mb and s keep any strength scaling,
        ' but currentFS restarts at 1 and no stress or strain is carried over.
        Return New HoekBrown(MATid, E, v, a, s, mb, sci, psi, Kw)
    End Function
    Public Overrides Function getStress()
        ' Returns the committed array itself, so a caller writing into it changes this point's
        ' stress.
        Return stot
    End Function

    ''' <summary>
    ''' Scales mb and s by (currentFS/FS)^(1/a) relative to the factor already applied, so
    ''' successive calls reach the total factor for FS; sci is unchanged. Example: a = 0.5 and a
    ''' move from currentFS = 1 to FS = 2 multiply mb and s by 0.25.
    ''' </summary>
    Public Overrides Sub changeMaterialsStrength(ByRef FS As Double)
        'ChangeProperties 

        mb = mb * (currentFS / FS) ^ (1 / a)
        s = s * (currentFS / FS) ^ (1 / a)

        Me.currentFS = FS
    End Sub
    ''' <summary>
    ''' Writes committed stress directly, returning it to the surface if it violates the criterion;
    ''' the arguments arrive as xx, yy, zz, xy but are stored in xx, yy, xy, zz order, and etot is
    ''' untouched.
    ''' </summary>
    Public Overrides Sub imposeStressStatePlainStrain(ByRef Sxx As Double, ByRef Syy As Double, ByRef Szz As Double, ByRef Sxy As Double)
        Dim sp(3) As Double
        sp(0) = Sxx
        sp(1) = Syy
        sp(2) = Sxy
        sp(3) = Szz
        Dim sm As Double = (Sxx + Syy + Szz) / 3
        Dim eigvals(2) As Double
        Dim eigprojs(2, 1) As Double
        Dim repeated As Boolean
        spec2D(sp(0), sp(1), sp(2), eigvals, eigprojs, repeated)
        eigvals(2) = sp(3)
        Dim i, j, kk As Integer
        Dim sigma1tr, sigma2tr, sigma3tr As Double
        findPrincCoordinates(i, j, kk, sigma1tr, sigma2tr, sigma3tr, eigvals)
        Dim sinpsim As Double = sinpsi
        Dim sigma1, sigma2, sigma3 As Double

        If isYieldingHB(sigma1tr, sigma3tr) Then
            returnHB(sigma1tr, sigma2tr, sigma3tr, sigma1, sigma2, sigma3, sinpsim)
            IsYielded = True
        Else
            state = 0
            IsYielded = False
        End If
        If IsYielded = True Then
            sm = (sigma1 + sigma2 + sigma3) / 3
            eigvals(i) = sigma1
            eigvals(j) = sigma3
            eigvals(kk) = sigma2
            stot(0) = eigvals(0) * eigprojs(0, 0) + eigvals(1) * eigprojs(0, 1)
            stot(1) = eigvals(0) * eigprojs(1, 0) + eigvals(1) * eigprojs(1, 1)
            stot(2) = eigvals(0) * eigprojs(2, 0) + eigvals(1) * eigprojs(2, 1)
            stot(3) = eigvals(2)
        Else
            state = 0
            stot(0) = sp(0)
            stot(1) = sp(1)
            stot(2) = sp(2)
            stot(3) = sp(3)
        End If
    End Sub
    ''' <summary>
    ''' Picks the slots of the largest (ii) and smallest (jj) values, with ties going to the later
    ''' slot, and mm as the remaining slot. Example: sp = (3, -1, 2) gives ii = 0, jj = 1, mm = 2
    ''' and s2tr = 2.
    ''' </summary>
    Public Sub findPrincCoordinates(ByRef ii As Integer, ByRef jj As Integer, ByRef mm As Integer, ByRef s1tr As Double, ByRef s2tr As Double, ByRef s3tr As Double, ByRef sp() As Double)
        mm = 0
        ii = 0
        jj = 0
        s1tr = sp(ii)
        s3tr = sp(jj)
        For i As Integer = 1 To 2
            If sp(i) >= s1tr Then
                ii = i
                s1tr = sp(ii)
            End If
            If sp(i) <= s3tr Then
                jj = i
                s3tr = sp(jj)
            End If
        Next i
        If ii <> 1 And jj <> 1 Then mm = 1
        If ii <> 2 And jj <> 2 Then mm = 2
        s2tr = sp(mm)
    End Sub
    ''' <summary>
    ''' Principal values of [[sx, sxy], [sxy, sy]] are (I1 ± r)/2, larger first, and each value's
    ''' eigenprojection is stored as xx, yy, xy rows.
    ''' </summary>
    Sub spec2D(ByVal sx As Double, ByVal sy As Double, ByVal sxy As Double, ByRef sp() As Double, ByRef eigproj(,) As Double, ByRef repeat As Boolean)



        Dim II1 As Double = sx + sy
        Dim p As Double
        Dim r As Double = Math.Sqrt((sx - sy) ^ 2 + 4 * sxy ^ 2)
        sp(0) = (II1 + r) / 2
        sp(1) = (II1 - r) / 2
        Dim scaler As Double = sp(0) - sp(1)
        Dim scale As Double = Math.Max(Math.Abs(sp(0)), (Math.Abs(sp(1))))
        If scale <> 0.0R Then scaler = scaler / scale

        ' A relative gap below 1e-5, or an all-zero stress, counts as repeated; then the closed
        ' form would divide by nearly zero, so MathNet's symmetric eigendecomposition supplies
        ' vectors whose products form the projections.
        If scaler < 0.00001 Then
            repeat = True
            Dim a2 As MathNet.Numerics.LinearAlgebra.Matrix(Of Double) = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(2, 2)
            a2(0, 0) = sx
            a2(0, 1) = sxy
            a2(1, 0) = sxy
            a2(1, 1) = sy
            Dim ev As MathNet.Numerics.LinearAlgebra.Factorization.Evd(Of Double)
            ev = a2.Evd(MathNet.Numerics.LinearAlgebra.Symmetricity.Symmetric)
            Dim vector As MathNet.Numerics.LinearAlgebra.Matrix(Of Double)
            vector = ev.EigenVectors
            eigproj(0, 0) = vector(0, 0) ^ 2
            eigproj(1, 0) = vector(1, 0) ^ 2
            eigproj(2, 0) = vector(0, 0) * vector(1, 0)
            eigproj(0, 1) = vector(0, 1) ^ 2
            eigproj(1, 1) = vector(1, 1) ^ 2
            eigproj(2, 1) = vector(0, 1) * vector(1, 1)

        Else
            repeat = False

            For i As Integer = 0 To 2 - 1
                ' r becomes minus the other eigenvalue, so p = 1/(λi - λj) and the projection is
                ' (A - λj·I)/(λi - λj). Example: sx = 4, sy = 0, sxy = 0 give (1, 0, 0) and (0, 1,
                ' 0).
                r = sp(i) - II1

                p = 1 / (sp(i) + r)

                eigproj(0, i) = p * (sx + r)
                eigproj(1, i) = p * (sy + r)
                eigproj(2, i) = p * sxy

            Next i
        End If

    End Sub
End Class
