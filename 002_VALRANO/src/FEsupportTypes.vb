''' <summary>
''' A support in the finite-element model (base of every support kind). It is a polyline of
''' points from its head: free parts are one member each, bonded parts (grout, pile in soil) run
''' along the soil nodes on them. Members are trusses ("Truss2D n n E A"), beams ("Beam2D n n E A
''' I", on nodes with rotation, tied to soil nodes) or a spring at the head. Stiffnesses are
''' written per unit length of wall: the callers give them so (the section getters with
''' OptPerUnitLength), except pile rows, whose stiffness is that of one pile (divided here by
''' the spacing S). Prestress and forces are per support: divided by S, read back times S.
''' </summary>
Public Class FE_Support
    Public Const MemberTruss As Integer = 0
    Public Const MemberBeam As Integer = 1
    Public Const MemberSpring As Integer = 2

    Public tag As String = ""
    Public active As Boolean = False
    Public meshdensity As Double
    ''' <summary>
    ''' Points of the support, head first; bonded(k) tells whether part k (point k to k + 1) is
    ''' bonded to the soil.
    ''' </summary>
    Public px As New List(Of Double)
    Public py As New List(Of Double)
    Public bonded As New List(Of Boolean)
    Public memberType As Integer = MemberTruss
    Public EA As Double
    Public EAbond As Double
    Public EI As Double
    Public S As Double = 1
    Protected StiffnessPerPile As Boolean
    ''' <summary>
    ''' Staging index of the wall at the head and at the end (-1: none).
    ''' </summary>
    Public wallStart As Integer = -1
    Public wallEnd As Integer = -1
    Public isPrestressed() As Boolean
    Public prestress() As Double
    ''' <summary>
    ''' Compression is reported positive (struts, slabs) or tension (anchors).
    ''' </summary>
    Public compressionPositive As Boolean = True
    Public springK() As Double = {0, 0, 0}
    ''' <summary>
    ''' A truss that takes no tension (a strut not allowed to), a gravity line load on beams per
    ''' stage (per unit length of wall), and the sections of a pile from its head down: EA and EI
    ''' of each part down to depth segDepth.
    ''' </summary>
    Public noTension As Boolean
    Public lineLoad() As Double
    Public segDepth() As Double
    Public segEA() As Double
    Public segEI() As Double
    Public memberEI As New List(Of Double)
    Public aboveSoilStart As Boolean
    Public aboveSoilEnd As Boolean
    ''' <summary>
    ''' Points where other supports connect, so a node is made there.
    ''' </summary>
    Public extraPoints As New List(Of Double())

    ''' <summary>
    ''' Nodes of the support in order along it, the nodes it created itself (ids in the output
    ''' order), its members and its ties of own nodes to soil nodes (soil id, own id).
    ''' </summary>
    Public memberNodes As New List(Of FENode)
    Public createdNodes As New List(Of FENode)
    Public members As New List(Of Integer())
    Public memberEA As New List(Of Double)
    Public memberIds As New List(Of Integer)
    Public ties As New List(Of Integer())

    ''' <summary>
    ''' The slab's stage loads times its width per spacing.
    ''' </summary>
    Protected Shared Function ScaledLoads(ByVal w() As Double, ByVal factor As Double) As Double()
        If w Is Nothing Then Return Nothing
        Return w.Select(Function(v) v * factor).ToArray()
    End Function

    Public Sub addTAG(ByVal tag As String)
        Me.tag = If(tag, "")
    End Sub

    Public Sub addMeshpointOnSlab(ByVal x As Double, ByVal z As Double)
        extraPoints.Add(New Double() {x, z})
    End Sub

    Public Sub addMeshpoint(ByVal x As Double, ByVal z As Double)
        addMeshpointOnSlab(x, z)
    End Sub

    Protected Sub SetLine(ByVal ParamArray xy() As Double)
        px.Clear() : py.Clear() : bonded.Clear()
        For k = 0 To xy.Length \ 2 - 1
            px.Add(xy(2 * k)) : py.Add(xy(2 * k + 1))
            If k > 0 Then bonded.Add(False)
        Next
    End Sub

    ''' <summary>
    ''' Element size along the support: its length over n (n = 0: the walls' size at its head).
    ''' </summary>
    Public Overridable Sub createMeshRefinement(ByVal n As Double, Optional ByVal walls As Object = Nothing, Optional ByVal gravitywalls As Object = Nothing)
        Dim L As Double = 0
        For k = 0 To px.Count - 2
            L += Math.Sqrt((px(k + 1) - px(k)) ^ 2 + (py(k + 1) - py(k)) ^ 2)
        Next
        If n > 0 And L > 0 Then
            meshdensity = L / n
        ElseIf walls IsNot Nothing Then
            For Each w In walls
                If w.WallIndex = wallStart Or w.WallIndex = wallEnd Then meshdensity = w.meshdensity
            Next
        End If
    End Sub

    ''' <summary>
    ''' A head or end on a wall above the top ground becomes an extra node of that wall instead of
    ''' a mesh point.
    ''' </summary>
    Public Overridable Sub CheckForNodesAboveSoil(ByRef walls As List(Of FEwall), ByRef gravitywalls As List(Of FEgravityWall), ByRef surface As FEsurfaces)
        If px.Count = 0 Then Exit Sub
        Dim last As Integer = px.Count - 1
        If wallStart > -1 AndAlso surface.isabove(px(0), py(0), 0) AndAlso surface.isabove(px(0), py(0), 1) Then
            Dim w = FindWall(walls, wallStart)
            If w IsNot Nothing Then aboveSoilStart = True : w.AddComplementaryNodes(px(0), py(0))
        End If
        If wallEnd > -1 AndAlso surface.isabove(px(last), py(last), 0) AndAlso surface.isabove(px(last), py(last), 1) Then
            Dim w = FindWall(walls, wallEnd)
            If w IsNot Nothing Then aboveSoilEnd = True : w.AddComplementaryNodes(px(last), py(last))
        End If
    End Sub

    Protected Shared Function FindWall(ByVal walls As Object, ByVal wallIndex As Integer) As FEwall
        If walls Is Nothing Then Return Nothing
        For Each w In walls
            If TypeOf w Is FEwall AndAlso CType(w, FEwall).WallIndex = wallIndex Then Return w
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Puts the support's points and its bonded parts into the mesher geometry.
    ''' </summary>
    Public Overridable Sub AddinMesh(ByRef mesh As meshGMSH)
        If px.Count = 0 Then Exit Sub
        Dim d As Double = If(meshdensity > 0, meshdensity, mesh.lsoil)
        For k = 0 To px.Count - 1
            If k = 0 And aboveSoilStart Then Continue For
            If k = px.Count - 1 And aboveSoilEnd Then Continue For
            If Not InBox(mesh, px(k), py(k)) Then Continue For
            Dim i As Integer = mesh.CheckIfExistingElseNewPoint(px(k), py(k), d)
            mesh.AdjustSegmentsDuetoSoleNode(i)
        Next
        For k = 0 To bonded.Count - 1
            If bonded(k) Then
                mesh.AddPolyline(New List(Of Double) From {px(k), px(k + 1)}, New List(Of Double) From {py(k), py(k + 1)}, d)
            End If
        Next
        For Each p In extraPoints
            If InBox(mesh, p(0), p(1)) Then mesh.AdjustSegmentsDuetoSoleNode(mesh.CheckIfExistingElseNewPoint(p(0), p(1), d))
        Next
    End Sub

    Protected Shared Function InBox(ByVal mesh As meshGMSH, ByVal x As Double, ByVal y As Double) As Boolean
        Return x >= mesh.left And x <= mesh.right And y >= mesh.bottom And y <= mesh.top
    End Function

    Protected Shared Function NodeAt(ByVal Nodes As Object, ByVal x As Double, ByVal y As Double, ByVal ndofs As Integer) As FENode
        Dim best As FENode = Nothing
        Dim dbest As Double = 0.0001
        For Each n As FENode In Nodes
            If ndofs > 0 And n.ndofs <> ndofs Then Continue For
            Dim d As Double = Math.Sqrt((n.x - x) ^ 2 + (n.y - y) ^ 2)
            If d < dbest Then best = n : dbest = d
        Next
        Return best
    End Function

    ''' <summary>
    ''' The node at a point: the wall's node at the head or end on a wall, else a node there (a
    ''' soil node, or for beams a new node with rotation tied to it).
    ''' </summary>
    Protected Function ResolveNode(ByRef nodeid As Object, ByRef Nodes As Object, ByVal walls As Object, ByVal k As Integer) As FENode
        Dim x As Double = px(k), y As Double = py(k)
        Dim wi As Integer = If(k = 0, wallStart, If(k = px.Count - 1, wallEnd, -1))
        If wi > -1 Then
            Dim w = FindWall(walls, wi)
            If w IsNot Nothing Then
                For Each n In w.wallNodes
                    If Math.Abs(n.x - x) < 0.0001 And Math.Abs(n.y - y) < 0.0001 Then Return n
                Next
                Dim nw As FENode = Nothing
                Dim dmin As Double = Double.MaxValue
                For Each n In w.wallNodes
                    Dim d As Double = Math.Abs(n.y - y)
                    If d < dmin Then dmin = d : nw = n
                Next
                If nw IsNot Nothing Then Return nw
            End If
        End If
        Return NodeForMember(nodeid, Nodes, x, y)
    End Function

    Protected Function NodeForMember(ByRef nodeid As Object, ByRef Nodes As Object, ByVal x As Double, ByVal y As Double) As FENode
        Dim need As Integer = If(memberType = MemberBeam, 3, 2)
        For Each n In createdNodes
            If Math.Abs(n.x - x) < 0.0001 And Math.Abs(n.y - y) < 0.0001 Then Return n
        Next
        Dim existing As FENode = NodeAt(Nodes, x, y, need)
        If existing IsNot Nothing Then Return existing
        Dim soil As FENode = NodeAt(Nodes, x, y, 2)
        Dim nn As New FENode(CInt(nodeid), x, y, need)
        nn.SuperStructure = True
        Nodes.Add(nn)
        createdNodes.Add(nn)
        nodeid = nodeid + 1
        If soil IsNot Nothing Then ties.Add(New Integer() {soil.id, nn.id})
        Return nn
    End Function

    ''' <summary>
    ''' Finds (or makes) the nodes of the support: its points, and along bonded parts every soil
    ''' node lying on them.
    ''' </summary>
    Public Overridable Sub FindAddNodes(ByRef nodeid As Object, ByRef Nodes As Object, ByRef walls As Object, Optional ByRef gravitywalls As Object = Nothing, Optional ByRef heelblocks As Object = Nothing)
        memberNodes.Clear()
        If px.Count = 0 Then Exit Sub
        If memberType = MemberSpring Then
            memberNodes.Add(ResolveNode(nodeid, Nodes, walls, 0))
            Exit Sub
        End If
        memberNodes.Add(ResolveNode(nodeid, Nodes, walls, 0))
        For k = 0 To px.Count - 2
            ' stations along the part: connection points and (bonded) soil nodes on it
            Dim st As New List(Of Double())
            For Each p In extraPoints
                Dim t As Double = Station(k, p(0), p(1))
                If t > 0.000001 And t < 1 - 0.000001 Then st.Add(New Double() {t, p(0), p(1)})
            Next
            If bonded(k) Then
                For Each n As FENode In Nodes
                    If n.ndofs <> 2 Then Continue For
                    Dim t As Double = Station(k, n.x, n.y)
                    If t > 0.000001 And t < 1 - 0.000001 Then st.Add(New Double() {t, n.x, n.y})
                Next
            End If
            For Each p In st.OrderBy(Function(q) q(0))
                Dim n = NodeForMember(nodeid, Nodes, p(1), p(2))
                If memberNodes(memberNodes.Count - 1) IsNot n Then memberNodes.Add(n)
            Next
            Dim nEnd = ResolveNode(nodeid, Nodes, walls, k + 1)
            If memberNodes(memberNodes.Count - 1) IsNot nEnd Then memberNodes.Add(nEnd)
        Next
    End Sub

    ''' <summary>
    ''' Position (0 to 1) of (x, y) along part k, or -1 when it is off the part.
    ''' </summary>
    Private Function Station(ByVal k As Integer, ByVal x As Double, ByVal y As Double) As Double
        Dim dx As Double = px(k + 1) - px(k), dy As Double = py(k + 1) - py(k)
        Dim L2 As Double = dx * dx + dy * dy
        If L2 = 0 Then Return -1
        Dim t As Double = ((x - px(k)) * dx + (y - py(k)) * dy) / L2
        Dim d As Double = Math.Abs((x - px(k)) * dy - (y - py(k)) * dx) / Math.Sqrt(L2)
        If d > 0.0001 Then Return -1
        Return t
    End Function

    ''' <summary>
    ''' One member between consecutive nodes (bonded members take the grout stiffness).
    ''' </summary>
    Public Overridable Sub CreateElements(ByRef eleid As Object)
        members.Clear() : memberEA.Clear() : memberIds.Clear()
        If memberType = MemberSpring Then
            If memberNodes.Count > 0 Then
                members.Add(New Integer() {memberNodes(0).id, memberNodes(0).id}) : memberEA.Add(0)
                memberIds.Add(CInt(eleid)) : eleid = eleid + 1
            End If
            Exit Sub
        End If
        memberEI.Clear()
        For k = 0 To memberNodes.Count - 2
            members.Add(New Integer() {memberNodes(k).id, memberNodes(k + 1).id})
            Dim mEA As Double = If(InBondedPart(memberNodes(k), memberNodes(k + 1)) And EAbond > 0, EAbond, EA)
            Dim mEI As Double = EI
            If segDepth IsNot Nothing AndAlso segDepth.Length > 0 Then
                ' the section of the pile part that holds the member's middle
                Dim d As Double = Math.Sqrt(((memberNodes(k).x + memberNodes(k + 1).x) / 2 - px(0)) ^ 2 + ((memberNodes(k).y + memberNodes(k + 1).y) / 2 - py(0)) ^ 2)
                Dim j As Integer = 0
                While j < segDepth.GetUpperBound(0) AndAlso d > segDepth(j)
                    j += 1
                End While
                If segEA IsNot Nothing AndAlso j <= segEA.GetUpperBound(0) Then mEA = segEA(j)
                If segEI IsNot Nothing AndAlso j <= segEI.GetUpperBound(0) Then mEI = segEI(j)
            End If
            memberEA.Add(mEA)
            memberEI.Add(mEI)
            memberIds.Add(CInt(eleid))
            eleid = eleid + 1
        Next
    End Sub

    Private Function InBondedPart(ByVal a As FENode, ByVal b As FENode) As Boolean
        Dim xm As Double = (a.x + b.x) / 2, ym As Double = (a.y + b.y) / 2
        For k = 0 To bonded.Count - 1
            If bonded(k) AndAlso Station(k, xm, ym) >= 0 AndAlso Station(k, xm, ym) <= 1 Then Return True
        Next
        Return False
    End Function

    Public Overridable Sub CreateInterfaceElements(ByRef eleid As Object, ByRef DS As Object, ByRef Boring As Object, ByRef mysoils As Object)
    End Sub

    Public Overridable Sub record(ByVal outputFile As Object)
        Dim sp As Double = If(S > 0 And StiffnessPerPile, S, 1)
        For k = 0 To members.Count - 1
            Select Case memberType
                Case MemberSpring
                    outputFile.WriteLine("ElastoplasticSpring2D " & members(k)(0) & " " & springK(0) / sp & " " & springK(1) / sp & " " & springK(2) / sp & " False False False")
                Case MemberBeam
                    outputFile.WriteLine("Beam2D " & members(k)(0) & " " & members(k)(1) & " 1 " & memberEA(k) / sp & " " & memberEI(k) / sp)
                Case Else
                    outputFile.WriteLine("Truss2D " & members(k)(0) & " " & members(k)(1) & " " & memberEA(k) / sp & " 1" & If(noTension, " True", ""))
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Stage commands: an inactive support is taken out (members and own nodes); an active one
    ''' ties its own nodes to the soil and gets its prestress (per unit length) on the first member.
    ''' </summary>
    Public Overridable Sub recordStage(ByVal outputFile As Object, ByVal stg As Integer, ByVal activeNodes As Object)
        If Not active Then
            For Each id In memberIds
                outputFile.WriteLine("EleDeactivate " & id)
            Next
            For Each n In createdNodes
                outputFile.WriteLine("NodeDeactivate " & n.id)
            Next
            Exit Sub
        End If
        For Each t In ties
            If activeNodes Is Nothing OrElse activeNodes(t(0) - 1).active Then
                outputFile.WriteLine("equalDof " & t(0) & " " & t(1) & " 2")
            Else
                outputFile.WriteLine("NodeDeactivate " & t(1))
            End If
        Next
        If memberType = MemberBeam AndAlso lineLoad IsNot Nothing AndAlso lineLoad.Length > 0 Then
            Dim q As Double = lineLoad(Math.Min(stg, lineLoad.GetUpperBound(0)))
            If q <> 0 Then
                ' the load acts downwards: its parts across (local y) and along the member
                For k = 0 To members.Count - 1
                    Dim a = memberNodes(k), b = memberNodes(k + 1)
                    Dim L As Double = Math.Sqrt((b.x - a.x) ^ 2 + (b.y - a.y) ^ 2)
                    If L = 0 Then Continue For
                    Dim qt As Double = -q * (b.x - a.x) / L, qa As Double = -q * (b.y - a.y) / L
                    outputFile.WriteLine("trapezoidload " & memberIds(k) & " " & qt & " " & qt & " " & qa & " " & qa)
                Next
            End If
        End If
        If isPrestressed IsNot Nothing AndAlso prestress IsNot Nothing AndAlso memberIds.Count > 0 Then
            If stg <= isPrestressed.GetUpperBound(0) AndAlso stg <= prestress.GetUpperBound(0) AndAlso isPrestressed(stg) Then
                outputFile.WriteLine("DefinePrestress " & memberIds(0) & " " & prestress(stg) / If(S > 0, S, 1))
            End If
        End If
    End Sub

    Private Shared Function Field(ByVal str() As String, ByVal k As Integer) As Double
        If str Is Nothing OrElse k > str.GetUpperBound(0) OrElse Not IsNumeric(str(k)) Then Return 0
        Return CDbl(str(k))
    End Function

    Private Function Results(ByVal stg As Integer, ByVal item As Object) As supportElement_FEMresults
        Try
            Dim r = item.FEMres(stg)
            Return TryCast(r, supportElement_FEMresults)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads one displacement line per node the support made, and keeps the displacements of all
    ''' its nodes (added up over the stages unless reset) in its stage results.
    ''' </summary>
    Public Overridable Sub importDisp(ByVal stg As Integer, ByRef item As Object, ByRef sr As IO.StreamReader, ByVal ConvLD As Double, ByVal resetDisp As Boolean)
        Dim du As New Dictionary(Of Integer, Double())
        For Each n In createdNodes
            Dim str() As String = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            du(n.id) = New Double() {ConvLD * Field(str, 0), ConvLD * Field(str, 1)}
        Next
        Dim r = Results(stg, item)
        If r Is Nothing Then Exit Sub
        Dim prev As supportElement_FEMresults = If(stg > 0 And Not resetDisp, Results(stg - 1, item), Nothing)
        Dim m As Integer = memberNodes.Count
        ReDim r.x(m - 1) : ReDim r.z(m - 1) : ReDim r.dx(m - 1) : ReDim r.dz(m - 1)
        For k = 0 To m - 1
            r.x(k) = memberNodes(k).x
            r.z(k) = memberNodes(k).y
            If du.ContainsKey(memberNodes(k).id) Then
                r.dx(k) = du(memberNodes(k).id)(0)
                r.dz(k) = du(memberNodes(k).id)(1)
            End If
            If prev IsNot Nothing AndAlso prev.dx.Length = m Then
                r.dx(k) += prev.dx(k)
                r.dz(k) += prev.dz(k)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads one stress line per member: the axial force (and for beams shear and moment) times
    ''' the spacing; the support force of the stage is that of its first member.
    ''' </summary>
    Public Overridable Sub import(ByVal stg As Integer, ByRef item As Object, ByRef sr As IO.StreamReader)
        Dim sp As Double = If(S > 0, S, 1)
        ' the first field is the axial force at the member's first end, positive in compression
        Dim sign As Double = If(compressionPositive, 1, -1)
        Dim Ns As New List(Of Double), Vs As New List(Of Double), Ms As New List(Of Double)
        For k = 0 To members.Count - 1
            Dim str() As String = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            If memberType = MemberBeam Then
                Ns.Add(sign * Field(str, 1) * sp) : Vs.Add(Field(str, 2) * sp) : Ms.Add(Field(str, 3) * sp)
            ElseIf memberType = MemberSpring Then
                Ns.Add(Field(str, 1) * sp) : Vs.Add(0) : Ms.Add(0)
            Else
                Ns.Add(sign * Field(str, 1) * sp) : Vs.Add(0) : Ms.Add(0)
            End If
        Next
        Dim r = Results(stg, item)
        If r IsNot Nothing Then
            Dim m As Integer = Ns.Count
            ReDim r.N(m - 1) : ReDim r.V(m - 1) : ReDim r.M(m - 1)
            ReDim Preserve r.Ryb(Math.Max(m, r.x.Length) - 1)
            ReDim Preserve r.Ryt(Math.Max(m, r.x.Length) - 1)
            For k = 0 To m - 1
                r.N(k) = Ns(k) : r.V(k) = Vs(k) : r.M(k) = Ms(k)
            Next
        End If
        If Ns.Count > 0 Then
            Try
                If item.Fx IsNot Nothing AndAlso stg <= item.Fx.GetUpperBound(0) Then item.Fx(stg) = Ns(0)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Marks the nodes the support made, so the flow analysis leaves them out.
    ''' </summary>
    Public Overridable Sub recordFlowAnalysis(ByRef alreadyReportedFlow() As Boolean)
        For Each n In createdNodes
            If n.id - 1 <= alreadyReportedFlow.GetUpperBound(0) Then alreadyReportedFlow(n.id - 1) = True
        Next
    End Sub

    ''' <summary>
    ''' A support connected (by tag) to another ends on that one's node at the same place.
    ''' </summary>
    Public Overridable Sub createRigidcConnections(ByRef Supports As Object, Optional ByRef SupportElements As Object = Nothing)
    End Sub
End Class

''' <summary>
''' A tie rod between two walls (or from a wall to a heel block): a truss in tension.
''' </summary>
Public Class FETieRod
    Inherits FE_Support
    Public Sub New(ByVal x1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal z2 As Double, ByVal E As Double, ByVal A As Double, ByVal wallIndex As Integer, ByVal wallIndexEnd As Integer, ByVal isPrestressed() As Boolean, ByVal prestress() As Double, ByVal S As Double, ByVal tolgeo As Integer, ByVal ConnectedToHeelBlock As Boolean, ByVal HeelBlockIndex As Integer)
        SetLine(Math.Round(x1, tolgeo), Math.Round(z1, tolgeo), Math.Round(x2, tolgeo), Math.Round(z2, tolgeo))
        EA = E * A : Me.S = S
        wallStart = wallIndex : wallEnd = wallIndexEnd
        Me.isPrestressed = isPrestressed : Me.prestress = prestress
        compressionPositive = False
        If ConnectedToHeelBlock Then bonded(0) = False
    End Sub
End Class

''' <summary>
''' A tieback: free length from the wall to (xa, za), then the bonded length to (xb, zb).
''' </summary>
Public Class FEtieback
    Inherits FE_Support
    Public Sub New(ByVal x1 As Double, ByVal z1 As Double, ByVal xa As Double, ByVal za As Double, ByVal xb As Double, ByVal zb As Double, ByVal E As Double, ByVal A As Double, ByVal groutD As Double, ByVal groutEA As Double, ByVal wallIndex As Integer, ByVal tolgeo As Integer, ByVal isPrestressed() As Boolean, ByVal prestress() As Double, ByVal S As Double)
        SetLine(Math.Round(x1, tolgeo), Math.Round(z1, tolgeo), Math.Round(xa, tolgeo), Math.Round(za, tolgeo), Math.Round(xb, tolgeo), Math.Round(zb, tolgeo))
        bonded(1) = True
        EA = E * A : EAbond = groutEA : Me.S = S
        wallStart = wallIndex
        Me.isPrestressed = isPrestressed : Me.prestress = prestress
        compressionPositive = False
    End Sub
End Class

''' <summary>
''' A strut carrying axial force only.
''' </summary>
Public Class FEstrut
    Inherits FE_Support
    Public allowTension As Boolean
    Public Sub New(ByVal x1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal z2 As Double, ByVal E As Double, ByVal A As Double, ByVal wallIndex As Integer, ByVal wallIndexEnd As Integer, ByVal tolgeo As Integer, ByVal isPrestressed() As Boolean, ByVal prestress() As Double, ByVal S As Double, ByVal allowTension As Boolean, ByVal ConnectedToHeelBlock As Boolean, ByVal HeelBlockIndex As Integer)
        SetLine(Math.Round(x1, tolgeo), Math.Round(z1, tolgeo), Math.Round(x2, tolgeo), Math.Round(z2, tolgeo))
        EA = E * A : Me.S = S
        wallStart = wallIndex : wallEnd = wallIndexEnd
        Me.isPrestressed = isPrestressed : Me.prestress = prestress
        Me.allowTension = allowTension
        noTension = Not allowTension
    End Sub
End Class

''' <summary>
''' A strut (or raker) that also carries bending.
''' </summary>
Public Class FEstrutMoment
    Inherits FE_Support
    Public allowTension As Boolean
    Public loadsW() As Double
    Public Sub New(ByVal x1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal z2 As Double, ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal wallIndex As Integer, ByVal wallIndexEnd As Integer, ByVal tolgeo As Integer, ByVal loadsW() As Double, ByVal releaseStart As Double, ByVal releaseEnd As Double, ByVal isPrestressed() As Boolean, ByVal prestress() As Double, ByVal S As Double, ByVal allowTension As Boolean)
        SetLine(Math.Round(x1, tolgeo), Math.Round(z1, tolgeo), Math.Round(x2, tolgeo), Math.Round(z2, tolgeo))
        memberType = MemberBeam
        EA = E * A : EI = E * I : Me.S = S
        wallStart = wallIndex : wallEnd = wallIndexEnd
        Me.isPrestressed = isPrestressed : Me.prestress = prestress
        Me.allowTension = allowTension
        Me.loadsW = loadsW
        lineLoad = loadsW
    End Sub
End Class

''' <summary>
''' A slab support spanning between walls: a beam.
''' </summary>
Public Class FEslab
    Inherits FE_Support
    Public wL() As Double
    Public spacing As Double
    Public Sub New(ByVal x1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal z2 As Double, ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal wallIndex As Integer, ByVal wallIndexEnd As Integer, ByVal tolgeo As Integer, ByVal wL() As Double, ByVal spacing As Double, ByVal MomentEffective As Object, ByVal ReleaseSlabVerticalEnds As Object, ByVal ReleaseEndReaction As Object)
        SetLine(Math.Round(x1, tolgeo), Math.Round(z1, tolgeo), Math.Round(x2, tolgeo), Math.Round(z2, tolgeo))
        memberType = MemberBeam
        EA = E * A : EI = E * I
        wallStart = wallIndex : wallEnd = wallIndexEnd
        Me.wL = wL : Me.spacing = spacing
        lineLoad = ScaledLoads(wL, spacing)
    End Sub
End Class

''' <summary>
''' A base slab: a beam of thickness H lying on the soil, bonded to the soil nodes along it.
''' </summary>
Public Class FEbaseslab
    Inherits FE_Support
    Public H As Double
    Public wL() As Double
    Public spacing As Double
    Public Sub New(ByVal x1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal z2 As Double, ByVal H As Double, ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal wallIndex As Integer, ByVal wallIndexEnd As Integer, ByVal tolgeo As Integer, ByVal wL() As Double, ByVal spacing As Double, ByVal MomentEffective As Object, ByVal ReleaseSlabVerticalEnds As Object, ByVal ReleaseEndReaction As Object)
        SetLine(Math.Round(x1, tolgeo), Math.Round(z1, tolgeo), Math.Round(x2, tolgeo), Math.Round(z2, tolgeo))
        bonded(0) = True
        memberType = MemberBeam
        Me.H = H
        EA = E * A : EI = E * I
        wallStart = wallIndex : wallEnd = wallIndexEnd
        Me.wL = wL : Me.spacing = spacing
        lineLoad = ScaledLoads(wL, spacing)
    End Sub
End Class

''' <summary>
''' An elastic spring support at a wall point: lateral, rotational and vertical stiffness.
''' </summary>
Public Class FEspring
    Inherits FE_Support
    Public angle As Double
    Public Sub New(ByVal x As Double, ByVal z As Double, ByVal wallIndex As Integer, ByVal kx As Double, ByVal krot As Double, ByVal kz As Double, ByVal angle As Double)
        SetLine(x, z)
        memberType = MemberSpring
        wallStart = wallIndex
        springK = New Double() {kx, kz, krot}
        Me.angle = angle
    End Sub
End Class

''' <summary>
''' A pile row from a wall: a beam along the pile, bonded to the soil, each part with the
''' section of its depth.
''' </summary>
Public Class FEPile
    Inherits FE_Support
    Public PileIsFixed As Boolean
    Public Sub New(ByVal x1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal z2 As Double, ByVal S As Double, ByVal tolgeo As Integer, ByVal EIs() As Double, ByVal EAs() As Double, ByVal depths() As Double, ByVal Wc() As Double, ByVal sections As Object, ByVal PileIsFixed As Boolean, ByVal wallIndex As Integer)
        SetLine(Math.Round(x1, tolgeo), Math.Round(z1, tolgeo), Math.Round(x2, tolgeo), Math.Round(z2, tolgeo))
        bonded(0) = True
        memberType = MemberBeam
        Me.S = S : StiffnessPerPile = True
        If EAs IsNot Nothing AndAlso EAs.Length > 0 Then EA = EAs(0)
        If EIs IsNot Nothing AndAlso EIs.Length > 0 Then EI = EIs(0)
        EAbond = EA
        segDepth = depths : segEA = EAs : segEI = EIs
        wallStart = wallIndex
        Me.PileIsFixed = PileIsFixed
    End Sub
End Class

''' <summary>
''' A support element of the design section (tiedowns, columns, slabs, pile rows); it may connect
''' at its ends to other supports and support elements by tag.
''' </summary>
Public Class FE_support_element
    Inherits FE_Support
    Public startTag As String = ""
    Public endTag As String = ""

    ''' <summary>
    ''' An end connected to another support or element shares that one's node at the same place.
    ''' </summary>
    Public Overrides Sub createRigidcConnections(ByRef Supports As Object, Optional ByRef SupportElements As Object = Nothing)
        For Each lst In {Supports, SupportElements}
            If lst Is Nothing Then Continue For
            For Each other In lst
                If other Is Me Then Continue For
                Dim o As FE_Support = TryCast(other, FE_Support)
                If o Is Nothing Then Continue For
                If (startTag <> "" AndAlso o.tag.ToUpper = startTag.ToUpper) Or (endTag <> "" AndAlso o.tag.ToUpper = endTag.ToUpper) Then
                    For Each mine In createdNodes
                        For Each theirs In o.memberNodes
                            If theirs IsNot mine AndAlso Math.Abs(theirs.x - mine.x) < 0.0001 AndAlso Math.Abs(theirs.y - mine.y) < 0.0001 Then
                                ties.Add(New Integer() {theirs.id, mine.id})
                                Exit For
                            End If
                        Next
                    Next
                End If
            Next
        Next
    End Sub
End Class

''' <summary>
''' A tiedown (anchor from a slab or other item): free length, then bonded length.
''' </summary>
Public Class FEtiedown
    Inherits FE_support_element
    Public Sub New(ByVal xm As Double, ByVal zm As Double, ByVal x1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal z2 As Double, ByVal E As Double, ByVal A As Double, ByVal groutD As Double, ByVal groutEA As Double, ByVal isPrestressed() As Boolean, ByVal prestress() As Double, ByVal S As Double, ByVal startTag As String, ByVal connectionType As Integer)
        SetLine(xm, zm, x1, z1, x2, z2)
        bonded(1) = True
        EA = E * A : EAbond = groutEA : Me.S = S
        Me.isPrestressed = isPrestressed : Me.prestress = prestress
        Me.startTag = If(startTag, "")
        compressionPositive = False
    End Sub
End Class

''' <summary>
''' A column (raker) between two items: a beam.
''' </summary>
Public Class FEcollumn
    Inherits FE_support_element
    Public Sub New(ByVal x1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal z2 As Double, ByVal EA As Double, ByVal E As Double, ByVal IoverA As Double, ByVal startTag As String, ByVal endTag As String)
        SetLine(x1, z1, x2, z2)
        memberType = MemberBeam
        Me.EA = EA * E
        EI = EA * E * IoverA
        Me.startTag = If(startTag, "") : Me.endTag = If(endTag, "")
    End Sub
End Class

''' <summary>
''' A slab support element: a beam between its ends.
''' </summary>
Public Class FEsupportslab
    Inherits FE_support_element
    Public wL() As Double
    Public spacing As Double
    Public Sub New(ByVal x1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal z2 As Double, ByVal E As Double, ByVal EA As Double, ByVal EI As Double, ByVal startTag As String, ByVal endTag As String, ByVal wL() As Double, ByVal spacing As Double, ByVal MomentEffective As Object, ByVal ReleaseSlabVerticalEnds As Object, ByVal ReleaseEndReaction As Object)
        SetLine(x1, z1, x2, z2)
        memberType = MemberBeam
        Me.EA = E * EA : Me.EI = E * EI
        Me.startTag = If(startTag, "") : Me.endTag = If(endTag, "")
        Me.wL = wL : Me.spacing = spacing
        lineLoad = ScaledLoads(wL, spacing)
    End Sub
End Class

''' <summary>
''' A base slab support element: a beam bonded to the soil along it.
''' </summary>
Public Class FEsupportbaseslab
    Inherits FEsupportslab
    Public Sub New(ByVal x1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal z2 As Double, ByVal E As Double, ByVal EA As Double, ByVal EI As Double, ByVal startTag As String, ByVal endTag As String, ByVal wL() As Double, ByVal spacing As Double, ByVal MomentEffective As Object, ByVal ReleaseSlabVerticalEnds As Object, ByVal ReleaseEndReaction As Object)
        MyBase.New(x1, z1, x2, z2, E, EA, EI, startTag, endTag, wL, spacing, MomentEffective, ReleaseSlabVerticalEnds, ReleaseEndReaction)
        bonded(0) = True
    End Sub
End Class

''' <summary>
''' An embedded pile row: a beam bonded to the soil along it, each part with the section of its
''' depth.
''' </summary>
Public Class FEembededpilerow
    Inherits FE_support_element
    Public PileIsFixed As Boolean
    Public Sub New(ByVal x1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal z2 As Double, ByVal S As Double, ByVal EIs() As Double, ByVal EAs() As Double, ByVal depths() As Double, ByVal Wc() As Double, ByVal sections As Object, ByVal PileIsFixed As Boolean, ByVal startTag As String)
        SetLine(x1, z1, x2, z2)
        bonded(0) = True
        memberType = MemberBeam
        Me.S = S : StiffnessPerPile = True
        If EAs IsNot Nothing AndAlso EAs.Length > 0 Then EA = EAs(0)
        If EIs IsNot Nothing AndAlso EIs.Length > 0 Then EI = EIs(0)
        EAbond = EA
        segDepth = depths : segEA = EAs : segEI = EIs
        Me.PileIsFixed = PileIsFixed
        Me.startTag = If(startTag, "")
    End Sub
End Class

''' <summary>
''' A soil nail: bonded over its whole length, its head on the facing (a wall) when connected.
''' </summary>
Public Class FEsoilnail
    Inherits FE_Support
    Public ConnectToFacing As Boolean
    Public FacingIndex As Integer
    Public activeAtStage() As Boolean
    Public Sub New(ByVal cx As Double, ByVal cz As Double, ByVal x1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal z2 As Double, ByVal E As Double, ByVal A As Double, ByVal groutD As Double, ByVal groutEA As Double, ByVal activeAtStage() As Boolean, ByVal stageValues() As Double, ByVal S As Double, ByVal ConnectToFacing As Boolean, ByVal FacingIndex As Integer)
        SetLine(x1, z1, x2, z2)
        bonded(0) = True
        EA = E * A : EAbond = groutEA : Me.S = S
        Me.ConnectToFacing = ConnectToFacing
        Me.FacingIndex = FacingIndex
        Me.activeAtStage = activeAtStage
        compressionPositive = False
    End Sub

    ''' <summary>
    ''' A nail on a facing shares the facing support's node at its head.
    ''' </summary>
    Public Overrides Sub createRigidcConnections(ByRef Supports As Object, Optional ByRef SupportElements As Object = Nothing)
        If Not ConnectToFacing Or Supports Is Nothing Or memberNodes.Count = 0 Then Exit Sub
        Dim head = memberNodes(0)
        For Each other In Supports
            Dim o As FE_Support = TryCast(other, FE_Support)
            If o Is Nothing Then Continue For
            For Each n In o.memberNodes
                If n IsNot head AndAlso Math.Abs(n.x - head.x) < 0.0001 AndAlso Math.Abs(n.y - head.y) < 0.0001 Then
                    ties.Add(New Integer() {n.id, head.id})
                    Exit Sub
                End If
            Next
        Next
    End Sub
End Class

''' <summary>
''' A soil zone: the soil elements whose centre lies in its outline.
''' </summary>
Public Class FEsoilzone
    Public active As Boolean = False
    Friend zone As MOD_SoilZone.SoilZone
    Public elements As New List(Of FEquadTriangle)

    Friend Sub New(ByVal zone As MOD_SoilZone.SoilZone)
        Me.zone = zone
    End Sub

    Public Sub findElements(ByRef SoilElements As List(Of FEquadTriangle))
        elements.Clear()
        If zone Is Nothing OrElse zone.PT Is Nothing OrElse zone.PT.Count < 3 Then Exit Sub
        For Each e In SoilElements
            If Inside(e.xc, e.yc) Then elements.Add(e)
        Next
    End Sub

    Private Function Inside(ByVal x As Double, ByVal y As Double) As Boolean
        Dim c As Boolean = False
        Dim n As Integer = zone.PT.Count
        For i = 0 To n - 1
            Dim a = zone.PT(i), b = zone.PT((i + 1) Mod n)
            If ((a.Y > y) <> (b.Y > y)) AndAlso (x < (b.X - a.X) * (y - a.Y) / (b.Y - a.Y) + a.X) Then c = Not c
        Next
        Return c
    End Function
End Class

''' <summary>
''' A footing of the model (its load is a FootingLoad).
''' </summary>
Public Class FE_footing
End Class
