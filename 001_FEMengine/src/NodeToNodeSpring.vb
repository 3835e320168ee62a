Imports MathNet.Numerics.LinearAlgebra.Double

''' <summary>
''' Linear springs tying the translations of two nodes: kx along global x and ks along global y.
''' The lumped mass is kept with the element; the dynamic stages of the engine are quasi-static.
''' </summary>
Public Class NodeToNodeSpring
    Inherits Element

    ''' <summary>
    ''' Fi holds the committed end forces in the order x at node i, y at node i, x at node j, y at
    ''' node j. Fitemp holds the trial forces from the last calculateForce, and only update copies
    ''' them into Fi.
    ''' </summary>
    Public Fi As New DenseMatrix(4, 1)
    Public Fitemp As New DenseMatrix(4, 1)
    Public Kx As Double
    Public Ks As Double
    Public Mass As Double

    Public Sub New(ByRef nodei As node2d, ByRef nodej As node2d, ByVal kx As Double, ByVal ks As Double, ByVal mass As Double)
        ReDim nodesId(1)
        nodesId(0) = nodei.nodeId
        nodesId(1) = nodej.nodeId
        NumDofs = 2
        NumNodes = 2
        elementType = GlobalTypes.ElementTypes.HINGE_ELEMENT
        IsSoilElement = False
        Me.Kx = kx
        Me.Ks = ks
        Me.Mass = mass
    End Sub

    ''' <summary>
    ''' Only the eight entries of the x and y coupling blocks are written. Every other entry of
    ''' Klocal keeps whatever it held, so the caller has to pass a zeroed 4x4 matrix.
    ''' </summary>
    Public Overrides Sub calculateStiffnessElastic(ByRef Klocal As DenseMatrix)
        Klocal(0, 0) = Kx
        Klocal(0, 2) = -Kx
        Klocal(2, 0) = -Kx
        Klocal(2, 2) = Kx

        Klocal(1, 1) = Ks
        Klocal(1, 3) = -Ks
        Klocal(3, 1) = -Ks
        Klocal(3, 3) = Ks
    End Sub

    Public Overrides Sub calculateStiffnessForce(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        calculateStiffnessElastic(Klocal)
        calculateForce(du, Fin)
    End Sub

    Public Overrides Sub calculateStiffnessForceElastic(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        calculateStiffnessForce(du, Klocal, Fin)
    End Sub

    ''' <summary>
    ''' The force is incremental from the committed Fi, so du is measured from the last update and
    ''' repeated calls within a step do not accumulate. For example, with Kx = 100 and du = (0.01,
    ''' 0, 0, 0), the trial force is Fi + (1, 0, -1, 0).
    ''' </summary>
    Public Overrides Sub calculateForce(ByRef du As DenseMatrix, ByRef Fin As DenseMatrix)
        Dim klocal As New DenseMatrix(4, 4)
        calculateStiffnessElastic(klocal)
        Fitemp = Fi + klocal * du
        Fin = Fitemp.Clone
    End Sub

    Public Overrides Sub update()
        Fi = Fitemp.Clone
    End Sub

    Public Overrides Sub getStress(ByVal outputfile, ByVal i)
        Dim linestress As String = ""
        For j = 1 To Fi.RowCount
            linestress = linestress & " " & Fi(j - 1, 0)
        Next
        outputfile.WriteLine(i + 1 & " " & linestress)
    End Sub

    ''' <summary>
    ''' dofid 0 is x and dofid 1 is y, and any higher dof gets 0. If both node ids match nodeid,
    ''' both end forces are added together.
    ''' </summary>
    Public Overrides Function returnForceContributiontoDOF(ByVal nodeid As Integer, ByVal dofid As Integer) As Double
        If Not isElementOn Or dofid > 1 Then Return 0
        Dim r As Double = 0
        For k = 0 To 1
            If nodesId(k) = nodeid Then r += Fi(2 * k + dofid, 0)
        Next
        Return r
    End Function
End Class
