''' <summary>Linear systems of the spline fits (1-based matrices: row and column 0 stay unused).</summary>
Module linearSystemMod

    ''' <summary>
    ''' Solves A x = b for a symmetric positive definite A(1..n, 1..n) and a right side b(1..n, 1)
    ''' by Cholesky decomposition A = L Lt; returns x(0..n, 0..1) with the solution in column 1.
    ''' </summary>
    Public Function CholeskyDecomposition(ByVal A(,) As Single, ByVal b(,) As Single) As Single(,)
        Dim n As Integer = A.GetUpperBound(0)
        Dim L(n, n) As Double
        For j As Integer = 1 To n
            Dim s As Double = A(j, j)
            For k As Integer = 1 To j - 1
                s -= L(j, k) * L(j, k)
            Next
            If s <= 0 Then Throw New ArithmeticException("The matrix is not positive definite.")
            L(j, j) = Math.Sqrt(s)
            For i As Integer = j + 1 To n
                Dim t As Double = A(i, j)
                For k As Integer = 1 To j - 1
                    t -= L(i, k) * L(j, k)
                Next
                L(i, j) = t / L(j, j)
            Next
        Next
        ' forward: L y = b, backward: Lt x = y
        Dim y(n) As Double
        For i As Integer = 1 To n
            Dim t As Double = b(i, 1)
            For k As Integer = 1 To i - 1
                t -= L(i, k) * y(k)
            Next
            y(i) = t / L(i, i)
        Next
        Dim x(n, 1) As Single
        Dim xd(n) As Double
        For i As Integer = n To 1 Step -1
            Dim t As Double = y(i)
            For k As Integer = i + 1 To n
                t -= L(k, i) * xd(k)
            Next
            xd(i) = t / L(i, i)
            x(i, 1) = CSng(xd(i))
        Next
        Return x
    End Function

End Module
