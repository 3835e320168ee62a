''' <summary>
''' Simulates laboratory soil tests on a single material point. SoilTest holds a late-bound material
''' model and records the curves in public lists. RunPushover first brings the point to isotropic
''' stress Pradial with SolveNewton. It then imposes axial strain steps, and SolveNewtonPushover
''' iterates the two lateral strains until the lateral stresses return to Pradial. Both Newton loops
''' solve the model's tangent matrix with MathNet dense solvers through MatrixSolve and
''' MatrixSolve2.
''' </summary>
Public Class StaticSystem


End Class
Public Class SoilTest

    ''' <summary>
    ''' Untyped, so every call on it is late-bound. The model must provide CalculationSnPrinc,
    ''' calculationDnPrinc, update, getStress, getetot and getGsec.
    ''' </summary>
    Public MaterialModel
    Public Pradial As Double
    ''' <summary>
    ''' RunPushover adds one entry per converged step to each of deaxialImposed, q, ev, e1_e3 and
    ''' Gsec, so equal indices refer to the same step.
    ''' </summary>
    Public deaxialImposed As New List(Of Double)()
    Public q As New List(Of Double)()
    Public eaxial As New List(Of Double)()
    Public ev As New List(Of Double)()
    Public Gsec As New List(Of Double)()
    Public e1_e3 As New List(Of Double)()


    Sub New(ByVal Model, ByVal Pradial)

        Me.MaterialModel = Model
        Me.Pradial = Pradial

    End Sub

    ''' <summary>
    ''' Runs N steps of deA each; for example, deA = 0.001 and N = 3 store 0.001, 0.002 and 0.003 in
    ''' deaxialImposed.
    ''' </summary>
    Public Sub RunPushover(ByVal deA, ByVal N, ByVal deAur, ByVal Nur)


        Dim Sexternal(2) As Double
        Sexternal(0) = Me.Pradial
        Sexternal(1) = Me.Pradial
        Sexternal(2) = Me.Pradial

        SolveNewton(Sexternal, Me.MaterialModel)

        ' ev0 is the volumetric strain after consolidation, so ev records the change from that
        ' state.
        Dim eps As Double()
        eps = Me.MaterialModel.getetot()
        Dim ev0 = eps(0) + eps(1) + eps(2)

        ' du returns the previous step's lateral strain increments, which become the starting
        ' guess for the next step; the first step starts from zero.
        Dim du(0 To 2) As Double

        'INITIAL LOOP
        For i = 1 To N
            du = SolveNewtonPushover(Sexternal, deA, Me.MaterialModel, du(1), du(2))
            ' The value -1000000 is the non-convergence signal from SolveNewtonPushover; the test
            ' stops there and the lists keep only the converged steps.
            If du(0) = -1000000 Then GoTo salida

            deaxialImposed.Add(deA * i)

            Dim Stress() As Double = Me.MaterialModel.getStress()
            eps = Me.MaterialModel.getetot()
            q.Add((Stress(0) - Stress(1)))
            ev.Add((eps(0) + eps(1) + eps(2)) - ev0)
            e1_e3.Add(eps(0) - eps(1))
            Gsec.Add(Me.MaterialModel.getGsec())


        Next

salida:
    End Sub

    ''' <summary>
    ''' deList holds cumulative axial strains, and each pass applies the difference, so {0.001,
    ''' 0.003} applies 0.001 and then 0.002. Lateral strains stay zero, and the axial stress is
    ''' appended to eaxial.
    ''' </summary>
    Public Sub RunOedometryTest(ByVal deList As List(Of Double))

        Dim Stress() As Double
        Dim eaxial As List(Of Double) = Me.eaxial
        Dim deps(0 To 2) As Double
        Dim sig(0 To 2) As Double


        For iia = 0 To deList.Count - 1

            If iia = 0 Then

                deps(0) = deList.Item(iia)

            Else

                deps(0) = deList.Item(iia) - deList.Item(iia - 1)

            End If

            Me.MaterialModel.CalculationSnPrinc(deps, sig)
            Me.MaterialModel.update()
            Stress = Me.MaterialModel.getStress()
            eaxial.Add(Stress(0))

        Next iia

    End Sub

    ''' <summary>
    ''' Searches for the strain increment whose stress equals Sexternal. Each pass re-evaluates the
    ''' model for the whole increment, stops once the stress residual norm is at most 0.01, and only
    ''' then commits the state with update.
    ''' </summary>
    Public Sub SolveNewton(ByRef Sexternal, ByRef law)

        Dim deps(0 To 2) As Double
        Dim resid(0 To 2) As Double
        Dim De(0 To 2) As Double

        Dim residual As Double = 1000000

        While residual > 0.01

            Dim sig2(0 To 2) As Double
            Dim Dn(0 To 2, 0 To 2) As Double


            Dim Determinant As Double
            law.CalculationSnPrinc(deps, sig2)
            law.calculationDnPrinc(Dn)


            For iiv As Integer = 0 To 2
                resid(iiv) = Sexternal(iiv) - sig2(iiv)
            Next


            residual = Math.Sqrt(Math.Pow(resid(0), 2) + Math.Pow(resid(1), 2) + Math.Pow(resid(2), 2))
            Determinant = (Dn(0, 0) * Dn(1, 1)) - (Dn(0, 1) * Dn(1, 0))

            ' Newton correction: solves Dn · De = resid.
            De = MatrixSolve(Dn, resid)

            For iiq As Integer = 0 To 2
                deps(iiq) = deps(iiq) + De(iiq)
            Next


        End While
        law.update()

    End Sub

    ''' <summary>
    ''' Fixes the axial increment at -dea and iterates only the two lateral strains. Convergence is
    ''' judged on the lateral residuals alone, so the axial stress is whatever the model returns.
    ''' The full deps array is returned.
    ''' </summary>
    Public Function SolveNewtonPushover(ByRef Sexternal, ByRef dea, ByRef law, ByVal du1, ByVal du2)

        Dim deps(0 To 2) As Double
        Dim resid(0 To 2) As Double
        Dim De(0 To 2) As Double

        Dim residual As Double = 1000000

        deps(0) = -dea
        deps(1) = du1
        deps(2) = du2

        Dim iterationCount As Integer = 0

        While residual > 0.01

            Dim sig2(0 To 2) As Double
            Dim Dn(0 To 2, 0 To 2) As Double

            Dim sig2R(0 To 1) As Double
            Dim DnR(0 To 1, 0 To 1) As Double

            law.CalculationSnPrinc(deps, sig2)
            law.calculationDnPrinc(Dn)

            For iiv As Integer = 0 To 2
                resid(iiv) = Sexternal(iiv) - sig2(iiv)
            Next

            ' The 2x2 system uses rows and columns 1 and 2 of Dn, so the prescribed axial strain
            ' receives no correction.
            For iiz As Integer = 0 To 1
                sig2R(iiz) = resid(iiz + 1)
            Next

            residual = Math.Sqrt(Math.Pow(sig2R(0), 2) + Math.Pow(sig2R(1), 2))

            For iiz As Integer = 0 To 1
                For iiy As Integer = 0 To 1
                    DnR(iiz, iiy) = Dn(iiz + 1, iiy + 1)
                Next
            Next

            De = MatrixSolve2(DnR, sig2R)

            For iiq As Integer = 0 To 1
                deps(iiq + 1) = deps(iiq + 1) + De(iiq)
            Next


            iterationCount = iterationCount + 1
            ' After 150 iterations it returns {-1000000, 0, 0} without calling update, so the
            ' model keeps its last committed state.
            If iterationCount > 150 Then
                SolveNewtonPushover = New Double() {-1000000, 0.0, 0.0}
                Exit Function

            End If


        End While
        law.update()

        SolveNewtonPushover = deps

    End Function

    ''' <summary>
    ''' Copies the 3x3 matrix and right-hand side into MathNet DenseMatrix objects, solves, and
    ''' returns the three components as a Double array; with no declared return type, the result is
    ''' typed Object.
    ''' </summary>
    Public Function MatrixSolve(ByVal Dn(,) As Double, ByVal F() As Double)

        Dim matrix As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 3)
        Dim matrix2 As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 1)

        Dim matrixx As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(3, 1)

        For px1 As Integer = 0 To 2
            For px2 As Integer = 0 To 2
                matrix.Item(px1, px2) = Dn(px1, px2)
            Next
            matrix2.Item(px1, 0) = F(px1)
        Next

        matrixx = matrix.Solve(matrix2)

        Dim DeltaD(0 To 2) As Double

        DeltaD(0) = matrixx.Item(0, 0)
        DeltaD(1) = matrixx.Item(1, 0)
        DeltaD(2) = matrixx.Item(2, 0)

        MatrixSolve = DeltaD

    End Function


    ''' <summary>
    ''' The 2x2 counterpart of MatrixSolve, used for the lateral-only pushover iteration.
    ''' </summary>
    Public Function MatrixSolve2(ByVal Dn(,) As Double, ByVal F() As Double)

        Dim matrix As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(2, 2)
        Dim matrix2 As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(2, 1)

        Dim matrixx As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(2, 1)

        For px1 As Integer = 0 To 1
            For px2 As Integer = 0 To 1
                matrix.Item(px1, px2) = Dn(px1, px2)
            Next
            matrix2.Item(px1, 0) = F(px1)
        Next

        matrixx = matrix.Solve(matrix2)

        Dim DeltaD(0 To 1) As Double

        DeltaD(0) = matrixx.Item(0, 0)
        DeltaD(1) = matrixx.Item(1, 0)

        MatrixSolve2 = DeltaD

    End Function

End Class
