''' <summary>
''' Models soil whose shear modulus G falls below its initial value G0 as a strain-history measure
''' grows, giving stress updates and stiffness matrices for plane-strain and principal-stress
''' analyses. Each CalculationSn method splits the strain increment into volumetric and deviatoric
''' parts and eigen-decomposes the deviatoric part. It rotates the stored history tensor into those
''' eigenvectors and compares an amplitude measure before and after the increment to pick a secant
''' or tangent G. Results land only in the Temp fields (stotTemp, etotTemp, HTempVec,
''' GoverGmaxHistoryTemp), so a step can be recomputed until update() commits them. The Dn methods
''' read whatever G and K the last calculation or update left.
''' </summary>
Public Class Overlay



    Inherits constitutiveLawOpt
    Public [ModelType] As String = "Overlay"


    'Soil parameters
    Private G0 As Double
    ''' <summary>
    ''' Current shear modulus, set by each CalculationSn method and read by every Dn method; it
    ''' stays zero until the first calculation runs.
    ''' </summary>
    Private G As Double
    ''' <summary>
    ''' Set only in CalculationSnPlaneStrain, before the halving step can lower G; GetCurrentG
    ''' returns it.
    ''' </summary>
    Private Gsecondary As Double
    ''' <summary>
    ''' Bulk modulus from G and v, K = 2G(1+v)/(3(1-2v)); for G=10 and v=0.25 this gives 16.67.
    ''' </summary>
    Private K As Double
    Private E As Double
    Private v As Double
    Private m As Double
    Private gamma07 As Double

    'Yield surface parameter
    Private tol As Double = 0.000001
    'Strain & Stress tensors
    Private etot(3) As Double
    ''' <summary>
    ''' Committed stresses; in plane strain index 2 is shear and index 3 the out-of-plane normal,
    ''' while the principal path uses only 0 to 2.
    ''' </summary>
    Private stot(3) As Double
    Private etotTemp(3) As Double
    Private stotTemp(3) As Double

    'G/Gmax
    Private GoverGmaxHistory As Double = 1
    ''' <summary>
    ''' Lowest G/G0 reached so far, starting at 1 (no degradation); the Temp copy only takes a new
    ''' value when a step goes lower.
    ''' </summary>
    Private GoverGmaxHistoryTemp As Double = GoverGmaxHistory

    'History vector
    Private HTempVec(5) As Double 'currentloadstep
    ''' <summary>
    ''' History tensor components: 0 to 2 are the diagonal and 3 the in-plane off-diagonal.
    ''' </summary>
    Private HVec(5) As Double 'lastconverged

    Public Function getetot()
        ' Returns a copy, so callers cannot change the committed strains through it.
        Return etot.Clone
    End Function
    'Constructor
    Public Sub New(ByVal MATid As Integer, ByVal G0 As Double, ByVal v As Double,
                   ByVal m As Double, ByVal gamma07 As Double, ByVal Kw As Double)
        ' G, K and E are not set here; they come from the first calculation.
        Me.Kw = Kw
        Me.MATid = MATid
        'Soil parameters
        Me.G0 = G0
        Me.v = v
        Me.m = m
        Me.gamma07 = gamma07
    End Sub
    'Calculation of the SIGMAn ( MLD3D VERSION)
    Public Overrides Sub CalculationSnPlaneStrain(ByRef de() As Double, ByRef Sn() As Double)


        ' Index 2 holds engineering shear strain, so only de(0) and de(1) are volumetric. For
        ' de=(0.003, 0, 0.002): depsv=0.003 and depsd=(0.002, -0.001, 0.001, -0.001).
        Dim depsv = de(0) + de(1)
        Dim depsd(4) As Double

        depsd(0) = de(0) - depsv / 3
        depsd(1) = de(1) - depsv / 3
        ' Halving turns engineering shear strain into the tensor shear component.
        depsd(2) = de(2) / 2
        ' Out-of-plane strain is zero, so its deviatoric part is just -depsv/3.
        depsd(3) = -depsv / 3

        Dim h = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)
        ' Starts at the reference value gamma07 and is halved later if degradation reaches a new
        ' low.
        Dim shearstress = gamma07

        ' Rebuilds the last converged history tensor from HVec.
        h(0, 0) = HVec(0)
        h(1, 1) = HVec(1)
        h(2, 2) = HVec(2)
        h(0, 1) = HVec(3)
        h(1, 0) = HVec(3)

        Dim Cmat = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)
        Dim Lambda = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)
        Dim Vara = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)


        Cmat(0, 0) = depsd(0)
        Cmat(1, 1) = depsd(1)
        Cmat(2, 2) = depsd(3)
        Cmat(0, 1) = depsd(2)
        Cmat(1, 0) = depsd(2)


        ' The deviatoric increment tensor is symmetric, so its eigenvalues are real; Fnew holds
        ' the eigenvectors as columns.
        Dim Eigen As MathNet.Numerics.LinearAlgebra.Factorization.Evd(Of Double) = Cmat.Evd(MathNet.Numerics.LinearAlgebra.Symmetricity.Symmetric)

        Dim Fnew = Eigen.EigenVectors
        Dim Fnew2 = Eigen.EigenValues
        Dim Fnew3 = Fnew2.Real

        Lambda(0, 0) = Fnew3(0)
        Lambda(1, 1) = Fnew3(1)
        Lambda(2, 2) = Fnew3(2)

        Dim H1trial = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)
        Dim M1 = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)

        ' History tensor expressed in the eigenbasis of the increment.
        M1 = CType(Fnew.Transpose * h * Fnew, MathNet.Numerics.LinearAlgebra.Double.DenseMatrix)

        Dim Mpi As Double
        Dim Mprint As Double

        Dim Linterm = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)
        Dim Mp2 As Double

        ' Mprint is the Frobenius norm of the increment, and taui is sqrt(3)·|Lambda·M1|/|Lambda|,
        ' the history size seen along the increment. With no deviatoric increment, Mprint is 0 and
        ' taui stays 0.
        Mprint = Math.Sqrt(doubleDot(Lambda, Lambda))
        Linterm = Lambda * M1
        Mp2 = doubleDot(Linterm, Linterm)
        Mpi = Math.Sqrt(Mp2)

        Dim taui As Double
        If Mprint <> 0 Then
            taui = Math.Sqrt(3) * Mpi / Mprint
        End If

        Dim Q = New MathNet.Numerics.LinearAlgebra.Double.DiagonalMatrix(3, 3)
        Dim T0 = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)
        Dim T1 = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)
        Dim TT = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)
        Dim Ttemp = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)

        ' If the increment and the history have opposite signs on an axis (a reversal), that axis
        ' of the history is scaled by 1/sqrt(M1+1); otherwise it is kept.
        If Lambda(0, 0) * M1(0, 0) >= 0 Then
            Q(0, 0) = 1
        Else
            Q(0, 0) = 1 / Math.Sqrt(M1(0, 0) + 1)
        End If

        If Lambda(1, 1) * M1(1, 1) >= 0 Then
            Q(1, 1) = 1
        Else
            Q(1, 1) = 1 / Math.Sqrt(M1(1, 1) + 1)
        End If

        If Lambda(2, 2) * M1(2, 2) >= 0 Then
            Q(2, 2) = 1
        Else
            Q(2, 2) = 1 / Math.Sqrt(M1(2, 2) + 1)
        End If


        ' T0 refers to the same matrix object as M1, so adding to T0's diagonal changes M1 too; M1
        ' is not read again after this.
        T0 = M1
        T0(0, 0) = T0(0, 0) + 1
        T0(1, 1) = T0(1, 1) + 1
        T0(2, 2) = T0(2, 2) + 1

        T1 = CType(Q.Transpose * T0 * Q, MathNet.Numerics.LinearAlgebra.Double.DenseMatrix)

        Ttemp(0, 0) = Lambda(0, 0) - 1
        Ttemp(1, 1) = Lambda(1, 1) - 1
        Ttemp(2, 2) = Lambda(2, 2) - 1

        Ttemp(0, 1) = Lambda(0, 1)
        Ttemp(1, 0) = Lambda(1, 0)

        TT = T1 + Ttemp


        Mprint = Math.Sqrt(doubleDot(Lambda, Lambda))

        Linterm = Lambda * TT

        Mp2 = doubleDot(Linterm, Linterm)
        Mpi = Math.Sqrt(Mp2)

        Dim tauicap As Double
        If Mprint <> 0 Then
            ' tauicap is the same measure as taui, taken over the updated history TT.
            tauicap = Math.Sqrt(3) * Mpi / Mprint
        End If


        Dim yieldlimit As Double
        yieldlimit = tauicap - taui
        Dim tn1, t0r As Double
        ' Hyperbolic denominators 1 + 0.385·tau/(2·gamma07) at the new and old amplitudes.
        tn1 = 1 + (0.385 * tauicap / (2 * shearstress))
        t0r = 1 + (0.385 * taui / (2 * shearstress))

        If yieldlimit > 0 Then
            ' Secant modulus between the old and new amplitudes. For G0=100, gamma07=0.001, taui=0
            ' and tauicap=0.002: tn1=1.385, t0r=1, so G≈72.2.
            G = G0 / yieldlimit * (tauicap / tn1 - taui / t0r)
        Else
            ' When the amplitude does not grow, a closed-form tangent expression at taui is used
            ' instead.
            G = G0 * (1 / t0r - taui / (shearstress / 0.385) / (t0r ^ 2))
        End If

        Gsecondary = G
        Dim gOverG0 As Double = G / G0

        ' When the new G/G0 falls below the lowest ratio reached so far, shearstress is halved and
        ' G is recomputed. gOverG0 was taken before this step, so the history stores the ratio from
        ' before the halving.
        If gOverG0 < GoverGmaxHistory Then
            shearstress = gamma07 / 2
            tn1 = 1 + (0.385 * tauicap / (2 * shearstress))
            t0r = 1 + (0.385 * taui / (2 * shearstress))
            If yieldlimit > 0 Then
                G = G0 / yieldlimit * (tauicap / tn1 - taui / t0r)
            Else
                G = G0 * (1 / t0r - taui / (shearstress / 0.385) / (t0r ^ 2))
            End If
        End If


        K = (G) * (2 / 3.0) * (1 + v) / (1 - 2 * v)
        ' Rotates the updated history back to global axes; it becomes the next history once
        ' update() commits.
        h = Fnew * TT * Fnew.Transpose


        Dim de00 As Double = K * depsv
        Dim Sn2((3)) As Double


        ' Normal components get 2G·depsd plus K·depsv; shear gets no volumetric part.
        Sn2(0) = (stot(0) + 2 * G * depsd(0) + de00)
        Sn2(1) = (stot(1) + 2 * G * depsd(1) + de00)
        Sn2(2) = (stot(2) + 2 * G * depsd(2))
        Sn2(3) = (stot(3) + 2 * G * depsd(3) + de00)


        Sn(0) = Sn2(0)
        Sn(1) = Sn2(1)
        Sn(2) = Sn2(2)
        Sn(3) = Sn2(3)

        stotTemp(0) = Sn(0)
        stotTemp(1) = Sn(1)
        stotTemp(2) = Sn(2)
        stotTemp(3) = Sn(3)



        If gOverG0 < GoverGmaxHistory Then
            GoverGmaxHistoryTemp = gOverG0
        End If

        HTempVec(0) = h(0, 0)
        HTempVec(1) = h(1, 1)
        HTempVec(2) = h(2, 2)
        HTempVec(3) = h(0, 1)

        ' Shear is accumulated as tensor strain (de(2)/2), and the out-of-plane strain is left
        ' unchanged because it is zero in plane strain.
        etotTemp(0) = etot(0) + de(0)
        etotTemp(1) = etot(1) + de(1)
        etotTemp(2) = etot(2) + de(2) / 2
        etotTemp(3) = etot(3)

        ' Inherited flag, cleared on every call of this method.
        isYielded = False
    End Sub

    'Calculation of the SIGMAn ( MLD3D VERSION)
    Public Overrides Sub CalculationSnPrinc(ByRef de() As Double, ByRef Sn() As Double)


        ' Principal components are all normal, so all three are volumetric and Cmat is already
        ' diagonal; only the diagonal history entries are used.
        Dim depsv = de(0) + de(1) + de(2)
        Dim depsd(3) As Double

        depsd(0) = de(0) - depsv / 3
        depsd(1) = de(1) - depsv / 3
        depsd(2) = de(2) - depsv / 3

        Dim h = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)


        h(0, 0) = HVec(0)
        h(1, 1) = HVec(1)
        h(2, 2) = HVec(2)


        Dim Cmat = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)
        Dim Lambda = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)
        Dim Vara = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)

        Cmat(0, 0) = depsd(0)
        Cmat(1, 1) = depsd(1)
        Cmat(2, 2) = depsd(2)
        Dim Eigen As MathNet.Numerics.LinearAlgebra.Factorization.Evd(Of Double) = Cmat.Evd(MathNet.Numerics.LinearAlgebra.Symmetricity.Symmetric)

        Dim Fnew = Eigen.EigenVectors
        Dim Fnew2 = Eigen.EigenValues
        Dim Fnew3 = Fnew2.Real
        Lambda(0, 0) = Fnew3(0)
        Lambda(1, 1) = Fnew3(1)
        Lambda(2, 2) = Fnew3(2)
        Dim shearstress = gamma07

        Dim H1trial = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)
        Dim M1 = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)

        M1 = CType(Fnew.Transpose * h * Fnew, MathNet.Numerics.LinearAlgebra.Double.DenseMatrix)

        Dim Mpi As Double
        Dim Mprint As Double

        Dim Linterm = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)
        Dim Mp2 As Double

        Mprint = Math.Sqrt(doubleDot(Lambda, Lambda))
        Linterm = Lambda * M1
        Mp2 = doubleDot(Linterm, Linterm)
        Mpi = Math.Sqrt(Mp2)

        Dim taui As Double
        If Mprint <> 0 Then
            taui = Math.Sqrt(3) * Mpi / Mprint
        End If

        Dim Q = New MathNet.Numerics.LinearAlgebra.Double.DiagonalMatrix(3, 3)
        Dim T0 = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)
        Dim T1 = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)
        Dim TT = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)
        Dim Ttemp = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)

        If Lambda(0, 0) * M1(0, 0) >= 0 Then
            Q(0, 0) = 1
        Else
            Q(0, 0) = 1 / Math.Sqrt(M1(0, 0) + 1)
        End If

        If Lambda(1, 1) * M1(1, 1) >= 0 Then
            Q(1, 1) = 1
        Else
            Q(1, 1) = 1 / Math.Sqrt(M1(1, 1) + 1)
        End If

        If Lambda(2, 2) * M1(2, 2) >= 0 Then
            Q(2, 2) = 1
        Else
            Q(2, 2) = 1 / Math.Sqrt(M1(2, 2) + 1)
        End If


        T0 = M1
        T0(0, 0) = T0(0, 0) + 1
        T0(1, 1) = T0(1, 1) + 1
        T0(2, 2) = T0(2, 2) + 1

        T1 = CType(Q.Transpose * T0 * Q, MathNet.Numerics.LinearAlgebra.Double.DenseMatrix)

        Ttemp(0, 0) = Lambda(0, 0) - 1
        Ttemp(1, 1) = Lambda(1, 1) - 1
        Ttemp(2, 2) = Lambda(2, 2) - 1

        Ttemp(0, 1) = Lambda(0, 1)
        Ttemp(1, 0) = Lambda(1, 0)

        TT = T1 + Ttemp


        Mprint = Math.Sqrt(doubleDot(Lambda, Lambda))

        Linterm = Lambda * TT

        Mp2 = doubleDot(Linterm, Linterm)
        Mpi = Math.Sqrt(Mp2)

        Dim tauicap As Double
        If Mprint <> 0 Then
            tauicap = Math.Sqrt(3) * Mpi / Mprint
        End If

        Dim yieldlimit As Double
        yieldlimit = tauicap - taui
        Dim tn1, t0r As Double
        tn1 = 1 + (0.385 * tauicap / (2 * shearstress))
        t0r = 1 + (0.385 * taui / (2 * shearstress))

        If yieldlimit > 0 Then
            G = G0 / yieldlimit * (tauicap / tn1 - taui / t0r)
        Else
            G = G0 * (1 / t0r - taui / (shearstress / 0.385) / (t0r ^ 2))
        End If

        Dim gOverG0 As Double = G / G0

        If gOverG0 < GoverGmaxHistory Then
            shearstress = gamma07 / 2
            tn1 = 1 + (0.385 * tauicap / (2 * shearstress))
            t0r = 1 + (0.385 * taui / (2 * shearstress))
            If yieldlimit > 0 Then
                G = G0 / yieldlimit * (tauicap / tn1 - taui / t0r)
            Else
                G = G0 * (1 / t0r - taui / (shearstress / 0.385) / (t0r ^ 2))
            End If
        End If

        ' A near-zero amplitude after the increment resets G to G0.
        If tauicap < 0.000001 Then
            G = G0
        End If
        K = (G) * (2 / 3.0) * (1 + v) / (1 - 2 * v)
        h = Fnew * TT * Fnew.Transpose


        Dim Sn2((2)) As Double

        ' tempterm = 2G(1-v)/(1-2v) and tempterm2 = 2Gv/(1-2v); for G=10 and v=0.25 these are 30
        ' and 10.
        Dim tempterm = (1 - v) / (1 + v) / (1 - 2 * v) * (2 * G * (1 + v))
        Dim tempterm2 = v / (1 + v) / (1 - 2 * v) * (2 * G * (1 + v))


        ' Isotropic elastic update from the total principal increments, using this step's G.
        Sn2(0) = stot(0) + tempterm * de(0) + tempterm2 * de(1) + tempterm2 * de(2)
        Sn2(1) = stot(1) + tempterm2 * de(0) + tempterm * de(1) + tempterm2 * de(2)
        Sn2(2) = stot(2) + tempterm2 * de(0) + tempterm2 * de(1) + tempterm * de(2)

        Dim meanpnew As Double = (Sn2(0) + Sn2(1) + Sn2(2)) / 3

        Sn(0) = Sn2(0)
        Sn(1) = Sn2(1)
        Sn(2) = Sn2(2)

        stotTemp(0) = Sn(0)
        stotTemp(1) = Sn(1)
        stotTemp(2) = Sn(2)

        ' Only diagonal history entries are stored on this path.
        HTempVec(0) = h(0, 0)
        HTempVec(1) = h(1, 1)
        HTempVec(2) = h(2, 2)

        If gOverG0 < GoverGmaxHistory Then
            GoverGmaxHistoryTemp = gOverG0
        End If

        ' Principal strains simply accumulate the increment.
        etotTemp(0) = etot(0) + de(0)
        etotTemp(1) = etot(1) + de(1)
        etotTemp(2) = etot(2) + de(2)

    End Sub


    ''' <summary>
    ''' Principal isotropic elastic matrix from the current G and v, matching the coefficients used
    ''' in CalculationSnPrinc; denom = 1 leaves the entries unchanged.
    ''' </summary>
    Public Overrides Sub CalculationDnPrinc(ByRef Dn(,) As Double)
        Dim tempterm = (1 - v) / (1 + v) / (1 - 2 * v) * (2 * G * (1 + v))
        Dim tempterm2 = v / (1 + v) / (1 - 2 * v) * (2 * G * (1 + v))
        Dim denom = 1.0
        For i = 0 To 2
            For j = 0 To 2

                If i = j Then
                    Dn(i, j) = tempterm / denom
                Else
                    Dn(i, j) = tempterm2 / denom
                End If

            Next
        Next
    End Sub


    'Stiffness Matrix calculation  ( MLD3D VERSION)
    Public Overrides Sub CalculationDnPlaneStrainElastic(ByRef Dn(,) As Double)
        For i = 0 To 2
            For j = 0 To 2
                ' 2G·DEVPRJ plus K times the outer product of SOPID, using the G and K left by the
                ' last calculation.
                Dn(i, j) = 2.0 * G * ConstantValues.DEVPRJ(i, j) + K * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)
            Next
        Next
    End Sub

    'Stiffness Matrix calculation  ( MLD3D VERSION)
    Public Overrides Sub CalculationDnPlaneStrain(ByRef Dn(,) As Double)
        For i = 0 To 2
            For j = 0 To 2
                ' Same entries as CalculationDnPlaneStrainElastic.
                Dn(i, j) = 2.0 * G * ConstantValues.DEVPRJ(i, j) + K * ConstantValues.SOPID(i) * ConstantValues.SOPID(j)
            Next
        Next
    End Sub

    'Update the state variables && HISTORY
    Public Overrides Sub update()

        ' Commits the trial state; until this runs, repeated calculations in one step all start
        ' from the same converged values.
        For i = 0 To 3
            etot(i) = etotTemp(i)
        Next
        For i = 0 To 3
            stot(i) = stotTemp(i)
        Next
        GoverGmaxHistory = GoverGmaxHistoryTemp

        HVec(0) = HTempVec(0)
        HVec(1) = HTempVec(1)
        HVec(2) = HTempVec(2)
        HVec(3) = HTempVec(3)
        HVec(4) = HTempVec(4)
        HVec(5) = HTempVec(5)

        Sexcesspore = SexcessPoreTemp

        ' E is rebuilt from G; G then comes back unchanged, and K = E/(3(1-2v)) equals the earlier
        ' formula (G=10, v=0.25 gives E=25 and K=16.67).
        E = 2 * G * (1 + v)
        G = E / 2 / (1 + v)
        K = E / 3 / (1 - 2 * v)
    End Sub

    Public Function GetCurrentG()
        ' Gives the plane-strain modulus from before any halving, not the G used for stresses.
        Return Gsecondary
    End Function

    'Copy all material properies
    Public Function CopyMat()
        ' A new instance with the same parameters; stresses, strains and history start fresh.
        Return New Overlay(MATid, G0, v, m, gamma07, Kw)
    End Function

    'GET STRESS FROM DOF IN GLOBAL SYSTEM
    Public Overrides Function getStress()
        ' Returns the internal array itself, not a copy as getetot does, so callers can change the
        ' committed stresses.
        Return stot
    End Function

    ''' <summary>
    ''' Sum of element-wise products over the 3x3 entries; doubleDot(A, A) is the squared Frobenius
    ''' norm.
    ''' </summary>
    Public Function doubleDot(ByRef TensorA As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix, ByRef TensorB As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix) As Double
        Dim Scalar As Double

        For i = 0 To 2
            For j = 0 To 2
                Scalar = Scalar + TensorA(i, j) * TensorB(i, j)
            Next
        Next
        doubleDot = Scalar

    End Function
End Class
