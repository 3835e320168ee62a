Imports MathNet.Numerics.LinearAlgebra.Double

''' <summary>
''' Grounded springs on one node, one per dof (x, y and, on a 3-dof node, rotation) with
''' stiffnesses k1, k2, k3. A dof flagged in isEP is elastic-perfectly plastic: its force stays
''' between -|plres(d, 0)| and +|plres(d, 1)|.
''' </summary>
Public Class Spring1DOF
    Inherits Element

    Public k(2) As Double
    Public isEP(2) As Boolean
    Public plres(2, 1) As Double
    ''' <summary>
    ''' Fraction of the stiffness kept in the tangent of a yielded spring.
    ''' </summary>
    Public cof As Double = 0.0001
    ''' <summary>
    ''' Fi holds the committed force of each dof and Fitemp the trial force from the last trial
    ''' call. Entries at or beyond NumDofs are never written and stay zero.
    ''' </summary>
    Public Fi(2), Fitemp(2) As Double
    ''' <summary>
    ''' Set again on every trial call, so it reports whether the latest trial clipped a dof, not the
    ''' committed state.
    ''' </summary>
    Private yielded(2) As Boolean

    Public Sub New(ByRef nodei As node2d, ByVal k1 As Double, ByVal k2 As Double, ByVal k3 As Double, ByVal isEP() As Boolean, ByVal plres(,) As Double)
        ReDim nodesId(0)
        nodesId(0) = nodei.nodeId
        NumNodes = 1
        ' A node with more than three dofs gets springs on its first three only.
        NumDofs = Math.Min(nodei.numDof, 3)
        elementType = Element.Spring1DOF
        IsSoilElement = False
        k(0) = k1
        k(1) = k2
        k(2) = k3
        For d = 0 To 2
            Me.isEP(d) = isEP(d)
            Me.plres(d, 0) = plres(d, 0)
            Me.plres(d, 1) = plres(d, 1)
        Next
    End Sub

    ''' <summary>
    ''' Trial forces from the committed ones; returns the tangent of each dof.
    ''' </summary>
    Private Function trial(ByRef du As DenseMatrix) As Double()
        ' Each trial starts again from the committed Fi, so calling it several times in one step
        ' does not accumulate force. For example, with k = 1000, plres(d, 1) = 5, Fi = 4 and du =
        ' 0.002, f is 6 and is clipped to 5, and the tangent becomes 0.1.
        Dim kt(2) As Double
        For d = 0 To NumDofs - 1
            Dim f As Double = Fi(d) + k(d) * du(d, 0)
            kt(d) = k(d)
            If isEP(d) Then
                ' Both limits are taken as magnitudes, so the sign of the input resistances does
                ' not matter.
                Dim lower As Double = -Math.Abs(plres(d, 0)), upper As Double = Math.Abs(plres(d, 1))
                If f > upper Then
                    f = upper
                    kt(d) = cof * k(d)
                ElseIf f < lower Then
                    f = lower
                    kt(d) = cof * k(d)
                End If
            End If
            ' A clipped dof whose k is zero keeps a tangent equal to k and is not flagged as
            ' yielded.
            yielded(d) = kt(d) <> k(d)
            Fitemp(d) = f
        Next
        Return kt
    End Function

    Public Overrides Sub calculateStiffnessForce(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        Dim kt() As Double = trial(du)
        For d = 0 To NumDofs - 1
            Klocal(d, d) = kt(d)
            Fin(d, 0) = Fitemp(d)
        Next
    End Sub

    Public Overrides Sub calculateStiffnessForceElastic(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        ' The trial still clips the forces to the plastic limits, but the full elastic stiffness
        ' goes into Klocal.
        trial(du)
        For d = 0 To NumDofs - 1
            Klocal(d, d) = k(d)
            Fin(d, 0) = Fitemp(d)
        Next
    End Sub

    Public Overrides Sub calculateStiffnessElastic(ByRef Klocal As DenseMatrix)
        For d = 0 To NumDofs - 1
            Klocal(d, d) = k(d)
        Next
    End Sub

    Public Overrides Sub calculateForce(ByRef du As DenseMatrix, ByRef Fin As DenseMatrix)
        trial(du)
        For d = 0 To NumDofs - 1
            Fin(d, 0) = Fitemp(d)
        Next
    End Sub

    Public Overrides Sub update()
        ' All three entries are copied, including the unused ones, which stay zero.
        Array.Copy(Fitemp, Fi, 3)
    End Sub

    Public Overrides Function isyielded()
        ' Returns 1 when any dof was clipped in the latest trial, else 0.
        Return If(yielded(0) Or yielded(1) Or yielded(2), 1, 0)
    End Function

    Public Overrides Sub getStress(ByVal outputfile As Object, ByVal i As Object)
        Dim line As String = (i + 1).ToString
        For d = 0 To NumDofs - 1
            line = line & " " & Fi(d)
        Next
        outputfile.WriteLine(line)
    End Sub

    Public Overrides Function returnForceContributiontoDOF(ByVal nodeid As Integer, ByVal dofid As Integer) As Double
        ' Only this spring's own node and its first NumDofs dofs receive force, and the result is
        ' zero while the element is off.
        If Not isElementOn Or nodesId(0) <> nodeid Or dofid >= NumDofs Then Return 0
        Return Fi(dofid)
    End Function
End Class
