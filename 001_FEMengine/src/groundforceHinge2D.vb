' Rotational spring between two nodes that acts only on rotation DOFs 2 and 5. Its stiffness
' depends on the direction of the relative rotation increment: full Krot one way, and Krot scaled
' by cof the other way. Trial forces go into Fitemp from the committed Fi, and update commits
' them, as in the other spring elements.
Imports MathNet.Numerics.LinearAlgebra.Double

Public Class groundforceHinge2D
    Inherits Element
    Public Fi As New DenseMatrix(6, 1)
    Public Fitemp As New DenseMatrix(6, 1)
    Public Krot As Double
    Public Springsign As Double
    Public sign As Double
    ''' <summary>
    ''' Factor applied to Krot on the soft side, leaving one millionth of the stiffness.
    ''' </summary>
    Public cof As Double = 0.000001
    Public Sub New(ByRef nodei As node2d, ByRef nodej As node2d, ByRef Krot As Double, sign As Integer)
        ReDim nodesId(1)

        numdofs = 3
        NumNodes = 2
        nodesId(0) = nodei.nodeId
        nodesId(1) = nodej.nodeId
        elementType = GlobalTypes.ElementTypes.HINGE_ELEMENT
        Me.Krot = Krot
        Me.sign = sign
    End Sub

    Public Overrides Sub calculateStiffnessForce(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        ' The branch looks only at the increment du and ignores the total rotation. Example: with
        ' sign=1, du(5)=0.002 and du(2)=0.001, the product is 0.001 ≥ 0, giving full Krot. With
        ' sign=-1 and the same du, it is softened to Krot·1e-6. A zero increment counts as stiff.
        If (sign * (du(5, 0) - du(2, 0))) >= 0 Then
            Klocal(2, 2) = Krot
            Klocal(2, 5) = -Krot
            Klocal(5, 2) = -Krot
            Klocal(5, 5) = Krot
        Else
            Klocal(2, 2) = Krot * cof
            Klocal(2, 5) = -Krot * cof
            Klocal(5, 2) = -Krot * cof
            Klocal(5, 5) = Krot * cof
        End If

        Fitemp = Fi + Klocal * du
        Fin = Fitemp.Clone
    End Sub
    ''' <summary>
    ''' The force uses the stiffness from the branch. Klocal is then overwritten with full Krot, so
    ''' the matrix returned is stiff even when the force used the reduced value.
    ''' </summary>
    Public Overrides Sub calculateStiffnessForceElastic(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        If (sign * (du(5, 0) - du(2, 0))) >= 0 Then
            Klocal(2, 2) = Krot
            Klocal(2, 5) = -Krot
            Klocal(5, 2) = -Krot
            Klocal(5, 5) = Krot
        Else
            Klocal(2, 2) = Krot * cof
            Klocal(2, 5) = -Krot * cof
            Klocal(5, 2) = -Krot * cof
            Klocal(5, 5) = Krot * cof
        End If

        Fitemp = Fi + Klocal * du
        Fin = Fitemp.Clone
        Klocal(2, 2) = Krot
        Klocal(2, 5) = -Krot
        Klocal(5, 2) = -Krot
        Klocal(5, 5) = Krot

    End Sub
    Public Overrides Sub calculateStiffnessElastic(ByRef Klocal As DenseMatrix)
        Klocal(2, 2) = Krot
        Klocal(2, 5) = -Krot
        Klocal(5, 2) = -Krot
        Klocal(5, 5) = Krot
    End Sub


    ''' <summary>
    ''' This builds its own zero matrix with the same direction rule and returns only the force.
    ''' </summary>
    Public Overrides Sub calculateForce(ByRef du As DenseMatrix, ByRef Fin As DenseMatrix)
        Dim klocal As New DenseMatrix(6, 6)
        If (sign * (du(5, 0) - du(2, 0))) >= 0 Then
            klocal(2, 2) = Krot
            klocal(2, 5) = -Krot
            klocal(5, 2) = -Krot
            klocal(5, 5) = Krot
        Else
            klocal(2, 2) = Krot * cof
            klocal(2, 5) = -Krot * cof
            klocal(5, 2) = -Krot * cof
            klocal(5, 5) = Krot * cof
        End If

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


End Class
