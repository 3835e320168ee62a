''' <summary>
''' A small plane-frame analysis (used for wale beams): nodes with x, y and rotation, beam elements
''' with optional moment releases at their ends and span loads given in local coordinates
''' (transverse, positive along the element's local y). Matrices handed back are 1-based columns
''' (row, 1).
''' </summary>
Public Class FEManalysis
    Public isplastic As Boolean
    Public elementlist As New List(Of FEMbeamElement)
    Private nodeX As New List(Of Double)
    Private nodeY As New List(Of Double)
    Private nodeIds As New List(Of Integer)
    Private fixity As New List(Of Boolean())
    Private U() As Double
    Private R() As Double
    Private solved As Boolean

    Public Sub AddNewNode(ByVal x As Double, ByVal y As Double, ByVal id As Integer)
        nodeX.Add(x)
        nodeY.Add(y)
        nodeIds.Add(id)
        fixity.Add(New Boolean() {False, False, False})
    End Sub

    Public Sub FixNode(ByVal id As Integer, ByVal fixX As Boolean, ByVal fixY As Boolean, ByVal fixRot As Boolean)
        Dim k As Integer = nodeIds.IndexOf(id)
        If k < 0 Then Exit Sub
        fixity(k) = New Boolean() {fixX, fixY, fixRot}
    End Sub

    ''' <summary>
    ''' Element id from node ni to node nj with area A, modulus E and inertia I; releaseI/releaseJ
    ''' put a hinge at that end. plasticHinge marks the start hinge as a yield point.
    ''' </summary>
    Public Sub AddNewElements(ByVal id As Integer, ByVal ni As Integer, ByVal nj As Integer, ByVal A As Double, ByVal E As Double, ByVal I As Double, ByVal releaseI As Boolean, ByVal releaseJ As Boolean, ByVal plasticHinge As Boolean)
        Dim ki As Integer = nodeIds.IndexOf(ni), kj As Integer = nodeIds.IndexOf(nj)
        Dim el As New FEMbeamElement(id, ki, kj, nodeX(ki), nodeY(ki), nodeX(kj), nodeY(kj), A, E, I, releaseI, releaseJ)
        el.plasticHinge = plasticHinge
        elementlist.Add(el)
    End Sub

    ''' <summary>
    ''' Assembles and solves; False when the structure is a mechanism (singular system).
    ''' </summary>
    Public Function solve() As Boolean
        Dim nN As Integer = nodeX.Count
        Dim nd As Integer = 3 * nN
        ' a released end gets a rotation of its own
        For Each el In elementlist
            el.dofI = {3 * el.ki, 3 * el.ki + 1, If(el.releaseI, -1, 3 * el.ki + 2)}
            el.dofJ = {3 * el.kj, 3 * el.kj + 1, If(el.releaseJ, -1, 3 * el.kj + 2)}
            If el.releaseI Then el.dofI(2) = nd : nd += 1
            If el.releaseJ Then el.dofJ(2) = nd : nd += 1
        Next
        Dim K(nd - 1, nd - 1) As Double
        Dim Fv(nd - 1) As Double
        For Each el In elementlist
            Dim kg(,) As Double = el.GlobalStiffness()
            Dim fg() As Double = el.GlobalLoads()
            Dim d() As Integer = el.Dofs()
            For ia = 0 To 5
                Fv(d(ia)) += fg(ia)
                For ib = 0 To 5
                    K(d(ia), d(ib)) += kg(ia, ib)
                Next
            Next
        Next
        Dim Korig(nd - 1, nd - 1) As Double
        Array.Copy(K, Korig, K.Length)
        ' a node whose rotation nothing resists (all ends hinged) gets a tiny spring
        Dim kmax As Double = 0
        For ia = 0 To nd - 1
            kmax = Math.Max(kmax, Math.Abs(K(ia, ia)))
        Next
        For ia = 0 To nd - 1
            If Math.Abs(K(ia, ia)) < kmax * 0.000000000001 Then K(ia, ia) += kmax * 0.000000001
        Next
        ' a pin support holds the beam against turning by a tiny spring, so a waler on a single
        ' anchor (the generator's one anchor for every two piles) stands as two cantilevers from it
        For n = 0 To nN - 1
            If fixity(n)(0) AndAlso fixity(n)(1) AndAlso Not fixity(n)(2) Then K(3 * n + 2, 3 * n + 2) += kmax * 0.000000001
        Next
        Dim isFixed(nd - 1) As Boolean
        For n = 0 To nN - 1
            For c = 0 To 2
                isFixed(3 * n + c) = fixity(n)(c)
            Next
        Next
        ' solve the free dofs (fixed ones are zero)
        Dim free As New List(Of Integer)
        For ia = 0 To nd - 1
            If Not isFixed(ia) Then free.Add(ia)
        Next
        Dim m As Integer = free.Count
        Dim Mx(m - 1, m) As Double
        For i = 0 To m - 1
            For j = 0 To m - 1
                Mx(i, j) = K(free(i), free(j))
            Next
            Mx(i, m) = Fv(free(i))
        Next
        For c = 0 To m - 1
            Dim p As Integer = c
            For ir = c + 1 To m - 1
                If Math.Abs(Mx(ir, c)) > Math.Abs(Mx(p, c)) Then p = ir
            Next
            If Math.Abs(Mx(p, c)) < kmax * 0.00000000000001 Or kmax = 0 Then solved = False : Return False
            If p <> c Then
                For j = 0 To m
                    Dim t As Double = Mx(c, j) : Mx(c, j) = Mx(p, j) : Mx(p, j) = t
                Next
            End If
            For ir = c + 1 To m - 1
                Dim fr As Double = Mx(ir, c) / Mx(c, c)
                If fr = 0 Then Continue For
                For j = c To m
                    Mx(ir, j) -= fr * Mx(c, j)
                Next
            Next
        Next
        ReDim U(nd - 1)
        For c = m - 1 To 0 Step -1
            Dim s As Double = Mx(c, m)
            For j = c + 1 To m - 1
                s -= Mx(c, j) * U(free(j))
            Next
            U(free(c)) = s / Mx(c, c)
        Next
        ' reactions: what the supports give to the structure
        ReDim R(nd - 1)
        For ia = 0 To nd - 1
            If isFixed(ia) Then
                Dim s As Double = 0
                For ib = 0 To nd - 1
                    s += Korig(ia, ib) * U(ib)
                Next
                R(ia) = s - Fv(ia)
            End If
        Next
        For Each el In elementlist
            el.SetDisplacements(U)
        Next
        solved = True
        Return True
    End Function

    ''' <summary>
    ''' The reactions of the restrained dofs, node by node in the order they were added (x, y,
    ''' rotation), as rows 1..n of column 1.
    ''' </summary>
    Public Function ReturnReactions() As Single(,)
        Dim vals As New List(Of Single)
        For n = 0 To nodeX.Count - 1
            For c = 0 To 2
                If fixity(n)(c) Then vals.Add(If(solved, CSng(R(3 * n + c)), 0))
            Next
        Next
        Dim res(vals.Count, 1) As Single
        For i = 0 To vals.Count - 1
            res(i + 1, 1) = vals(i)
        Next
        Return res
    End Function
End Class

''' <summary>
''' A beam element of FEManalysis with its span loads and, once solved, its end forces.
''' </summary>
Public Class FEMbeamElement
    Public id As Integer
    Public ki As Integer
    Public kj As Integer
    Public A As Double
    Public E As Double
    Public I As Double
    Public releaseI As Boolean
    Public releaseJ As Boolean
    Public plasticHinge As Boolean
    Public L As Double
    Public c As Double
    Public s As Double
    Public dofI() As Integer
    Public dofJ() As Integer
    ''' <summary>
    ''' Trapezoidal loads (x1, x2, q1, q2) and point loads (x, P), local transverse direction.
    ''' </summary>
    Private distLoads As New List(Of Double())
    Private pointLoads As New List(Of Double())
    ''' <summary>
    ''' Local end displacements u1 v1 r1 u2 v2 r2 and end forces on the element.
    ''' </summary>
    Private uL(5) As Double
    Private fEnd(5) As Double

    Public Sub New(ByVal id As Integer, ByVal ki As Integer, ByVal kj As Integer, ByVal xi As Double, ByVal yi As Double, ByVal xj As Double, ByVal yj As Double, ByVal A As Double, ByVal E As Double, ByVal I As Double, ByVal releaseI As Boolean, ByVal releaseJ As Boolean)
        Me.id = id : Me.ki = ki : Me.kj = kj
        Me.A = A : Me.E = E : Me.I = I
        Me.releaseI = releaseI : Me.releaseJ = releaseJ
        L = Math.Sqrt((xj - xi) ^ 2 + (yj - yi) ^ 2)
        c = (xj - xi) / L
        s = (yj - yi) / L
    End Sub

    Public Sub inputDistributedLoad(ByVal x1 As Double, ByVal x2 As Double, ByVal q1 As Double, ByVal q2 As Double)
        distLoads.Add(New Double() {x1, x2, q1, q2})
    End Sub

    Public Sub inputPointLoad(ByVal x As Double, ByVal P As Double)
        pointLoads.Add(New Double() {x, P})
    End Sub

    Public Function Dofs() As Integer()
        Return New Integer() {dofI(0), dofI(1), dofI(2), dofJ(0), dofJ(1), dofJ(2)}
    End Function

    Private Function LocalStiffness() As Double(,)
        Dim ea As Double = E * A / L, ei As Double = E * I
        Dim k(5, 5) As Double
        k(0, 0) = ea : k(0, 3) = -ea : k(3, 0) = -ea : k(3, 3) = ea
        Dim a1 As Double = 12 * ei / L ^ 3, a2 As Double = 6 * ei / L ^ 2, a3 As Double = 4 * ei / L, a4 As Double = 2 * ei / L
        Dim idx() As Integer = {1, 2, 4, 5}
        Dim kb(,) As Double = {{a1, a2, -a1, a2}, {a2, a3, -a2, a4}, {-a1, -a2, a1, -a2}, {a2, a4, -a2, a3}}
        For ip = 0 To 3
            For iq = 0 To 3
                k(idx(ip), idx(iq)) = kb(ip, iq)
            Next
        Next
        Return k
    End Function

    Private Function T() As Double(,)
        Dim tm(5, 5) As Double
        For ib = 0 To 1
            Dim o As Integer = 3 * ib
            tm(o, o) = c : tm(o, o + 1) = s
            tm(o + 1, o) = -s : tm(o + 1, o + 1) = c
            tm(o + 2, o + 2) = 1
        Next
        Return tm
    End Function

    Public Function GlobalStiffness() As Double(,)
        Dim k = LocalStiffness(), tm = T()
        Dim g(5, 5) As Double
        For ia = 0 To 5
            For ib = 0 To 5
                Dim sum As Double = 0
                For ip = 0 To 5
                    For iq = 0 To 5
                        sum += tm(ip, ia) * k(ip, iq) * tm(iq, ib)
                    Next
                Next
                g(ia, ib) = sum
            Next
        Next
        Return g
    End Function

    ''' <summary>
    ''' Load intensity at local x (all trapezoids that cover x).
    ''' </summary>
    Private Function q(ByVal x As Double) As Double
        Dim v As Double = 0
        For Each d In distLoads
            Dim xa As Double = Math.Min(d(0), d(1)), xb As Double = Math.Max(d(0), d(1))
            If x >= xa And x <= xb And xb > xa Then v += d(2) + (d(3) - d(2)) * (x - d(0)) / (d(1) - d(0))
        Next
        Return v
    End Function

    ''' <summary>
    ''' Consistent nodal loads of the span loads (cubic shape functions), in global directions.
    ''' </summary>
    Public Function GlobalLoads() As Double()
        Dim fl(5) As Double
        Dim n As Integer = 400
        For k = 0 To n - 1
            Dim x As Double = (k + 0.5) * L / n
            Dim w As Double = q(x) * L / n
            AddShape(fl, x, w)
        Next
        For Each p In pointLoads
            AddShape(fl, Math.Max(0, Math.Min(L, p(0))), p(1))
        Next
        Dim tm = T()
        Dim g(5) As Double
        For ia = 0 To 5
            For ip = 0 To 5
                g(ia) += tm(ip, ia) * fl(ip)
            Next
        Next
        Return g
    End Function

    Private Sub AddShape(ByRef fl() As Double, ByVal x As Double, ByVal P As Double)
        Dim xi As Double = x / L
        fl(1) += P * (1 - 3 * xi ^ 2 + 2 * xi ^ 3)
        fl(2) += P * L * (xi - 2 * xi ^ 2 + xi ^ 3)
        fl(4) += P * (3 * xi ^ 2 - 2 * xi ^ 3)
        fl(5) += P * L * (-xi ^ 2 + xi ^ 3)
    End Sub

    Public Sub SetDisplacements(ByVal Ug() As Double)
        uTable = Nothing
        Dim d() As Integer = Dofs()
        Dim tm = T()
        For ia = 0 To 5
            uL(ia) = 0
            For ib = 0 To 5
                uL(ia) += tm(ia, ib) * Ug(d(ib))
            Next
        Next
        Dim k = LocalStiffness()
        Dim fl(5) As Double
        Dim n As Integer = 400
        For j = 0 To n - 1
            Dim x As Double = (j + 0.5) * L / n
            AddShape(fl, x, q(x) * L / n)
        Next
        For Each p In pointLoads
            AddShape(fl, Math.Max(0, Math.Min(L, p(0))), p(1))
        Next
        For ia = 0 To 5
            fEnd(ia) = -fl(ia)
            For ib = 0 To 5
                fEnd(ia) += k(ia, ib) * uL(ib)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Axial force, shear and moment at local x: (1,1) N (tension positive), (2,1) V (sum of
    ''' transverse forces left of x), (3,1) M (from the left). A point load at x counts when
    ''' includeAtX.
    ''' </summary>
    Private Function Forces(ByVal x As Double, ByVal includeAtX As Boolean) As Single(,)
        Dim V As Double = fEnd(1)
        Dim M As Double = -fEnd(2) + fEnd(1) * x
        Dim n As Integer = 200
        For k = 0 To n - 1
            Dim sx As Double = (k + 0.5) * x / n
            Dim w As Double = q(sx) * x / n
            V += w
            M += w * (x - sx)
        Next
        For Each p In pointLoads
            If p(0) < x Or (includeAtX And p(0) = x) Then
                V += p(1)
                M += p(1) * (x - p(0))
            End If
        Next
        Dim r(3, 1) As Single
        r(1, 1) = CSng(-fEnd(0))
        r(2, 1) = CSng(V)
        r(3, 1) = CSng(M)
        Return r
    End Function

    ''' <summary>
    ''' Forces just right of x (a point load at x included).
    ''' </summary>
    Public Function GetNQM(ByVal x As Double) As Single(,)
        Return Forces(x, True)
    End Function

    ''' <summary>
    ''' Forces just left of x.
    ''' </summary>
    Public Function GetNQMi(ByVal x As Double) As Single(,)
        Return Forces(x, False)
    End Function

    ''' <summary>
    ''' Transverse displacement at local x: v1 + r1 x plus the double integral of M / EI, with the
    ''' integration error at the far end spread linearly so both end displacements are met.
    ''' </summary>
    Public Function GetU(ByVal x As Double) As Double
        If E * I = 0 Or L = 0 Then Return uL(1) + (uL(4) - uL(1)) * x / L
        Dim n As Integer = 200
        If uTable Is Nothing Then uTable = Integrated(n)
        Dim t As Double = Math.Max(0, Math.Min(n, x / L * n))
        Dim k0 As Integer = Math.Min(CInt(Math.Floor(t)), n - 1)
        Return uTable(k0) + (uTable(k0 + 1) - uTable(k0)) * (t - k0) + (uL(4) - uTable(n)) * x / L
    End Function

    ''' <summary>The deflection from the start values and the moments at n + 1 points along the element (worked out once per solution: GetU is asked at every station).</summary>
    Private uTable() As Double
    Private Function Integrated(ByVal n As Integer) As Double()
        Dim u(n) As Double
        Dim v As Double = uL(1)
        Dim h As Double = L / n
        Dim slope As Double = uL(2)
        u(0) = v
        For k = 0 To n - 1
            Dim sx As Double = (k + 0.5) * h
            Dim mk As Double = Forces(sx, False)(3, 1)
            v += (slope + mk / (E * I) * h / 2) * h
            slope += mk / (E * I) * h
            u(k + 1) = v
        Next
        Return u
    End Function
End Class
