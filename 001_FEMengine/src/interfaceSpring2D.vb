Imports MathNet.Numerics.LinearAlgebra.Double

''' <summary>
''' Linear spring pair between two nodes: kn along the line from node i to node j and ks across
''' it. For coincident nodes the normal is global x and the shear direction global y.
''' </summary>
Public Class interfaceSpring2D
    Inherits Element

    Public kn, ks As Double
    Private T As New DenseMatrix(4, 4)
    Private Kg As DenseMatrix
    Public Fi As New DenseMatrix(4, 1)
    Public Fitemp As New DenseMatrix(4, 1)

    Public Sub New(ByRef nodei As node2d, ByRef nodej As node2d, ByVal kn As Double, ByVal ks As Double)
        ReDim nodesId(1)
        nodesId(0) = nodei.nodeId
        nodesId(1) = nodej.nodeId
        NumDofs = 2
        NumNodes = 2
        elementType = TypeInterfaceSpring2D
        IsSoilElement = False
        Me.kn = kn
        Me.ks = ks
        Dim L As Double = Math.Sqrt((nodej.x - nodei.x) ^ 2 + (nodej.y - nodei.y) ^ 2)
        Dim c As Double = 1, s As Double = 0
        If L > 0.000000001 Then
            c = (nodej.x - nodei.x) / L
            s = (nodej.y - nodei.y) / L
        End If
        T(0, 0) = c : T(0, 1) = s : T(1, 0) = -s : T(1, 1) = c
        T(2, 2) = c : T(2, 3) = s : T(3, 2) = -s : T(3, 3) = c
        Dim Kl As New DenseMatrix(4, 4)
        Kl(0, 0) = kn : Kl(0, 2) = -kn : Kl(2, 0) = -kn : Kl(2, 2) = kn
        Kl(1, 1) = ks : Kl(1, 3) = -ks : Kl(3, 1) = -ks : Kl(3, 3) = ks
        ' Kg = T^T Kl T is the global stiffness, built once here because the spring is linear and
        ' the nodes do not move in this element. For node i at (0,0) and node j at (3,4), L = 5, c
        ' = 0.6 and s = 0.8, so the normal points along (0.6, 0.8).
        Kg = CType(T.TransposeThisAndMultiply(Kl.Multiply(T)), DenseMatrix)
    End Sub

    ''' <summary>
    ''' The tangent and the elastic stiffness are both the constant Kg. This is why
    ''' calculateStiffnessForceElastic can simply call this routine.
    ''' </summary>
    Public Overrides Sub calculateStiffnessForce(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        calculateStiffnessElastic(Klocal)
        calculateForce(du, Fin)
    End Sub

    Public Overrides Sub calculateStiffnessForceElastic(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        calculateStiffnessForce(du, Klocal, Fin)
    End Sub

    Public Overrides Sub calculateStiffnessElastic(ByRef Klocal As DenseMatrix)
        For r = 0 To 3
            For q = 0 To 3
                Klocal(r, q) = Kg(r, q)
            Next
        Next
    End Sub

    Public Overrides Sub calculateForce(ByRef du As DenseMatrix, ByRef Fin As DenseMatrix)
        ' The force is always rebuilt from the committed Fi plus Kg times du. Repeated calls
        ' within one step therefore do not accumulate; du must be the increment since the last
        ' update().
        Fitemp = CType(Fi.Add(Kg.Multiply(du)), DenseMatrix)
        ' Fin gets a copy, so the caller never shares Fitemp.
        Fin = CType(Fitemp.Clone(), DenseMatrix)
    End Sub

    Public Overrides Sub update()
        ' This commits the trial force. Without it, the next step starts again from the old Fi.
        Fi = CType(Fitemp.Clone(), DenseMatrix)
    End Sub

    ''' <summary>
    ''' Local end forces: id normal_i shear_i normal_j shear_j.
    ''' </summary>
    Public Overrides Sub getStress(ByVal outputfile As Object, ByVal i As Object)
        If Not isElementOn Then
            outputfile.WriteLine(i + 1 & " deactivate")
            Return
        End If
        ' T rotates the global end forces into normal and shear components of each node.
        Dim f = T.Multiply(Fi)
        outputfile.WriteLine(i + 1 & " " & f(0, 0) & " " & f(1, 0) & " " & f(2, 0) & " " & f(3, 0))
    End Sub

    Public Overrides Function returnForceContributiontoDOF(ByVal nodeid As Integer, ByVal dofid As Integer) As Double
        If Not isElementOn Or dofid > 1 Then Return 0
        Dim r As Double = 0
        For k = 0 To 1
            ' Row 2k+dofid of Fi is the x (0) or y (1) force at end k. If both ends carry the node
            ' id, the two contributions add.
            If nodesId(k) = nodeid Then r += Fi(2 * k + dofid, 0)
        Next
        Return r
    End Function
End Class
