' Models a two-node 2D truss bar that can carry a prestress and can be flagged to lose almost all
' stiffness when stretched. The constructor builds the bar length, direction cosines and a
' block-diagonal rotation T. The stiffness and force methods build an axial stiffness k = AE/L in
' local axes and rotate it to global with T transposed times K times T. They keep a trial state
' (utemp, Fitemp) that update later commits to u and Fi. While InstalationStage is set, the
' methods only return the scaled prestress as a force, and update ends that stage once the
' coefficient reaches 1.
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double

Public Class truss2D
    Inherits Element

    Public NoTension As Boolean = False

    ''' <summary>
    ''' Fi and u hold the committed end forces and displacements in global axes; Fitemp and utemp
    ''' hold the trial values of the current iteration until update copies them over.
    ''' </summary>
    Public Fi As New DenseMatrix(4, 1)
    Public Fitemp As New DenseMatrix(4, 1)
    ''' <summary>
    ''' Two 2x2 rotation blocks, one per node, mapping global (x, y) components to local (axial,
    ''' transverse).
    ''' </summary>
    Private T As New DenseMatrix(4, 4)
    Public u As New DenseMatrix(4, 1)
    Public utemp As New DenseMatrix(4, 1)


    Public E, A, L As Double
    Public c, s As Double


    Public InstalationStage As Boolean = False
    Public prestressedForce As Double
    Public prestressCoefficient As Double = 1

    Public Sub New(ByRef nodei As node2d, ByRef nodej As node2d, ByRef Eyoung As Double, ByRef A As Double, Optional ByVal notensionValue As Boolean = False)
        ReDim nodesId(1)
        NumDofs = 2
        NumNodes = 2
        E = Eyoung
        Me.A = A
        nodesId(0) = nodei.nodeId
        nodesId(1) = nodej.nodeId
        L = Math.Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2)
        elementType = 3

        ' Cosine and sine of the bar angle measured from node i to node j.
        c = (nodej.x - nodei.x) / L
        s = (nodej.y - nodei.y) / L
        T(0, 0) = c
        T(0, 1) = s
        T(1, 1) = c
        T(1, 0) = -s
        T(2, 2) = c
        T(2, 3) = s
        T(3, 3) = c
        T(3, 2) = -s

        NoTension = notensionValue

    End Sub
    Public Overrides Sub calculateStiffnessForce(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)

        Dim k As Double = A * E / L

        If InstalationStage Then
            Dim Fl As New DenseMatrix(4, 1)
            ' Equal and opposite axial forces on the two ends, scaled by the substep coefficient
            ' so the prestress can be ramped in.
            Fl(0, 0) = -prestressCoefficient * prestressedForce
            Fl(2, 0) = prestressCoefficient * prestressedForce
            Fin = T.TransposeThisAndMultiply(Fl)
            Fitemp = Fin.Clone()

        Else
            utemp = u.Add(du)
            Dim Ut As New DenseMatrix(4, 1)
            ' The prestress becomes an extra axial elongation P/k at node j; for example, P = 10
            ' and k = 1000 give 0.01, which produces the force 10 when multiplied back by k.
            Ut(2, 0) = prestressedForce / k
            Dim Utemp1 As Matrix(Of Double) = T.TransposeThisAndMultiply(Ut)
            Dim ktemp1 As Double = 1
            If NoTension Then
                ' Local axial displacement of node j minus that of node i, giving the total
                ' elongation including the prestress offset; a positive value means the bar is in
                ' tension.
                Dim temp As Double = T.Multiply(utemp.Add(Utemp1))(2, 0) - (T.Multiply(utemp.Add(Utemp1))(0, 0))
                ' A stretched NoTension bar keeps 1e-5 of its stiffness rather than zero, which
                ' scales both the tangent matrix and the internal force.
                If temp > 0 Then ktemp1 = 0.00001
            End If

            Klocal(0, 0) = ktemp1 * k
            Klocal(0, 2) = ktemp1 * -k
            Klocal(2, 0) = ktemp1 * -k
            Klocal(2, 2) = ktemp1 * k

            Klocal = T.TransposeThisAndMultiply(Klocal.Multiply(T))

            ' Internal force uses the same possibly reduced stiffness applied to the total
            ' displacement, so the prestress offset contributes even when du is zero.
            Fin = Klocal.Multiply(utemp.Add(Utemp1))
            Fitemp = Fin.Clone()

        End If

    End Sub

    Public Overrides Sub calculateStiffnessForceElastic(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)

        Dim k As Double = A * E / L

        If InstalationStage Then
            Dim Fl As New DenseMatrix(4, 1)
            Fl(0, 0) = -prestressCoefficient * prestressedForce
            Fl(2, 0) = prestressCoefficient * prestressedForce
            Fin = T.TransposeThisAndMultiply(Fl)
            Fitemp = Fin.Clone()

        Else
            utemp = u.Add(du)
            Dim Ut As New DenseMatrix(4, 1)
            Ut(2, 0) = prestressedForce / k
            Dim Utemp1 As Matrix(Of Double) = T.TransposeThisAndMultiply(Ut)
            Dim ktemp1 As Double = 1

            If NoTension Then
                Dim temp As Double = T.Multiply(utemp.Add(Utemp1))(2, 0) - (T.Multiply(utemp.Add(Utemp1))(0, 0))
                If temp > 0 Then ktemp1 = 0.00001
            End If


            Klocal(0, 0) = ktemp1 * k
            Klocal(0, 2) = ktemp1 * -k
            Klocal(2, 0) = ktemp1 * -k
            Klocal(2, 2) = ktemp1 * k

            Klocal = T.TransposeThisAndMultiply(Klocal.Multiply(T))

            Fin = Klocal.Multiply(utemp.Add(Utemp1))
            Fitemp = Fin.Clone()

            ' The returned matrix is then replaced by the full linear stiffness, ignoring the
            ' NoTension reduction, while Fin keeps the reduced force.
            Klocal = New DenseMatrix(4, 4)
            Klocal(0, 0) = k
            Klocal(0, 2) = -k
            Klocal(2, 0) = -k
            Klocal(2, 2) = k

            Klocal = T.TransposeThisAndMultiply(Klocal.Multiply(T))
            '--------------linear---------------------
        End If

    End Sub


    Public Overrides Sub calculateStiffnessElastic(ByRef Klocal As DenseMatrix)
        Dim k As Double = A * E / L

        ' During installation Klocal is returned exactly as passed in.
        If InstalationStage Then
        Else


            'Assumptions of negative sign in Axial elongation
            Dim ktemp1 As Double = 1

            Klocal(0, 0) = ktemp1 * k
            Klocal(0, 2) = ktemp1 * -k
            Klocal(2, 0) = ktemp1 * -k
            Klocal(2, 2) = ktemp1 * k


            Klocal = T.TransposeThisAndMultiply(Klocal.Multiply(T))

        End If

    End Sub

    Public Overrides Sub calculateForce(ByRef du As DenseMatrix, ByRef Fin As DenseMatrix)

        Dim Klocal As New DenseMatrix(4, 4)
        Dim k As Double = A * E / L

        If InstalationStage Then
            Dim Fl As New DenseMatrix(4, 1)
            Fl(0, 0) = -prestressCoefficient * prestressedForce
            Fl(2, 0) = prestressCoefficient * prestressedForce
            Fin = T.TransposeThisAndMultiply(Fl)
            Fitemp = Fin.Clone()

        Else
            utemp = u.Add(du)
            Dim Ut As New DenseMatrix(4, 1)
            Ut(2, 0) = prestressedForce / k
            Dim Utemp1 As Matrix(Of Double) = T.TransposeThisAndMultiply(Ut)
            Dim ktemp1 As Double = 1
            If NoTension Then
                Dim temp As Double = T.Multiply(utemp.Add(Utemp1))(2, 0) - (T.Multiply(utemp.Add(Utemp1))(0, 0))
                If temp > 0 Then ktemp1 = 0.00001
            End If

            Klocal(0, 0) = ktemp1 * k
            Klocal(0, 2) = ktemp1 * -k
            Klocal(2, 0) = ktemp1 * -k
            Klocal(2, 2) = ktemp1 * k

            Klocal = T.TransposeThisAndMultiply(Klocal.Multiply(T))

            ' Same force as calculateStiffnessForce, but the stiffness stays local to this method.
            Fin = Klocal.Multiply(utemp.Add(Utemp1))
            Fitemp = Fin.Clone()

        End If
    End Sub

    Public Overrides Sub update()
        u = utemp.Clone()
        Fi = Fitemp.Clone()
        ' Rounding to 7 places lets a ramp such as 0.99999999 count as complete.
        If InstalationStage And Math.Round(prestressCoefficient, 7) >= 1 Then
            InstalationStage = False
        End If

    End Sub

    Public Overrides Sub SubstepCoeffcicient(ByVal coef As Object)
        If InstalationStage Then
            ' Outside installation the coefficient is ignored and stays at its last value.
            prestressCoefficient = coef
        End If
    End Sub

    Public Overrides Sub getStress(outputfile As Object, i As Object)
        ' Rotating the committed forces back to local axes puts the axial end forces in rows 0 and
        ' 2; the row number written is i + 1.
        Dim Ftem As Matrix(Of Double) = T.Multiply(Fi)
        Dim F As String = ""

        For k As Integer = 1 To Ftem.RowCount
            F = F + " " + CStr(Ftem(k - 1, 0))
        Next
        outputfile.WriteLine((i + 1) & " " & F)
    End Sub

    Public Overrides Sub changeInstalationStage(ByVal bo As Boolean)
        InstalationStage = bo
    End Sub


    Public Overrides Sub changeprestressedForce(ByVal val As Double)
        prestressedForce = val
    End Sub
End Class
