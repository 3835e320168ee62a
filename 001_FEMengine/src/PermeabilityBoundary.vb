''' <summary>
''' Builds a symmetric 4x4 flow matrix for a boundary strip between two nodes, from the segment
''' length L, permeability K and a thickness. getCflow returns one entry of that matrix. getQflow
''' returns a load term that uses only H1 and H2, at indices 0 and 1.
''' </summary>
Public Class PermeabilityBoundary
    Dim L As Double
    Dim Thick As Double
    Dim K As Double
    Dim Cflow(3, 3) As Double

    Dim H1 As Double
    Dim H2 As Double
    Public nodesId(1) As Integer
    Public Sub New(ByVal nodei As node2d, ByVal nodej As node2d, ByVal K As Double, ByVal Thickness As Double, ByRef H1 As Double, ByRef H2 As Double)
        nodesId(0) = nodei.nodeId
        nodesId(1) = nodej.nodeId

        L = Math.Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2)
        Me.K = K
        Thick = Thickness

        Me.H1 = H1
        Me.H2 = H2

        For i = 0 To 3
            ' Each diagonal is K*L/(2*Thick) + K*Thick/(2*L); e.g. K=1, L=2, Thick=1 gives 1 +
            ' 0.25 = 1.25.
            Cflow(i, i) = K * L / (2 * Thick) + K * Thick / (2 * L)
        Next
        ' Pairs (0,1) and (2,3) take -K*Thick/(2L), pairs (0,2) and (1,3) take -K*L/(2Thick), and
        ' (0,3) and (1,2) stay zero.
        Cflow(0, 1) = -K * Thick / (2 * L)
        Cflow(1, 0) = -K * Thick / (2 * L)
        Cflow(0, 2) = -K * L / (2 * Thick)
        Cflow(2, 0) = -K * L / (2 * Thick)
        Cflow(3, 1) = -K * L / (2 * Thick)
        Cflow(1, 3) = -K * L / (2 * Thick)
        Cflow(2, 3) = -K * Thick / (2 * L)
        Cflow(3, 2) = -K * Thick / (2 * L)
    End Sub

    Public Function getCflow(i As Integer, j As Integer)
        Return Cflow(i, j)
    End Function

    Public Function getQflow(i As Integer)
        Select Case i
            Case 0
                Return H1 * K * L / (2 * Thick)
            Case 1
                Return H2 * K * L / (2 * Thick)
            Case Else
                Return 0
        End Select
    End Function
End Class
