' Stand-in for superLUforVB.dll (a Windows DLL around SuperLU): solves the compressed-column system with CSparse's sparse LU.
''' <summary>
''' SuperLUsolve(a, rhs, asub, xa, nnz, n): a holds the nonzero values column by column, asub their
''' row indices, xa the n + 1 column pointers (0-based). On return rhs holds the solution. Returns 0,
''' or 1 when the matrix is singular; rhs is then filled with NaN.
''' </summary>
Public Class superLUforVB
    Public Shared Function SuperLUsolve(ByRef aSafe As Double(), ByRef rhsSafe As Double(), ByRef asubSafe As Integer(), ByRef xaSafe As Integer(), ByVal nnz As Integer, ByVal n As Integer) As Integer
        Dim values(nnz - 1) As Double
        Dim rows(nnz - 1) As Integer
        Dim cols(n) As Integer
        Array.Copy(aSafe, values, nnz)
        Array.Copy(asubSafe, rows, nnz)
        Array.Copy(xaSafe, cols, n + 1)
        Dim b(n - 1) As Double
        Array.Copy(rhsSafe, b, n)
        Dim x(n - 1) As Double
        Try
            Dim A As New CSparse.Double.SparseMatrix(n, n, values, rows, cols)
            Dim lu = CSparse.Double.Factorization.SparseLU.Create(A, CSparse.ColumnOrdering.MinimumDegreeAtPlusA, 1.0)
            lu.Solve(b, x)
        Catch ex As Exception
            For i = 0 To n - 1
                rhsSafe(i) = Double.NaN
            Next
            Return 1
        End Try
        For i = 0 To n - 1
            If Double.IsNaN(x(i)) OrElse Double.IsInfinity(x(i)) Then
                For j = 0 To n - 1
                    rhsSafe(j) = Double.NaN
                Next
                Return 1
            End If
        Next
        Array.Copy(x, rhsSafe, n)
        Return 0
    End Function
End Class
