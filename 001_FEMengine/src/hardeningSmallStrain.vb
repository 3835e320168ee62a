' Computes stress updates and material tangents for a soil model that combines a hyperbolic
' shear-hardening surface, a Mohr-Coulomb failure surface and a shear modulus that depends on
' strain history. It works either in plane strain with Cartesian components or directly in
' principal stresses. Each stress call first sets G and K through CalculationSmallStrainStiffness,
' builds an elastic trial stress and sorts it into principal values. It then returns that stress
' to the hardening surface (returnhardening) or to Mohr-Coulomb (returnMC) and records the kind of
' return in state. Results go only into the *Temp fields; update() commits them and refreshes the
' stress-dependent moduli from the committed pf, so the tangent routines must follow the stress
' call whose state, G, K and trial stresses they read. Compression is negative: the moduli laws
' use -s1, and s1 is the algebraically largest principal stress.
Imports MathNet.Numerics.RootFinding
Imports MathNet.Numerics
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double
Imports MathNet.Numerics.LinearAlgebra.Factorization

''' <summary>
''' IsYielded, Kw, MATid, SexcessPore, SexcessPoreTemp, DEVPRJ, SOPID and FOID come from
''' constitutiveLawOpt; this class reads or writes them without declaring them.
''' </summary>
Public Class hardeningSmallStrain : Inherits constitutiveLawOpt
    ''' <summary>
    ''' When True, returnhardening re-evaluates the hardening function at the stress it returned and
    ''' shows a message box if that stress still yields; returnCAP runs a similar check for the cap.
    ''' </summary>
    Public unittest As Boolean = False 'set to true in case an unit test is desired
    Public ModelType As String = "Small Strain Hardening" 'this string needs to be added

    'material constants
    Private K, G, v, co, psi, phi As Double 'K, G elastic modulus; v Poisson ratio; co, psi, phi drained soil constants
    ''' <summary>
    ''' Every yield test divides its function value by |co| when co is nonzero, so tol is compared
    ''' with that ratio; with co = 0 it is compared with the raw value.
    ''' </summary>
    Private tol As Double = 0.00000001 'tol relative to yielding tolerance
    Private sinphi, cosphi, sinpsi As Double 'trigonometric functions
    ''' <summary>
    ''' Exponent of the power laws in CalcE50, CalcEur, CalcG0 and CalcHccap.
    ''' </summary>
    Private m As Double 'hyperbolic ladd paramters
    ''' <summary>
    ''' Factor that the current co and tan(phi) have already been divided by;
    ''' changeMaterialsStrength rescales relative to it, so successive calls do not compound.
    ''' </summary>
    Private fsCurrent As Double = 1.0 'the safety factor
    Private E50ref As Double 'hyperbolic ladd parameters
    ''' <summary>
    ''' Overwritten by the constructor. It is the reference stress of the power laws, and
    ''' 0.1*sigmaref is the lowest -s1 those laws accept.
    ''' </summary>
    Private sigmaref As Double = 100.0
    Private Eurref As Double
    ''' <summary>
    ''' Divides the asymptotic deviator qa wherever it is formed (calcQa, SmoothSH, rightSH, leftSH
    ''' and the state 1 tangent), so a larger Rf lowers qa.
    ''' </summary>
    Private Rf As Double = 0.9
    ''' <summary>
    ''' Plastic multipliers of the latest return. dgb is set only by the two-surface branch of
    ''' returnMC.
    ''' </summary>
    Private dg, dgb As Double 'hardening parameters
    ''' <summary>
    ''' Return code: 0 elastic, 1 smooth hardening return, 2 hardening edge return, 3 single-surface
    ''' Mohr-Coulomb return or the hardening apex fallback, 4 Mohr-Coulomb edge, 5 Mohr-Coulomb
    ''' apex. The plane-strain tangent branches on it, and StateLocation remaps it.
    ''' </summary>
    Private state As Integer 'state variable
    ''' <summary>
    ''' Set by the edge tests of the latest return and read by the state 4 tangent to choose between
    ''' its two formula sets.
    ''' </summary>
    Private right As Boolean 'if the right edge has been chosen
    ''' <summary>
    ''' Mcap and Hcap are fixed in the constructor whatever the arguments are; dcap is derived there
    ''' from phi.
    ''' </summary>
    Private Mcap, Hcap, dcap As Double  'cap parameter
    Private G0ref, Gamma07, G0 As Double 'small strain properties
    ''' <summary>
    ''' sstr is the plane-strain trial stress, which the tangent reads back. In plane strain stot
    ''' and etot are [xx, yy, xy, zz], with the shear strain kept as a tensor component (half the
    ''' engineering value); in principal mode their first three slots hold principal values. strp is
    ''' the sorted trial s1 &gt;= s2 &gt;= s3. pf is the committed stress measure behind the moduli,
    ''' and gp is the committed hardening variable.
    ''' </summary>
    Private sstr(3), etot(3), stot(3), strp(2), pf, gp, pc, Eur, E50, Hccap As Double 'state variables
    ''' <summary>
    ''' Committed lowest G/G0 reached; it scales the hardening increment through s1Capadj.
    ''' </summary>
    Private GoverGmaxHistory As Double = 1.0# 'ratio of currnt stiffness over max
    ''' <summary>
    ''' Symmetric 3x3 strain-history tensor kept in slots 0-5 as (00, 11, 22, 01, 12, 20);
    ''' CalculationSmallStrainStiffness reads it and update() refreshes it from HTempVec.
    ''' </summary>
    Private HVec(6) As Double 'compliance matrix
    Private Lastde(2) As Double 'last strain increment
    ''' <summary>
    ''' Written by each stress call and copied into the committed fields only by update(), so a
    ''' stress call can be repeated within a step from the same committed state.
    ''' </summary>
    Private etotTemp(3), stotTemp(3), gptemp, pctemp, pftemp As Double 'temporary variable
    ''' <summary>
    ''' True makes pf the major principal stress s1; False makes it the mean of the three principal
    ''' stresses.
    ''' </summary>
    Private useS1dependency As Boolean = True ' use s1 dependency
    ''' <summary>
    ''' History tensor produced by the latest CalculationSmallStrainStiffness call, in the same slot
    ''' order as HVec.
    ''' </summary>
    Private HTempVec(6) As Double 'temp compliance matrix
    ''' <summary>
    ''' The initializer runs after GoverGmaxHistory's, so this starts at 1.0. It only ever decreases
    ''' through Math.Min and update() does not reset it, so it keeps the lowest ratio over all
    ''' calls.
    ''' </summary>
    Private GoverGmaxHistoryTemp As Double = GoverGmaxHistory  'temp ratio of currnt stiffness over max

    ''' <summary>
    ''' Returns a clone, so callers cannot change the committed strain through the returned array.
    ''' </summary>
    Public Function getetot()
        Return etot.Clone
    End Function

    ''' <summary>
    ''' phi and psi go straight into Math.Sin, so they are in radians. G0ref and g07 are ByRef but
    ''' only read.
    ''' </summary>
    Public Sub New(ByVal MATid, ByVal E50ref, ByVal Eurref, ByRef G0ref, ByRef g07, ByVal m, ByVal sref, ByVal vur, ByVal co, ByVal phi, ByVal psi, ByVal Kw)
        Me.Kw = Kw
        Me.MATid = MATid
        Me.co = co
        Me.m = m
        Me.E50ref = E50ref
        Me.Eurref = Eurref
        Me.v = vur
        Me.psi = psi
        Me.phi = phi
        Me.sigmaref = sref
        sinphi = Math.Sin(phi)
        cosphi = Math.Cos(phi)
        sinpsi = Math.Sin(psi)

        ' Fixed cap constants used by the cap routines; they do not depend on the constructor
        ' arguments.
        Mcap = 1.727
        Hcap = 55967

        ' Example: sinphi = 0.5 gives dcap = 3.5/2.5 = 1.4.
        dcap = ((3 + sinphi) / (3 - sinphi))

        Me.G0ref = G0ref
        Gamma07 = g07

        ' With s1 = 0 the floor 0.1*sigmaref applies in every law. With co = 0 the base ratio is
        ' 0.1, so m = 0.5 gives E50 = 0.316*E50ref, and the same factor applies to Eur, G0 and
        ' Hccap.
        E50 = CalcE50(0)
        Eur = CalcEur(0)
        G0 = CalcG0(0)
        Hccap = CalcHccap(0)
        ' The elastic tangent is asked for before the first stress call.
        G = G0
        ' K follows G with a constant ratio fixed by v; for example v = 0.2 gives K =
        ' 2G*1.2/(3*0.6) = 1.333G.
        K = 2.0 * G * (1.0 + v) / 3.0 / (1.0 - 2.0 * v)
    End Sub

#Region "calculations"
    'perform Cauchy stress calculation
    Public Overrides Sub CalculationSnPlaneStrain(ByRef de() As Double, ByRef Sn() As Double)
        'ciclo sulle componenti --------------------------------------------
        Dim grads As Double() = {de(0), de(1), 0.0#, de(2), 0.0#, 0.0#}
        ' The plane-strain increment is packed in the six-slot order xx, yy, zz, xy, yz, zx with
        ' zz = 0 and the engineering shear de(2) in the xy slot, which the callee halves. The call
        ' also sets HTempVec and writes G and K directly.
        Me.G = CalculationSmallStrainStiffness(grads, G0)

        'update values
        GoverGmaxHistoryTemp = Math.Min(G / G0, GoverGmaxHistoryTemp)

        ' K is re-derived from the new G, so the bulk-to-shear ratio stays fixed by v whatever the
        ' history does to G.
        K = 2.0 * G * (1.0 + v) / 3.0 / (1.0 - 2.0 * v)
        'accumulate strain increment direction
        Lastde(0) = de(0)
        Lastde(1) = de(1)
        Lastde(2) = de(2)

        'split strain in deviatoric and volumetric part
        '
        Dim dev, pntrial As Double
        Dim devstr(3), pstr(3), pstrd(2, 1) As Double
        Dim spdev As Boolean

        ' Volumetric increment; in plane strain ezz = 0, so only the two in-plane normals add up.
        dev = de(0) + de(1)
        ' pntrial here is a pressure increment, not a total pressure; returnMC and returnhardening
        ' use it only when they fall back to the apex, to derive dg.
        pntrial = K * dev  'this is the pressure increment based on the reversible part


        ' Deviatoric parts: the zz slot gets -dev/3 because its own strain is zero, and the shear
        ' is halved to a tensor component.
        devstr(0) = de(0) - dev / 3.0
        devstr(1) = de(1) - dev / 3.0
        devstr(2) = de(2) / 2.0
        devstr(3) = -dev / 3.0


        'elastic trial stress ----------------------------------------------------
        '
        pstr(0) = stot(0) + 2.0 * G * devstr(0) + pntrial
        ' Trial stress is the committed stot plus the elastic increment 2G*devstr + K*dev on the
        ' normal slots; the shear slot gets no volumetric part.
        pstr(1) = stot(1) + 2.0 * G * devstr(1) + pntrial
        pstr(2) = stot(2) + 2.0 * G * devstr(2)
        pstr(3) = stot(3) + 2.0 * G * devstr(3) + pntrial
        'store it
        sstr(0) = pstr(0)
        ' sstr keeps the trial stress so that CalculationDnPlaneStrain can map it through the
        ' elastic compliance.
        sstr(1) = pstr(1)
        sstr(2) = pstr(2)
        sstr(3) = pstr(3)
        '----------------------------------------------------------------

        'determine principal coordinates of stress ------------------------
        '
        Dim psapp(2) As Double
        'write strain tensor
        spec2D(pstr(0), pstr(1), pstr(2), psapp, pstrd, spdev)
        '
        psapp(2) = pstr(3)


        ' psapp holds the two in-plane eigenvalues in slots 0 and 1 and szz in slot 2. iA, iB and
        ' iC are the slots of the largest, smallest and middle value.
        Dim iA, iB, iC As Integer
        Dim s1tr, s2tr, s3tr As Double
        findPrincCoordinates(iA, iB, iC, s1tr, s2tr, s3tr, psapp)
        ' strp is read only by the state 1 tangent, which perturbs this sorted trial stress.
        strp(0) = s1tr
        strp(1) = s2tr
        strp(2) = s3tr

        '   plastic trial stress ----------------------------
        '
        Dim s1, s2, s3 As Double
        Dim psip As Double
        ' Principal slot 2 is szz, which stot keeps in slot 3 because stot(2) is the shear; the If
        ' maps 2 to 3 before indexing stot.
        psip = calculateDilatancyAngle(If(iA = 2, 3, iA), If(iB = 2, 3, iB))
        'calculate the s1cap adjustment
        Dim sratio As Double
        ' sratio compares the small-strain stiffness reached so far with the unloading shear
        ' modulus Eur/(2(1+v)); this path uses the committed ratio, not the running one.
        sratio = (GoverGmaxHistory) * G0 / (Eur / 2.0 / (1.0 + v))
        Dim s1Capadj As Double
        ' Example: sratio = 3 and Eur = 3*E50 give an exponent of 1 + 1.5 = 2.5 and s1Capadj =
        ' 3^2.5, about 15.6. sratio = 1 always gives 1.
        s1Capadj = (sratio) ^ (1.0 + Eur / (2.0 * E50))

        ' The hardening surface is tested first. If it yields, its return is tried, and the
        ' Mohr-Coulomb return replaces it when it reports failure or leaves a stress beyond
        ' Mohr-Coulomb. If only Mohr-Coulomb is exceeded, only returnMC runs.
        If isYieldingHardening(s1tr, s2tr, s3tr, gp) Then
            Dim cYieldMessage As Boolean
            cYieldMessage = returnhardening(s1tr, s2tr, s3tr, s1, s2, s3, psip, pntrial, s1Capadj)
            ' returnhardening returns False when a multiplier is NaN or negative; in that case s1,
            ' s2 and s3 may be unset or partial, and the Mohr-Coulomb return from the trial stress
            ' overwrites them.
            If (Not cYieldMessage) Or (isYieldingMC(s1, s3)) Then
                'try first regular return
                returnMC(s1tr, s2tr, s3tr, s1, s2, s3, pntrial)
                IsYielded = True
            Else
                IsYielded = True
            End If
        Else
            If isYieldingMC(s1tr, s3tr) Then
                'try cap
                returnMC(s1tr, s2tr, s3tr, s1, s2, s3, pntrial)
                IsYielded = True
            Else
                ' Elastic step; state 0 makes both tangent routines use the isotropic elastic
                ' form.
                state = 0
                IsYielded = False
            End If
        End If

        If IsYielded Then

            Dim pterg As Double = (s1 + s2 + s3) / 3.0
            ' pf drives E50, Eur, Hccap and G0 after update(), so this choice sets which stress
            ' the stiffness laws follow.
            If useS1dependency Then
                pftemp = s1
            Else
                pftemp = (s1 + s2 + s3) / 3.0
            End If

            ' Returned principal values go back to the slots their trial values came from, so the
            ' principal directions of the trial stress are kept.
            psapp(iA) = s1
            psapp(iB) = s3
            psapp(iC) = s2

            ' Cartesian stress rebuilt as the sum of the in-plane eigenvalues times their
            ' projectors (xx, yy, xy rows of pstrd); szz comes from slot 2 without any rotation.
            Sn(0) = psapp(0) * pstrd(0, 0) + psapp(1) * pstrd(0, 1)
            Sn(1) = psapp(0) * pstrd(1, 0) + psapp(1) * pstrd(1, 1)
            Sn(2) = psapp(0) * pstrd(2, 0) + psapp(1) * pstrd(2, 1)
            Sn(3) = psapp(2)

            stotTemp(0) = Sn(0) 'updating values
            stotTemp(1) = Sn(1) 'updating values
            stotTemp(2) = Sn(2) 'updating values
            stotTemp(3) = Sn(3) 'updating values

            ' etotTemp(2) accumulates the tensor shear, half of the engineering increment de(2).
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(2) = etot(2) + de(2) / 2.0
            ' Out-of-plane strain stays unchanged because plane strain imposes no zz increment.
            etotTemp(3) = etot(3)
        Else

            ' Elastic branch: pf follows the trial stress, since that is the final stress here.
            If useS1dependency Then
                pftemp = s1tr
            Else
                pftemp = (s1tr + s2tr + s3tr) / 3.0
            End If
            state = 0
            'state elastic.
            '
            Sn(0) = pstr(0)         'deviatoric stress vector
            Sn(1) = pstr(1)         'deviatoric stress vector
            Sn(2) = pstr(2)         'deviatoric stress vector
            Sn(3) = pstr(3)         'deviatoric stress vector

            stotTemp(0) = Sn(0) 'updating values
            stotTemp(1) = Sn(1) 'updating values
            stotTemp(2) = Sn(2) 'updating values
            stotTemp(3) = Sn(3) 'updating values
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(2) = etot(2) + de(2) / 2.0
            etotTemp(3) = etot(3)
        End If
    End Sub

    'perform material tangent calculation
    Public Overrides Sub CalculationDnPlaneStrainElastic(ByRef Dn(,) As Double)
        'set time step if fictitious clay is used


        Dim dti As Double = 1.2
        'state undefined or elastic.
        For i = 0 To 2
            For j = 0 To 2
                ' Isotropic elastic tangent from the G and K of the latest stress call, or from
                ' the constructor before any call.
                Dn(i, j) = 2.0 * G * DEVPRJ(i, j) + K * SOPID(i) * SOPID(j)
            Next
        Next
    End Sub

    'perform material tangent calculation
    Public Overrides Sub CalculationDnPlaneStrain(ByRef Dn(,) As Double)
        ' Consistent tangent for the latest plane-strain stress call. It builds a 3x3 principal
        ' tangent H according to state, in closed form or by finite differences, and then rotates
        ' it to xx, yy, xy through the eigenprojectors of the elastic trial strain. It reads
        ' state, right, sstr, stotTemp, strp, G and K left by CalculationSnPlaneStrain.
        Dim dqdp As Double
        Dim H(2, 2) As Double

        'set time step if fictitious clay is used
        Dim dti As Double = 1.2

        ' state 0 means no plastic correction, so the elastic form is exact.
        If state = 0 Then
            'state undefined or elastic.
            For i = 0 To 2
                For j = 0 To 2
                    Dn(i, j) = 2.0 * G * DEVPRJ(i, j) + K * SOPID(i) * SOPID(j)
                Next
            Next

        Else
            Dim Dn11, Dn22, Dn12, Dn13 As Double
            Dim G2, G4, K2, costheta, costheta2, G_miu, G_lambda As Double
            'calculate Hessian from ev approach
            '
            Dim stressnew(2) As Double
            Dim eigproj(2, 1) As Double
            Dim flag3 As Boolean
            Dim stressdif(3) As Double

            ' Shorthands used by the closed-form H entries below.
            G2 = 2.0 * G
            G4 = 4.0 * G
            K2 = 2.0 * K

            costheta = 2.0 * cosphi
            costheta2 = costheta * costheta

            G_miu = 2.0 * G / 3.0
            G_lambda = 4.0 * G / 3.0

            ' The trial stress is mapped through the isotropic compliance with Eur and v. Its
            ' eigenvectors give the principal directions for the rotation, and slot 3 is the
            ' out-of-plane value.
            stressdif(0) = (sstr(0) - sstr(1) * v - sstr(3) * v) / Eur
            stressdif(1) = (sstr(1) - sstr(0) * v - sstr(3) * v) / Eur
            stressdif(2) = (1 + v) * sstr(2) / Eur
            stressdif(3) = (sstr(3) - sstr(0) * v - sstr(1) * v) / Eur

            Dim stressnewtemp(2) As Double

            ' flag3 becomes True when the two in-plane values nearly coincide, which switches the
            ' assembly at the end to the isotropic form.
            spec2D(stressdif(0), stressdif(1), stressdif(2), stressnewtemp, eigproj, flag3) '
            stressnewtemp(2) = stressdif(3)

            ' Each returned stress is projected onto a trial-strain eigenvector as n.sigma.n; the
            ' factor 2 counts the xy and yx terms of the symmetric tensor.
            stressnew(0) = stotTemp(0) * eigproj(0, 0) + stotTemp(1) * eigproj(1, 0) + 2.0 * stotTemp(2) * eigproj(2, 0)
            stressnew(1) = stotTemp(0) * eigproj(0, 1) + stotTemp(1) * eigproj(1, 1) + 2.0 * stotTemp(2) * eigproj(2, 1)
            stressnew(2) = stotTemp(3)

            ' Same max/min/middle sort as findPrincCoordinates, applied to stressnew, so index 2
            ' is the out-of-plane direction.
            Dim imin, imed, imax As Integer
            imed = 0
            imax = 0
            imin = 0

            Dim spmin, spmax As Double
            spmax = stressnew(imax)
            spmin = stressnew(imin)

            For i0 As Integer = 1 To 2
                If stressnew(i0) >= spmax Then
                    imax = i0
                    spmax = stressnew(imax)
                End If
                If stressnew(i0) <= spmin Then
                    imin = i0
                    spmin = stressnew(imin)
                End If
            Next
            If imax <> 1 And imin <> 1 Then
                imed = 1
            End If
            If imax <> 2 And imin <> 2 Then
                imed = 2
            End If

            ' State 4 is the Mohr-Coulomb edge return. H comes from closed-form expressions for
            ' the two active surfaces, with separate sets for the right and left edges, matching
            ' the choice returnMC made.
            If state = 4 Then  'this is the regular yielding
                '
                'for right return
                '
                Dim CAp4 As Double
                ' sinphi*sinpsi couples the friction and dilatancy terms in the 2x2 system of the
                ' two active surfaces.
                CAp4 = sinphi * sinpsi
                'K and G helper
                Dim Dn11c, Dn12c As Double
                Dn11c = G4 * (1.0 + 1.0 / 3.0 * (CAp4)) + 4.0 * K * (CAp4)
                '
                If right Then
                    Dn12c = G2 * (1.0 + sinphi + sinpsi - 1.0 / 3.0 * (CAp4)) + 4.0 * K * (CAp4)
                Else
                    Dn12c = G2 * (1.0 - sinphi - sinpsi - 1.0 / 3.0 * (CAp4)) + 4.0 * K * (CAp4)
                    '
                End If
                ' The 2x2 matrix is symmetric with equal diagonals (Dn11 = Dn22, Dn12 = Dn13),
                ' which the expressions below rely on.
                Dn11 = -Dn11c
                Dn12 = -Dn12c
                Dn13 = -Dn12c
                Dn22 = -Dn11c
                'Determine Eigenstress tensor components Dn_mm, Dn_mi, Dn_j Not imin.
                'Where m=imax
                Dim Dmm_m, Dmm_j, Dmi_m As Double
                ' Flow-vector components of the major, intermediate and minor stresses for a unit
                ' multiplier with the material sinpsi, the same as p1, p2 and p3 in returnMC.
                Dmm_m = G2 * (1.0 + 1.0 / 3.0 * sinpsi) + K2 * sinpsi
                Dmm_j = (G_lambda - K2) * sinpsi
                Dmi_m = G2 * (1 - 1.0 / 3.0 * sinpsi) - K2 * sinpsi

                Dim deno As Double
                ' Inverse of the 2x2 determinant; with the equalities above it is 1/(Dn11^2 -
                ' Dn12^2).
                deno = 1.0 / (Dn11 * Dn22 - Dn12 * Dn13)

                'Determine 9 eigenistress components
                '
                'Dn11(1,1)
                If right Then
                    H(imax, imax) = K + G_lambda + (Dmm_m * (-Dn12 + Dn22 + Dn11 - Dn13)) * (G2 + (K2 + G_miu) * sinphi) * deno
                    'Dn11(1,2)
                    H(imax, imed) = K - G_miu + (Dmm_m * (G2 * (Dn12 - Dn11) + ((-Dn12 + Dn22 + Dn11 - Dn13) * (K2 + G_miu) + (Dn13 - Dn22) * G2) * sinphi)) * deno
                    'Dn11(1,3)
                    H(imax, imin) = K - G_miu + (Dmm_m * (G2 * (Dn13 - Dn22) + ((-Dn12 + Dn22 + Dn11 - Dn13) * (K2 + G_miu) + (Dn12 - Dn11) * G2) * sinphi)) * deno
                    'Dn22(1,1)
                    H(imed, imax) = K - G_miu + (Dmm_j * (Dn12 - Dn22) + Dmi_m * (Dn13 - Dn11)) * (G2 + (K2 + G_miu) * sinphi) * deno
                    'Dn22(1,2)
                    H(imed, imed) = K + G_lambda + (Dmm_j * ((K2 * (Dn12 - Dn22) + (Dn12 * G_miu + Dn22 * G_lambda)) * sinphi - Dn12 * G2) + Dmi_m * (Dn11 * G2 + (K2 * (Dn13 - Dn11) - (Dn11 * G_miu + Dn13 * G_lambda)) * sinphi)) * deno
                    'Dn22(1,3)
                    H(imed, imin) = K - G_miu + (Dmm_j * ((K2 * (Dn12 - Dn22) - (Dn22 * G_miu + Dn12 * G_lambda)) * sinphi + Dn22 * G2) + Dmi_m * ((K2 * (Dn13 - Dn11) + (Dn11 * G_lambda + Dn13 * G_miu)) * sinphi - Dn13 * G2)) * deno
                    'Dn33(1,1)
                    H(imin, imax) = K - G_miu + (Dmm_j * (Dn13 - Dn11) + Dmi_m * (Dn12 - Dn22)) * ((K2 + G_miu) * sinphi + G2) * deno
                    'Dn33(1,2)
                    H(imin, imed) = K - G_miu + (Dmm_j * ((K2 * (Dn13 - Dn11) - (Dn13 * G_lambda + Dn11 * G_miu)) * sinphi + Dn11 * G2) + Dmi_m * ((K2 * (Dn12 - Dn22) + (Dn12 * G_miu + Dn22 * G_lambda)) * sinphi - Dn12 * G2)) * deno
                    'Dn33(1,3)
                    H(imin, imin) = K + G_lambda + (Dmm_j * ((K2 * (Dn13 - Dn11) + (Dn11 * G_lambda + Dn13 * G_miu)) * sinphi - Dn13 * G2) + Dmi_m * ((K2 * (Dn12 - Dn22) - (Dn12 * G_lambda + Dn22 * G_miu)) * sinphi + Dn22 * G2)) * deno
                Else
                    'for left return
                    'Dn11(2,1)
                    H(imax, imax) = K + G_lambda + (Dmm_m * ((K2 * (Dn22 - Dn12) + (Dn12 * G_lambda + Dn22 * G_miu)) * sinphi + Dn22 * G2) + Dmm_j * ((K2 * (Dn13 - Dn11) + (Dn11 * G_lambda + Dn13 * G_miu)) * sinphi + Dn13 * G2)) * deno
                    'Dn11(2,2)
                    H(imax, imed) = K - G_miu + (Dmm_m * ((K2 * (Dn22 - Dn12) - (Dn12 * G_miu + Dn22 * G_lambda)) * sinphi - Dn12 * G2) + Dmm_j * ((K2 * (Dn13 - Dn11) - (Dn11 * G_miu + Dn13 * G_lambda)) * sinphi - Dn11 * G2)) * deno
                    'Dn11(2,3)
                    H(imax, imin) = K - G_miu + (Dmm_m * (Dn22 - Dn12) + Dmm_j * (Dn13 - Dn11)) * ((K2 + G_miu) * sinphi - G2) * deno
                    'Dn22(2,1)
                    H(imed, imax) = K - G_miu + (Dmm_m * ((K2 * (Dn11 - Dn13) - (Dn11 * G_lambda + Dn13 * G_miu)) * sinphi - Dn13 * G2) + Dmm_j * ((K2 * (Dn12 - Dn22) - (Dn12 * G_lambda + Dn22 * G_miu)) * sinphi - Dn22 * G2)) * deno
                    'Dn22(2,2)
                    H(imed, imed) = K + G_lambda + (Dmm_m * ((K2 * (Dn11 - Dn13) + (Dn11 * G_miu + Dn13 * G_lambda)) * sinphi + Dn11 * G2) + Dmm_j * ((K2 * (Dn12 - Dn22) + (Dn12 * G_miu + Dn22 * G_lambda)) * sinphi + Dn12 * G2)) * deno
                    'Dn22(2,3)
                    H(imed, imin) = K - G_miu + (Dmm_m * (Dn11 - Dn13) + Dmm_j * (Dn12 - Dn22)) * ((K2 + G_miu) * sinphi - G2) * deno
                    'Dn33(2,1)
                    H(imin, imax) = K - G_miu + Dmi_m * ((K2 * (Dn12 - Dn22 - Dn11 + Dn13) + (Dn11 - Dn12) * G_lambda + (Dn13 - Dn22) * G_miu) * sinphi + (Dn13 - Dn22) * G2) * deno
                    'Dn33(2,2)
                    H(imin, imed) = K - G_miu + Dmi_m * ((K2 * (Dn12 - Dn22 - Dn11 + Dn13) + (Dn12 - Dn11) * G_miu + (Dn22 - Dn13) * G_lambda) * sinphi + (Dn12 - Dn11) * G2) * deno
                    'Dn33(2,3)
                    H(imin, imin) = K + G_lambda + Dmi_m * (Dn12 - Dn22 - Dn11 + Dn13) * ((K2 + G_miu) * sinphi - G2) * deno
                End If
            Else
                ' Apex: H stays all zeros, so the final assembly keeps only the dqdp term, or
                ' gives zero when flag3 is True.
                If state = 5 Then
                    'case passed to apex

                Else
                    'other regimes
                    If state = 1 Then
                        'case passed to cap
                        Dim dp0 As Double = 0.0000000001
                        ' State 1 is the smooth hardening return. Its tangent is found by finite
                        ' differences: the quadratic for the multiplier is solved at the trial
                        ' point and again after a strain perturbation dp0 along each principal
                        ' direction, and each change in returned stress divided by dp0 gives one
                        ' column of H.
                        Dim s1_0, s2_0, s3_0, s1_dp0, s2_dp0, s3_dp0, s1_dq0, s2_dq0, s3_dq0 As Double
                        'perturbation derivative
                        Dim cqa, capA As Double
                        Dim capAE50, capBE50, capCE50 As Double

                        ' capA, capB and capC are the flow coefficients with the material sinpsi;
                        ' the stress moves as s1 - capA*dl, s2 + capB*dl, s3 + capC*dl.
                        capA = 2.0 * G * (1.0 + sinpsi / 3.0) + 2.0 * K * sinpsi    'Dq coefficient
                        Dim capB As Double = (4.0 * G / 3.0 - 2.0 * K) * sinpsi             'Dp
                        Dim capC As Double = 2.0 * G * (1.0 - sinpsi / 3.0) - 2.0 * K * sinpsi
                        ' cqa is qa at the current s1, and capCE50 is the rate at which qa changes
                        ' with the multiplier through s1.
                        cqa = 2.0 / (1.0 - sinphi) / Rf * (-strp(0) * sinphi + co * cosphi)
                        capCE50 = 2.0 * sinphi / (1.0 - sinphi) / Rf * capA 'first part of C
                        ' capAE50 is the deviator q = s1 - s3 at zero multiplier, and capBE50 is
                        ' its rate of change with the multiplier.
                        capAE50 = strp(0) - strp(2) 'central
                        capBE50 = -(capA + capC)   'coefficient pertaining implicit change of state
                        Dim capGam As Double = -2.0 * (1.0 + sinpsi)                           'ddp0
                        '
                        'calculate update parameter dlambda 
                        Dim qu As Double
                        ' qu, Dequdlambda and Dd2qA are the constant, linear and quadratic
                        ' coefficients of the hardening function multiplied by (qa - q), laid out
                        ' as in SmoothSH.
                        qu = cqa * capAE50 / E50 + (-gp) * (cqa - capAE50) - 2.0 / Eur * capAE50 * (cqa - capAE50)
                        '
                        Dim Dequdlambda As Double
                        Dequdlambda = (cqa * capBE50 + capCE50 * capAE50) / E50 + (-gp) * (capCE50 - capBE50) + capGam * (cqa - capAE50) - 2.0 / Eur * (capAE50 * (capCE50 - capBE50) + capBE50 * (cqa - capAE50))
                        '
                        Dim Dd2qA As Double
                        Dd2qA = (capCE50 * capBE50) / E50 + capGam * (capCE50 - capBE50) - 2.0 / Eur * capBE50 * (capCE50 - capBE50)
                        '
                        'scale data before solving to increase precision
                        Dim max As Double
                        ' Dividing all three coefficients by Dd2qA/100 sets the leading
                        ' coefficient to 100 without moving the roots; Dd2qA = 0 makes them NaN.
                        max = Dd2qA / 100.0
                        Dd2qA = Dd2qA / max
                        Dequdlambda = Dequdlambda / max
                        qu = qu / max

                        Dim discriminant As Double
                        discriminant = ((Dequdlambda) ^ 2.0 - 4.0 * (Dd2qA) * (qu))

                        Dim dlambda As Double
                        ' The larger root is used here, whereas SmoothSH picks the smaller one
                        ' when both are positive.
                        dlambda = Math.Max((-Dequdlambda + Math.Sqrt(discriminant)) / (2.0 * (Dd2qA)), (-Dequdlambda - Math.Sqrt(discriminant)) / (2.0 * (Dd2qA)))

                        'end of return method algorithm
                        '
                        'save A corner stresses
                        s1_0 = strp(0) - capA * (dlambda)
                        ' Base stresses at zero perturbation; each column below is measured
                        ' against them.
                        s2_0 = strp(1) + capB * (dlambda)
                        s3_0 = strp(2) + capC * (dlambda)

                        'save B corner stresses
                        'calculate first part of cqa
                        '
                        s1_dp0 = strp(0) + dp0 * (K + 4.0 / 3.0 * G)
                        ' The perturbed trial is strp plus dp0 times the elastic column for a unit
                        ' strain along the major direction: K + 4G/3 on that stress and K - 2G/3
                        ' on the other two.
                        s2_dp0 = strp(1) + dp0 * (K - 2.0 / 3.0 * G)
                        s3_dp0 = strp(2) + dp0 * (K - 2.0 / 3.0 * G)
                        'calculate first part of cqa
                        cqa = 2.0 / (1.0 - sinphi) / Rf * (-s1_dp0 * sinphi + co * cosphi)
                        ' q and the qa term are recomputed for the perturbed stress, while the
                        ' flow coefficients stay as they were.
                        capAE50 = s1_dp0 - s3_dp0
                        qu = cqa * capAE50 / E50 + (-gp) * (cqa - capAE50) - 2.0 / Eur * capAE50 * (cqa - capAE50)
                        '
                        Dequdlambda = (cqa * capBE50 + capCE50 * capAE50) / E50 + (-gp) * (capCE50 - capBE50) + capGam * (cqa - capAE50) - 2.0 / Eur * (capAE50 * (capCE50 - capBE50) + capBE50 * (cqa - capAE50))
                        Dd2qA = (capCE50 * capBE50) / E50 + capGam * (capCE50 - capBE50) - 2.0 / Eur * capBE50 * (capCE50 - capBE50)

                        '
                        max = Dd2qA / 100.0
                        qu = qu / max
                        Dequdlambda = Dequdlambda / max
                        Dd2qA = Dd2qA / max
                        '
                        discriminant = ((Dequdlambda) ^ 2.0 - 4.0 * (Dd2qA) * (qu))

                        dlambda = Math.Max((-Dequdlambda + Math.Sqrt(discriminant)) / (2.0 * (Dd2qA)), (-Dequdlambda - Math.Sqrt(discriminant)) / (2.0 * (Dd2qA)))

                        'determine new stress states
                        s1_dq0 = s1_dp0 - capA * (dlambda)
                        ' The three returned stresses, less the base stresses and divided by dp0,
                        ' form the column of H for the major direction.
                        s2_dq0 = s2_dp0 + capB * (dlambda)
                        s3_dq0 = s3_dp0 + capC * (dlambda)

                        'determine Eigenstress tensor components Dn_m(1,1) and Dn_i(2,1)
                        'Dn11(1,1)
                        H(imax, imax) = (s1_dq0 - s1_0) / dp0
                        'Dn22(2,1)
                        H(imed, imax) = (s2_dq0 - s2_0) / dp0
                        'Dn33(2,1)
                        H(imin, imax) = (s3_dq0 - s3_0) / dp0

                        'save B corner stresses
                        'calculate first part of cqa
                        '
                        s1_dp0 = strp(0) + dp0 * (K - 2.0 / 3.0 * G)
                        ' Second perturbation, a unit strain along the intermediate direction,
                        ' which gives the column for imed.
                        s2_dp0 = strp(1) + dp0 * (K + 4.0 / 3.0 * G)
                        s3_dp0 = strp(2) + dp0 * (K - 2.0 / 3.0 * G)
                        'calculate first part of cqa
                        cqa = 2.0 / (1.0 - sinphi) / Rf * (-s1_dp0 * sinphi + co * cosphi)
                        capAE50 = s1_dp0 - s3_dp0
                        qu = cqa * capAE50 / E50 + (-gp) * (cqa - capAE50) - 2.0 / Eur * capAE50 * (cqa - capAE50)
                        '
                        Dequdlambda = (cqa * capBE50 + capCE50 * capAE50) / E50 + (-gp) * (capCE50 - capBE50) + capGam * (cqa - capAE50) - 2.0 / Eur * (capAE50 * (capCE50 - capBE50) + capBE50 * (cqa - capAE50))
                        Dd2qA = (capCE50 * capBE50) / E50 + capGam * (capCE50 - capBE50) - 2.0 / Eur * capBE50 * (capCE50 - capBE50)
                        '
                        max = Dd2qA / 100.0
                        qu = qu / max
                        Dequdlambda = Dequdlambda / max
                        Dd2qA = Dd2qA / max
                        '
                        discriminant = ((Dequdlambda) ^ 2.0 - 4.0 * (Dd2qA) * (qu))

                        dlambda = Math.Max((-Dequdlambda + Math.Sqrt(discriminant)) / (2.0 * (Dd2qA)), (-Dequdlambda - Math.Sqrt(discriminant)) / (2.0 * (Dd2qA)))

                        'determine new stress states
                        s1_dq0 = s1_dp0 - capA * (dlambda)
                        s2_dq0 = s2_dp0 + capB * (dlambda)
                        s3_dq0 = s3_dp0 + capC * (dlambda)

                        'determine Eigenstress tensor components Dn_m(1,2) and Dn_i(2,2)
                        H(imax, imed) = (s1_dq0 - s1_0) / dp0
                        H(imed, imed) = (s2_dq0 - s2_0) / dp0
                        H(imin, imed) = (s3_dq0 - s3_0) / dp0
                        '
                        'save C corner stresses
                        'calculate first part of cqa
                        '
                        s1_dp0 = strp(0) + dp0 * (K - 2.0 / 3.0 * G)
                        ' Third perturbation, a unit strain along the minor direction, which gives
                        ' the column for imin.
                        s2_dp0 = strp(1) + dp0 * (K - 2.0 / 3.0 * G)
                        s3_dp0 = strp(2) + dp0 * (K + 4.0 / 3.0 * G)
                        'calculate first part of cqa
                        cqa = 2.0 / (1.0 - sinphi) / Rf * (-s1_dp0 * sinphi + co * cosphi)
                        capAE50 = s1_dp0 - s3_dp0
                        qu = cqa * capAE50 / E50 + (-gp) * (cqa - capAE50) - 2.0 / Eur * capAE50 * (cqa - capAE50)
                        '
                        Dequdlambda = (cqa * capBE50 + capCE50 * capAE50) / E50 + (-gp) * (capCE50 - capBE50) + capGam * (cqa - capAE50) - 2.0 / Eur * (capAE50 * (capCE50 - capBE50) + capBE50 * (cqa - capAE50))
                        Dd2qA = (capCE50 * capBE50) / E50 + capGam * (capCE50 - capBE50) - 2.0 / Eur * capBE50 * (capCE50 - capBE50)
                        '
                        max = Dd2qA / 100.0
                        qu = qu / max
                        Dequdlambda = Dequdlambda / max
                        Dd2qA = Dd2qA / max
                        '
                        discriminant = ((Dequdlambda) ^ 2.0 - 4.0 * (Dd2qA) * (qu))

                        dlambda = Math.Max((-Dequdlambda + Math.Sqrt(discriminant)) / (2.0 * (Dd2qA)), (-Dequdlambda - Math.Sqrt(discriminant)) / (2.0 * (Dd2qA)))

                        'determine new stress states
                        s1_dq0 = s1_dp0 - capA * (dlambda)
                        s2_dq0 = s2_dp0 + capB * (dlambda)
                        s3_dq0 = s3_dp0 + capC * (dlambda)

                        'determine Eigenstress tensor components Dn_m(1,3) and Dn_i(2,3)
                        H(imax, imin) = (s1_dq0 - s1_0) / dp0
                        H(imed, imin) = (s2_dq0 - s2_0) / dp0
                        H(imin, imin) = (s3_dq0 - s3_0) / dp0
                    Else
                        ' State 2 uses the elastic tangent divided by dti = 1.2 and leaves with
                        ' Exit Sub, so the spectral assembly below is skipped.
                        If state = 2 Then 'state = 2 case passed to left edge of the cap cone
                            For i0 As Integer = 0 To 2
                                For j0 As Integer = 0 To 2
                                    Dn(i0, j0) = (2.0 * G * DEVPRJ(i0, j0) + K * SOPID(i0) * SOPID(j0)) / dti
                                Next
                            Next
                            Exit Sub
                        Else
                            ' State 3 uses closed-form H entries for a single active Mohr-Coulomb
                            ' plane; the three ratios are the flow components divided by -Dn11c.
                            If state = 3 Then
                                'state = 3 case passed to left edge of the cap cone
                                Dim csinpcsinphi As Double
                                csinpcsinphi = sinphi * sinpsi
                                Dim Dn11c, Dn12c, Dn11_12c, Dn12_11c, Dn13_11c As Double
                                Dn11c = G4 * (1.0 + 1.0 / 3.0 * (csinpcsinphi)) + 4.0 * K * (csinpcsinphi)
                                Dn12c = -Dn11c
                                'calculate auxiliary vars
                                Dn11_12c = (G2 * (1.0 + 1.0 / 3.0 * sinpsi) + K2 * sinpsi) / (Dn12c)
                                Dn12_11c = (G4 * 1.0 / 3.0 - K2) * sinpsi / (Dn12c)
                                Dn13_11c = (G2 * (1.0 - 1.0 / 3.0 * sinpsi) - K2 * sinpsi) / (Dn12c)
                                'Dn11(3,1)
                                H(imax, imax) = G2 * (2.0 / 3.0 + Dn11_12c * (1.0 + 1.0 / 3.0 * sinphi)) + K * (1.0 + 2.0 * Dn11_12c * sinphi)
                                'Dn11(3,2)
                                H(imax, imed) = 1.0 / 3.0 * (3.0 * K - G2) * (1.0 + 2.0 * Dn11_12c * sinphi)
                                'Dn11(3,3)
                                H(imax, imin) = G2 * (-1.0 / 3.0 - Dn11_12c * (1.0 - 1.0 / 3.0 * sinphi)) + K * (1.0 + 2.0 * Dn11_12c * sinphi)
                                'Dn22(3,1)
                                H(imed, imax) = G2 * (-1.0 / 3.0 - Dn12_11c * (1.0 + 1.0 / 3.0 * sinphi)) + K * (1.0 - 2.0 * Dn12_11c * sinphi)
                                'Dn22(3,2)
                                H(imed, imed) = G4 * 1.0 / 3.0 * (1.0 + Dn12_11c * sinphi) + K * (1.0 - 2.0 * Dn12_11c * sinphi)
                                'Dn22(3,3)
                                H(imed, imin) = G2 * (-1.0 / 3.0 + Dn12_11c * (1.0 - 1.0 / 3.0 * sinphi)) + K * (1.0 - 2.0 * Dn12_11c * sinphi)
                                'Dn33(3,1)
                                H(imin, imax) = G2 * (-1.0 / 3.0 - Dn13_11c * (1.0 + 1.0 / 3.0 * sinphi)) + K * (1.0 - 2.0 * Dn13_11c * sinphi)
                                'Dn33(3,2)
                                H(imin, imed) = 1.0 / 3.0 * (3.0 * K - G2) * (1.0 - 2.0 * Dn13_11c * sinphi)
                                'Dn33(3,3)
                                H(imin, imin) = G2 * (2.0 / 3.0 + Dn13_11c * (1.0 - 1.0 / 3.0 * sinphi)) + K * (1.0 - 2.0 * Dn13_11c * sinphi)
                            End If
                        End If
                    End If
                End If
            End If

            ' With coincident in-plane directions only H(0,0) and H(0,1) are used, in an isotropic
            ' combination of FOID and SOPID.
            If flag3 Then
                For i0 As Integer = 0 To 2
                    For j0 As Integer = 0 To 2
                        Dn(i0, j0) = (H(0, 0) - H(0, 1)) * FOID(i0, j0) + H(0, 1) * SOPID(i0) * SOPID(j0)
                    Next
                Next
            Else

                ' Ratio of the difference of the two in-plane returned stresses to the difference
                ' of the two trial strains. Example: stresses -100 and -160 with strains -0.001
                ' and -0.004 give 60/0.003 = 20000.
                dqdp = (stressnew(0) - stressnew(1)) / (stressnewtemp(0) - stressnewtemp(1))       'derivative of q wrt epsilon_q

                For i0 As Integer = 0 To 2
                    For j0 As Integer = 0 To 2
                        ' Sum of the shear term dqdp times FOID less both projector dyads, and the
                        ' in-plane block of H carried by the projector pairs; H's out-of-plane row
                        ' and column are not used.
                        Dn(i0, j0) = dqdp * (FOID(i0, j0) - eigproj(i0, 0) * eigproj(j0, 0) - eigproj(i0, 1) * eigproj(j0, 1)) + H(0, 0) * eigproj(i0, 0) * eigproj(j0, 0) + H(0, 1) * eigproj(i0, 0) * eigproj(j0, 1) + H(1, 0) * eigproj(i0, 1) * eigproj(j0, 0) + H(1, 1) * eigproj(i0, 1) * eigproj(j0, 1)
                    Next
                Next
            End If
        End If
    End Sub

    'perform Cauchy stress calculation after passin principal stresses
    Public Overrides Sub CalculationSnPrinc(ByRef de() As Double, ByRef Sn() As Double)
        'ciclo sulle componenti --------------------------------------------
        Dim grads As Double() = {de(0), de(1), de(2), 0.0#, 0.0#, 0.0#}
        ' In principal mode the three increments fill the normal slots and the shear slots are
        ' zero, so the history update sees a purely normal increment.
        Me.G = CalculationSmallStrainStiffness(grads, G0)
        'update values
        GoverGmaxHistoryTemp = Math.Min(G / G0, GoverGmaxHistoryTemp)
        K = 2.0 * G * (1.0 + v) / 3.0 / (1.0 - 2.0 * v)
        'split strain in deviatoric and volumetric part
        '
        Dim pn As Double
        Dim pstr(2) As Double
        'calculate trial stress
        pstr(0) = stot(0) + (1.0 - v) / (1.0 + v) / (1.0 - 2.0 * v) * (2.0 * G * (1.0 + v)) * de(0) + v / (1.0 + v) / (1.0 - 2.0 * v) * (2.0 * G * (1.0 + v)) * de(1) + v / (1.0 + v) / (1.0 - 2.0 * v) * (2.0 * G * (1.0 + v)) * de(2)
        pstr(1) = stot(1) + v / (1.0 + v) / (1.0 - 2.0 * v) * (2.0 * G * (1.0 + v)) * de(0) + (1.0 - v) / (1.0 + v) / (1.0 - 2.0 * v) * (2.0 * G * (1.0 + v)) * de(1) + v / (1.0 + v) / (1.0 - 2.0 * v) * (2.0 * G * (1.0 + v)) * de(2)
        pstr(2) = stot(2) + v / (1.0 + v) / (1.0 - 2.0 * v) * (2.0 * G * (1.0 + v)) * de(0) + v / (1.0 + v) / (1.0 - 2.0 * v) * (2.0 * G * (1.0 + v)) * de(1) + (1.0 - v) / (1.0 + v) / (1.0 - 2.0 * v) * (2.0 * G * (1.0 + v)) * de(2)

        ' In this mode pntrial is the total mean trial stress, not an increment.
        pn = (pstr(0) + pstr(1) + pstr(2)) / 3.0
        'determine principal coordinates of stress ------------------------
        '
        Dim iA, iB, iC As Integer
        Dim s1tr, s3tr, s2tr As Double
        ' pstr is already principal, so iA, iB and iC index it directly.
        findPrincCoordinates(iA, iB, iC, s1tr, s2tr, s3tr, pstr)
        '
        '   plastic trial stress ----------------------------
        '
        Dim s1, s3, s2 As Double
        ' stot holds principal values in this mode, so iA and iB index it without remapping.
        Dim psip As Double
        'First find psip
        'Compute the stress dilatancy angle
        psip = calculateDilatancyAngle(iA, iB)
        'calculate the s1cap adjustment
        Dim sratio As Double
        ' This path uses the running ratio, which already includes this call's G/G0.
        sratio = (GoverGmaxHistoryTemp) * G0 / (Eur / 2.0 / (1.0 + v))
        Dim s1Capadj As Double
        s1Capadj = (sratio) ^ (1.0 + Eur / (2.0 * E50))
        'find which yielding needs to be applied
        If isYieldingHardening(s1tr, s2tr, s3tr, gp) Then
            Dim cyieldMessage As Boolean
            ' Same decision as in CalculationSnPlaneStrain: Mohr-Coulomb replaces a failed
            ' hardening return or a result lying beyond Mohr-Coulomb.
            cyieldMessage = returnhardening(s1tr, s2tr, s3tr, s1, s2, s3, psip, pn, s1Capadj)
            If (Not cyieldMessage) Or (isYieldingMC(s1, s3)) Then
                'try first regular return
                returnMC(s1tr, s2tr, s3tr, s1, s2, s3, pn)
                IsYielded = True
            Else
                IsYielded = True
            End If
        Else
            If isYieldingMC(s1tr, s3tr) Then
                'try cap
                returnMC(s1tr, s2tr, s3tr, s1, s2, s3, pn)
                IsYielded = True
            Else
                state = 0
                IsYielded = False
            End If
        End If

        If IsYielded Then

            If useS1dependency Then
                pftemp = s1
            Else
                pftemp = (s1 + s2 + s3) / 3.0
            End If

            ' Returned values go back to their original slots; no rotation is needed in principal
            ' mode.
            pstr(iA) = s1
            pstr(iB) = s3
            pstr(iC) = s2

            Sn(0) = pstr(0)
            Sn(1) = pstr(1)
            Sn(2) = pstr(2)
            stotTemp(0) = Sn(0) 'updating values
            stotTemp(1) = Sn(1) 'updating values
            stotTemp(2) = Sn(2) 'updating values
            ' All three principal strains accumulate in full; there is no shear slot here.
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(2) = etot(2) + de(2)
        Else
            'state elastic.
            '
            If useS1dependency Then
                pftemp = s1tr
            Else
                pftemp = (s1tr + s2tr + s3tr) / 3.0
            End If
            state = 0
            Sn(0) = pstr(0)                                         'stress vector
            Sn(1) = pstr(1)                                         'stress vector
            Sn(2) = pstr(2)                                         'stress vector
            stotTemp(0) = Sn(0) 'updating values
            stotTemp(1) = Sn(1) 'updating values
            stotTemp(2) = Sn(2) 'updating values
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
            etotTemp(2) = etot(2) + de(2)
        End If
    End Sub

    'perform material tangent calculation
    Public Overrides Sub CalculationDnPrinc(ByRef Dn(,) As Double)
        ' capA = K + 4G/3 and capB = K - 2G/3, the same coefficients as in CalculationSnPrinc's
        ' trial stress.
        Dim capA As Double = (1.0 - v) / (1.0 + v) / (1.0 - 2.0 * v) * (2.0 * G * (1.0 + v))
        Dim capB As Double = v / (1.0 + v) / (1.0 - 2.0 * v) * (2.0 * G * (1.0 + v))

        ' Every entry is divided by 1.4, whatever the state. Example: v = 0.25 and G = 1 give a
        ' diagonal of 3/1.4, about 2.14, and off-diagonals of 1/1.4, about 0.71.
        Dim dti As Double = 1.4
        For i = 0 To 2
            For j = 0 To 2
                If (i = j) Then
                    Dn(i, j) = capA / dti
                Else
                    Dn(i, j) = capB / dti
                End If
            Next
        Next
    End Sub

    'update internal variables
    Public Overrides Sub update()
        ' Commits the step. It belongs once after the last stress call of a converged step,
        ' because every stress call starts from the committed stot, etot, gp and HVec.
        Dim i As Integer
        For i = 0 To 3
            etot(i) = etotTemp(i)
        Next
        For i = 0 To 3
            stot(i) = stotTemp(i)
        Next
        ' gp only grows through returnhardening's increments, so committing it moves the hardening
        ' surface outward for later steps.
        gp = gptemp
        SexcessPore = SexcessPoreTemp
        ' The history ratio reaches the committed field only here, so CalculationSnPlaneStrain
        ' sees this step's reduction from the next step on.
        GoverGmaxHistory = GoverGmaxHistoryTemp
        ' Slots 0-5 carry the six components of the symmetric history tensor.
        HVec(0) = HTempVec(0)
        HVec(1) = HTempVec(1)
        HVec(2) = HTempVec(2)
        HVec(3) = HTempVec(3)
        HVec(4) = HTempVec(4)
        HVec(5) = HTempVec(5)
        pf = pftemp
        ' Moduli are refreshed from the committed pf, G0 included, so the next small-strain
        ' stiffness starts from a stress-dependent ceiling. G is reset by the next stress call,
        ' not here.
        E50 = CalcE50(pf)
        Eur = CalcEur(pf)
        Hccap = CalcHccap(pf)
        G0 = CalcG0(pf)
    End Sub

    'calculate dilatancy angle
    Public Function calculateDilatancyAngle(ByRef ii As Integer, ByRef jj As Integer)
        'now we define a parameter and increase friction angle
        Dim lela, lemu As Double
        ' Mobilised ratio of the two chosen stresses; the 0.0000001 keeps the denominator nonzero
        ' when co = 0 and both stresses are zero.
        lela = (stot(ii) - stot(jj)) * sinphi / (-sinphi * (stot(ii) + stot(jj)) + 2.0 * co * cosphi + 0.0000001)
        ' Example: sinphi = 0.5 and sinpsi = 0 give lemu = 0.5.
        lemu = (sinphi - sinpsi) / (1.0 - sinphi * sinpsi)
        Dim LadK, LadF, LadH As Double
        ' LadK and LadF apply the same map x -> 6x/(3 - x) to lemu and lela.
        LadK = 6.0 * lemu / (3.0 - lemu)
        LadF = 6.0 * lela / (3.0 - lela)
        LadH = 0.000001
        Dim tHG As Double
        ' When LadF is not above 0.000001, tHG takes that value so that the logarithm below stays
        ' finite.
        If (LadF > LadH) Then
            tHG = LadF * (lemu) * (1.0 - lela) / (LadK * lela * (1.0 - lemu))
        Else
            tHG = LadH
        End If
        Dim psip, H0 As Double
        ' Example: lela = 0.8 and lemu = 0.5 give (0.3)/(1 - 0.4) = 0.5. Below lemu the other
        ' branch applies, which returns -0.1*(LadK*tHG^(1/15) - LadF).
        If lela >= lemu Then
            psip = (lela - lemu) / (1.0 - lela * lemu)
        Else
            ' Exp(Log(tHG)/15) is tHG raised to the power 1/15.
            H0 = -0.1 * (LadK * Math.Exp(1.0 / 15.0 * Math.Log(tHG)) - LadF)
            psip = H0
        End If
        Return psip
    End Function


    'given principal stress, decide if the hardening is yielding
    Public Function isYieldingHardening(ByVal s1 As Double, ByVal s2 As Double, ByVal s3 As Double, ByVal gpn As Double) As Boolean
        ' Evaluates the hardening function at q = s1 - s3 with qa from s1 and the given hardening
        ' variable.
        Dim a As Double = yieldingFunction(calcQa(s1), E50, s1 - s3, Eur, gpn)
        Dim relYield As Double = a
        If (co <> 0.0) Then
            relYield = relYield / Math.Abs(co)
        End If

        ' Only a value strictly above tol counts as yielding, so stresses on the surface are
        ' treated as elastic.
        If relYield > tol Then
            Return True
        Else
            Return False
        End If
    End Function

    'yielding function
    Public Function yieldingFunction(ByVal qa As Double, ByVal E50 As Double, ByVal q As Double, ByRef Eur As Double, ByVal gp As Double)
        ' At or beyond the asymptote q >= qa the expression would divide by zero or change sign,
        ' so 1 is returned and such stresses always yield.
        If (q >= qa) Then
            yieldingFunction = 1
        Else
            ' Example: qa = 200, q = 100, E50 = 10000, Eur = 30000 and gp = 0 give 0.02 - 0.00667,
            ' about 0.0133, which is positive, so the point yields.
            yieldingFunction = (qa / E50 * q / (qa - q) - 2.0 * q / Eur - gp)
        End If
    End Function

    'given principal stress return the stresses
    Public Function returnhardening(ByVal s1tr As Double, ByVal s2tr As Double, ByVal s3tr As Double, ByRef s1 As Double, ByRef s2 As Double, ByRef s3 As Double, ByVal sinpsiM As Double, ByRef pntrial As Double, ByVal hi As Double)
        'here we determine the trial state
        Dim p1, p2, p3 As Double

        ' p1, p2 and p3 are the stress changes per unit multiplier with the mobilised sinpsiM; the
        ' stress moves as s - p*dg.
        p1 = 2 * G * (1.0 + sinpsiM / 3.0) + 2 * K * sinpsiM
        p2 = -(4.0 * G / 3.0 - 2 * K) * sinpsiM
        p3 = 2.0 * G * (-1.0 + sinpsiM / 3.0) + 2.0 * K * sinpsiM

        ' dg is the multiplier of the smooth return that brings the hardening function to zero.
        dg = SmoothSH(sinpsiM, s1tr, s2tr, s3tr, p1, p2, p3, hi)
        ' A NaN dg (negative discriminant or zero leading coefficient) or a non-positive dg makes
        ' the caller fall back to returnMC.
        If Double.IsNaN(dg) Or dg <= 0.0 Then
            'something wrong, using basic return mapping
            Return False
        Else
            'update values and consider smooth part
            s1 = s1tr - p1 * (dg)
            s2 = s2tr - p2 * (dg)
            s3 = s3tr - p3 * (dg)
            ' The hardening variable grows by 2(1 - sinpsiM)*dg*hi, so s1Capadj scales the
            ' hardening of each return.
            gptemp = gp + 2.0 * (1 - sinpsiM) * (dg) * hi

            ' Zero-valued stresses are skipped by this check.
            If unittest Then
                If (Not s1 = 0 And Not s2 = 0 And Not s3 = 0) Then
                    If (isYieldingHardening(s1, s2, s3, gptemp)) Then
                        MsgBox("unit test: hardening smooth return error.s: " & s1 & " " & s2 & " " & s3 & " " & gptemp & " ")
                    End If
                End If
            End If

            ''''''''' now check for left and right edge wrt MC
            Dim rati As Double = Math.Max(Math.Max(Math.Abs(s1), Math.Abs(s2)), Math.Abs(s3)) * 0.000001
            ' Principal order counts as kept with a slack of 1e-6 of the largest magnitude.
            ' Example: largest |s| = 100 gives 0.0001, so s2 may exceed s1 by up to that much.
            If ((s1 + rati >= s2 And s2 + rati >= s3)) Then
                'state smooth
                state = 1
            Else
                ' The sign of this combination of trial stresses picks the edge: right moves s2
                ' onto s3, left moves s2 onto s1.
                If (s1tr * (1 - sinpsiM) - 2.0 * s2tr + s3tr * (1 + sinpsiM)) >= 0 Then
                    right = True
                Else
                    right = False
                End If
                If right Then
                    ' dlb is the multiplier of the main plane along the right edge.
                    Dim dlb As Double = rightSH(sinpsiM, s1tr, s2tr, s3tr, p1, p2, p3, hi)
                    ' This db makes s2 - s3 = (s2tr - s3tr) + (p3 - p2)(dlb - db) vanish, so the
                    ' second multiplier follows from dlb.
                    Dim db As Double = (s2tr - s3tr) / (-p2 + p3) + dlb
                    'update values and consider right edge corner part
                    s1 = s1tr - (dlb + db) * p1
                    s2 = s2tr - dlb * p2 - db * p3
                    s3 = s3tr - dlb * p3 - db * p2
                    ' s2 is set equal to s3 so the edge condition holds exactly despite rounding.
                    s2 = s3
                    ' Only dlb contributes to hardening on the right edge.
                    gptemp = gp + 2.0 * (1 - sinpsiM) * (dlb) * hi
                    If Double.IsNaN(dlb) Then
                        'something wrong, using basic return mapping
                        Return False

                    ElseIf dlb < 0.0 Then
                        'something wrong, using basic return mapping
                        Return False
                    End If
                    If Double.IsNaN(db) Then
                        'something wrong, using basic return mapping
                        Return False
                    ElseIf db < 0.0 Then
                        'something wrong, using basic return mapping
                        Return False
                    End If
                Else

                    Dim ADL As Double = leftSH(sinpsiM, s1tr, s2tr, s3tr, p1, p2, p3, hi)                                   'left edge
                    ' This BDL makes s1 - s2 = (s1tr - s2tr) + (p1 - p2)(BDL - ADL) vanish,
                    ' placing the result on the left edge.
                    Dim BDL As Double = (s2tr - s1tr) / (-p2 + p1) + ADL
                    If Double.IsNaN(ADL) Then
                        'something wrong, using basic return mapping
                        Return False

                    ElseIf ADL < 0.0 Then
                        'something wrong, using basic return mapping
                        Return False
                    End If
                    If Double.IsNaN(BDL) Then
                        'something wrong, using basic return mapping
                        Return False
                    ElseIf BDL < 0.0 Then
                        'something wrong, using basic return mapping
                        Return False
                    End If
                    s1 = s1tr - p1 * ADL - p2 * BDL
                    s2 = s2tr - p2 * ADL - p1 * BDL
                    s3 = s3tr - p3 * (ADL + BDL)
                    ' s2 is set equal to s1 so the left-edge condition holds exactly.
                    s2 = s1
                    ' Both multipliers contribute to hardening on the left edge.
                    gptemp = gp + 2.0 * (ADL + BDL) * (1.0 - sinpsiM) * hi
                End If
                '
                'new check control for any yielding.
                '
                rati = Math.Max(Math.Max(Math.Abs(s1), Math.Abs(s2)), Math.Abs(s3)) * 0.000001
                ' Edge results still in order give state 2; otherwise all three stresses go to the
                ' apex.
                If (s1 + rati >= s2 And s2 + rati >= s3) Then
                    'state smooth
                    state = 2
                Else 'it means that the apex
                    ' At the apex all stresses equal co*cot(phi) and gp is left unchanged; sinphi
                    ' = 0 makes this value infinite.
                    state = 3
                    s1 = cosphi / sinphi * co
                    s2 = cosphi / sinphi * co
                    s3 = cosphi / sinphi * co
                    ' dg is derived here from pntrial, which is an increment in plane strain and a
                    ' total mean stress in principal mode.
                    dg = (-cosphi / sinphi * co + pntrial) / K
                    gptemp = gp
                End If
                '
            End If
            'softening.. check
            Return True
        End If
    End Function

    'smooth return value
    Public Function SmoothSH(ByVal sinpsim As Double, ByVal s1tr As Double, ByVal s2tr As Double, ByVal s3tr As Double, ByVal b1 As Double, ByVal b2 As Double, ByVal b3 As Double, ByRef hi As Double) As Double
        '
        Dim c As Double
        Dim p(1) As Double
        Dim qa, dq, abar, bbar, dgp, aa, bb, cc As Double
        ' After the return s1 = s1tr - b1*dg and s3 = s3tr - b3*dg, so qa and q are linear in dg
        ' and gp grows linearly with it. Multiplying the hardening function by (qa - q) turns it
        ' into aa + bb*dg + c*dg^2 = 0.
        qa = 2.0 / (1.0 - sinphi) / Rf * (-s1tr * sinphi + co * cosphi)
        ' dq is the rate at which qa grows with dg, because s1 falls by b1*dg.
        dq = 2 * sinphi / (1 - sinphi) / Rf * b1
        '
        abar = s1tr - s3tr
        ' abar is q at dg = 0 and bbar is the rate of change of q with dg.
        bbar = b3 - b1
        ' dgp is the rate at which -gp changes with dg.
        dgp = -2.0 * (1 - sinpsim) * hi
        cc = -gp
        ' aa is the constant term, equal to (qa - q) times the hardening function at the trial
        ' stress.
        aa = qa * abar / E50 + cc * (qa - abar) - 2 / Eur * abar * (qa - abar)
        bb = (qa * bbar + dq * abar) / E50 + cc * (dq - bbar) + dgp * (qa - abar) - 2.0 / Eur * (abar * (dq - bbar) + bbar * (qa - abar))
        c = (dq * bbar) / E50 + dgp * (dq - bbar) - 2.0 / Eur * bbar * (dq - bbar)
        'scale data before solving to increase precision
        '
        Dim eminv As Double = c / 100.0

        ' Dividing by c/100 makes the leading coefficient 100 without moving the roots; c = 0
        ' gives NaN, which the caller treats as failure.
        c = c / eminv
        bb = bb / eminv
        aa = aa / eminv
        'calculate dg for smooth yielding,dg2 for the right edge
        p(0) = (-bb + Math.Sqrt(bb ^ 2.0 - 4 * (c) * (aa))) / (2.0 * (c))
        ' A negative discriminant makes Math.Sqrt return NaN, so the result is NaN.
        p(1) = (-bb - Math.Sqrt(bb ^ 2.0 - 4 * (c) * (aa))) / (2 * (c))

        ' Example: roots 0.002 and 0.5 give 0.002; roots -0.3 and 0.01 give 0.01; two negative
        ' roots give a negative value, which the caller rejects.
        If p(0) > 0.0 And p(1) > 0.0 Then
            Return Math.Min(p(0), p(1))
        Else
            Return Math.Max(p(0), p(1))
        End If
    End Function

    'calculate right return value
    Public Function rightSH(ByVal sinpsim As Double, ByVal s1tr As Double, ByVal s2tr As Double, ByVal s3tr As Double, ByVal b1 As Double, ByVal b2 As Double, ByVal b3 As Double, ByRef hi As Double) As Double
        'states are not like right
        Dim c As Double
        Dim p(1) As Double
        Dim qa, dq, abar, bbar, dgp, aa, bb, cc As Double
        ' With db eliminated, s1 = s1tr - b1*(s2tr - s3tr)/(b3 - b2) - 2*b1*dlb, so qa gains a
        ' constant shift and dq doubles.
        qa = 2.0 / (1.0 - sinphi) / Rf * (-s1tr * sinphi + co * cosphi) + 2.0 * sinphi / (1.0 - sinphi) / Rf * b1 * (s2tr - s3tr) / (-b2 + b3)
        dq = 2.0 * sinphi / (1.0 - sinphi) / Rf * 2.0 * b1
        ' q = s1 - s3 along the right edge, with the same elimination of db applied to s3.
        abar = s1tr - s3tr + (b2 - b1) * (s2tr - s3tr) / (-b2 + b3)
        ' The rate of q combines -2*b1 from s1 with b3 + b2 from s3.
        bbar = -b1 + b3 - b1 + b2
        dgp = -2.0 * (1.0 - sinpsim) * hi
        cc = -gp
        aa = qa * abar / E50 + cc * (qa - abar) - 2.0 / Eur * abar * (qa - abar)
        bb = (qa * bbar + dq * abar) / E50 + cc * (dq - bbar) + dgp * (qa - abar) - 2.0 / Eur * (abar * (dq - bbar) + bbar * (qa - abar))
        c = (dq * bbar) / E50 + dgp * (dq - bbar) - 2.0 / Eur * bbar * (dq - bbar)

        'scale data before solving to increase precision
        '
        Dim eminv As Double = c / 1000.0


        ' Same root-preserving scaling as in SmoothSH, but to a leading coefficient of 1000.
        c = c / eminv
        bb = bb / eminv
        aa = aa / eminv

        'calculate dg for smooth yielding,dg2 for the right edge
        p(0) = (-bb + Math.Sqrt(bb ^ 2.0 - 4 * (c) * (aa))) / (2.0 * (c))
        p(1) = (-bb - Math.Sqrt(bb ^ 2.0 - 4 * (c) * (aa))) / (2.0 * (c))

        If p(0) > 0.0 And p(1) > 0.0 Then
            Return Math.Min(p(0), p(1))
        Else
            Return Math.Max(p(0), p(1))
        End If
    End Function

    'calculate left return value
    Public Function leftSH(ByVal sinpsim As Double, ByVal s1tr As Double, ByVal s2tr As Double, ByVal s3tr As Double, ByVal b1 As Double, ByVal b2 As Double, ByVal b3 As Double, ByRef hi As Double) As Double
        'this state is not like right
        Dim c As Double
        Dim p(1) As Double
        Dim qa, dq, abar, bbar, dgp, aa, bb, cc As Double
        ' Along the left edge s1 = s1tr - b1*ADL - b2*BDL; with BDL eliminated, qa gains a
        ' constant shift from -b2*(s2tr - s1tr)/(b1 - b2).
        qa = 2.0 / (1.0 - sinphi) / Rf * (-s1tr * sinphi + co * cosphi) - 2.0 * sinphi / (1.0 - sinphi) / Rf * -b2 * (s2tr - s1tr) / (-b2 + b1)
        ' qa changes with ADL at the rate 2*sinphi*(b1 + b2)/((1 - sinphi)*Rf).
        dq = 2.0 * sinphi / (1.0 - sinphi) / Rf * b1 - 2.0 * sinphi / (1.0 - sinphi) / Rf * -b2
        abar = s1tr - s3tr + (-b2 + b3) * (s2tr - s1tr) / (-b2 + b1)
        bbar = -b1 + b3 - b2 + b3
        ' Both multipliers grow with ADL, so the hardening rate is twice the smooth one.
        dgp = -4.0 * (1 - sinpsim) * hi
        ' The constant part of BDL already adds hardening at ADL = 0.
        cc = -gp - 2.0 * (1.0 - sinpsim) * (s2tr - s1tr) / (-b2 + b1) * hi
        aa = qa * abar / E50 + cc * (qa - abar) - 2.0 / Eur * abar * (qa - abar)
        bb = (qa * bbar + dq * abar) / E50 + cc * (dq - bbar) + dgp * (qa - abar) - 2.0 / Eur * (abar * (dq - bbar) + bbar * (qa - abar))
        c = (dq * bbar) / E50 + dgp * (dq - bbar) - 2.0 / Eur * bbar * (dq - bbar)
        'scale data before solving to increase precision
        '
        Dim eminv As Double = c / 100.0
        ' Same scaling to a leading coefficient of 100 as in SmoothSH.
        c = c / eminv
        bb = bb / eminv
        aa = aa / eminv
        'calculate dg for smooth yielding,dg2 for the right edge
        p(0) = (-bb + Math.Sqrt(bb ^ 2.0 - 4 * (c) * (aa))) / (2.0 * (c))
        p(1) = (-bb - Math.Sqrt(bb ^ 2.0 - 4 * (c) * (aa))) / (2.0 * (c))

        If p(0) > 0.0 And p(1) > 0.0 Then
            Return Math.Min(p(0), p(1))
        Else
            Return Math.Max(p(0), p(1))
        End If
    End Function

    'hyperbolic formula calculating e50
    Public Function CalcE50(ByVal s1 As Double)
        ' Power law in the mobilised strength at -s1, with -s1 floored at 0.1*sigmaref. Example:
        ' co = 0, sinphi = 0.5, sigmaref = 100 and s1 = -400 give a ratio of 4, and m = 0.5 gives
        ' 2*E50ref.
        CalcE50 = E50ref * ((sinphi * Math.Max(-s1, 0.1 * sigmaref) + co * cosphi) / (sinphi * sigmaref + co * cosphi)) ^ m
    End Function

    'hyperbolic formula calculating eur
    Public Function CalcEur(ByVal s1 As Double)
        ' Same law and floor as CalcE50, scaled by Eurref.
        CalcEur = Eurref * ((sinphi * Math.Max(-s1, 0.1 * sigmaref) + co * cosphi) / (sinphi * sigmaref + co * cosphi)) ^ m
    End Function

    'hyperbolic formula calculating qa
    Public Function calcQa(ByVal sigma1 As Double)
        ' Example: sigma1 = -100, sinphi = 0.5, co = 0 and Rf = 0.9 give 2*50/(0.5*0.9), about
        ' 222.2.
        calcQa = 2.0 * (-sigma1 * sinphi + co * cosphi) / (1.0 - sinphi) / Rf
    End Function

    'mohr coulomb check for yielding
    Public Function isYieldingMC(ByVal s1 As Double, ByVal s3 As Double) As Boolean
        ' Example: sinphi = 0.5 and co = 0 with s1 = -50 and s3 = -150 give 100 - 100 = 0, which
        ' is not yielding; s3 = -200 gives 150 - 125 = 25, which yields.
        Dim a As Double = s1 - s3 + (s1 + s3) * sinphi - 2.0 * cosphi * co
        Dim relYield = a
        If (co <> 0.0) Then
            relYield = relYield / Math.Abs(co)
        End If
        If relYield > tol Then
            Return True
        Else
            Return False
        End If
    End Function
    'given principal stress return the value after mohr coulomb return
    Public Sub returnMC(ByVal s1tr As Double, ByVal s2tr As Double, ByVal s3tr As Double, ByRef s1 As Double, ByRef s2 As Double, ByRef s3 As Double, ByRef pntrial As Double)
        'return on MC

        Dim Fs As Double = s1tr - s3tr + (s1tr + s3tr) * sinphi - 2.0 * cosphi * co


        ' Multiplier of the single-plane return: the trial function value divided by the drop in
        ' that function per unit multiplier.
        dg = Fs / (4.0 * G * (1.0 + sinphi * sinpsi / 3.0) + 4.0 * K * sinphi * sinpsi)

        Dim p1, p2, p3 As Double

        ' The signs are chosen for s2 + p2*dg and s3 + p3*dg below, unlike returnhardening, which
        ' subtracts all three.
        p1 = 2.0 * (G) * (1.0 + sinpsi / 3.0) + 2.0 * K * sinpsi
        p2 = (4.0 * G / 3.0 - 2.0 * K) * sinpsi
        p3 = 2.0 * G * (1.0 - sinpsi / 3.0) - 2.0 * K * sinpsi

        s1 = s1tr - p1 * dg
        s2 = s2tr + p2 * dg
        s3 = s3tr + p3 * dg

        Dim rati As Double = Math.Max(Math.Max(Math.Abs(s1), Math.Abs(s2)), Math.Abs(s3)) * 0.000001
        ' If order survives the single-plane return the result is final and state 3 is recorded.
        If (s1 + rati >= s2 And s2 + rati >= s3) Then
            'state apex
            state = 3
        Else
            ' Same edge test as in returnhardening, but with the material sinpsi.
            If (s1tr * (1 - sinpsi) - 2.0 * s2tr + s3tr * (1 + sinpsi)) >= 0.0 Then
                right = True
            Else
                right = False
            End If

            ' dg is cleared before the two-surface solve, which recomputes it.
            dg = 0
            Dim Cf, Dpsi As Double
            If right Then
                ' On the right edge the second plane pairs s1 with s2; on the left it pairs s2
                ' with s3.
                Cf = s1tr - s2tr + (s1tr + s2tr) * sinphi
                Dpsi = 2.0 * G * (1.0 + sinphi + sinpsi - sinphi * sinpsi / 3.0) + 4.0 * K * sinphi * sinpsi
            Else
                Cf = s2tr - s3tr + (s2tr + s3tr) * sinphi
                Dpsi = 2.0 * G * (1.0 - sinphi - sinpsi - sinphi * sinpsi / 3.0) + 4.0 * K * sinphi * sinpsi
            End If
            ' Bf is the trial value of the second plane's function.
            Dim Bf As Double = Cf - 2.0 * cosphi * co
            Dim Aa = 4.0 * G * (1.0 + sinphi * sinpsi / 3.0) + 4.0 * K * sinphi * sinpsi

            ' Cramer's rule for [Aa Dpsi; Dpsi Aa][dg; dgb] = [Fs; Bf]. Example: Aa = 4, Dpsi = 2,
            ' Fs = 6 and Bf = 3 give a determinant of 12, dg = 2 - 0.5 = 1.5 and dgb = -1 + 1 = 0.
            dg = (Aa / (Aa ^ 2.0 - Dpsi ^ 2.0)) * Fs - (Dpsi / (Aa ^ 2.0 - Dpsi ^ 2.0)) * Bf
            dgb = (-Dpsi / (Aa ^ 2.0 - Dpsi ^ 2.0)) * Fs + (Aa / (Aa ^ 2.0 - Dpsi ^ 2.0)) * Bf
            If right Then
                ' Each multiplier applies its own plane's flow, with p2 and p3 swapped for the
                ' second plane because that plane's roles of s2 and s3 are exchanged.
                s1 = s1tr - p1 * (dg + dgb)
                s2 = s2tr + p2 * dg + p3 * dgb
                s3 = s3tr + p3 * dg + p2 * dgb
            Else
                ' On the left edge the roles of s1 and s2 are exchanged for the second plane.
                s1 = s1tr - p1 * (dg) + p2 * (dgb)
                s2 = s2tr + p2 * (dg) - p1 * (dgb)
                s3 = s3tr + p3 * (dg + dgb)
            End If

            rati = Math.Max(Math.Max(Math.Abs(s1), Math.Abs(s2)), Math.Abs(s3)) * 0.000001
            ' An ordered two-plane result gives state 4; otherwise the stress goes to the apex
            ' with state 5.
            If (s1 + rati >= s2 And s2 + rati >= s3) Then
                'state Edge
                state = 4
            Else
                ' sinphi = 0 makes cot(phi) infinite; these messages only warn, and execution
                ' continues into the apex formulas.
                If (sinphi = 0) Then
                    MsgBox("apex return not possible.")
                End If
                If (sinpsi = 0) Then
                    MsgBox("apex return not possible.")
                End If
                'state apex
                state = 5
                ' The apex stress is co*cot(phi) in all three directions.
                s1 = cosphi / sinphi * co
                s2 = cosphi / sinphi * co
                s3 = cosphi / sinphi * co
                ' dg follows from the volumetric gap between pntrial and the apex, divided by K.
                dg = (-cosphi / sinphi * co + pntrial) / K
            End If

        End If
    End Sub

    'check for yielding of cap
    Public Function isYieldingCAP(ByVal s1 As Double, ByVal s2 As Double, ByVal s3 As Double, ByVal pc As Double) As Boolean
        ' Cap function with deviator measure s3 + (dcap - 1)*s2 - dcap*s1 and mean stress p,
        ' tested against pc with the same tolerance rule as the other yield tests.
        Dim a As Double = yieldingFunctionCAP(s3 + (dcap - 1.0) * s2 - dcap * s1, (s1 + s2 + s3) / 3.0, pc)
        Dim relYield As Double
        relYield = a
        If (co <> 0.0) Then
            relYield = relYield / Math.Abs(co)
        End If

        If relYield > tol Then
            Return True
        Else
            Return False
        End If
    End Function

    'given principal stress return the stress after cap yielding and return
    Public Function returnCAP(ByVal s1tr As Double, ByVal s2tr As Double, ByVal s3tr As Double, ByRef s1 As Double, ByRef s2 As Double, ByRef s3 As Double, ByVal sinpsiM As Double, ByRef pntrial As Double) As Boolean
        ' Returns stresses onto the cap and sets state 1 or 2. False means a multiplier was NaN or
        ' negative, and then the output stresses may be incomplete.
        Dim d, m As Double
        'abar is like an integrand for smooth return
        Dim abar = s3tr + (dcap - 1.0) * s2tr - dcap * s1tr
        'smooth return
        'secant solution
        dg = SmoothCAP(s1tr, s2tr, s3tr, abar, pntrial)
        ' SmoothCAP searches only the interval 0 to 1, so this guard catches a failed search.
        If (Double.IsNaN(dg) Or dg < 0.0) Then
            'use a simple integration technique
            Return False
        Else
            'from the smooth return pass to the hydrostatic one
            'deviatoric stress:
            d = abar / (1.0 + 4 * G / Mcap ^ 2.0 * (dg) * (dcap ^ 2.0 + (dcap - 1.0) ^ 2 + 1.0))
            'hydrostatic stress
            m = (pntrial) / (1.0 + K * 2.0 * (dg))
            'updating values
            s1 = s1tr + 4 * G / Mcap ^ 2.0 * (dg) * (dcap) * d - K * 2.0 * (dg) * (m)
            ' Each principal stress moves by its weight (dcap, dcap - 1 or 1) times the shrunk
            ' deviator d = abar/(1 + ...) and by the hydrostatic term with m = pntrial/(1 +
            ' 2K*dg); s1 takes the opposite sign because it enters abar with -dcap.
            s2 = s2tr - 4 * G / Mcap ^ 2.0 * (dg) * (dcap - 1) * d - K * 2.0 * (dg) * (m)
            s3 = s3tr - 4 * G / Mcap ^ 2.0 * (dg) * (d) - K * 2.0 * (dg) * (m)
            ' The cap grows with the hydrostatic part of the return, scaled by Hcap and the
            ' stress-dependent Hccap.
            pctemp = pc + Hcap * Hccap * 2.0 * (m) * (dg)

            ' Zero stresses are skipped here, as in returnhardening's check.
            If unittest Then
                If (Not s1 = 0 And Not s2 = 0 And Not s3 = 0 And isYieldingCAP(s1, s2, s3, pctemp)) Then
                    MsgBox("unit test: cap smooth return error.")
                End If
            End If

            ' Computes an analytic and a finite-difference cap gradient at the returned stress; it
            ' changes no fields and none of the caller's values.
            unitTestGradientCap(s1, s2, s3)

            ' Same relative ordering slack of 1e-6 of the largest magnitude as in the other
            ' returns.
            Dim rati As Double = Math.Max(Math.Max(Math.Abs(s1), Math.Abs(s2)), Math.Abs(s3)) * 0.000001
            If (s1 + rati >= s2 And s2 + rati >= s3) Then
                state = 1
            Else
                'along Cap either left or Right return is necesarry
                If (s1tr * (1 - sinpsiM) - 2.0 * s2tr + s3tr * (1 + sinpsiM)) >= 0.0 Then
                    right = True
                Else
                    right = False
                End If
                If (right) Then
                    ' Cap deviator measure with s2 and s3 exchanged, for the second cap surface on
                    ' the right edge.
                    Dim memory As Double = s2tr + (dcap - 1.0) * s3tr - dcap * s1tr
                    Dim s33 As Double = rightedgeCAP(s1tr, s2tr, s3tr, abar, memory, pntrial)

                    ' These checks run whatever unittest holds and show a message box when the
                    ' stress still lies outside the cap.
                    If isYieldingCAP(s1, s2, s3, pctemp) Then
                        MsgBox("unit test: hardening cap right edge return error.")
                    End If
                    If isYieldingCAP(s1, s3, s2, pctemp) Then
                        MsgBox("unit test: hardening cap right edge return error.")
                    End If
                Else
                    ' Cap deviator measure with s1 and s2 exchanged, for the second surface on the
                    ' left edge.
                    Dim memory As Double = s3tr + (dcap - 1.0) * s1tr - dcap * s2tr
                    Dim dlb, db As Double
                    ' The returned root goes to dlb and the ByRef output, the second multiplier
                    ' du*root + db, goes to db.
                    dlb = leftedgeCAP(s1tr, s2tr, s3tr, abar, memory, pntrial, db)

                    If Double.IsNaN(dlb) Then
                        'something wrong, using basic return mapping
                        Return False
                    ElseIf dlb < 0.0 Then
                        'something wrong, using basic return mapping
                        Return False
                    End If
                    If Double.IsNaN(db) Then
                        'something wrong, using basic return mapping
                        Return False
                    ElseIf db < 0.0 Then
                        'something wrong, using basic return mapping
                        Return False
                    End If
                    'from the left edge smooth return pass to the hydrostatic one
                    'deviatoric stress:
                    d = abar / (1.0 + 4 * G / Mcap ^ 2.0 * ((dlb) * (dcap ^ 2.0 + (dcap - 1.0) ^ 2 + 1.0) + (db) * (1 - 2.0 * dcap * (dcap - 1))))
                    'hydrostatic stress
                    m = (pntrial) / (1.0 + K * 2.0 * ((dlb) + (db)))
                    'updating values
                    s1 = s1tr + 4 * G / Mcap ^ 2.0 * ((dlb) * (dcap) - (db) * (dcap - 1)) * d - K * 2.0 * ((dlb) + (db)) * (m)
                    ' Both multipliers shrink the deviator and the hydrostatic part together; db
                    ' carries weights exchanged between s1 and s2.
                    s2 = s2tr - 4 * G / Mcap ^ 2.0 * ((dlb) * (dcap - 1) - (db) * (dcap)) * d - K * 2.0 * ((dlb) + (db)) * (m)
                    s3 = s3tr - 4 * G / Mcap ^ 2.0 * ((dlb) + (db)) * (d) - K * 2.0 * ((dlb) + (db)) * (m)
                    ' Cap growth uses the sum of both multipliers.
                    pctemp = pc + Hcap * Hccap * 2.0 * (m) * ((dlb) + (db))
                    '''''''''''''''''''''''''''''''''
                    If isYieldingCAP(s1, s2, s3, pctemp) Then
                        ' Message box shown when the left-edge result still lies outside the cap,
                        ' in either s1-s2 order; the unittest flag does not gate it.
                        MsgBox("unit test: hardening cap left edge return error.")
                    End If
                    If isYieldingCAP(s2, s1, s3, pctemp) Then
                        MsgBox("unit test: hardening cap left edge return error.")
                    End If
                End If
                '
                'end of return now checks for yielding after Cap return if any
                '
                rati = Math.Max(Math.Max(Math.Abs(s1), Math.Abs(s2)), Math.Abs(s3)) * 0.000001
                ' An ordered result gives state 2; otherwise state keeps the value it had before
                ' this check.
                If ((s1 + rati >= s2 And s2 + rati >= s3)) Then
                    'state smooth after Cap
                    state = 2
                Else
                    'state Apex is the result
                End If
            End If
            ' True is returned whenever the smooth multiplier was valid, even if a right-edge
            ' branch was taken.
            Return True
        End If
    End Function

    'smooth part of the cap hardeningion nul al bordo del cap dq=qc,dp=pc
    Public Function SmoothCAP(ByVal s1tr As Double, ByVal s2tr As Double, ByVal s3tr As Double, ByVal qntrial As Double, ByVal pntrial As Double) As Double
        ' Substituting d = abar/(1 + qan*dg), m = p/(1 + fo*dg) and pc + e*m*dg into the cap
        ' function and clearing both denominators gives a quartic in dg.
        Dim a, b, c, fo, d, e, f As Double
        Dim dq, qan, dp, Dpc, i As Double
        dq = qntrial
        ' qan is the deviator shrink rate 4G/Mcap^2 times the sum of the squared weights dcap^2 +
        ' (dcap - 1)^2 + 1.
        qan = 4 * G / Mcap ^ 2.0 * (dcap ^ 2.0 + (dcap - 1.0) ^ 2 + 1.0)
        dp = pntrial
        fo = 2.0 * K
        Dpc = pc
        e = Hcap * Hccap * 2.0
        ' i is the sum fo*pc + dp*e that appears in the expansion; the quartic below is written
        ' out term by term.
        i = fo * Dpc + dp * e
        a = Mcap ^ 2.0 * (-qan ^ 2.0 * dp ^ 2 * e ^ 2 - 2.0 * qan ^ 2 * dp * fo * Dpc * e - qan ^ 2.0 * fo ^ 2 * Dpc ^ 2)
        b = Mcap ^ 2.0 * (-2.0 * qan ^ 2 * dp * Dpc * e - 2.0 * qan ^ 2 * fo * Dpc ^ 2 - 2.0 * qan * dp ^ 2 * e ^ 2 - 4.0 * qan * dp * fo * Dpc * e - 2.0 * qan * fo ^ 2 * Dpc ^ 2)
        c = Mcap ^ 2.0 * (-qan ^ 2.0 * Dpc ^ 2 + qan ^ 2.0 * dp ^ 2.0 - 4.0 * qan * dp * Dpc * e - 4 * qan * fo * Dpc ^ 2 - dp ^ 2.0 * e ^ 2 - 2.0 * dp * fo * Dpc * e - fo ^ 2 * Dpc ^ 2) + dq ^ 2 * fo ^ 2
        d = Mcap ^ 2.0 * (2.0 * qan * dp ^ 2 - 2.0 * qan * Dpc ^ 2 - 2.0 * dp * Dpc * e - 2.0 * fo * Dpc ^ 2) + 2.0 * dq ^ 2 * fo
        ' The constant term equals Mcap^2 times the cap function at the trial stress, so a trial
        ' stress inside the cap makes it negative.
        f = Mcap ^ 2.0 * dp ^ 2 - Mcap ^ 2.0 * Dpc ^ 2 + dq ^ 2
        'scale data before solving to increase precision
        '
        Dim eminv As Double = 1.0
        b = b / eminv
        c = c / eminv
        d = d / eminv
        f = f / eminv
        a = a / eminv

        Dim funzA, derA As Func(Of Double, Double)
        '
        'calculate first with newton
        funzA = Function(x) a * x ^ 4.0 + b * x ^ 3.0 + c * x ^ 2.0 + d * x + f
        derA = Function(x) ((4 * a * x ^ 3.0 + 3 * b * x ^ 2.0 + 2 * c * x + d))

        ' MathNet's RobustNewtonRaphson looks for a root between 0 and 1 to accuracy 1e-8, with at
        ' most 1000 iterations and 20 subdivisions, so any multiplier above 1 is outside its
        ' search range.
        Return RobustNewtonRaphson.FindRoot(funzA, derA, 0, 1.0, 0.00000001, 1000, 20)
    End Function


    ''' <summary>
    ''' Compares the analytic gradient of the cap function with forward differences at the given
    ''' stress; the results stay in locals.
    ''' </summary>
    Sub unitTestGradientCap(ByRef s1 As Double, ByRef s2 As Double, ByRef s3 As Double)
        Dim abar = s3 + (dcap - 1.0) * s2 - dcap * s1
        Dim dpa = (s1 + s2 + s3) / 3
        Dim grad(2), grad2(2) As Double

        ' Analytic derivatives with respect to s1, s2 and s3: each weight (-dcap, dcap - 1, 1)
        ' times abar/Mcap^2 plus p/3, doubled.
        grad(0) = (-dcap * abar / Mcap ^ 2.0 + dpa / 3) * 2
        grad(1) = ((dcap - 1.0) * abar / Mcap ^ 2.0 + dpa / 3) * 2
        grad(2) = (abar / Mcap ^ 2.0 + dpa / 3) * 2
        ' Forward-difference step of 1e-12 applied to one stress at a time.
        Dim dp As Double = 0.000000000001
        Dim cap0 As Double = yieldingFunctionCAP(s3 + (dcap - 1.0) * s2 - dcap * s1, (s1 + s2 + s3) / 3, pc)
        Dim cap1 As Double = yieldingFunctionCAP(s3 + (dcap - 1.0) * s2 - dcap * (s1 + dp), (s1 + dp + s2 + s3) / 3, pc)
        grad2(0) = (cap1 - cap0) / (dp)
        cap0 = yieldingFunctionCAP(s3 + (dcap - 1.0) * s2 - dcap * s1, (s1 + s2 + s3) / 3, pc)
        cap1 = yieldingFunctionCAP(s3 + (dcap - 1.0) * (s2 + dp) - dcap * s1, (s1 + dp + s2 + s3) / 3, pc)
        grad2(1) = (cap1 - cap0) / (dp)

        cap0 = yieldingFunctionCAP(s3 + (dcap - 1.0) * s2 - dcap * s1, (s1 + s2 + s3) / 3, pc)
        cap1 = yieldingFunctionCAP(s3 + dp + (dcap - 1.0) * s2 - dcap * s1, (s1 + dp + s2 + s3) / 3, pc)
        grad2(2) = (cap1 - cap0) / (dp)

    End Sub

    'calculate trial stress return for the left edge
    Public Function leftedgeCAP(ByVal s1tr As Double, ByVal s2tr As Double, ByVal s3tr As Double, ByVal qntrial1 As Double, ByVal qntrial2 As Double, ByVal pntrial As Double, ByRef dlb As Double) As Double
        ' di lavoro
        Dim a, b, c, d, e, f1, dpc, k1, k2 As Double
        Dim funzA, derA As Func(Of Double, Double)
        'abar is like an integrand for smooth return
        Dim qc = 1.0 + (dcap - 1.0) ^ 2 + dcap ^ 2
        ' qc is the sum of the squared weights of one cap surface, and dc is the cross product of
        ' the weights of the two surfaces.
        Dim dc = 1.0 - 2.0 * dcap * (dcap - 1.0)
        ' The second multiplier is written as du times the first plus db, which reduces the two
        ' cap conditions to one quartic.
        Dim du = (dc * qntrial1 - qc * qntrial2) / (dc * qntrial2 - qc * qntrial1)
        Dim db = (qntrial1 - qntrial2) / (dc * qntrial2 - qc * qntrial1) / (4.0 * G / Mcap ^ 2.0)
        ' aa1 and aa2 describe the shrunk deviator, and a3 and b2 the shrunk mean stress, as
        ' linear functions of the first multiplier.
        Dim aa1 = qntrial1 / (1.0 + 4 * G / Mcap ^ 2.0 * dc * db)
        Dim aa2 = (4 * G / Mcap ^ 2.0 * (qc + dc * du)) / (1.0 + 4 * G / Mcap ^ 2.0 * dc * db)
        Dim a3 = pntrial / (1.0 + K * 2.0 * db)
        Dim b2 = 2.0 * K * (qc + dc * du) / (1.0 + K * 2.0 * db)
        ' pc is read from the committed field.
        dpc = pc
        e = Hcap * Hccap * 2.0
        ' k1 and k2 give the total multiplier, first plus second, as k1 times the first plus k2.
        k1 = 1.0 + du
        k2 = db
        'quartic equation
        'A is the first value
        '
        a = -Mcap ^ 2.0 * aa2 ^ 2.0 * a3 ^ 2.0 * e ^ 2.0 * k1 ^ 2.0 - 2.0 * Mcap ^ 2.0 * aa2 ^ 2.0 * a3 * b2 * dpc * e * k1 - Mcap ^ 2.0 * aa2 ^ 2.0 * b2 ^ 2.0 * dpc ^ 2.0
        b = -2.0 * Mcap ^ 2.0 * aa2 * b2 ^ 2.0 * dpc ^ 2.0 - 4.0 * Mcap ^ 2.0 * aa2 * a3 * b2 * dpc * e * k1 - 2.0 * Mcap ^ 2.0 * aa2 * a3 ^ 2.0 * e ^ 2.0 * k1 ^ 2.0 - 2.0 * Mcap ^ 2.0 * aa2 ^ 2.0 * a3 ^ 2.0 * e ^ 2.0 * k1 * k2 - 2.0 * Mcap ^ 2.0 * aa2 ^ 2.0 * a3 * b2 * dpc * e * k2 - 2.0 * Mcap ^ 2.0 * aa2 ^ 2.0 * a3 * dpc * e * k1 - 2.0 * Mcap ^ 2.0 * aa2 ^ 2.0 * b2 * dpc ^ 2.0
        c = -Mcap ^ 2.0 * b2 ^ 2.0 * dpc ^ 2.0 - 2.0 * Mcap ^ 2.0 * a3 * b2 * dpc * e * k1 - Mcap ^ 2.0 * a3 ^ 2.0 * e ^ 2.0 * k1 ^ 2.0 - 4.0 * Mcap ^ 2.0 * aa2 * b2 * dpc ^ 2.0 - 4.0 * Mcap ^ 2.0 * aa2 * a3 * dpc * e * k1 - 4.0 * Mcap ^ 2.0 * aa2 * a3 * b2 * dpc * e * k2 - 4.0 * Mcap ^ 2.0 * aa2 * a3 ^ 2.0 * e ^ 2.0 * k1 * k2 - Mcap ^ 2.0 * aa2 ^ 2.0 * dpc ^ 2.0 + aa1 ^ 2.0 * b2 ^ 2.0 + Mcap ^ 2.0 * aa2 ^ 2.0 * a3 ^ 2.0 - Mcap ^ 2.0 * aa2 ^ 2.0 * a3 ^ 2.0 * e ^ 2.0 * k2 ^ 2.0 - 2.0 * Mcap ^ 2.0 * aa2 ^ 2.0 * a3 * dpc * e * k2
        d = -2.0 * Mcap ^ 2.0 * b2 * dpc ^ 2.0 - 2.0 * Mcap ^ 2.0 * a3 * dpc * e * k1 - 2.0 * Mcap ^ 2.0 * a3 * b2 * dpc * e * k2 - 2.0 * Mcap ^ 2.0 * a3 ^ 2.0 * e ^ 2.0 * k1 * k2 - 2.0 * Mcap ^ 2.0 * aa2 * dpc ^ 2.0 - 4.0 * Mcap ^ 2.0 * aa2 * a3 * dpc * e * k2 - 2.0 * Mcap ^ 2.0 * aa2 * a3 ^ 2.0 * e ^ 2.0 * k2 ^ 2.0 + 2.0 * aa1 ^ 2.0 * b2 + 2.0 * Mcap ^ 2.0 * aa2 * a3 ^ 2.0
        ' The constant term reduces to the cap function at zero first multiplier, scaled by Mcap^2
        ' and including the db shift.
        f1 = -Mcap ^ 2.0 * dpc ^ 2.0 + aa1 ^ 2.0 + Mcap ^ 2.0 * a3 ^ 2.0 - Mcap ^ 2.0 * a3 ^ 2.0 * e ^ 2.0 * k2 ^ 2.0 - 2.0 * Mcap ^ 2.0 * a3 * dpc * e * k2
        'scale data before solving to increase precision
        '
        Dim eminv As Double = 1.0
        b = b / eminv
        c = c / eminv
        d = d / eminv
        f1 = f1 / eminv
        a = a / eminv
        '
        funzA = Function(x) a * x ^ 4.0 + b * x ^ 3.0 + c * x ^ 2.0 + d * x + f1
        derA = Function(x) (4 * a * x ^ 3.0 + 3 * b * x ^ 2.0 + 2 * c * x + d)

        ' Same search range and settings as SmoothCAP.
        Dim flb As Double = RobustNewtonRaphson.FindRoot(funzA, derA, 0, 1.0, 0.00000001, 1000, 20)
        ' The second multiplier is recovered from the found root and returned through the ByRef
        ' argument.
        dlb = du * flb + db
        Return flb

    End Function

    'calculate trial stress return for the right edge
    Public Function rightedgeCAP(ByVal s1tr As Double, ByVal s2tr As Double, ByVal s3tr As Double, ByVal qntrial1 As Double, ByVal qntrial2 As Double, ByVal pntrial As Double) As Double
        ' di lavoro
        Dim a, b, c, d, e, f1, dpc, k1, k2 As Double
        Dim funzA, derA As Func(Of Double, Double)

        ' Same construction as leftedgeCAP, with the right-edge measure in qntrial2; only the root
        ' is returned.
        Dim qc = 1.0 + (dcap - 1.0) ^ 2 + dcap ^ 2
        Dim dc = 1.0 - 2.0 * dcap * (dcap - 1.0)
        Dim du = (dc * qntrial1 - qc * qntrial2) / (dc * qntrial2 - qc * qntrial1)
        Dim db = (qntrial1 - qntrial2) / (dc * qntrial2 - qc * qntrial1) / (4.0 * G / Mcap ^ 2.0)
        Dim aa1 = qntrial1 / (1.0 + 4 * G / Mcap ^ 2.0 * dc * db)
        Dim aa2 = (4 * G / Mcap ^ 2.0 * (qc + dc * du)) / (1.0 + 4 * G / Mcap ^ 2.0 * dc * db)
        Dim a3 = pntrial / (1.0 + K * 2.0 * db)
        Dim b2 = 2.0 * K * (qc + dc * du) / (1.0 + K * 2.0 * db)
        dpc = pc
        e = Hcap * Hccap * 2.0
        k1 = 1.0 + du
        k2 = db
        'quartic equation
        'A is the first value
        '
        a = -Mcap ^ 2.0 * aa2 ^ 2.0 * a3 ^ 2.0 * e ^ 2.0 * k1 ^ 2.0 - 2.0 * Mcap ^ 2.0 * aa2 ^ 2.0 * a3 * b2 * dpc * e * k1 - Mcap ^ 2.0 * aa2 ^ 2.0 * b2 ^ 2.0 * dpc ^ 2.0
        b = -2.0 * Mcap ^ 2.0 * aa2 * b2 ^ 2.0 * dpc ^ 2.0 - 4.0 * Mcap ^ 2.0 * aa2 * a3 * b2 * dpc * e * k1 - 2.0 * Mcap ^ 2.0 * aa2 * a3 ^ 2.0 * e ^ 2.0 * k1 ^ 2.0 - 2.0 * Mcap ^ 2.0 * aa2 ^ 2.0 * a3 ^ 2.0 * e ^ 2.0 * k1 * k2 - 2.0 * Mcap ^ 2.0 * aa2 ^ 2.0 * a3 * b2 * dpc * e * k2 - 2.0 * Mcap ^ 2.0 * aa2 ^ 2.0 * a3 * dpc * e * k1 - 2.0 * Mcap ^ 2.0 * aa2 ^ 2.0 * b2 * dpc ^ 2.0
        c = -Mcap ^ 2.0 * b2 ^ 2.0 * dpc ^ 2.0 - 2.0 * Mcap ^ 2.0 * a3 * b2 * dpc * e * k1 - Mcap ^ 2.0 * a3 ^ 2.0 * e ^ 2.0 * k1 ^ 2.0 - 4.0 * Mcap ^ 2.0 * aa2 * b2 * dpc ^ 2.0 - 4.0 * Mcap ^ 2.0 * aa2 * a3 * dpc * e * k1 - 4.0 * Mcap ^ 2.0 * aa2 * a3 * b2 * dpc * e * k2 - 4.0 * Mcap ^ 2.0 * aa2 * a3 ^ 2.0 * e ^ 2.0 * k1 * k2 - Mcap ^ 2.0 * aa2 ^ 2.0 * dpc ^ 2.0 + aa1 ^ 2.0 * b2 ^ 2.0 + Mcap ^ 2.0 * aa2 ^ 2.0 * a3 ^ 2.0 - Mcap ^ 2.0 * aa2 ^ 2.0 * a3 ^ 2.0 * e ^ 2.0 * k2 ^ 2.0 - 2.0 * Mcap ^ 2.0 * aa2 ^ 2.0 * a3 * dpc * e * k2
        d = -2.0 * Mcap ^ 2.0 * b2 * dpc ^ 2.0 - 2.0 * Mcap ^ 2.0 * a3 * dpc * e * k1 - 2.0 * Mcap ^ 2.0 * a3 * b2 * dpc * e * k2 - 2.0 * Mcap ^ 2.0 * a3 ^ 2.0 * e ^ 2.0 * k1 * k2 - 2.0 * Mcap ^ 2.0 * aa2 * dpc ^ 2.0 - 4.0 * Mcap ^ 2.0 * aa2 * a3 * dpc * e * k2 - 2.0 * Mcap ^ 2.0 * aa2 * a3 ^ 2.0 * e ^ 2.0 * k2 ^ 2.0 + 2.0 * aa1 ^ 2.0 * b2 + 2.0 * Mcap ^ 2.0 * aa2 * a3 ^ 2.0
        f1 = -Mcap ^ 2.0 * dpc ^ 2.0 + aa1 ^ 2.0 + Mcap ^ 2.0 * a3 ^ 2.0 - Mcap ^ 2.0 * a3 ^ 2.0 * e ^ 2.0 * k2 ^ 2.0 - 2.0 * Mcap ^ 2.0 * a3 * dpc * e * k2
        'scale data before solving to increase precision
        '
        Dim eminv As Double = 1.0
        b = b / eminv
        c = c / eminv
        d = d / eminv
        f1 = f1 / eminv
        a = a / eminv
        '
        funzA = Function(x) a * x ^ 4 + b * x ^ 3 + c * x ^ 2 + d * x + f1
        derA = Function(x) (4 * a * x ^ 3 + 3 * b * x ^ 2 + 2 * c * x + d)
        ' Same search range and settings as SmoothCAP.
        Return RobustNewtonRaphson.FindRoot(funzA, derA, 0, 1.0, 0.00000001, 1000, 20)

    End Function

    'yielding function of the cap
    Public Function yieldingFunctionCAP(ByVal q As Double, ByVal p As Double, ByVal pc As Double) As Double
        ' Example: q = 0 with p = pc = -100 gives 0, a point on the cap; a more negative p gives a
        ' positive value.
        yieldingFunctionCAP = q ^ 2.0 / (Mcap ^ 2.0) + p ^ 2.0 - pc ^ 2.0
    End Function

    'calculate enpirical constants for cap
    Public Function CalcHccap(ByVal s1 As Double)
        ' Same power law as CalcE50 without a reference modulus, so it returns the dimensionless
        ' stress factor alone.
        CalcHccap = ((sinphi * Math.Max(-s1, 0.1 * sigmaref) + co * cosphi) / (sinphi * sigmaref + co * cosphi)) ^ m
    End Function

    'check state
    Public Overrides Function StateLocation()
        ' Maps state to the reported code: 3 -> 1, 4 -> 2, 5 -> 3, 1 -> 4, 2 -> 5; elastic points
        ' and any other state give 0.
        If IsYielded Then
            If state = 3 Then
                Return 1
            Else
                If state = 4 Then
                    Return 2
                Else
                    If state = 5 Then
                        Return 3
                    Else
                        If state = 1 Then
                            Return 4
                        Else
                            If state = 2 Then
                                Return 5
                            Else
                                Return 0
                            End If
                        End If
                    End If
                End If
            End If
        Else
            Return 0
        End If
    End Function
#End Region

#Region "core functions"

    Public Function CopyMat()
        ' The copy is built from the constructor parameters, so it takes the current co and phi
        ' but starts with fsCurrent = 1, zero stresses and strains, gp = 0 and empty history.
        Dim aa As New hardeningSmallStrain(Me.MATid, Me.E50ref, Me.Eurref, Me.G0ref, Me.Gamma07, Me.m, Me.sigmaref, Me.v, Me.co, Me.phi, Me.psi, Me.Kw)
        Return aa
    End Function


    'get current tensor gided in array form
    Public Overrides Function getStress()
        ' Returns the committed array itself rather than a clone, so writes by the caller change
        ' the material state; getetot returns a copy instead.
        Return Me.stot
    End Function

    'impose a stress state.
    Public Overrides Sub imposeStressStatePlainStrain(ByRef Sxx As Double, ByRef Syy As Double, ByRef Szz As Double, ByRef Sxy As Double)


        ' Imposes a stress and makes it admissible with the same yield logic as the stress calls.
        ' It commits stot, gp, pf, E50 and Eur directly, so no update() call is needed, and G0 and
        ' Hccap keep their previous values.
        Lastde(0) = 0.0
        Lastde(1) = 0.0
        Lastde(2) = 0.0

        Dim ActualStress(3) As Double
        ActualStress(0) = Sxx
        ActualStress(1) = Syy
        ActualStress(2) = Sxy
        ActualStress(3) = Szz
        ' Mean stress, passed as pntrial to the returns; with this argument it is a total stress.
        Dim pa = (Sxx + Syy + Szz) / 3.0
        'store it
        sstr(0) = ActualStress(0)
        ' sstr keeps the imposed stress so that a later tangent call reads it.
        sstr(1) = ActualStress(1)
        sstr(2) = ActualStress(2)
        sstr(3) = ActualStress(3)
        '----------------------------------------------------------------

        'determine principal coordinates of stress ------------------------
        '
        Dim psapp(2) As Double
        Dim pstrd(2, 1) As Double
        Dim spdev As Boolean
        'write strain tensor
        spec2D(ActualStress(0), ActualStress(1), ActualStress(2), psapp, pstrd, spdev)
        '
        psapp(2) = ActualStress(3)

        'plastic trial stress
        Dim iA, iB, iC As Integer
        Dim sigma1, sigma2, sigma3 As Double
        ' Principal slots as in CalculationSnPlaneStrain, with slot 2 holding szz.
        findPrincCoordinates(iA, iB, iC, sigma1, sigma2, sigma3, psapp)

        'check if psip2 is needed
        Dim lela, lemu As Double
        ' Mobilised ratio taken from the previously committed stot, indexed by the principal slots
        ' of the imposed stress.
        lela = (stot(iA) - stot(iB)) * sinphi / (-sinphi * (stot(iA) + stot(iB)) + 2.0 * co * cosphi + 0.0000001)
        lemu = (sinphi - sinpsi) / (1.0 - sinphi * sinpsi)
        'correct for numerical oscillations
        Dim mubar As Double = Math.Sin(10.0 / 180.0 * Math.PI)
        ' mubar is sin(10 degrees), about 0.174, and acts as the lower bound of the dilatancy used
        ' here.
        Dim mumax As Double = mubar
        If (lela >= lemu) Then
            ' Example: sinphi = 0.5 and sinpsi = 0.2 give lemu = 0.333; lela = 0.6 gives 0.267/0.8
            ' = 0.333, the min with sinpsi gives 0.2, and the max with 0.174 keeps 0.2.
            mumax = Math.Max(Math.Min(sinpsi, (lela - lemu) / (1.0 - lela * lemu)), mubar)
        End If
        ' The result never exceeds sinphi.
        mumax = Math.Min(mumax, sinphi)

        'check if it is yielding after fictitious clay is elimiinated
        Dim s1Affected, s2Affected, s3Affected As Double
        ' RelaxationCoef = 1 is passed as hi, so hardening is not scaled while a stress is
        ' imposed.
        Dim RelaxationCoef = 1.0
        Dim s1NeededForIntesection As Double
        If (isYieldingHardening(sigma1, sigma2, sigma3, gp)) Then
            ' Inside Mohr-Coulomb but beyond the hardening surface, the stress is kept and gp is
            ' set so that the surface passes through it.
            If ((sigma1 - sigma3 + (sigma1 + sigma3) * sinphi - 2.0 * cosphi * co) < (tol)) Then
                'reduce fictitious clay to intersect 
                s1Affected = sigma1
                s2Affected = sigma2
                s3Affected = sigma3

                s1NeededForIntesection = calcQa(sigma1)
                Dim dgama As Double = sigma1 - sigma3

                ' gp is the hardening function without its gp term, which makes the function zero
                ' here. Example: qa = 200, q = 100, E50 = 10000 and Eur = 30000 give gp = 0.02 -
                ' 0.00667, about 0.0133.
                gptemp = s1NeededForIntesection / E50 * dgama / (s1NeededForIntesection - dgama) - 2.0 * dgama / Eur

                IsYielded = True
            Else
                Dim cyieldMessage As Boolean
                ' mumax replaces the mobilised dilatancy used by the stress calls.
                cyieldMessage = returnhardening(sigma1, sigma2, sigma3, s1Affected, s2Affected, s3Affected, mumax, pa, RelaxationCoef)
                ' Same Mohr-Coulomb fallback rule as in the stress calls.
                If ((Not cyieldMessage) Or (isYieldingMC(s1Affected, s3Affected) = True)) Then
                    'try first regular return
                    returnMC(sigma1, sigma2, sigma3, s1Affected, s2Affected, s3Affected, pa)
                    IsYielded = True
                Else
                    IsYielded = True
                End If
            End If
        Else
            If (isYieldingMC(sigma1, sigma3) = True) Then
                'try cap
                returnMC(sigma1, sigma2, sigma3, s1Affected, s2Affected, s3Affected, pa)
                IsYielded = True
            Else
                state = 0
                IsYielded = False
            End If
        End If

        'update deviatoric part of the stress
        If (IsYielded) Then
            Dim ptergxx As Double = (s1Affected + s2Affected + s3Affected) / 3.0
            If useS1dependency Then
                pftemp = s1Affected
            Else
                pftemp = (s1Affected + s2Affected + s3Affected) / 3.0
            End If

            ' Returned values go back to their original slots, as in CalculationSnPlaneStrain.
            psapp(iA) = s1Affected
            psapp(iB) = s3Affected
            psapp(iC) = s2Affected

            ' Written straight into the committed stress, not into stotTemp.
            stot(0) = psapp(0) * pstrd(0, 0) + psapp(1) * pstrd(0, 1)
            stot(1) = psapp(0) * pstrd(1, 0) + psapp(1) * pstrd(1, 1)
            stot(2) = psapp(0) * pstrd(2, 0) + psapp(1) * pstrd(2, 1)
            stot(3) = psapp(2)


            ' gptemp is committed even when only returnMC ran, so it then carries whatever value
            ' it held before.
            gp = gptemp
            SexcessPore = SexcessPoreTemp
            pf = pftemp

            ' Only E50 and Eur are refreshed from the new pf.
            E50 = CalcE50(pf)
            Eur = CalcEur(pf)

        Else

            If useS1dependency Then
                pftemp = sigma1
            Else
                pftemp = (sigma1 + sigma2 + sigma3) / 3.0
            End If

            state = 0

            ' An admissible imposed stress is stored unchanged.
            stot(0) = ActualStress(0)
            stot(1) = ActualStress(1)
            stot(2) = ActualStress(2)
            stot(3) = ActualStress(3)

            SexcessPore = SexcessPoreTemp
            pf = pftemp

            E50 = CalcE50(pf)
            Eur = CalcEur(pf)

        End If
    End Sub


    Public Overrides Sub changeMaterialsStrength(ByRef FS As Double)
        ' Strength is scaled relative to fsCurrent. Example: FS = 1.5 and then FS = 2 give co/1.5
        ' and then (co/1.5)*1.5/2 = co/2, with tan(phi) treated the same way.
        co = co * fsCurrent / FS
        phi = Math.Atan(Math.Tan(phi) * fsCurrent / FS)
        sinphi = Math.Sin(phi)
        cosphi = Math.Cos(phi)
        ' psi is not scaled; sinpsi is only recomputed from the unchanged psi.
        sinpsi = Math.Sin(psi)
        fsCurrent = FS

    End Sub

    'find the principal coordinates of the strain increment
    Public Sub findPrincCoordinates(ByRef ii As Integer, ByRef jj As Integer, ByRef mm As Integer, ByRef s1tr As Double, ByRef s2tr As Double, ByRef s3tr As Double, ByRef sp As Double())
        'determine principal coordinates of stress ------------------------
        '
        mm = 0
        ' Example: sp = {-10, -30, -20} gives ii = 0 (s1 = -10) and jj = 1 (s3 = -30), and then mm
        ' = 2 (s2 = -20).
        ii = 0
        jj = 0
        'find principal coordinates
        s1tr = sp(ii)
        s3tr = sp(jj)
        For i0 As Integer = 1 To 2
            ' >= and <= let a later index win ties; three equal values end with ii = jj = 2 and mm
            ' = 1.
            If (sp(i0) >= s1tr) Then
                ii = i0        'if s3<s2
                s1tr = sp(ii)
            End If
            If (sp(i0) <= s3tr) Then
                jj = i0        'then inverting
                s3tr = sp(jj)
            End If
        Next
        ' mm is the slot that is neither ii nor jj; it stays 0 when ii and jj are 1 and 2.
        If (ii <> 1 And jj <> 1) Then
            mm = 1
        End If
        If (ii <> 2 And jj <> 2) Then
            mm = 2
        End If
        s2tr = sp(mm)

    End Sub


    'extract principal states
    Public Sub spec2D(ByVal sx As Double, ByVal sy As Double, ByVal sxy As Double, ByRef sp As Double(), ByRef eigproj(,) As Double, ByRef repeat As Boolean)
        'performs the decomposition of a symmetric second order tensor Ts in a
        '%2D space into its spectral form:
        '%
        '%            Ts_22 = sp1*M1 + sp2*M2
        '%
        '%where sp1 and sp2 are the eigenvalues of Ts_22, M1=(n1)x(n1) and
        '%M2 are the projector operators; (n1) is the unit principal
        '%eigenvector associated with normal stress sp1, and the Voigt
        '%form is assumed for tensor Ts_22:
        '%
        '%            Ts_22 = [sx,sy,sxy]^T
        '%
        '%All the vectors are column vectors and SP is a row vector (sp1,sp2)
        '%
        Dim cppal As Double = sx + sy
        Dim B, tmxprd, normfct As Double
        '
        ' Compute normal stresses Sp(1,1), Sp(2,1) in the principal coordinate
        ' system
        '
        B = Math.Sqrt((sx - sy) ^ 2.0 + 4.0 * sxy ^ 2.0)
        ' Closed-form eigenvalues of the 2x2 symmetric tensor: (sx + sy +/- sqrt((sx - sy)^2 +
        ' 4*sxy^2))/2, with sp(0) >= sp(1).
        sp(0) = 0.5 * (cppal + B)
        sp(1) = 0.5 * (cppal - B)
        'check for coincident principal stresses
        tmxprd = sp(0) - sp(1)
        ' The eigenvalue gap is made relative to the larger magnitude; a zero tensor keeps a gap
        ' of zero and is treated as repeated.
        normfct = Math.Max(Math.Abs(sp(0)), Math.Abs(sp(1)))
        If (normfct <> 0.0) Then
            tmxprd = tmxprd / normfct
        End If
        ' A relative gap below 1e-5 would make the closed-form projectors divide by almost zero,
        ' so eigenvectors come from an eigen-decomposition instead.
        If (tmxprd < 0.00001) Then
            repeat = True
            'use jacobi for repeating eigenstates
            '
            Dim Mat As New DenseMatrix(2, 2)
            Mat(0, 0) = sx
            Mat(0, 1) = sxy
            Mat(1, 0) = sxy
            Mat(1, 1) = sy
            Dim evd1 As Evd(Of Double)

            ' MathNet's symmetric eigen-decomposition returns orthonormal eigenvectors as columns.
            evd1 = Mat.Evd(Symmetricity.Symmetric)
            Dim Mat2 As Matrix(Of Double) = evd1.EigenVectors

            ' Each projector is n(x)n in Voigt form: nx^2, ny^2 and nx*ny.
            eigproj(0, 0) = Mat2(0, 0) ^ 2.0
            eigproj(1, 0) = Mat2(1, 0) ^ 2.0
            eigproj(2, 0) = Mat2(0, 0) * Mat2(1, 0)
            eigproj(0, 1) = Mat2(0, 1) ^ 2
            eigproj(1, 1) = Mat2(1, 1) ^ 2
            eigproj(2, 1) = Mat2(0, 1) * Mat2(1, 1)
        Else

            repeat = False
            For i = 0 To 1
                tmxprd = sp(i) - cppal
                ' Projector (A - sp_j*I)/(sp_i - sp_j), since sp(i) - cppal equals -sp_j. Example:
                ' sx = 3, sy = 1, sxy = 0 give sp = (3, 1) and a first projector of (1, 0, 0).
                normfct = 1.0 / (sp(i) + tmxprd)
                eigproj(0, i) = normfct * (sx + tmxprd)
                eigproj(1, i) = normfct * (sy + tmxprd)
                eigproj(2, i) = normfct * sxy
            Next

        End If
    End Sub

    'hyperbolic formula calculating gbest
    Public Function CalcG0(ByVal s1 As Double)
        ' Same law and floor as CalcE50, scaled by G0ref; it gives the upper bound of the
        ' small-strain shear modulus.
        CalcG0 = G0ref * ((sinphi * Math.Max(-s1, 0.1 * sigmaref) + co * cosphi) / (sinphi * sigmaref + co * cosphi)) ^ m
    End Function

    'get current G
    Public Function GetCurrentG()
        ' G of the latest stress call, or G0 from construction.
        Return G
    End Function

    ''' <summary>
    ''' Shear modulus for this increment from the strain history. It measures the history seen along
    ''' the increment's deviatoric directions before and after the increment. G is the change of
    ''' G0*g/(1 + a*g) between those two measures divided by their difference, where a =
    ''' 0.385/(2*Gamma07), and it is limited by the unloading modulus. The updated history goes to
    ''' HTempVec, and G and K are written to the fields as well as returned.
    ''' </summary>
    Public Function CalculationSmallStrainStiffness(ByRef de() As Double, ByRef G0 As Double)

        ' Unloading shear modulus from Eur and v; it is the lowest stiffness this routine assigns.
        Dim Gurg As Double = Eur / 2.0# / (1.0# + v)
        ' ratioMax = G0/Gurg fixes the measure at which the tangent of the hyperbola falls to
        ' Gurg.
        Dim ratioMax As Double = G0 / Gurg
        Dim dev As Double = de(0) + de(1) + de(2)

        Dim desdev(6) As Double
        ' Normal slots lose a third of the volumetric increment, and shear slots are halved from
        ' engineering to tensor values.
        desdev(0) = de(0) - dev / 3.0
        desdev(1) = de(1) - dev / 3.0
        desdev(2) = de(2) - dev / 3.0
        desdev(3) = de(3) / 2.0
        desdev(4) = de(4) / 2.0
        desdev(5) = de(5) / 2.0

        ' HVec is unpacked into a full symmetric matrix.
        Dim eigproj0 As DenseMatrix = New DenseMatrix(3, 3)
        eigproj0(0, 0) = HVec(0)
        eigproj0(1, 1) = HVec(1)
        eigproj0(2, 2) = HVec(2)
        eigproj0(0, 1) = HVec(3)
        eigproj0(1, 0) = HVec(3)
        eigproj0(1, 2) = HVec(4)
        eigproj0(2, 1) = HVec(4)
        eigproj0(2, 0) = HVec(5)
        eigproj0(0, 2) = HVec(5)

        Dim matrice As DenseMatrix = New DenseMatrix(3, 3)
        Dim bmatri As DenseMatrix = New DenseMatrix(3, 3)
        Dim azzero As DenseMatrix = New DenseMatrix(3, 3)
        Dim eigproj As Factorization.Evd(Of Double)

        Dim eigproj_eigenvectors As Matrix(Of Double)
        Dim eigproj_eigenvalues As Vector(Of Double)
        azzero(0, 0) = desdev(0)
        azzero(1, 1) = desdev(1)
        azzero(2, 2) = desdev(2)
        azzero(0, 1) = desdev(3)
        azzero(1, 0) = desdev(3)
        azzero(0, 1) = desdev(3)
        azzero(1, 2) = desdev(4)
        azzero(2, 1) = desdev(4)
        azzero(2, 0) = desdev(5)
        azzero(0, 2) = desdev(5)
        ' The increment's eigenvectors Q and eigenvalues b set the directions in which the history
        ' is read.
        eigproj = azzero.Evd(Symmetricity.Symmetric)
        eigproj_eigenvectors = eigproj.EigenVectors
        eigproj_eigenvalues = eigproj.EigenValues.Real()

        bmatri(0, 0) = eigproj_eigenvalues(0)
        bmatri(1, 1) = eigproj_eigenvalues(1)
        bmatri(2, 2) = eigproj_eigenvalues(2)


        Dim qmatri As DenseMatrix = New DenseMatrix(3, 3)

        Dim cmatri As DenseMatrix = New DenseMatrix(3, 3)

        ' The history is rotated into the increment's eigenbasis: c = Q^T H Q.
        cmatri = eigproj_eigenvectors.Transpose * eigproj0 * eigproj_eigenvectors

        Dim rnormb As Double
        Dim prodotto As DenseMatrix = New DenseMatrix(3, 3)
        ' rnlde is sqrt(3)*||b*c||/||b||, the history measure seen along the increment before it
        ' is added.
        rnormb = Math.Sqrt(doubleDot(bmatri, bmatri))
        prodotto = bmatri * cmatri
        Dim doublecc As Double = doubleDot(prodotto, prodotto)
        Dim rnormc As Double = Math.Sqrt(doublecc)
        Dim rnlde As Double
        ' A zero deviatoric increment leaves the measures at 0, which leads to G = G0.
        If rnormb <> 0 Then
            rnlde = Math.Sqrt(3.0#) * rnormc / rnormb
        End If

        Dim omatrix As DiagonalMatrix = New DiagonalMatrix(3, 3)
        Dim matmat As DenseMatrix = New DenseMatrix(3, 3)
        Dim matmatinv As DenseMatrix = New DenseMatrix(3, 3)
        Dim memo3 As DenseMatrix = New DenseMatrix(3, 3)

        Dim memo4 As DenseMatrix = New DenseMatrix(3, 3)
        ' Where b_i and c_ii have opposite signs, that direction's history is scaled by
        ' 1/sqrt(c_ii + 1), which requires c_ii > -1.
        If bmatri(0, 0) * cmatri(0, 0) >= 0 Then
            omatrix(0, 0) = 1.0
        Else
            omatrix(0, 0) = 1.0# / (Math.Sqrt(cmatri(0, 0) + 1.0#))
        End If
        If bmatri(1, 1) * cmatri(1, 1) >= 0 Then
            omatrix(1, 1) = 1.0#
        Else
            omatrix(1, 1) = 1.0# / (Math.Sqrt(cmatri(1, 1) + 1.0#))
        End If
        If bmatri(2, 2) * cmatri(2, 2) >= 0 Then
            omatrix(2, 2) = 1.0#
        Else
            omatrix(2, 2) = 1.0# / (Math.Sqrt(cmatri(2, 2) + 1.0#))
        End If

        ' matmat and cmatri refer to the same matrix object, so adding 1 to the diagonal changes
        ' both.
        matmat = cmatri

        matmat(0, 0) = matmat(0, 0) + 1.0#
        matmat(1, 1) = matmat(1, 1) + 1.0#
        matmat(2, 2) = matmat(2, 2) + 1.0#

        memo3 = omatrix.Transpose * matmat * omatrix

        memo4(0, 0) = bmatri(0, 0) - 1.0#
        memo4(1, 1) = bmatri(1, 1) - 1.0#
        memo4(2, 2) = bmatri(2, 2) - 1.0#
        memo4(0, 1) = bmatri(0, 1)     'b12
        memo4(1, 0) = bmatri(1, 0)     'b12

        ' Updated history in the increment's eigenbasis.
        matmatinv = memo3 + memo4

        rnormb = Math.Sqrt(doubleDot(bmatri, bmatri))
        prodotto = bmatri * matmatinv
        doublecc = doubleDot(prodotto, prodotto)
        rnormc = Math.Sqrt(doublecc)

        Dim rnlam1 As Double
        If rnormb <> 0 Then
            ' rnlam1 is the same measure taken with the updated history.
            rnlam1 = Math.Sqrt(3.0#) * rnormc / rnormb
        End If


        ' rnuu is the growth of the measure over this increment.
        Dim rnuu As Double = rnlam1 - rnlde
        ' beta divides G0 in the hyperbola G0/(1 + a*g), here evaluated at the two measures.
        Dim beta3 As Double = 1.0# + 0.385 * rnlam1 / (2.0 * Gamma07)
        Dim beta2 As Double = 1.0# + 0.385 * rnlde / (2.0 * Gamma07)
        Dim angmax As Double = 2.0# * Gamma07 / 0.385
        ' The tangent of G0*g/(1 + a*g) is G0/(1 + a*g)^2, which equals Gurg at g =
        ' (sqrt(ratioMax) - 1)/a; that value is rnlmax. Example: ratioMax = 4 and Gamma07 = 0.0001
        ' give 0.0002/0.385, about 0.00052.
        Dim rnlmax As Double = (Math.Sqrt(ratioMax) - 1.0) * angmax
        Dim betanetr As Double = 1.0# + 0.385 * rnlmax / (2.0 * Gamma07)

        ' No growth gives the tangent at rnlde: G0*(1/beta2 - (beta2 - 1)/beta2^2) = G0/beta2^2.
        If rnuu <= 0.0 Then
            'modify stiffness modulus and go elastici
            G = G0 * (1 / beta2 - (rnlde * 0.385 / (2 * Gamma07)) / (beta2 ^ 2.0#))
        Else
            If rnlde < rnlmax And rnlam1 < rnlmax Then
                ' Both measures below rnlmax give the secant of the hyperbola. Example: Gamma07 =
                ' 0.0001, rnlde = 0 and rnlam1 = 0.0001 give beta3 = 1.1925 and G = G0/1.1925,
                ' about 0.839*G0.
                G = (G0 / rnuu) * ((rnlam1 / beta3) - (rnlde / beta2))
            Else
                ' Crossing rnlmax, the part below uses the hyperbola and the part above uses Gurg;
                ' entirely above rnlmax, G is Gurg.
                If rnlde < rnlmax And rnlam1 > rnlmax Then
                    G = (G0 * ((rnlmax / betanetr) - (rnlde / beta2)) + Gurg * (rnlam1 - rnlmax)) / rnuu
                Else
                    'Pure hardening
                    G = Gurg
                End If
            End If
        End If

        'go elastic for small values.
        ratioMax = G / G0
        ' A new history measure below 1e-6 resets G to G0, and K is then re-derived from G.
        If rnlam1 < 0.000001 Then
            G = G0
        End If

        'update also compressibility
        K = G * (2.0 / 3.0) * (1.0 + v) / (1.0 - 2.0 * v)

        'calcola matrice costitutiva
        eigproj0 = eigproj_eigenvectors * matmatinv * eigproj_eigenvectors.Transpose

        ' The updated history is rotated back with Q and packed in HVec's slot order; it becomes
        ' the committed history only in update().
        HTempVec(0) = eigproj0(0, 0)
        HTempVec(1) = eigproj0(1, 1)
        HTempVec(2) = eigproj0(2, 2)
        HTempVec(3) = eigproj0(0, 1)
        HTempVec(4) = eigproj0(1, 2)
        HTempVec(5) = eigproj0(2, 0)
        Return G
    End Function

    'calculate the norm of two symmetric matrices
    Public Function doubleDot(ByRef TensorA As DenseMatrix, ByRef TensorB As DenseMatrix) As Double
        ' Sum of element-wise products of two 3x3 matrices; the square root of a matrix's product
        ' with itself gives its Frobenius norm.
        Dim psi As Double
        For i = 0 To 2
            For j = 0 To 2
                psi = psi + TensorA(i, j) * TensorB(i, j)
            Next j
        Next i
        Return psi
    End Function

    ''' <summary>
    ''' Returns the G of the latest stress call.
    ''' </summary>
    Public Overrides Function getGsec()
        Return G
    End Function
#End Region

End Class
