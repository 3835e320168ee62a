' Two-node spring with three DOFs per node, coupling x, y and rotation separately through the
' constant stiffnesses Kx, Ky and Krz. The force calls add Klocal·du to the committed force Fi and
' hold the trial result in Fitemp. update copies Fitemp into Fi, so it must run only after a step
' is accepted, and du is always measured from the last commit. getStress prints the committed
' forces.
Imports MathNet.Numerics.LinearAlgebra.Double

Public Class NodeToNodeSpringRot
    Inherits Element
    Public Fi As New DenseMatrix(6, 1)
    Public Fitemp As New DenseMatrix(6, 1)
    Public Kx As Double
    Public Ky As Double
    Public Krz As Double
    Public Sub New(ByRef nodei As node2d, ByRef nodej As node2d, ByRef Kx As Double, ByRef Ky As Double, ByRef Krz As Double)
        ReDim nodesId(1)

        numdofs = 3
        NumNodes = 2
        nodesId(0) = nodei.nodeId
        nodesId(1) = nodej.nodeId
        elementType = GlobalTypes.ElementTypes.HINGE_ELEMENT
        Me.Kx = Kx
        Me.Ky = Ky
        Me.Krz = Krz
    End Sub

    ''' <summary>
    ''' Klocal is filled in place. Entries 0–2 pair with 3–5, and only the twelve coupling terms are
    ''' written, so every other entry keeps whatever the caller passed in. Example: with Kx=100 and
    ''' du(0)=0.01, du(3)=0, Fitemp(0) grows by 1 and Fitemp(3) drops by 1.
    ''' </summary>
    Public Overrides Sub calculateStiffnessForce(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        Klocal(0, 0) = Kx
        Klocal(0, 3) = -Kx
        Klocal(3, 0) = -Kx
        Klocal(3, 3) = Kx

        Klocal(1, 1) = Ky
        Klocal(1, 4) = -Ky
        Klocal(4, 1) = -Ky
        Klocal(4, 4) = Ky

        Klocal(2, 2) = Krz
        Klocal(2, 5) = -Krz
        Klocal(5, 2) = -Krz
        Klocal(5, 5) = Krz

        Fitemp = Fi + Klocal * du
        ' Cloning gives the caller its own matrix, so later changes to Fitemp do not alter Fin.
        Fin = Fitemp.Clone
    End Sub
    Public Overrides Sub calculateStiffnessForceElastic(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        calculateStiffnessForce(du, Klocal, Fin)
    End Sub
    Public Overrides Sub calculateStiffnessElastic(ByRef Klocal As DenseMatrix)
        Klocal(0, 0) = Kx
        Klocal(0, 3) = -Kx
        Klocal(3, 0) = -Kx
        Klocal(3, 3) = Kx

        Klocal(1, 1) = Ky
        Klocal(1, 4) = -Ky
        Klocal(4, 1) = -Ky
        Klocal(4, 4) = Ky

        Klocal(2, 2) = Krz
        Klocal(2, 5) = -Krz
        Klocal(5, 2) = -Krz
        Klocal(5, 5) = Krz
    End Sub


    Public Overrides Sub calculateForce(ByRef du As DenseMatrix, ByRef Fin As DenseMatrix)
        ' A new matrix starts at zero, so the entries that are not set add nothing to the force.
        Dim klocal As New DenseMatrix(6, 6)

        klocal(0, 0) = Kx
        klocal(0, 3) = -Kx
        klocal(3, 0) = -Kx
        klocal(3, 3) = Kx

        klocal(1, 1) = Ky
        klocal(1, 4) = -Ky
        klocal(4, 1) = -Ky
        klocal(4, 4) = Ky

        klocal(2, 2) = Krz
        klocal(2, 5) = -Krz
        klocal(5, 2) = -Krz
        klocal(5, 5) = Krz

        Fitemp = Fi + klocal * du
        Fin = Fitemp.Clone
    End Sub

    Public Overrides Sub update()
        Fi = Fitemp.Clone
    End Sub
    ''' <summary>
    ''' Writes one line: the index i+1, then the six entries of Fi separated by spaces.
    ''' </summary>
    Public Overrides Sub getStress(ByVal outputfile, ByVal i)
        Dim linestress As String = ""
        For j = 1 To Fi.RowCount
            linestress = linestress & " " & Fi(j - 1, 0)
        Next
        outputfile.WriteLine(i + 1 & " " & linestress)
    End Sub


End Class
