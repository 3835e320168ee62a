Imports MathNet.Numerics.LinearAlgebra.Double

''' <summary>
''' Six-node zero-thickness interface: nodes 1-3 lie on side A (two ends and the middle node) and
''' nodes 4-6 on side B at the same places (paired with side A by position). The tangent t runs
''' from the first listed end of side A to the other; the normal n is t turned 90 degrees
''' anticlockwise, and side B lies on the +n side, so a positive normal relative displacement
''' (B minus A) opens the interface. Three Gauss points along the quadratic edge, each with its own
''' copy of the friction law (slot 0 tangential, slot 1 normal).
''' </summary>
Public Class zerothickInterface
    Inherits Element

    Private laws(2) As InterfaceFrictionLawOpt
    ''' <summary>
    ''' Relative displacement (tangential, normal) at Gauss point g from the 12 element dofs.
    ''' </summary>
    Private B(2, 1, 11) As Double
    Private wJ(2) As Double
    Public Fi(11), Fitemp(11) As Double

    Public Sub New(ByRef n1 As node2d, ByRef n2 As node2d, ByRef n3 As node2d, ByRef n4 As node2d, ByRef n5 As node2d, ByRef n6 As node2d, ByVal law As InterfaceFrictionLawOpt)
        Dim nd() As node2d = {n1, n2, n3, n4, n5, n6}
        ReDim nodesId(5)
        For k = 0 To 5
            nodesId(k) = nd(k).nodeId
        Next
        NumDofs = 2
        NumNodes = 6
        elementType = typezeroThickness
        IsSoilElement = False
        laws(0) = law
        laws(1) = CType(law.copyMe(), InterfaceFrictionLawOpt)
        laws(2) = CType(law.copyMe(), InterfaceFrictionLawOpt)

        ' side A: which of the three nodes is the middle one
        Dim mid As Integer = 0
        Dim best As Double = Double.MaxValue
        For m = 0 To 2
            Dim a As Integer = (m + 1) Mod 3, b As Integer = (m + 2) Mod 3
            Dim dev As Double = dist(nd(a), nd(m)) + dist(nd(m), nd(b)) - dist(nd(a), nd(b))
            If dev < best Then
                best = dev
                mid = m
            End If
        Next
        Dim ends As New List(Of Integer)
        For m = 0 To 2
            If m <> mid Then ends.Add(m)
        Next
        ' positions along the edge: first end, middle, second end
        Dim aIdx() As Integer = {ends(0), mid, ends(1)}
        Dim bIdx(2) As Integer
        Dim taken(5) As Boolean
        For p = 0 To 2
            Dim dbest As Double = Double.MaxValue
            For q = 3 To 5
                Dim d As Double = dist(nd(aIdx(p)), nd(q))
                If Not taken(q) AndAlso d < dbest Then
                    dbest = d
                    bIdx(p) = q
                End If
            Next
            taken(bIdx(p)) = True
        Next

        Dim gs() As Double = {-Math.Sqrt(0.6), 0, Math.Sqrt(0.6)}
        Dim gw() As Double = {5.0 / 9, 8.0 / 9, 5.0 / 9}
        For g = 0 To 2
            Dim sg As Double = gs(g)
            Dim N() As Double = {sg * (sg - 1) / 2, 1 - sg * sg, sg * (sg + 1) / 2}
            Dim dN() As Double = {sg - 0.5, -2 * sg, sg + 0.5}
            Dim xs As Double = 0, ys As Double = 0
            For p = 0 To 2
                xs += dN(p) * nd(aIdx(p)).x
                ys += dN(p) * nd(aIdx(p)).y
            Next
            Dim J As Double = Math.Sqrt(xs * xs + ys * ys)
            Dim tx As Double = xs / J, ty As Double = ys / J
            Dim nx As Double = -ty, ny As Double = tx
            wJ(g) = gw(g) * J
            For p = 0 To 2
                B(g, 0, 2 * bIdx(p)) += N(p) * tx
                B(g, 0, 2 * bIdx(p) + 1) += N(p) * ty
                B(g, 0, 2 * aIdx(p)) -= N(p) * tx
                B(g, 0, 2 * aIdx(p) + 1) -= N(p) * ty
                B(g, 1, 2 * bIdx(p)) += N(p) * nx
                B(g, 1, 2 * bIdx(p) + 1) += N(p) * ny
                B(g, 1, 2 * aIdx(p)) -= N(p) * nx
                B(g, 1, 2 * aIdx(p) + 1) -= N(p) * ny
            Next
        Next
    End Sub

    Private Shared Function dist(ByVal a As node2d, ByVal b As node2d) As Double
        Return Math.Sqrt((a.x - b.x) ^ 2 + (a.y - b.y) ^ 2)
    End Function

    ''' <summary>
    ''' mode 0: tangent, 1: elastic stiffness with the real force. K may be Nothing.
    ''' </summary>
    Private Sub evaluate(ByRef du As DenseMatrix, ByRef K As DenseMatrix, ByRef Fin As DenseMatrix, ByVal mode As Integer)
        Dim F(11) As Double
        Dim Ke(11, 11) As Double
        For g = 0 To 2
            Dim de(1) As Double
            For j = 0 To 11
                de(0) += B(g, 0, j) * du(j, 0)
                de(1) += B(g, 1, j) * du(j, 0)
            Next
            Dim Dep(1, 1) As Double
            Dim Sn(1) As Double
            laws(g).CalculationDepSnPlaneStrain(de, Dep, Sn)
            If mode = 1 Then
                Dep = New Double(1, 1) {}
                laws(g).CalculationDepSnPlaneStrainElastic(Dep)
            End If
            For i = 0 To 11
                F(i) += wJ(g) * (B(g, 0, i) * Sn(0) + B(g, 1, i) * Sn(1))
                If K IsNot Nothing Then
                    For j = 0 To 11
                        Ke(i, j) += wJ(g) * (B(g, 0, i) * (Dep(0, 0) * B(g, 0, j) + Dep(0, 1) * B(g, 1, j)) + B(g, 1, i) * (Dep(1, 0) * B(g, 0, j) + Dep(1, 1) * B(g, 1, j)))
                    Next
                End If
            Next
        Next
        If K IsNot Nothing Then
            For i = 0 To 11
                For j = 0 To 11
                    K(i, j) = Ke(i, j)
                Next
            Next
        End If
        For i = 0 To 11
            Fitemp(i) = F(i)
            Fin(i, 0) = F(i)
        Next
    End Sub

    Public Overrides Sub calculateStiffnessForce(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        evaluate(du, Klocal, Fin, 0)
    End Sub

    Public Overrides Sub calculateStiffnessForceElastic(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        evaluate(du, Klocal, Fin, 1)
    End Sub

    Public Overrides Sub calculateForce(ByRef du As DenseMatrix, ByRef Fin As DenseMatrix)
        evaluate(du, Nothing, Fin, 0)
    End Sub

    Public Overrides Sub calculateStiffnessElastic(ByRef Klocal As DenseMatrix)
        Dim Ke(11, 11) As Double
        For g = 0 To 2
            Dim Dep(1, 1) As Double
            laws(g).CalculationDepSnPlaneStrainElastic(Dep)
            For i = 0 To 11
                For j = 0 To 11
                    Ke(i, j) += wJ(g) * (B(g, 0, i) * (Dep(0, 0) * B(g, 0, j) + Dep(0, 1) * B(g, 1, j)) + B(g, 1, i) * (Dep(1, 0) * B(g, 0, j) + Dep(1, 1) * B(g, 1, j)))
                Next
            Next
        Next
        For i = 0 To 11
            For j = 0 To 11
                Klocal(i, j) = Ke(i, j)
            Next
        Next
    End Sub

    Public Overrides Sub update()
        For g = 0 To 2
            laws(g).update()
        Next
        Array.Copy(Fitemp, Fi, 12)
    End Sub

    ''' <summary>
    ''' id, then shear and normal stress at the three Gauss points; "deactivate" when off.
    ''' </summary>
    Public Overrides Sub getStress(ByVal outputfile As Object, ByVal i As Object)
        If Not isElementOn Then
            outputfile.WriteLine(i + 1 & " deactivate")
            Return
        End If
        Dim line As String = (i + 1).ToString
        For g = 0 To 2
            Dim s As Double() = laws(g).getstress()
            line = line & " " & s(0) & " " & s(1)
        Next
        outputfile.WriteLine(line)
    End Sub

    Public Overrides Function returnForceContributiontoDOF(ByVal nodeid As Integer, ByVal dofid As Integer) As Double
        If Not isElementOn Or dofid > 1 Then Return 0
        Dim r As Double = 0
        For k = 0 To 5
            If nodesId(k) = nodeid Then r += Fi(2 * k + dofid)
        Next
        Return r
    End Function
End Class
