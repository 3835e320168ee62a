Module LinearAlgebra
    ''' <summary>
    ''' constant c is multiplied with every element of Matrix B 
    ''' </summary>
    ''' <param name="cn">constant</param>
    ''' <param name="B">Matrix</param>
    ''' <returns>A Matrix</returns>
    ''' <remarks></remarks>
    Function multiplyConstant(ByVal cn, ByRef B)
        ' A new Double array of B's shape is returned, and B is left unchanged.
        Dim A(UBound(B, 1), UBound(B, 2)) As Double
        For i = 0 To UBound(B, 1)
            For j = 0 To UBound(B, 2)
                A(i, j) = cn * B(i, j)
            Next
        Next
        Return A
    End Function
    ''' <summary>
    ''' Transposes matrix A into matrix B
    ''' </summary>
    ''' <param name="A">Given Matrix</param>
    ''' <returns>its Transposed</returns>
    ''' <remarks></remarks>
    Function TransposeMatrix(ByRef A)
        ' The result has swapped bounds: a 2x3 input gives a 3x2 output.
        Dim B(UBound(A, 2), UBound(A, 1)) As Double
        For i = 0 To UBound(A, 1)
            For j = 0 To UBound(A, 2)
                B(j, i) = A(i, j)
            Next
        Next
        Return B
    End Function
    ''' <summary>
    ''' Multiplies matrix A [I x J] and B [J x K]
    ''' </summary>
    ''' <param name="A">Matrix1</param>
    ''' <param name="B">Matrix2</param>
    ''' <returns>Matrix1 x Matrix2</returns>
    ''' <remarks></remarks>
    Function multiplyMatrix(ByRef A, ByRef B)

        ' Bounds are inclusive UBounds. A 2x3 times 3x4 gives N=1, M=2, L=3 and a 2x4 result. B
        ' must have at least M+1 rows; any extra rows are ignored.
        Dim N As Integer = UBound(A, 1)
        Dim M As Integer = UBound(A, 2)
        Dim L As Integer = UBound(B, 2)

        ' A new Double array starts at zero, so the sums below build from nothing.
        Dim C(N, L) As Double
        For i = 0 To N
            For k = 0 To L
                For j = 0 To M
                    C(i, k) = C(i, k) + A(i, j) * B(j, k)
                Next
            Next
        Next
        Return C
    End Function
    ''' <summary>
    ''' Addes matrix A = matrix1 + Matrix2 (must have the same number of rows and columns [I x J])
    ''' </summary>
    ''' <param name="A">Matrix1</param>
    ''' <param name="B">Matrix2</param>
    ''' <returns>Matrix1 + Matrix2</returns>
    ''' <remarks></remarks>
    Function addMatrix(ByRef A, ByRef B)
        ' The size comes from A. B must be at least as large, and extra entries of B are ignored.
        Dim C(UBound(A, 1), UBound(A, 2)) As Double
        For i = 0 To UBound(A, 1)
            For j = 0 To UBound(A, 2)

                C(i, j) = A(i, j) + B(i, j)
            Next
        Next
        Return C
    End Function
    ''' <summary>
    ''' Subtracts matrix A = matrix1 - Matrix2 (must have the same number of rows and columns [I x J])
    ''' </summary>
    ''' <param name="A">Matrix1</param>
    ''' <param name="B">Matrix2</param>
    ''' <returns>Matrix1 - Matrix2</returns>
    ''' <remarks></remarks>
    Function diffMatrix(ByRef A, ByRef B)
        ' The size comes from A, as in addMatrix.
        Dim C(UBound(A, 1), UBound(A, 2)) As Double
        For i = 0 To UBound(A, 1)
            For j = 0 To UBound(A, 2)

                C(i, j) = A(i, j) - B(i, j)
            Next
        Next
        Return C
    End Function

End Module

Public Class LoadPattern
    Public nodeloads As List(Of FEMengine.NodeLoad)
    Sub New()
        ' A pattern starts with no node loads.
        nodeloads = New List(Of FEMengine.NodeLoad)
    End Sub
End Class
Public Class NodeLoad
    Public nodeId As Integer
    Public S As Double()
    Sub New(ByVal NodeId, ByVal Stress)
        Me.nodeId = NodeId
        ' S refers to the array passed in, so later changes to that array show here.
        Me.S = Stress
    End Sub

End Class
