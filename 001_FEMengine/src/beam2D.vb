Imports MathNet.Numerics.LinearAlgebra.Double

''' <summary>
''' Two-node plane frame element (Euler-Bernoulli) with three dofs per node: x, y and rotation.
''' Linear elastic; u and Fi hold the committed state, utemp and Fitemp the trial state.
''' leftLoad and Rightload hold a load along global x per unit length at node i (index 0) and
''' node j (index 1): leftLoad from the stage's trapezoid loads, Rightload from addDistributedLoad.
''' </summary>
Public Class beam2D
    Inherits Element

    Public E, A, I, L, c, s As Double
    Private T As New DenseMatrix(6, 6)
    Private Kl As New DenseMatrix(6, 6)
    Private Kg As DenseMatrix
    Public u As New DenseMatrix(6, 1)
    Public utemp As New DenseMatrix(6, 1)
    Public Fi As New DenseMatrix(6, 1)
    Public Fitemp As New DenseMatrix(6, 1)

    Public Sub New(ByRef nodei As node2d, ByRef nodej As node2d, ByVal E As Double, ByVal A As Double, ByVal I As Double)
        ReDim nodesId(1)
        nodesId(0) = nodei.nodeId
        nodesId(1) = nodej.nodeId
        NumDofs = 3
        NumNodes = 2
        elementType = TypeBeam2D
        IsSoilElement = False
        hasDistributedLoad = True
        Me.E = E
        Me.A = A
        Me.I = I
        L = Math.Sqrt((nodej.x - nodei.x) ^ 2 + (nodej.y - nodei.y) ^ 2)
        c = (nodej.x - nodei.x) / L
        s = (nodej.y - nodei.y) / L
        For k = 0 To 1
            T(3 * k, 3 * k) = c
            T(3 * k, 3 * k + 1) = s
            T(3 * k + 1, 3 * k) = -s
            T(3 * k + 1, 3 * k + 1) = c
            T(3 * k + 2, 3 * k + 2) = 1
        Next
        Dim ea As Double = E * A / L
        Dim k1 As Double = 12 * E * I / L ^ 3, k2 As Double = 6 * E * I / L ^ 2
        Dim k3 As Double = 4 * E * I / L, k4 As Double = 2 * E * I / L
        Kl(0, 0) = ea : Kl(0, 3) = -ea : Kl(3, 0) = -ea : Kl(3, 3) = ea
        Kl(1, 1) = k1 : Kl(1, 2) = k2 : Kl(1, 4) = -k1 : Kl(1, 5) = k2
        Kl(2, 1) = k2 : Kl(2, 2) = k3 : Kl(2, 4) = -k2 : Kl(2, 5) = k4
        Kl(4, 1) = -k1 : Kl(4, 2) = -k2 : Kl(4, 4) = k1 : Kl(4, 5) = -k2
        Kl(5, 1) = k2 : Kl(5, 2) = k4 : Kl(5, 4) = -k2 : Kl(5, 5) = k3
        Kg = CType(T.TransposeThisAndMultiply(Kl.Multiply(T)), DenseMatrix)
    End Sub

    Private Sub copyStiffness(ByRef Klocal As DenseMatrix)
        For r = 0 To 5
            For q = 0 To 5
                Klocal(r, q) = Kg(r, q)
            Next
        Next
    End Sub

    Public Overrides Sub calculateStiffnessForce(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        copyStiffness(Klocal)
        calculateForce(du, Fin)
    End Sub

    Public Overrides Sub calculateStiffnessForceElastic(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        calculateStiffnessForce(du, Klocal, Fin)
    End Sub

    Public Overrides Sub calculateStiffnessElastic(ByRef Klocal As DenseMatrix)
        copyStiffness(Klocal)
    End Sub

    Public Overrides Sub calculateForce(ByRef du As DenseMatrix, ByRef Fin As DenseMatrix)
        utemp = CType(u.Add(du), DenseMatrix)
        Fitemp = CType(Kg.Multiply(utemp), DenseMatrix)
        Fin = CType(Fitemp.Clone(), DenseMatrix)
    End Sub

    Public Overrides Sub update()
        u = CType(utemp.Clone(), DenseMatrix)
        Fi = CType(Fitemp.Clone(), DenseMatrix)
    End Sub

#Region "distributed loads"

    Public Overrides Sub clearDistributedLoad()
        leftLoad(0) = 0
        leftLoad(1) = 0
        Rightload(0) = 0
        Rightload(1) = 0
    End Sub

    Public Overrides Sub addexternalDistributedLoad(p1 As Double, p2 As Double)
        leftLoad(0) += p1
        leftLoad(1) += p2
    End Sub

    Public Overrides Sub addDistributedLoad(p1 As Double, p2 As Double)
        Rightload(0) += p1
        Rightload(1) += p2
    End Sub

    ''' <summary>
    ''' Fixed-end forces in local axes of the global-x load varying linearly from node i to node j.
    ''' </summary>
    Private Function localLoad() As DenseMatrix
        Dim q1 As Double = leftLoad(0) + Rightload(0)
        Dim q2 As Double = leftLoad(1) + Rightload(1)
        ' axial and transverse parts of the global-x load
        Dim a1 As Double = c * q1, a2 As Double = c * q2
        Dim w1 As Double = -s * q1, w2 As Double = -s * q2
        Dim f As New DenseMatrix(6, 1)
        f(0, 0) = L * (2 * a1 + a2) / 6
        f(3, 0) = L * (a1 + 2 * a2) / 6
        f(1, 0) = L * (7 * w1 + 3 * w2) / 20
        f(2, 0) = L ^ 2 * (3 * w1 + 2 * w2) / 60
        f(4, 0) = L * (3 * w1 + 7 * w2) / 20
        f(5, 0) = -L ^ 2 * (2 * w1 + 3 * w2) / 60
        Return f
    End Function

    Public Overrides Function getDistributedLoad()
        Return CType(T.TransposeThisAndMultiply(localLoad()), DenseMatrix)
    End Function

#End Region

    ''' <summary>
    ''' Local end actions: id Ni Vi Mi Nj Vj Mj (stiffness forces less the fixed-end forces of the
    ''' distributed load); "deactivate" when the beam is off.
    ''' </summary>
    Public Overrides Sub getStress(ByVal outputfile As Object, ByVal i As Object)
        If Not isElementOn Then
            outputfile.WriteLine(i + 1 & " deactivate")
            Return
        End If
        Dim f = T.Multiply(Fi).Subtract(localLoad())
        Dim line As String = (i + 1).ToString
        For k = 0 To 5
            line = line & " " & f(k, 0)
        Next
        outputfile.WriteLine(line)
    End Sub

    Public Overrides Function returnForceContributiontoDOF(ByVal nodeid As Integer, ByVal dofid As Integer) As Double
        If Not isElementOn Then Return 0
        Dim r As Double = 0
        Dim ext As DenseMatrix = CType(getDistributedLoad(), DenseMatrix)
        For k = 0 To 1
            If nodesId(k) = nodeid And dofid < 3 Then r += Fi(3 * k + dofid, 0) - ext(3 * k + dofid, 0)
        Next
        Return r
    End Function

End Class
