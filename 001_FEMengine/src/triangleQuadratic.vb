Imports MathNet.Numerics.LinearAlgebra.Double

''' <summary>
''' Six-node plane strain soil triangle: corner nodes 1-3, then the three mid-side nodes (matched
''' to their edges by position, so either mid-side numbering works). Two dofs per node, one pore
''' pressure per node for flow and consolidation, and three Gauss points, each with its own copy of
''' the material. Stresses are effective, tension positive; total stress = effective + excess pore
''' pressure (negative in compression) - steady pore pressure (positive in compression).
''' </summary>
Public Class triangleQuadratic
    Inherits Element

    Private mats(2) As constitutiveLawOpt
    ''' <summary>
    ''' Permeabilities in x and y.
    ''' </summary>
    Private Kx, Ky As Double

    Private xn(5), yn(5) As Double
    ''' <summary>
    ''' perm(s) is the position in nodesId of standard node s (0-2 corners, 3 = edge 1-2, 4 = edge
    ''' 2-3, 5 = edge 3-1).
    ''' </summary>
    Private perm() As Integer = {0, 1, 2, 3, 4, 5}
    Private Nsh(2, 5), dNdx(2, 5), dNdy(2, 5), wgp(2) As Double
    Private Cflow(5, 5), CflowKrel(5, 5), Smass(5, 5) As Double
    Private Lcons(11, 5) As Double
    Private geometryReady As Boolean = False

    ''' <summary>
    ''' Area coordinates of the Gauss points: point k lies near corner k.
    ''' </summary>
    Private Shared ReadOnly gpL(,) As Double = {{2.0 / 3, 1.0 / 6, 1.0 / 6}, {1.0 / 6, 2.0 / 3, 1.0 / 6}, {1.0 / 6, 1.0 / 6, 2.0 / 3}}

    Private Krel() As Double = {1, 1, 1}
    Private pSteadyNode(5) As Double
    Private pSteadyGp(2) As Double

    ''' <summary>
    ''' Excess pore pressure at the start of a consolidation stage, drained nodes set to zero (set
    ''' by getQo, cleared by updateConsolidation).
    ''' </summary>
    Private pConsNode(5), pConsGp(2) As Double
    Private consBaseSet As Boolean = False

    Private bodyX, bodyY As Double
    Private partialBody As Boolean = False
    Private bodyXtri, bodyYtri, bodyXtrap, bodyYtrap As Double
    Private bodyR(2) As Double
    Private tractions As New List(Of TriangleTraction)
    Private imposedStress As StressState

    Private Fi(11), Fitemp(11) As Double

    Public Sub New(ByVal n1 As Integer, ByVal n2 As Integer, ByVal n3 As Integer, ByVal n4 As Integer, ByVal n5 As Integer, ByVal n6 As Integer, ByVal material As Object, ByVal Kx As Double, ByVal Ky As Double)
        ReDim nodesId(5)
        nodesId(0) = n1
        nodesId(1) = n2
        nodesId(2) = n3
        nodesId(3) = n4
        nodesId(4) = n5
        nodesId(5) = n6
        NumDofs = 2
        NumNodes = 6
        elementType = TypeTriangle
        hasShapeFunctions = True
        hasFlow = True
        IsSoilElement = True
        mats(0) = CType(material, constitutiveLawOpt)
        mats(1) = CType(material.CopyMat, constitutiveLawOpt)
        mats(2) = CType(material.CopyMat, constitutiveLawOpt)
        Me.Kx = Kx
        Me.Ky = Ky
    End Sub

#Region "geometry"

    Public Overrides Sub calculateShapeFunction(ByRef x() As Double, ByRef y() As Double)
        For a = 0 To 5
            xn(a) = x(a)
            yn(a) = y(a)
        Next
        ' mid-side nodes are matched to the nearest edge middle
        Dim p() As Integer = {0, 1, 2, -1, -1, -1}
        Dim used(5) As Boolean
        For e = 0 To 2
            Dim ia As Integer = e, ib As Integer = (e + 1) Mod 3
            Dim xm As Double = (x(ia) + x(ib)) / 2, ym As Double = (y(ia) + y(ib)) / 2
            Dim best As Integer = -1
            Dim dbest As Double = Double.MaxValue
            For k = 3 To 5
                Dim d As Double = (x(k) - xm) ^ 2 + (y(k) - ym) ^ 2
                If Not used(k) AndAlso d < dbest Then
                    dbest = d
                    best = k
                End If
            Next
            p(3 + e) = best
            used(best) = True
        Next
        perm = p

        Array.Clear(Cflow, 0, Cflow.Length)
        Array.Clear(Smass, 0, Smass.Length)
        Array.Clear(Lcons, 0, Lcons.Length)
        For g = 0 To 2
            Dim L1 As Double = gpL(g, 0), L2 As Double = gpL(g, 1), L3 As Double = gpL(g, 2)
            Dim Ns() As Double = {L1 * (2 * L1 - 1), L2 * (2 * L2 - 1), L3 * (2 * L3 - 1), 4 * L1 * L2, 4 * L2 * L3, 4 * L3 * L1}
            Dim dxi() As Double = {-(4 * L1 - 1), 4 * L2 - 1, 0, 4 * (L1 - L2), 4 * L3, -4 * L3}
            Dim deta() As Double = {-(4 * L1 - 1), 0, 4 * L3 - 1, -4 * L2, 4 * L2, 4 * (L1 - L3)}
            Dim xxi As Double = 0, yxi As Double = 0, xeta As Double = 0, yeta As Double = 0
            For s = 0 To 5
                xxi += dxi(s) * x(perm(s))
                yxi += dxi(s) * y(perm(s))
                xeta += deta(s) * x(perm(s))
                yeta += deta(s) * y(perm(s))
            Next
            Dim det As Double = xxi * yeta - yxi * xeta
            For s = 0 To 5
                Dim a As Integer = perm(s)
                Nsh(g, a) = Ns(s)
                dNdx(g, a) = (yeta * dxi(s) - yxi * deta(s)) / det
                dNdy(g, a) = (-xeta * dxi(s) + xxi * deta(s)) / det
            Next
            wgp(g) = Math.Abs(det) / 6
        Next
        For g = 0 To 2
            For i = 0 To 5
                For j = 0 To 5
                    Cflow(i, j) += wgp(g) * (Kx * dNdx(g, i) * dNdx(g, j) + Ky * dNdy(g, i) * dNdy(g, j))
                    Smass(i, j) += wgp(g) * Nsh(g, i) * Nsh(g, j)
                    Lcons(2 * i, j) += wgp(g) * dNdx(g, i) * Nsh(g, j)
                    Lcons(2 * i + 1, j) += wgp(g) * dNdy(g, i) * Nsh(g, j)
                Next
            Next
        Next
        geometryReady = True
        updateCflowKrel()
    End Sub

    ''' <summary>
    ''' Nodal values of a field known at the Gauss points: linear through the three points at the
    ''' corners, mean of the two corners at the mid-sides.
    ''' </summary>
    Private Function gaussToNodes(ByVal v() As Double) As Double()
        Dim r(5) As Double
        Dim sum As Double = v(0) + v(1) + v(2)
        For c = 0 To 2
            r(perm(c)) = 2 * v(c) - sum / 3
        Next
        For e = 0 To 2
            r(perm(3 + e)) = (r(perm(e)) + r(perm((e + 1) Mod 3))) / 2
        Next
        Return r
    End Function

#End Region

#Region "mechanics"

    ''' <summary>
    ''' mode 0: tangent, 1: elastic stiffness, 2: consolidation (drained tangent, excess pore
    ''' pressure held at the stage start value). K may be Nothing when only the force is wanted.
    ''' </summary>
    Private Sub evaluate(ByRef du As DenseMatrix, ByRef K As DenseMatrix, ByRef Fin As DenseMatrix, ByVal mode As Integer)
        Dim F(11) As Double
        Dim Ke(11, 11) As Double
        For g = 0 To 2
            Dim de(3) As Double
            For a = 0 To 5
                Dim ux As Double = du(2 * a, 0), uy As Double = du(2 * a + 1, 0)
                de(0) += dNdx(g, a) * ux
                de(1) += dNdy(g, a) * uy
                de(2) += dNdy(g, a) * ux + dNdx(g, a) * uy
            Next
            Dim Sn(3) As Double
            mats(g).CalculationSnPlaneStrain(de, Sn)
            Dim pex As Double
            If mode = 2 Then
                mats(g).SexcessPoreTemp = mats(g).SexcessPore
                pex = If(consBaseSet, pConsGp(g), mats(g).SexcessPore)
            ElseIf undrained Then
                pex = mats(g).CalculationExcessPore(de)
            Else
                mats(g).SexcessPoreTemp = mats(g).SexcessPore
                pex = mats(g).SexcessPore
            End If
            Dim sx As Double = Sn(0) + pex - pSteadyGp(g)
            Dim sy As Double = Sn(1) + pex - pSteadyGp(g)
            Dim sxy As Double = Sn(2)
            For a = 0 To 5
                F(2 * a) += wgp(g) * (dNdx(g, a) * sx + dNdy(g, a) * sxy)
                F(2 * a + 1) += wgp(g) * (dNdy(g, a) * sy + dNdx(g, a) * sxy)
            Next
            If K IsNot Nothing Then
                Dim D(3, 3) As Double
                If mode = 1 Then
                    mats(g).CalculationDnPlaneStrainElastic(D)
                Else
                    mats(g).CalculationDnPlaneStrain(D)
                End If
                If undrained And mode <> 2 Then addKw(D, g)
                addBtDB(Ke, D, g)
            End If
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

    Private Sub addKw(ByRef D(,) As Double, ByVal g As Integer)
        Dim kw As Double = mats(g).Kw
        D(0, 0) += kw
        D(0, 1) += kw
        D(1, 0) += kw
        D(1, 1) += kw
    End Sub

    Private Sub addBtDB(ByRef Ke(,) As Double, ByRef D(,) As Double, ByVal g As Integer)
        Dim B(2, 11) As Double
        For a = 0 To 5
            B(0, 2 * a) = dNdx(g, a)
            B(1, 2 * a + 1) = dNdy(g, a)
            B(2, 2 * a) = dNdy(g, a)
            B(2, 2 * a + 1) = dNdx(g, a)
        Next
        Dim DB(2, 11) As Double
        For r = 0 To 2
            For j = 0 To 11
                DB(r, j) = D(r, 0) * B(0, j) + D(r, 1) * B(1, j) + D(r, 2) * B(2, j)
            Next
        Next
        For i = 0 To 11
            For j = 0 To 11
                Ke(i, j) += wgp(g) * (B(0, i) * DB(0, j) + B(1, i) * DB(1, j) + B(2, i) * DB(2, j))
            Next
        Next
    End Sub

    Public Overrides Sub calculateStiffnessForce(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        evaluate(du, Klocal, Fin, 0)
    End Sub

    Public Overrides Sub calculateStiffnessForceElastic(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        evaluate(du, Klocal, Fin, 1)
    End Sub

    Public Overrides Sub calculateStiffnessForceConsol(ByRef du As DenseMatrix, ByRef Klocal As DenseMatrix, ByRef Fin As DenseMatrix)
        evaluate(du, Klocal, Fin, 2)
    End Sub

    Public Overrides Sub calculateForce(ByRef du As DenseMatrix, ByRef Fin As DenseMatrix)
        evaluate(du, Nothing, Fin, 0)
    End Sub

    Public Overrides Sub calculateForceConsol(ByRef du As DenseMatrix, ByRef Fin As DenseMatrix)
        evaluate(du, Nothing, Fin, 2)
    End Sub

    Public Overrides Sub calculateStiffnessElastic(ByRef Klocal As DenseMatrix)
        Dim Ke(11, 11) As Double
        For g = 0 To 2
            Dim D(3, 3) As Double
            mats(g).CalculationDnPlaneStrainElastic(D)
            If undrained Then addKw(D, g)
            addBtDB(Ke, D, g)
        Next
        For i = 0 To 11
            For j = 0 To 11
                Klocal(i, j) = Ke(i, j)
            Next
        Next
    End Sub

    Public Overrides Sub update()
        For g = 0 To 2
            mats(g).update()
        Next
        Array.Copy(Fitemp, Fi, 12)
    End Sub

    Public Overrides Sub ImposeStressState(ByVal coef As Double)
        If imposedStress Is Nothing Then Return
        For g = 0 To 2
            mats(g).imposeStressStatePlainStrain(coef * imposedStress.Sxx(g), coef * imposedStress.Syy(g), coef * imposedStress.Szz(g), coef * imposedStress.Sxy(g))
        Next
    End Sub

    Public Overrides Sub editImposedStress(ByRef stressState As StressState)
        imposedStress = stressState
    End Sub

    Public Overrides Sub changeMaterialLaw(ByRef material As Object)
        ' the new law takes over the current stress state and excess pore pressure of each point
        For g = 0 To 2
            Dim newmat As constitutiveLawOpt = CType(material.CopyMat, constitutiveLawOpt)
            Dim s As Double() = mats(g).getStress()
            newmat.imposeStressStatePlainStrain(s(0), s(1), s(3), s(2))
            newmat.SexcessPore = mats(g).SexcessPore
            newmat.SexcessPoreTemp = mats(g).SexcessPore
            mats(g) = newmat
        Next
    End Sub

    Public Overrides Sub changeMaterialsStrength(ByRef FS As Double)
        For g = 0 To 2
            mats(g).changeMaterialsStrength(FS)
        Next
    End Sub

    Public Overrides Sub ModifyStrength(ByVal j As Integer, ByVal c As Double, ByVal phi As Double, ByVal psi As Double)
        mats(j).ModifyStrength(c, phi, psi)
    End Sub

    Public Overrides Function getMATid() As Integer
        Return mats(0).MATid
    End Function

#End Region

#Region "loads"

    Public Overrides Sub editExternalBodyForces(ByVal bx As Double, ByVal by As Double)
        bodyX = bx
        bodyY = by
    End Sub

    Public Overrides Sub changeHasPartialBodyforce(ByVal bo As Boolean)
        partialBody = bo
    End Sub

    ''' <summary>
    ''' An element cut by a boundary: Gauss point k takes R(k) of the triangle-part body force and
    ''' 1 - R(k) of the trapezoid-part body force.
    ''' </summary>
    Public Overrides Sub editExternalBodyForcesintersected(ByVal bxTrian As Double, ByVal byTrian As Double, ByVal Bxtrap As Double, ByVal Bytrap As Double, ByVal R1 As Double, ByVal R2 As Double, ByVal R3 As Double)
        bodyXtri = bxTrian
        bodyYtri = byTrian
        bodyXtrap = Bxtrap
        bodyYtrap = Bytrap
        bodyR(0) = R1
        bodyR(1) = R2
        bodyR(2) = R3
    End Sub

    Public Overrides Sub editTraction(ByRef traction As TriangleTraction)
        tractions.Add(traction)
        hasBodyForce = True
    End Sub

    Public Overrides Sub clearBodyForcesandTractions()
        bodyX = 0
        bodyY = 0
        partialBody = False
        tractions.Clear()
        hasBodyForce = False
    End Sub

    ''' <summary>
    ''' Nodal forces of the body forces and the edge tractions of the stage.
    ''' </summary>
    Public Overrides Function getBodyForce()
        Dim F As New DenseMatrix(12, 1)
        For g = 0 To 2
            Dim bx As Double = bodyX, by As Double = bodyY
            If partialBody Then
                bx = bodyR(g) * bodyXtri + (1 - bodyR(g)) * bodyXtrap
                by = bodyR(g) * bodyYtri + (1 - bodyR(g)) * bodyYtrap
            End If
            For a = 0 To 5
                F(2 * a, 0) += wgp(g) * Nsh(g, a) * bx
                F(2 * a + 1, 0) += wgp(g) * Nsh(g, a) * by
            Next
        Next
        For Each t In tractions
            edgeLoad(F, 0, 1, 3, t.Tx12, t.Tx21, t.Ty12, t.Ty21)
            edgeLoad(F, 0, 2, 5, t.Tx13, t.Tx31, t.Ty13, t.Ty31)
            edgeLoad(F, 1, 2, 4, t.Tx23, t.Tx32, t.Ty23, t.Ty32)
        Next
        Return F
    End Function

    ''' <summary>
    ''' Consistent nodal forces of a traction varying linearly along a quadratic edge: L t/6 at each
    ''' corner and L (ta + tb)/3 at the mid-side node.
    ''' </summary>
    Private Sub edgeLoad(ByRef F As DenseMatrix, ByVal ca As Integer, ByVal cb As Integer, ByVal smid As Integer, ByVal txa As Double, ByVal txb As Double, ByVal tya As Double, ByVal tyb As Double)
        Dim a As Integer = perm(ca), b As Integer = perm(cb), m As Integer = perm(smid)
        Dim L As Double = Math.Sqrt((xn(a) - xn(b)) ^ 2 + (yn(a) - yn(b)) ^ 2)
        F(2 * a, 0) += L * txa / 6
        F(2 * a + 1, 0) += L * tya / 6
        F(2 * b, 0) += L * txb / 6
        F(2 * b + 1, 0) += L * tyb / 6
        F(2 * m, 0) += L * (txa + txb) / 3
        F(2 * m + 1, 0) += L * (tya + tyb) / 3
    End Sub

    ''' <summary>
    ''' Internal force minus the element's own loads at a node, for the support reactions.
    ''' </summary>
    Public Overrides Function returnForceContributiontoDOF(ByVal nodeid As Integer, ByVal dofid As Integer) As Double
        If Not isElementOn Or dofid > 1 Then Return 0
        Dim r As Double = 0
        Dim ext As DenseMatrix = Nothing
        For a = 0 To 5
            If nodesId(a) = nodeid Then
                r += Fi(2 * a + dofid)
                If hasBodyForce Then
                    If ext Is Nothing Then ext = CType(getBodyForce(), DenseMatrix)
                    r -= ext(2 * a + dofid, 0)
                End If
            End If
        Next
        Return r
    End Function

#End Region

#Region "flow and consolidation"

    Public Overrides Function getCflow(ByVal i As Integer, ByVal j As Integer)
        Return Cflow(i, j)
    End Function

    Public Overrides Function getCflowKrel(ByVal i As Integer, ByVal j As Integer)
        Return CflowKrel(i, j)
    End Function

    ''' <summary>
    ''' The soil element has no source term of its own.
    ''' </summary>
    Public Overrides Function getQflow(ByVal i As Integer)
        Return 0.0
    End Function

    ''' <summary>
    ''' Relative permeability from the pressure heads of the nodes: 1 when saturated, falling by
    ''' four orders of magnitude over 0.7 of suction head, not below 1e-4.
    ''' </summary>
    Public Overrides Sub updateKrel(ByVal Hpsteadystate As List(Of Double))
        For g = 0 To 2
            Dim hp As Double = 0
            For a = 0 To 5
                hp += Nsh(g, a) * Hpsteadystate(a)
            Next
            If hp >= 0 Then
                Krel(g) = 1
            Else
                Krel(g) = Math.Max(0.0001, 10 ^ (4 * hp / 0.7))
            End If
        Next
        updateCflowKrel()
    End Sub

    Private Sub updateCflowKrel()
        Array.Clear(CflowKrel, 0, CflowKrel.Length)
        For g = 0 To 2
            For i = 0 To 5
                For j = 0 To 5
                    CflowKrel(i, j) += Krel(g) * wgp(g) * (Kx * dNdx(g, i) * dNdx(g, j) + Ky * dNdy(g, i) * dNdy(g, j))
                Next
            Next
        Next
    End Sub

    Public Overrides Sub getKrel(ByRef outputfile As System.IO.StreamWriter, ByRef i As Integer)
        outputfile.WriteLine(i + 1 & " " & Krel(0) & " " & Krel(1) & " " & Krel(2))
    End Sub

    ''' <summary>
    ''' Steady pore pressures of the nodes, positive in compression.
    ''' </summary>
    Public Overrides Sub addPsteady(ByRef psteady As List(Of Double))
        For a = 0 To 5
            pSteadyNode(a) = psteady(a)
        Next
        For g = 0 To 2
            pSteadyGp(g) = 0
            For a = 0 To 5
                pSteadyGp(g) += Nsh(g, a) * pSteadyNode(a)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes the discharge -Krel k grad(H) at the three Gauss points: id qx qy qx qy qx qy.
    ''' </summary>
    Public Overrides Sub GetspecificQ(ByRef Hg() As Double, ByVal outputfile As System.IO.StreamWriter, ByVal i As Integer)
        If Not isElementOnFlow Then
            outputfile.WriteLine(i + 1 & " No discharge")
            Return
        End If
        Dim line As String = (i + 1).ToString
        For g = 0 To 2
            Dim hx As Double = 0, hy As Double = 0
            For a = 0 To 5
                hx += dNdx(g, a) * Hg(nodesId(a) - 1)
                hy += dNdy(g, a) * Hg(nodesId(a) - 1)
            Next
            line = line & " " & (-Krel(g) * Kx * hx) & " " & (-Krel(g) * Ky * hy)
        Next
        outputfile.WriteLine(line)
    End Sub

    ''' <summary>
    ''' Storage of the pore water, N N / Kw; zero for a drained material.
    ''' </summary>
    Public Overrides Function getSflow(ByVal i As Integer, ByVal j As Integer)
        If mats(0).Kw > 0 Then Return Smass(i, j) / mats(0).Kw
        Return 0.0
    End Function

    ''' <summary>
    ''' Coupling between the displacement dof row (node row \ 2, direction row mod 2) and the pore
    ''' pressure of node col: integral of B^T m N.
    ''' </summary>
    Public Overrides Function getLcons(ByVal i As Integer, ByVal j As Integer)
        Return Lcons(i, j)
    End Function

    ''' <summary>
    ''' Flow of the excess pore pressure present at the start of a consolidation stage (Cflow p0),
    ''' with p0 zero at the drained, constrained or inactive nodes listed in zero.
    ''' </summary>
    Public Overrides Sub getQo(ByRef qlocal() As Double, ByRef zero As List(Of Integer))
        Dim gpv(2) As Double
        For g = 0 To 2
            gpv(g) = mats(g).SexcessPore
        Next
        Dim p0() As Double = gaussToNodes(gpv)
        For Each z In zero
            p0(z) = 0
        Next
        For a = 0 To 5
            pConsNode(a) = p0(a)
        Next
        For g = 0 To 2
            pConsGp(g) = 0
            For a = 0 To 5
                pConsGp(g) += Nsh(g, a) * p0(a)
            Next
        Next
        consBaseSet = True
        For i = 0 To 5
            qlocal(i) = 0
            For j = 0 To 5
                qlocal(i) += Cflow(i, j) * p0(j)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds the excess pore pressure change of the consolidation stage (nodal values) to the
    ''' Gauss points.
    ''' </summary>
    Public Overrides Sub updateConsolidation(ByRef pele() As Double)
        Dim p0() As Double
        If consBaseSet Then
            p0 = CType(pConsNode.Clone(), Double())
        Else
            Dim gpv(2) As Double
            For g = 0 To 2
                gpv(g) = mats(g).SexcessPore
            Next
            p0 = gaussToNodes(gpv)
        End If
        For g = 0 To 2
            Dim v As Double = 0
            For a = 0 To 5
                v += Nsh(g, a) * (p0(a) + pele(a))
            Next
            mats(g).SexcessPore = v
            mats(g).SexcessPoreTemp = v
        Next
        consBaseSet = False
        ' the committed internal force now carries the new excess pore pressure
        Array.Clear(Fi, 0, 12)
        For g = 0 To 2
            Dim st As Double() = mats(g).getStress()
            Dim sx As Double = st(0) + mats(g).SexcessPore - pSteadyGp(g)
            Dim sy As Double = st(1) + mats(g).SexcessPore - pSteadyGp(g)
            For a = 0 To 5
                Fi(2 * a) += wgp(g) * (dNdx(g, a) * sx + dNdy(g, a) * st(2))
                Fi(2 * a + 1) += wgp(g) * (dNdy(g, a) * sy + dNdx(g, a) * st(2))
            Next
        Next
    End Sub

#End Region

#Region "output"

    ''' <summary>
    ''' id, then Sxx Syy Sxy (effective) at the three Gauss points, then the excess pore pressure
    ''' of the six nodes.
    ''' </summary>
    Public Overrides Sub getStress(ByVal outputfile As Object, ByVal i As Object)
        Dim line As String = (i + 1).ToString
        Dim gpv(2) As Double
        For g = 0 To 2
            Dim s As Double() = mats(g).getStress()
            line = line & " " & s(0) & " " & s(1) & " " & s(2)
            gpv(g) = mats(g).SexcessPore
        Next
        Dim pn() As Double = gaussToNodes(gpv)
        For a = 0 To 5
            line = line & " " & pn(a)
        Next
        outputfile.WriteLine(line)
    End Sub

    Public Overrides Function isyielded()
        For g = 0 To 2
            If mats(g).IsYielded Then Return 1
        Next
        Return 0
    End Function

    ''' <summary>
    ''' The state of the three Gauss points, separated by spaces.
    ''' </summary>
    Public Overrides Function StateLocation()
        Return mats(0).StateLocation() & " " & mats(1).StateLocation() & " " & mats(2).StateLocation()
    End Function

    Public Overrides Sub drawPolyDiagn(ByVal mybuffer As System.Drawing.BufferedGraphics, ByRef brush As System.Drawing.Brush, ByVal midwidth As Integer, ByVal midheight As Integer, ByVal scale As Double, ByVal xc As Double, ByVal yc As Double)
        If Not geometryReady Then Return
        Dim order() As Integer = {perm(0), perm(3), perm(1), perm(4), perm(2), perm(5)}
        Dim pts(5) As System.Drawing.PointF
        For k = 0 To 5
            pts(k) = New System.Drawing.PointF(CSng(midwidth + scale * (xn(order(k)) - xc)), CSng(midheight - scale * (yn(order(k)) - yc)))
        Next
        mybuffer.Graphics.FillPolygon(brush, pts)
        mybuffer.Graphics.DrawPolygon(System.Drawing.Pens.Black, pts)
    End Sub

#End Region

End Class
