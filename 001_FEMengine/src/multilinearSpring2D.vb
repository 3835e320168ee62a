' One-node spring acting on a single DOF (index dof) with a piecewise-linear force–displacement
' curve given by uvalues and Fvalues. Udof holds the committed displacement and Udoftemp the trial
' one. The force calls evaluate the curve at Udof+du and write only row dof of Fitemp, and update
' commits both the displacement and the force.
Imports MathNet.Numerics.LinearAlgebra.Double

Public Class multilinearSpring2D
    Inherits Element
    Public dof As Integer
    Public Fvalues As Double()
    Public uvalues As Double()
    Public nv As Integer
    Public Udof As Double
    Public Udoftemp As Double
    Public Fi As New DenseMatrix(3, 1)
    Public Fitemp As New DenseMatrix(3, 1)
    Public Sub New(ByRef nodei As node2d, ByRef dof As Integer, ByRef F() As Double, ByRef u() As Double)

        ReDim nodesId(0)

        numdofs = 3
        NumNodes = 1
        nodesId(0) = nodei.nodeId
        uvalues = u
        Fvalues = F

        Me.dof = dof
        ' nv is the last index, so the curve has nv+1 points and nv segments. At least two points
        ' are needed, or the fallback lines index below zero.
        nv = uvalues.GetUpperBound(0)
        elementType = GlobalTypes.ElementTypes.MULTILINEARSPRING_ELEMENT
    End Sub

    Public Overrides Sub calculateStiffnessForce(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        Udoftemp = Udof + du(dof, 0)
        ' The curve gives total force, not an increment, so Fitemp(dof) is replaced rather than
        ' added to Fi.
        Fitemp(dof, 0) = getForceAtDOF(du(dof, 0))
        Klocal(dof, dof) = getStiffnessAtDOF(du(dof, 0))
        Fin = Fitemp.Clone
    End Sub
    Public Overrides Sub calculateStiffnessForceElastic(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        Udoftemp = Udof + du(dof, 0)
        Fitemp(dof, 0) = getForceAtDOF(du(dof, 0))
        ' getStiffnessAtDOF(0) evaluates at the committed Udof, giving the tangent at the start of
        ' the step instead of at the trial point.
        Klocal(dof, dof) = getStiffnessAtDOF(0)
        Fin = Fitemp.Clone
    End Sub

    Public Overrides Sub calculateForce(ByRef du As DenseMatrix, ByRef Fin As DenseMatrix)
        Dim klocal As New DenseMatrix(3, 3)

        Udoftemp = Udof + du(dof, 0)
        Fitemp(dof, 0) = getForceAtDOF(du(dof, 0))
        Fin = Fitemp.Clone
    End Sub

    Public Overrides Sub calculateStiffnessElastic(ByRef Klocal As DenseMatrix)
        Klocal(dof, dof) = getStiffnessAtDOF(0)
    End Sub

    Public Overrides Sub update()
        Fi = Fitemp.Clone
        Udof = Udoftemp
    End Sub
    Public Overrides Sub getStress(ByVal outputfile, ByVal i)
        Dim linestress As String = ""
        For j = 1 To Fi.RowCount
            linestress = linestress & " " & Fi(j - 1, 0)
        Next
        outputfile.WriteLine(i + 1 & " " & linestress)
    End Sub
    ''' <summary>
    ''' Finds the segment that brackets total = du+Udof and interpolates linearly. Example:
    ''' u={0,1,3}, F={0,10,20}, total=2 falls in segment 1, giving 1/2·10+10=15. A negative total
    ''' matches only a segment whose u values decrease.
    ''' </summary>
    Public Function getForceAtDOF(ByRef du As Double)
        Dim udoftot As Double
        Dim dudof As Double
        udoftot = du + Udof
        For j = 0 To nv - 1
            If udoftot >= 0 Then
                If udoftot >= uvalues(j) And udoftot <= uvalues(j + 1) Then
                    dudof = udoftot - uvalues(j)
                    Return dudof / (uvalues(j + 1) - uvalues(j)) * (Fvalues(j + 1) - Fvalues(j)) + Fvalues(j)

                End If
            Else
                If udoftot <= uvalues(j) And udoftot >= uvalues(j + 1) Then
                    dudof = uvalues(j) - udoftot
                    Return -dudof / (uvalues(j + 1) - uvalues(j)) * (Fvalues(j + 1) - Fvalues(j)) + Fvalues(j)

                End If
            End If
        Next
        ' When no segment brackets the total, the line through the last two points is extended.
        ' With the example above, total=4 gives 3/2·10+10=25, and total=-1 gives 0.
        If udoftot >= 0 Then
            dudof = udoftot - uvalues(nv - 1)
            Return dudof / (uvalues(nv) - uvalues(nv - 1)) * (Fvalues(nv) - Fvalues(nv - 1)) + Fvalues(nv - 1)
        Else
            dudof = uvalues(nv - 1) - udoftot
            Return -dudof / (uvalues(nv) - uvalues(nv - 1)) * (Fvalues(nv) - Fvalues(nv - 1)) + Fvalues(nv - 1)
        End If

    End Function


    ''' <summary>
    ''' Returns the slope of the first segment that brackets the total, so at a shared breakpoint
    ''' the lower segment wins. Beyond the points it uses the slope of the last segment.
    ''' </summary>
    Public Function getStiffnessAtDOF(ByRef du As Double)
        Dim udoftot As Double
        udoftot = du + Udof

        For j = 0 To nv - 1
            If udoftot >= 0 Then
                If udoftot >= uvalues(j) And udoftot <= uvalues(j + 1) Then
                    Return (Fvalues(j + 1) - Fvalues(j)) / (uvalues(j + 1) - uvalues(j))
                End If
            Else
                If udoftot <= uvalues(j) And udoftot >= uvalues(j + 1) Then
                    Return (Fvalues(j + 1) - Fvalues(j)) / (uvalues(j + 1) - uvalues(j))
                End If
            End If
        Next
        Return (Fvalues(nv) - Fvalues(nv - 1)) / (uvalues(nv) - uvalues(nv - 1))
    End Function

End Class
