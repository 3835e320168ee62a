''' <summary>
''' Flow element whose conductance uses permeability K, thickness Thick, and length L measured
''' between the first two nodes. calculateShapeFunction must run before getCflow, because it fills
''' the 4×4 Cflow matrix that getCflow reads. The two-node form also stores the heads H1 and H2,
''' which getQflow turns into nodal flow terms. The four-node form returns zero flow terms.
''' </summary>
Public Class permeabilityInterface2D
    Inherits Element
    Private L As Double
    Private Thick As Double
    Private K As Double
    Private Cflow(3, 3) As Double
    Private H1 As Double
    Private H2 As Double
    Public Sub New(ByVal nodei As node2d, ByVal nodej As node2d, ByVal nodek As node2d, ByVal nodel As node2d, K As Double, Thickness As Double)

        hasShapeFunctions = True
        hasFlow = True
        hasDistributedLoad = False
        IsSoilElement = False
        ReDim nodesId(3)
        numdofs = 2
        NumNodes = 4
        elementType = GlobalTypes.ElementTypes.PERMEABILITY_INTERFACE
        nodesId(0) = nodei.nodeId
        nodesId(1) = nodej.nodeId
        nodesId(2) = nodek.nodeId
        nodesId(3) = nodel.nodeId
        ' L uses only nodei and nodej, so nodek and nodel do not affect the geometry.
        L = Math.Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2)
        Me.K = K
        Thick = Thickness
    End Sub
    Public Sub New(ByVal nodei As node2d, ByVal nodej As node2d, K As Double, Thickness As Double, ByRef H1 As Double, ByRef H2 As Double)

        hasShapeFunctions = True
        hasFlow = True
        hasDistributedLoad = False
        IsSoilElement = False
        ReDim nodesId(1)
        numdofs = 2
        NumNodes = 2
        elementType = GlobalTypes.ElementTypes.PERMEABILITY_INTERFACE
        nodesId(0) = nodei.nodeId
        nodesId(1) = nodej.nodeId
        L = Math.Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2)
        Me.K = K
        Thick = Thickness

        Me.H1 = H1
        Me.H2 = H2
    End Sub

    ''' <summary>
    ''' Each diagonal holds both terms. Pairs (0,1) and (2,3) couple through K·L/(2·Thick), and
    ''' pairs (0,2) and (1,3) through K·Thick/(2·L), so each row sums to zero. Example: with K=1,
    ''' L=2 and Thick=1, row 0 is 1.25, -1, -0.25, 0.
    ''' </summary>
    Public Overrides Sub calculateShapeFunction(ByRef x() As Double, ByRef y() As Double)
        For i = 0 To 3
            Cflow(i, i) = K * L / (2 * Thick) + K * Thick / (2 * L)
        Next
        Cflow(0, 1) = -K * L / (2 * Thick)
        Cflow(1, 0) = -K * L / (2 * Thick)
        Cflow(0, 2) = -K * Thick / (2 * L)
        Cflow(2, 0) = -K * Thick / (2 * L)
        Cflow(3, 1) = -K * Thick / (2 * L)
        Cflow(1, 3) = -K * Thick / (2 * L)
        Cflow(2, 3) = -K * L / (2 * Thick)
        Cflow(3, 2) = -K * L / (2 * Thick)

    End Sub
    Public Overrides Function getCflow(ByVal i As Integer, ByVal j As Integer)
        Return Cflow(i, j)
    End Function

    ''' <summary>
    ''' Example: H1=10, K=1, Thick=1 and L=2 give 10/4=2.5 for node 0. Any other index, or the
    ''' four-node form, gives 0.
    ''' </summary>
    Public Overrides Function getQflow(ByVal i As Integer)
        If NumNodes = 2 Then
            If i = 0 Then
                Return H1 * K * Thick / (2 * L)
            ElseIf i = 1 Then
                Return H2 * K * Thick / (2 * L)
            End If
        Else
            Return 0
        End If
        Return 0
    End Function

End Class
