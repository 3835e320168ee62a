' Models a wall in a finite-element model: it places the wall line in the mesh, builds wall nodes,
' beam elements and three-node interface elements from contact node lists the caller fills, and
' writes them and per-stage commands (activation, equalDof ties, water loads) to a command file,
' then reads displacements and forces back. The calls depend on order: createMeshRefinement before
' AddinMesh, ContactLeft filled before CreateNodes and ContactRight before
' CreateInterfaceElements, then the element builders, then record and the stage writers, then
' importDisp and importStress. wallNodes(k) is made from ContactLeft(k), and several writers rely
' on that index alignment and on Elements(k-1) spanning nodes k-1 and k. Adding wall elements
' switches many methods to a second path that uses the base-wall node list and delegates to each
' FEWallElement.
Option Explicit On

''' <summary>
''' The node and element lists below are filled by the Create methods and read by the record and
''' import methods; none of the shown methods clears them.
''' </summary>
Public Class FEwall
    Inherits VALRANO.FE_Wall

    Public WallIndex As Integer

    ''' <summary>
    ''' Endpoint coordinates, rounded to tolgeo decimals. InWall treats ywI as the upper and ywF as
    ''' the lower limit, and addWallElement widens them to cover any wall element. Only xwI is used
    ''' as the wall's x in InWall and in the load writers.
    ''' </summary>
    Public xwI As Double
    Public xwF As Double
    Public ywI As Double
    Public ywF As Double
    ''' <summary>
    ''' Length from the unrounded constructor arguments, because the parameters shadow the fields
    ''' there; createMeshRefinement divides it into the mesh spacing.
    ''' </summary>
    Public L As Double

    ''' <summary>
    ''' Soil-side node lists on each side of the wall, supplied by the caller. Index k on either
    ''' side is paired with wallNodes(k) by the interface and tie writers, so both lists are
    ''' expected in the same order and count.
    ''' </summary>
    Public ContactLeft As New List(Of FENode)
    Public ContactRight As New List(Of FENode)
    ''' <summary>
    ''' Beam nodes created from ContactLeft in that order, followed by the sorted complementary
    ''' nodes.
    ''' </summary>
    Public wallNodes As New List(Of FENode)
    ''' <summary>
    ''' Beams in node order: Elements(k-1) spans node k-1 to node k of the list it was built from,
    ''' which the load and stress routines rely on.
    ''' </summary>
    Public Elements As New List(Of FEbeam)

    ''' <summary>
    ''' One three-node interface element per two node steps; element n starts at contact index 2n.
    ''' </summary>
    Public contactElementsLeft As New List(Of FEContactElement)
    Public contactElementsRight As New List(Of FEContactElement)

    ''' <summary>
    ''' Extra wall points with no contact node, such as a wall top above the last contact node; they
    ''' carry id 0, and CreateNodes makes new nodes with real ids from them.
    ''' </summary>
    Public ComWallNodes As New List(Of FENode)

    ''' <summary>
    ''' Section properties passed unchanged to every FEbeam of the base wall.
    ''' </summary>
    Public E As Double
    Public A As Double
    Public I As Double
    ''' <summary>
    ''' Stage flag set from outside; when False, recordStage removes the wall and writes ties across
    ''' it.
    ''' </summary>
    Public active As Boolean = False
    ''' <summary>
    ''' When True no interface elements are built, and recordinterface ties wall nodes straight to
    ''' contact nodes.
    ''' </summary>
    Public RigidInterface As Boolean
    ''' <summary>
    ''' Scales the interface strength values linearly and the CurvoPl stiffness by its square; 1
    ''' keeps the soil values.
    ''' </summary>
    Public percentageinterface As Double = 1

    'wall elements
    Public meshdensity As Double
    ''' <summary>
    ''' Set by addWallElement; switches many build, record and import methods to the wall-element
    ''' path.
    ''' </summary>
    Public HasWallElements As Boolean = False
    Public wallelements As New List(Of FEWallElement)
    ''' <summary>
    ''' Copies of wall nodes lying within the original wall extent; in wall-element mode the base
    ''' beams and loads use these instead of wallNodes.
    ''' </summary>
    Public BaseWallNodes As New List(Of FENode)
    Public BaseWallComNodes As New List(Of FENode)
    ''' <summary>
    ''' Original, unrounded wall extent, kept when addWallElement widens ywI and ywF.
    ''' </summary>
    Public yibaseWall As Double
    Public yFbaseWall As Double

    ''' <summary>
    ''' Arguments are untyped and converted on assignment. Coordinates are rounded to tolgeo
    ''' decimals while the base extent keeps the raw values; for example tolgeo 3 and ywI 2.00049
    ''' give ywI 2 but yibaseWall 2.00049.
    ''' </summary>
    Public Sub New(ByVal xwI, ByVal xwF, ByVal ywI, ByVal ywF, ByVal E, ByVal A, ByVal I, ByVal wallindex, ByVal tolgeo, Optional ByVal rigidinterface = False, Optional ByVal percentageInterface = 1)
        Me.WallIndex = wallindex
        Me.xwI = Math.Round(xwI, tolgeo)
        Me.xwF = Math.Round(xwF, tolgeo)
        Me.ywI = Math.Round(ywI, tolgeo)
        Me.ywF = Math.Round(ywF, tolgeo)

        Me.yibaseWall = CDbl(ywI)
        Me.yFbaseWall = CDbl(ywF)

        Me.E = E
        Me.A = A
        Me.I = I

        ' Uses the parameters, not the rounded fields. Example: ends (0, 0) and (0, -12) give L =
        ' 12.
        L = Math.Sqrt((ywI - ywF) ^ 2 + (xwI - xwF) ^ 2)

        Me.RigidInterface = CBool(rigidinterface)
        Me.percentageinterface = CDbl(percentageInterface)
    End Sub
    ''' <summary>
    ''' Marks the wall as carrying wall elements and widens ywI upward and ywF downward so they span
    ''' the element, while yibaseWall and yFbaseWall still hold the original extent. Example: a wall
    ''' from 0 to -10 with an element from 2 to -12 ends with ywI 2 and ywF -12. The new
    ''' FEWallElement gets the wall's x coordinates, the given EI and the element's end fixities.
    ''' </summary>
    Friend Overrides Sub addWallElement(wallelement As MOD_WallElements.WallElement, EI As Double)
        HasWallElements = True
        ywI = Math.Max(ywI, wallelement.Top)
        ywF = Math.Min(ywF, wallelement.Bottom)
        wallelements.Add(New FEWallElement(xwI, xwF, wallelement.Top, wallelement.Bottom, EI, 20, 1, _
                                          wallelement.FIX_ROT_bot, wallelement.FIX_ROT_top, _
                                          wallelement.FIX_TR_bot, wallelement.FIX_TR_top))
    End Sub
    ''' <summary>
    ''' True when the point lies on the vertical line x = xwI, compared at 6 decimals, and between
    ''' ywF and ywI inclusive, compared at 5 decimals. Example: wall at x = 5 from 0 down to -10;
    ''' (5.0000001, -3) is inside, (5, 0.000004) rounds to 0 and is inside, (5, 0.0001) is outside.
    ''' </summary>
    Friend Overrides Function InWall(x, y)
        If Math.Round(xwI, 6) = Math.Round(x, 6) Then
            If Math.Round(y, 5) <= Math.Round(ywI, 5) And Math.Round(y, 5) >= Math.Round(ywF, 5) Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Linear search for the first wall node matching at 6 decimals. With no match it shows a
    ''' message box and returns Nothing, so callers have to handle Nothing.
    ''' </summary>
    Public Overrides Function getWallNode(xo, yo)
        'Find node
        Dim nd As Object
        For k = 0 To wallNodes.Count - 1
            If Math.Round(wallNodes(k).x, 6) = Math.Round(xo, 6) And Math.Round(wallNodes(k).y, 6) = Math.Round(yo, 6) Then
                nd = wallNodes(k)
                Exit For
            End If
        Next
        If nd Is Nothing Then
            MsgBox("node not on wall !!!")
        End If
        Return nd
    End Function

    ''' <summary>
    ''' Adds the wall as one mesh segment between its ends, clamping the upper end to the mesh top,
    ''' and inserts extra points where wall-element ends fall inside the original wall, letting the
    ''' mesh adjust its segments around them. Finally every mesh point on the wall line gets the
    ''' wall's spacing, so meshdensity has to be set by createMeshRefinement first.
    ''' </summary>
    Friend Overrides Sub AddinMesh(ByRef mesh As meshGMSH)
        Dim ndBottom As Integer
        ' Example: ywI 1.5 with mesh.top 0 puts the point at (xwI, 0).
        If Math.Round(ywI, 7) > Math.Round(mesh.top, 7) Then
            ndBottom = CInt(mesh.CheckIfExistingElseNewPoint(xwI, mesh.top, meshdensity, True))
        Else
            ndBottom = CInt(mesh.CheckIfExistingElseNewPoint(xwI, ywI, meshdensity, True))
        End If
        Dim ndTop As Integer = CInt(mesh.CheckIfExistingElseNewPoint(xwF, ywF, meshdensity, True))
        mesh.addsegment(New MeshSegment(mesh.points(ndBottom), mesh.points(ndTop)))
        If HasWallElements Then
            For k = 0 To wallelements.Count - 1
                ' A point is added only where the element top lies below the original top and
                ' differs from the current ywI, which is already a segment end.
                If wallelements(k).ywI < yibaseWall And wallelements(k).ywI <> ywI Then
                    Dim ndWallElementTop As Integer = CInt(mesh.CheckIfExistingElseNewPoint(wallelements(k).xwI, wallelements(k).ywI, meshdensity, True))
                    mesh.AdjustSegmentsDuetoSoleNode(ndWallElementTop)
                End If

                ' Same rule for the element bottom against the original bottom and the current
                ' ywF.
                If wallelements(k).ywF > yFbaseWall And wallelements(k).ywF <> ywF Then
                    Dim ndWallElementBottom As Integer = CInt(mesh.CheckIfExistingElseNewPoint(wallelements(k).xwF, wallelements(k).ywF, meshdensity, True))
                    mesh.AdjustSegmentsDuetoSoleNode(ndWallElementBottom)
                End If
            Next
        End If

        ' Runs over all mesh points, including ones placed by other objects, so any point on the
        ' wall line gets this spacing.
        For k = 0 To mesh.points.Count - 1
            If InWall(mesh.points(k).x, mesh.points(k).y) Then mesh.points(k).meshD = meshdensity
        Next
    End Sub
    ''' <summary>
    ''' Example: L = 12 and Nsegments = 24 give a spacing of 0.5.
    ''' </summary>
    Friend Overrides Sub createMeshRefinement(Nsegments)
        meshdensity = L / Nsegments
    End Sub

    ''' <summary>
    ''' Creates one 3-dof wall node per ContactLeft node at the same position, then a node at the
    ''' wall top if the last contact node lies below it, then the complementary nodes sorted by
    ''' distance from (xwF, ywF). Each node is added twice as separate objects with the same id, to
    ''' wallNodes and to the shared Nodes list. ContactLeft must not be empty, since its last entry
    ''' is read, and nodeid is ByRef and ends one past the last id used.
    ''' </summary>
    Friend Overrides Sub CreateNodes(ByRef nodeid, ByRef Nodes)

        If HasWallElements = True Then

            'Plastic wall part
            For k = 0 To ContactLeft.Count - 1
                ' wallNodes(k) is created from ContactLeft(k), which gives the index alignment
                ' used by CreateInterfaceElements and the tie writers.
                wallNodes.Add(New FENode(nodeid, ContactLeft(k).x, ContactLeft(k).y, 3))
                Nodes.add(New FENode(nodeid, ContactLeft(k).x, ContactLeft(k).y, 3))
                nodeid = nodeid + 1
            Next

            ' Example: last contact node at y = 0 and ywI = 1 add a complementary node at (x of
            ' that node, 1).
            If Math.Round(ywI, 7) > Math.Round(ContactLeft(ContactLeft.Count - 1).y, 7) Then
                AddComplementaryNodes(ContactLeft(ContactLeft.Count - 1).x, ywI)
            End If

            ' In wall-element mode every complementary node is added without checking for an
            ' existing node at that position.
            SortComNodes()
            For k = 0 To ComWallNodes.Count - 1
                wallNodes.Add(New FENode(nodeid, ComWallNodes(k).x, ComWallNodes(k).y, 3))
                Nodes.add(New FENode(nodeid, ComWallNodes(k).x, ComWallNodes(k).y, 3))
                nodeid = nodeid + 1
            Next


            ' The y rounded to 5 decimals is compared with the unrounded base extent, so nodes on
            ' a part widened by wall elements stay out of BaseWallNodes.
            For k = 0 To wallNodes.Count - 1
                If Math.Round(wallNodes(k).y, 5) >= yFbaseWall And Math.Round(wallNodes(k).y, 5) <= yibaseWall Then
                    BaseWallNodes.Add(New FENode(wallNodes(k).id, wallNodes(k).x, wallNodes(k).y, wallNodes(k).ndofs))
                End If
            Next
            'Wall element part
            For k = 0 To wallelements.Count - 1
                ' Each wall element adds its own nodes after the base nodes, receiving wallNodes
                ' and the base extent.
                wallelements(k).CreateNodes(nodeid, Nodes, wallNodes, yFbaseWall, yibaseWall)
            Next
            Return
        End If

        'Plastic wall part
        For k = 0 To ContactLeft.Count - 1
            wallNodes.Add(New FENode(nodeid, ContactLeft(k).x, ContactLeft(k).y, 3))
            Nodes.add(New FENode(nodeid, ContactLeft(k).x, ContactLeft(k).y, 3))
            nodeid = nodeid + 1
        Next

        If Math.Round(ywI, 7) > Math.Round(ContactLeft(ContactLeft.Count - 1).y, 7) Then
            AddComplementaryNodes(ContactLeft(ContactLeft.Count - 1).x, ywI)
        End If

        SortComNodes()
        ' Plain mode: a complementary node that coincides at 7 decimals with any node already in
        ' Nodes is skipped, gets no id and has no entry in wallNodes.
        For j = 0 To ComWallNodes.Count - 1
            Dim Boolrepeated As Boolean = False
            For k = 0 To Nodes.Count - 1
                If Math.Round(ComWallNodes(j).x, 7) = Math.Round(Nodes(k).x, 7) Then
                    If Math.Round(ComWallNodes(j).y, 7) = Math.Round(Nodes(k).y, 7) Then
                        Boolrepeated = True
                        Exit For
                    End If
                End If
            Next

            If Boolrepeated = False Then
                wallNodes.Add(New FENode(nodeid, ComWallNodes(j).x, ComWallNodes(j).y, 3))
                Nodes.add(New FENode(nodeid, ComWallNodes(j).x, ComWallNodes(j).y, 3))
                nodeid = nodeid + 1
            End If
        Next


    End Sub
    ''' <summary>
    ''' Links consecutive nodes with beams of section E, A, I, so the list must already be ordered
    ''' along the wall. Example: 5 base nodes give 4 beams and eleid advances by 4. In wall-element
    ''' mode only BaseWallNodes are linked; wall elements build their beams in CreateWallElements.
    ''' </summary>
    Friend Overrides Sub CreateElements(ByRef eleid As Integer)

        If HasWallElements = True Then
            'elements in wall element part
            For k = 0 To BaseWallNodes.Count - 2
                Elements.Add(New FEbeam(eleid, BaseWallNodes(k).id, BaseWallNodes(k + 1).id, E, A, I))
                eleid = eleid + 1
            Next
            Return
        End If

        'elements in plastic wall part
        For k = 0 To wallNodes.Count - 2
            Elements.Add(New FEbeam(eleid, wallNodes(k).id, wallNodes(k + 1).id, E, A, I))
            eleid = eleid + 1
        Next
    End Sub
    ''' <summary>
    ''' With a non-rigid interface, builds three-node contact elements on each side, pairing contact
    ''' nodes k to k+2 with wallNodes k to k+2, with material from the soil found at the middle
    ''' contact node. Example: 7 left contact nodes give elements at k = 0, 2, 4; with 6 nodes the
    ''' loop stops at k = 2 and the last node is not covered. With RigidInterface nothing is created
    ''' and eleid is unchanged.
    ''' </summary>
    Friend Overrides Sub CreateInterfaceElements(ByRef eleid, ByRef DS, ByRef Boring, ByRef mysoils)

        If RigidInterface = False Then
            'Plastic wall part, left side of wall
            Dim ii As Integer
            Dim Nrecursive As Integer
            Dim BasicSoilComp, Gurval, cfSoil, CurvoPl, TueRl As Double
            For k = 0 To ContactLeft.Count - 1 - 2 Step 2 'o elemento de interface é feito com 3 nós em vez de 1
                'determinar constantes(k,Gur,p1,p2) em funçao do solo no centro do elemento (assume-se constantes no interior de cada elemento)
                For j As Integer = 0 To DS.Nstages
                    Try
                        ii = ModMain.SoilIndexAt_XYZ(j, ContactLeft(k + 1).x, ContactLeft(k + 1).y, DS.Stages(j), Boring, DS.Staging(0).MyWall, DS, DS.UseCustomLineMode, MOD_3D_Project.Project3D.Soils, MOD_3D_Project.Project3D)
                    Catch ex As Exception
                        ii = -1
                    End Try
                    If ii > -1 Then Exit For
                Next
                If ii = -1 Then ii = 1 'se não encontrar entao escolhe o soil 1
                Nrecursive = 1
                ' For soil model 1 with FE_HardeningSoil_Solution 0 the stiffness is multiplied by
                ' rEur converted to an integer, e.g. rEur 3 gives three times E.
                If mysoils(ii).Model = 1 And DS.FE_HardeningSoil_Solution = 0 Then Nrecursive = CInt(mysoils(ii).rEur)
                BasicSoilComp = Nrecursive * mysoils(ii).E / (1 + mysoils(ii).v) 'compressibilidade edométrica inicial (primeiro carregamento)
                '-----------------------------------------------------------------------------
                Gurval = 0.35 'suposição
                cfSoil = 0.45 'suposição
                BasicSoilComp = 2 * BasicSoilComp * (1 + cfSoil)
                ' Example: E = 10000, v = 0.3 and multiplier 1 give a base of 7692.3, 22307.7
                ' after the line above, CurvoPl = 22307.7 / 1.45 / 2 / 0.35 = 21978 times
                ' percentageinterface squared, and TueRl = 22307.7 * 0.55 / 1.45 / 0.1 / 0.35 =
                ' 241758.
                CurvoPl = BasicSoilComp / (1 + cfSoil) / 2 / Gurval * percentageinterface ^ 2 'curvatura
                TueRl = BasicSoilComp * (1 - cfSoil) / (1 + cfSoil) / (1 - 2 * cfSoil) / Gurval 'tue reversivel (recarregamento)
                '-----------------------------------------------------
                Dim cl, flr, fsl As Double
                ' Undrained soil of type 1 uses Su as cohesion and a fixed 10 for both other
                ' strength values; otherwise c and FR are used. All three are scaled by
                ' percentageinterface.
                If mysoils(ii).SoilType = 1 And mysoils(ii).IsUndrained Then '---- undrained
                    cl = percentageinterface * mysoils(ii).Su
                    flr = percentageinterface * 10
                    fsl = percentageinterface * 10
                Else
                    cl = percentageinterface * mysoils(ii).c
                    flr = percentageinterface * mysoils(ii).FR
                    fsl = percentageinterface * mysoils(ii).FR
                End If
                '----------------------------------------------------
                ContactElementsLeft.Add(New FEContactElement(eleid, ContactLeft(k).id, wallNodes(k).id, ContactLeft(k + 1).id, wallNodes(k + 1).id, ContactLeft(k + 2).id, wallNodes(k + 2).id, CurvoPl, TueRl, flr, fsl, cl))
                eleid = eleid + 1
            Next

            'Plastic wall part, right side of wall
            For k = 0 To ContactRight.Count - 1 - 2 Step 2 'o elemento de interface é feito com 3 nós em vez de 1
                'determinar constantes(k,Gur,p1,p2) em funçao do solo no centro do elemento (assume-se constantes no interior de cada elemento)
                For j As Integer = 0 To DS.Nstages
                    Try
                        ' The right side passes DS.Staging(0).S(0) as the stage argument for every
                        ' j, where the left side passes DS.Stages(j).
                        ii = ModMain.SoilIndexAt_XYZ(j, ContactRight(k + 1).x, ContactRight(k + 1).y, DS.Staging(0).S(0), Boring, DS.Staging(0).MyWall, DS, DS.UseCustomLineMode, MOD_3D_Project.Project3D.Soils, MOD_3D_Project.Project3D)
                    Catch ex As Exception
                        ii = -1
                    End Try
                    If ii > -1 Then Exit For
                Next
                If ii = -1 Then ii = 1 'se não encontrar entao escolhe o soil 1
                Nrecursive = 1
                If mysoils(ii).Model = 1 And DS.FE_HardeningSoil_Solution = 0 Then Nrecursive = CInt(mysoils(ii).rEur)
                BasicSoilComp = Nrecursive * mysoils(ii).E / (1 + mysoils(ii).v)
                Gurval = 0.35
                cfSoil = 0.45
                BasicSoilComp = 2 * BasicSoilComp * (1 + cfSoil)
                CurvoPl = BasicSoilComp / (1 + cfSoil) / 2 / Gurval * percentageinterface ^ 2
                TueRl = BasicSoilComp * (1 - cfSoil) / (1 + cfSoil) / (1 - 2 * cfSoil) / Gurval
                '-----------------------------------------------------
                Dim cl, flr, fsl As Double
                If mysoils(ii).SoilType = 1 And mysoils(ii).IsUndrained Then '---- undrained
                    cl = percentageinterface * mysoils(ii).Su
                    flr = percentageinterface * 10
                    fsl = percentageinterface * 10
                Else
                    cl = percentageinterface * mysoils(ii).c
                    flr = percentageinterface * mysoils(ii).FR
                    fsl = percentageinterface * mysoils(ii).FR
                End If
                ' Also indexes wallNodes(k), so ContactRight has to be ordered and counted like
                ' ContactLeft.
                ContactElementsRight.Add(New FEContactElement(eleid, wallNodes(k).id, ContactRight(k).id, wallNodes(k + 1).id, ContactRight(k + 1).id, wallNodes(k + 2).id, ContactRight(k + 2).id, CurvoPl, TueRl, flr, fsl, cl))
                eleid = eleid + 1
            Next
        Else

        End If

    End Sub
    ''' <summary>
    ''' Each wall element numbers its own beams from eleid and advances it.
    ''' </summary>
    Friend Overrides Sub CreateWallElements(ByRef eleid)
        If HasWallElements Then
            'elements in wall element part
            For k = 0 To wallelements.Count - 1
                wallelements(k).CreateElements(eleid)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Adds point (x, z) unless a node already exists there at 7 decimals, so repeated calls for
    ''' the same point add it once.
    ''' </summary>
    Public Overrides Sub AddComplementaryNodes(x, z)

        For io As Integer = 0 To ComWallNodes.Count - 1
            If Math.Round(ComWallNodes(io).x, 7) = Math.Round(x, 7) Then
                If Math.Round(ComWallNodes(io).y, 7) = Math.Round(z, 7) Then
                    Exit Sub
                End If
            End If
        Next
        ComWallNodes.Add(New FENode(0, x, z, 3))
    End Sub
    ''' <summary>
    ''' Orders complementary nodes by distance from (xwF, ywF); zero or one node needs no sort.
    ''' </summary>
    Public Sub SortComNodes()
        If ComWallNodes.Count > 1 Then SortBydistanceWithId(xwF, ywF, ComWallNodes)
    End Sub
    ''' <summary>
    ''' Stable insertion sort by distance from (xo, yo) on copies of the nodes, moving id, x and y
    ''' together; the copies get 3 dofs and the caller's variable is replaced by the new list.
    ''' Example: reference (0, -10) with nodes at y 0, -4, -8 gives order -8, -4, 0 (distances 2, 6,
    ''' 10).
    ''' </summary>
    Public Sub SortBydistanceWithId(ByRef xo As Double, ByRef yo As Double, ByRef nodelist As List(Of FENode))
        Dim nlelemID, js As Integer
        Dim dist, nlelemx, nlelemy As Double
        Dim list As New List(Of FENode)
        For k = 0 To nodelist.Count - 1
            list.Add(New FENode(nodelist(k).id, nodelist(k).x, nodelist(k).y, 3))
        Next
        For k = 1 To list.Count - 1
            dist = Math.Sqrt((list(k).y - yo) ^ 2 + (list(k).x - xo) ^ 2) 'calcular distância do ponto atual ao ponto de referência
            nlelemID = list(k).id
            nlelemx = list(k).x
            nlelemy = list(k).y

            js = k - 1
            Do While js >= 0
                ' Stops at the first earlier node that is no farther away; using <= keeps nodes of
                ' equal distance in their original order.
                If Math.Sqrt((list(js).y - yo) ^ 2 + (list(js).x - xo) ^ 2) <= dist Then Exit Do
                list(js + 1).y = list(js).y
                list(js + 1).id = list(js).id
                list(js + 1).x = list(js).x
                js = js - 1
            Loop
            list(js + 1).y = nlelemy
            list(js + 1).x = nlelemx
            list(js + 1).id = nlelemID
        Next k
        nodelist = list
    End Sub
    ''' <summary>
    ''' Writes the element definitions: beams, then contact elements unless the interface is rigid,
    ''' then, in wall-element mode, the wall elements; each object writes its own lines.
    ''' </summary>
    Friend Overrides Sub record(outputFile)
        If HasWallElements = True Then
            For k = 0 To Elements.Count - 1
                Elements(k).record(outputFile)
            Next
            'rigid interfaces
            If RigidInterface = False Then
                For k = 0 To ContactElementsLeft.Count - 1
                    ContactElementsLeft(k).record(outputFile)
                Next
                For k = 0 To ContactElementsRight.Count - 1
                    ContactElementsRight(k).record(outputFile)
                Next
            End If
            'wall elements
            For k = 0 To wallelements.Count - 1
                CType(wallelements(k), FEWallElement).record(outputFile)
            Next
        Else

            For k = 0 To Elements.Count - 1
                Elements(k).record(outputFile)
            Next
            'rigid interfaces
            If RigidInterface = False Then
                For k = 0 To ContactElementsLeft.Count - 1
                    ContactElementsLeft(k).record(outputFile)
                Next
                For k = 0 To ContactElementsRight.Count - 1
                    ContactElementsRight(k).record(outputFile)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes an equalDof line in DOF 2 linking the right and left contact nodes at each index when
    ''' both are active. ContactRight needs at least as many entries as ContactLeft.
    ''' </summary>
    Public Sub recordClosedInterface(ByVal outputFile)'closed interface

        For k = 0 To ContactLeft.Count - 1
            If ContactRight(k).active And ContactLeft(k).active Then
                outputFile.WriteLine("equalDof " & ContactRight(k).id & " " & ContactLeft(k).id & " 2")
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same ties for wall-element mode, but skips any index whose left contact node lies within an
    ''' active part of the wall: the base extent when the wall is active, or an active wall element.
    ''' The flag named isdeactivated is True for such covered nodes. Here the left node id is
    ''' written first.
    ''' </summary>
    Public Sub recordClosedInterfaceWallElements(ByVal outputFile)'closed interface
        For k = 0 To ContactLeft.Count - 1
            Dim isdeactivated As Boolean = False
            If active Then
                If ContactLeft(k).y <= yibaseWall And ContactLeft(k).y >= yFbaseWall Then
                    isdeactivated = True
                End If
            End If
            For j = 0 To wallelements.Count - 1
                If wallelements(j).IsActive Then
                    If ContactLeft(k).y <= wallelements(j).ywI And ContactLeft(k).y >= wallelements(j).ywF Then
                        isdeactivated = True
                    End If
                End If
            Next
            If isdeactivated = False Then
                If ContactRight(k).active And ContactLeft(k).active Then
                    outputFile.WriteLine("equalDof " & ContactLeft(k).id & " " & ContactRight(k).id & " 2")
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes EleDeactivate for each base beam and lets each contact element write its own
    ''' deactivation; wall elements are handled by deactivateWallElements.
    ''' </summary>
    Friend Overrides Sub deactivateElements(ByVal outputfile)
        For k = 0 To Elements.Count - 1
            outputfile.WriteLine("EleDeactivate " & Elements(k).eleid)
        Next
        For k = 0 To contactElementsLeft.Count - 1
            Me.contactElementsLeft(k).deactivate(outputfile)
        Next
        For k = 0 To contactElementsRight.Count - 1
            Me.contactElementsRight(k).deactivate(outputfile)
        Next
    End Sub
    ''' <summary>
    ''' Deactivates wall elements that are not active, then writes NodeDeactivate for each wall node
    ''' not covered by the active base wall or an active wall element, comparing y at 4 decimals.
    ''' Example: inactive base wall and one active element from -2 to -6; nodes at -3 and -6 stay, a
    ''' node at -7 is deactivated.
    ''' </summary>
    Public Sub deactivateWallElements(ByVal Outputfile)
        For k = 0 To wallelements.Count - 1
            If wallelements(k).IsActive = False Then
                CType(wallelements(k), FEWallElement).deactivate(Outputfile)
            End If
        Next
        For k = 0 To wallNodes.Count - 1
            Dim isdeactivated As Boolean = False
            If active Then
                If Math.Round(wallNodes(k).y, 4) <= Math.Round(yibaseWall, 4) And Math.Round(wallNodes(k).y, 4) >= Math.Round(yFbaseWall, 4) Then
                    isdeactivated = True
                End If
            End If
            For j = 0 To wallelements.Count - 1
                If wallelements(j).IsActive Then
                    If Math.Round(wallNodes(k).y, 4) <= Math.Round(CType(wallelements(j), FEWallElement).ywI, 4) And Math.Round(wallNodes(k).y, 4) >= Math.Round(CType(wallelements(j), FEWallElement).ywF, 4) Then
                        isdeactivated = True
                    End If
                End If
            Next
            If isdeactivated = False Then
                Outputfile.WriteLine("NodeDeactivate " & wallNodes(k).id)
            End If
        Next
    End Sub
    Friend Overrides Sub deactivateNodes(ByVal outputfile)
        For k = 0 To wallNodes.Count - 1
            outputfile.WriteLine("NodeDeactivate " & wallNodes(k).id)
        Next
    End Sub
    ''' <summary>
    ''' Deactivates only the base-wall nodes; other wall nodes are handled by
    ''' deactivateWallElements.
    ''' </summary>
    Public Sub deactivateNodesWallElements(ByVal outputfile)

        For k = 0 To BaseWallNodes.Count - 1
            outputfile.WriteLine("NodeDeactivate " & BaseWallNodes(k).id)
        Next

    End Sub
    ''' <summary>
    ''' Wall-element mode: an inactive wall has its base nodes, beams and contact elements
    ''' deactivated, then interface, tie and wall-element lines are written in every stage. Plain
    ''' mode: an active wall writes its interface state; an inactive one deactivates nodes and
    ''' elements and ties the two soil sides.
    ''' </summary>
    Friend Overrides Sub recordStage(outputFile)
        If HasWallElements = True Then
            If active Then

            Else
                deactivateNodesWallElements(outputFile)
                deactivateElements(outputFile)
            End If
            recordinterfaceWallElements(outputFile)
            recordClosedInterfaceWallElements(outputFile)
            deactivateWallElements(outputFile)

        Else

            If active = True Then
                recordinterface(outputFile)
            Else
                deactivateNodes(outputFile)
                deactivateElements(outputFile)
                recordClosedInterface(outputFile)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rigid interface: each active contact node on either side is tied in DOF 2 to the wall node
    ''' of the same index, which needs equal counts on both sides. Otherwise each contact element
    ''' whose middle contact node is inactive is deactivated, and the first left and right contact
    ''' nodes are tied if both are active.
    ''' </summary>
    Public Sub recordinterface(ByVal outputfile)
        If RigidInterface Then
            For k = 0 To ContactLeft.Count - 1
                If ContactRight(k).active Then
                    outputfile.writeline("equalDof " & wallNodes(k).id & " " & ContactRight(k).id & " 2")
                End If
                If ContactLeft(k).active Then
                    outputfile.writeline("equalDof " & wallNodes(k).id & " " & ContactLeft(k).id & " 2")
                End If
            Next
        Else
            'deactivate sub interfaces if necessary
            Dim eleinterf As Integer = 0
            ' eleinterf follows the k steps used in CreateInterfaceElements, so it matches list
            ' positions. Example: 7 contact nodes give k = 0, 2, 4 and elements 0, 1, 2, checking
            ' middle nodes 1, 3, 5.
            For k = 0 To ContactLeft.Count - 3 Step 2 '==> contact elements have 3 nodes
                If ContactLeft(k + 1).active = False Then
                    contactElementsLeft(eleinterf).deactivate(outputfile)
                End If
                eleinterf = eleinterf + 1
            Next
            eleinterf = 0
            For k = 0 To ContactRight.Count - 3 Step 2 '==> contact elements have 3 nodes
                If ContactRight(k + 1).active = False Then
                    contactElementsRight(eleinterf).deactivate(outputfile)
                End If
                eleinterf = eleinterf + 1
            Next
            If ContactRight(0).active And ContactLeft(0).active Then
                outputfile.writeline("equalDof " & ContactLeft(0).id & " " & ContactRight(0).id & " 2")
            End If
        End If

    End Sub
    ''' <summary>
    ''' An element is deactivated when its first contact node is not within an active part of the
    ''' wall, meaning the active base extent or an active wall element, or when its middle node is
    ''' inactive. Example: inactive base wall and one active element from -2 to -6; an element
    ''' starting at -3 with an active middle node stays, one starting at -1 is deactivated. The
    ''' first left and right nodes are then tied as in recordinterface.
    ''' </summary>
    Public Sub recordinterfaceWallElements(ByVal outputfile)
        'deactivate sub interfaces if necessary
        Dim eleinterf As Integer = 0

        For k = 0 To ContactLeft.Count - 3 Step 2 '==> contact elements have 3 nodes
            Dim isdeactivated As Boolean = False
            If active Then
                If ContactLeft(k).y <= yibaseWall And ContactLeft(k).y >= yFbaseWall Then
                    isdeactivated = True
                End If
            End If
            For j = 0 To wallelements.Count - 1
                If wallelements(j).IsActive Then
                    If ContactLeft(k).y <= wallelements(j).ywI And ContactLeft(k).y >= wallelements(j).ywF Then
                        isdeactivated = True
                    End If
                End If
            Next
            If isdeactivated = False Or ContactLeft(k + 1).active = False Then
                contactElementsLeft(eleinterf).deactivate(outputfile)
            End If
            eleinterf = eleinterf + 1
        Next
        eleinterf = 0

        For k = 0 To ContactRight.Count - 3 Step 2 '==> contact elements have 3 nodes
            Dim isdeactivated As Boolean = False
            If active Then
                If ContactRight(k).y <= yibaseWall And ContactRight(k).y >= yFbaseWall Then
                    isdeactivated = True
                End If
            End If
            For j = 0 To wallelements.Count - 1
                If wallelements(j).IsActive Then
                    If ContactRight(k).y <= wallelements(j).ywI And ContactRight(k).y >= wallelements(j).ywF Then
                        isdeactivated = True
                    End If
                End If
            Next
            If ContactRight(k + 1).active = False Or isdeactivated = False Then
                contactElementsRight(eleinterf).deactivate(outputfile)
            End If
            eleinterf = eleinterf + 1
        Next

        If ContactRight(0).active And ContactLeft(0).active Then
            outputfile.writeline("equalDof " & ContactLeft(0).id & " " & ContactRight(0).id & " 2 ")
        End If


    End Sub

    ''' <summary>
    ''' Writes trapezoid loads for water above the ground on each side: a beam is loaded only when
    ''' both its end nodes lie at or below the water table and at or above the stage ground surface.
    ''' Pressure is rho_go times depth below the water table, and deactleft or deactright skip a
    ''' side. Example: water table 0, ground -3, rho_go 10, beam from -1 to -2 gets -10 -20 on the
    ''' left and 10 20 on the right.
    ''' </summary>
    Friend Sub recordHydrostaticSurfaceAbove(ByRef rho_go As Double, ByRef Stagesurface As FEsurfaces, StageWaterTable As FEsurfaces, ByRef stg As Double, outputfile As IO.StreamWriter, deactleft As Boolean, deactright As Boolean)
        If HasWallElements Then
            recordHydrostaticSurfaceAboveWallElements(rho_go, Stagesurface, StageWaterTable, stg, outputfile, deactleft, deactright)
        Else
            Dim x As Double = xwI

            Dim WT_y As Double = StageWaterTable.getY(x, 0) 'y-coordinate of water table on left side of the wall
            Dim sTGROd_y As Double = Stagesurface.getY(x, 0) 'y-coordinate of present construction stage's ground surface on left side of the wall

            ' RECORD pressures on the left of the wall
            If deactleft = False Then
                For k = 1 To wallNodes.Count - 1
                    ' The left test rounds y to 4 decimals; the right test below compares raw
                    ' values.
                    If Math.Round(wallNodes(k - 1).y, 4) <= Math.Round(WT_y, 4) And Math.Round(wallNodes(k).y, 4) <= Math.Round(WT_y, 4) Then 'both nodes pre aquifer level
                        If wallNodes(k - 1).y >= sTGROd_y And wallNodes(k).y >= sTGROd_y Then
                            Dim sig_wnI As Object = rho_go * (WT_y - wallNodes(k - 1).y) 'new snI sign inverted 21.4.2015
                            Dim sig_wnF As Object = rho_go * (WT_y - wallNodes(k).y)
                            outputfile.writeline("trapezoidload " & Elements(k - 1).eleid & " " & -sig_wnI & " " & -sig_wnF & " " & 0 & " " & 0)
                        End If
                    Else
                        'both nodes post aquifer level

                    End If
                Next
            End If

            'RECORD pressures on the right of the wall
            Dim WT_yr As Double = StageWaterTable.getY(x, 1) 'y-coordinate of water table on right side of the wall
            Dim sTGROd_yr As Double = Stagesurface.getY(x, 1) 'y-coordinate of present construction stage's ground surface on right side of the wall
            If deactright = False Then
                For k = 1 To wallNodes.Count - 1

                    If wallNodes(k - 1).y <= WT_yr And wallNodes(k).y <= WT_yr Then 'both nodes pre aquifer level
                        If wallNodes(k - 1).y >= sTGROd_yr And wallNodes(k).y >= sTGROd_yr Then
                            Dim sig_wnI As Object = rho_go * (WT_yr - wallNodes(k - 1).y)
                            Dim sig_wnF As Object = rho_go * (WT_yr - wallNodes(k).y)
                            outputfile.writeline("trapezoidload " & Elements(k - 1).eleid & " " & sig_wnI & " " & sig_wnF & " " & 0 & " " & 0) 'record pressure segment in dxa file
                        End If
                    Else

                    End If
                Next

            End If
        End If
    End Sub
    ''' <summary>
    ''' Wall-element form of the same loads: base beams use BaseWallNodes with Elements(k-1), and
    ''' each wall element pairs its own nodes with its own Elements(k-1). No rounding is applied in
    ''' these tests.
    ''' </summary>
    Friend Sub recordHydrostaticSurfaceAboveWallElements(ByRef rho_go As Double, ByRef Stagesurface As FEsurfaces, StageWaterTable As FEsurfaces, ByRef stg As Double, outputfile As IO.StreamWriter, deactleft As Boolean, deactright As Boolean)
        Dim x As Double = xwI

        Dim WT_y As Double = StageWaterTable.getY(x, 0) 'y-coordinate of water table on left side of the wall
        Dim sTGROd_y As Double = Stagesurface.getY(x, 0) 'y-coordinate of present construction stage's ground surface on left side of the wall

        ' RECORD pressures on the left of the wall
        If deactleft = False Then
            For k = 1 To BaseWallNodes.Count - 1
                If BaseWallNodes(k - 1).y <= WT_y And BaseWallNodes(k).y <= WT_y Then 'both nodes pre aquifer level
                    If BaseWallNodes(k - 1).y >= sTGROd_y And BaseWallNodes(k).y >= sTGROd_y Then
                        Dim sig_wnI As Object = rho_go * (WT_y - BaseWallNodes(k - 1).y) 'new snI sign inverted 21.4.2015
                        Dim sig_wnF As Object = rho_go * (WT_y - BaseWallNodes(k).y)
                        ' In this branch left-side values are written negated.
                        outputfile.writeline("trapezoidload " & Elements(k - 1).eleid & " " & -sig_wnI & " " & -sig_wnF & " " & 0 & " " & 0)
                    End If
                End If
            Next
            For j = 0 To wallelements.Count - 1
                For k = 1 To CType(wallelements(j), FEWallElement).wallNodes.Count - 1
                    If CType(wallelements(j), FEWallElement).wallNodes(k - 1).y <= WT_y And CType(wallelements(j), FEWallElement).wallNodes(k).y <= WT_y Then 'both nodes pre aquifer level
                        If CType(wallelements(j), FEWallElement).wallNodes(k - 1).y >= sTGROd_y And CType(wallelements(j), FEWallElement).wallNodes(k).y >= sTGROd_y Then
                            Dim sig_wnI As Object = rho_go * (WT_y - CType(wallelements(j), FEWallElement).wallNodes(k - 1).y) 'new snI sign inverted 21.4.2015
                            Dim sig_wnF As Object = rho_go * (WT_y - CType(wallelements(j), FEWallElement).wallNodes(k).y)
                            outputfile.writeline("trapezoidload " & CType(wallelements(j), FEWallElement).Elements(k - 1).eleid & " " & -sig_wnI & " " & -sig_wnF & " " & 0 & " " & 0)
                        End If
                    End If
                Next
            Next

        End If

        'RECORD pressures on the right of the wall
        Dim WT_yr As Double = StageWaterTable.getY(x, 1) 'y-coordinate of water table on right side of the wall
        Dim sTGROd_yr As Double = Stagesurface.getY(x, 1) 'y-coordinate of present construction stage's ground surface on right side of the wall
        If deactright = False Then
            For k = 1 To BaseWallNodes.Count - 1
                If BaseWallNodes(k - 1).y <= WT_yr And BaseWallNodes(k).y <= WT_yr Then 'both nodes pre aquifer level
                    If BaseWallNodes(k - 1).y >= sTGROd_yr And BaseWallNodes(k).y >= sTGROd_yr Then
                        Dim sig_wnI As Object = rho_go * (WT_yr - BaseWallNodes(k - 1).y)
                        Dim sig_wnF As Object = rho_go * (WT_yr - BaseWallNodes(k).y)
                        outputfile.writeline("trapezoidload " & Elements(k - 1).eleid & " " & sig_wnI & " " & sig_wnF & " " & 0 & " " & 0) 'record pressure segment in dxa file
                    End If
                End If
            Next
            For j = 0 To wallelements.Count - 1
                For k = 1 To CType(wallelements(j), FEWallElement).wallNodes.Count - 1
                    If CType(wallelements(j), FEWallElement).wallNodes(k - 1).y <= WT_yr And CType(wallelements(j), FEWallElement).wallNodes(k).y <= WT_yr Then 'both nodes pre aquifer level
                        If CType(wallelements(j), FEWallElement).wallNodes(k - 1).y >= sTGROd_yr And CType(wallelements(j), FEWallElement).wallNodes(k).y >= sTGROd_yr Then
                            Dim sig_wnI As Object = rho_go * (WT_yr - CType(wallelements(j), FEWallElement).wallNodes(k - 1).y)
                            Dim sig_wnF As Object = rho_go * (WT_yr - CType(wallelements(j), FEWallElement).wallNodes(k).y)
                            outputfile.writeline("trapezoidload " & CType(wallelements(j), FEWallElement).Elements(k - 1).eleid & " " & sig_wnI & " " & sig_wnF & " " & 0 & " " & 0) 'record pressure segment in dxa file
                        End If
                    End If
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Full hydrostatic loads below the water table on both sides, with no ground-surface limit;
    ''' only the start node of each beam is tested. Example: water table 2, rho_go 10, beam from 0
    ''' to -1 gives 20 and 30, written as -20 -30 on the left and 20 30 on the right.
    ''' </summary>
    Friend Overrides Sub recordHydrostatic(rho_go, StageWaterTable, stg, outputfile)
        Dim x As Double
        If HasWallElements Then
            'RECORD pressures on the left of the wall
            x = xwI
            Dim WT_y As Double = StageWaterTable.gety(x, 0) 'y-coordinate of water table on left side of the wall

            For k = 1 To BaseWallNodes.Count - 1
                If BaseWallNodes(k - 1).y <= WT_y Then 'both nodes pre aquifer level
                    Dim sig_wnI = rho_go * (WT_y - BaseWallNodes(k - 1).y) 'new snI sign inverted 21.4.2015
                    Dim sig_wnF = rho_go * (WT_y - BaseWallNodes(k).y)
                    outputfile.writeline("trapezoidload " & Elements(k - 1).eleid & " " & -sig_wnI & " " & -sig_wnF & " " & 0 & " " & 0)
                End If
            Next
            For j = 0 To wallelements.Count - 1
                For k = 1 To CType(wallelements(j), FEWallElement).wallNodes.Count - 1
                    If CType(wallelements(j), FEWallElement).wallNodes(k - 1).y <= WT_y Then 'both nodes pre aquifer level
                        Dim sig_wnI = rho_go * (WT_y - CType(wallelements(j), FEWallElement).wallNodes(k - 1).y) 'new snI sign inverted 21.4.2015
                        Dim sig_wnF = rho_go * (WT_y - CType(wallelements(j), FEWallElement).wallNodes(k).y)
                        outputfile.writeline("trapezoidload " & CType(wallelements(j), FEWallElement).Elements(k - 1).eleid & " " & -sig_wnI & " " & -sig_wnF & " " & 0 & " " & 0)
                    End If
                Next
            Next
            'RECORD pressures on the right of the wall
            WT_y = StageWaterTable.gety(x, 1) 'y-coordinate of water table on right side of the wall
            For k = 1 To BaseWallNodes.Count - 1
                If BaseWallNodes(k - 1).y <= WT_y Then 'both nodes pre aquifer level
                    Dim sig_wnI = rho_go * (WT_y - BaseWallNodes(k - 1).y)
                    Dim sig_wnF = rho_go * (WT_y - BaseWallNodes(k).y)
                    outputfile.writeline("trapezoidload " & Elements(k - 1).eleid & " " & sig_wnI & " " & sig_wnF & " " & 0 & " " & 0) 'record pressure segment in dxa file
                End If
            Next
            For j = 0 To wallelements.Count - 1
                For k = 1 To CType(wallelements(j), FEWallElement).wallNodes.Count - 1
                    If CType(wallelements(j), FEWallElement).wallNodes(k - 1).y <= WT_y Then 'both nodes pre aquifer level
                        Dim sig_wnI = rho_go * (WT_y - CType(wallelements(j), FEWallElement).wallNodes(k - 1).y)
                        Dim sig_wnF = rho_go * (WT_y - CType(wallelements(j), FEWallElement).wallNodes(k).y)
                        outputfile.writeline("trapezoidload " & CType(wallelements(j), FEWallElement).Elements(k - 1).eleid & " " & sig_wnI & " " & sig_wnF & " " & 0 & " " & 0) 'record pressure segment in dxa file
                    End If
                Next
            Next
        Else

            'RECORD pressures on the left of the wall
            x = xwI
            Dim WT_y As Double = StageWaterTable.gety(x, 0) 'y-coordinate of water table on left side of the wall

            For k = 1 To wallNodes.Count - 1
                If wallNodes(k - 1).y <= WT_y Then 'both nodes pre aquifer level
                    Dim sig_wnI = rho_go * (WT_y - wallNodes(k - 1).y)
                    Dim sig_wnF = rho_go * (WT_y - wallNodes(k).y)
                    ' Plain mode: left side is negated; the right side below keeps the
                    ' computed sign.
                    outputfile.writeline("trapezoidload " & Elements(k - 1).eleid & " " & -sig_wnI & " " & -sig_wnF & " " & 0 & " " & 0)
                End If
            Next

            'RECORD pressures on the right of the wall
            WT_y = StageWaterTable.gety(x, 1) 'y-coordinate of water table on right side of the wall
            For k = 1 To wallNodes.Count - 1
                If wallNodes(k - 1).y <= WT_y Then 'both nodes pre aquifer level
                    Dim sig_wnI = rho_go * (WT_y - wallNodes(k - 1).y)
                    Dim sig_wnF = rho_go * (WT_y - wallNodes(k).y)
                    outputfile.writeline("trapezoidload " & Elements(k - 1).eleid & " " & sig_wnI & " " & sig_wnF & " " & 0 & " " & 0) 'record pressure segment in dxa file
                End If
            Next

        End If
    End Sub
    ''' <summary>
    ''' Instead of fixed values, writes pressureNodesToElement lines linking a contact node to a
    ''' beam end: node id, end 0 or 1, beam id, then -1 on the left and 1 on the right, for each
    ''' beam whose start node is at or below the water table. In wall-element mode the contact node
    ''' is found by y at 6 decimals, the last match winning; in plain mode ContactLeft(k) and
    ''' ContactRight(k) are taken by index and written only when both ends are active.
    ''' </summary>
    Friend Overrides Sub recordSteadyState(rho_go, StageWaterTable, stg, outputfile)
        If HasWallElements Then
            'RECORD pressures on the left of the wall
            Dim x As Double = xwI
            Dim WT_y As Double = StageWaterTable.gety(x, 0) 'y-coordinate of water table on left side of the wall

            For k = 1 To BaseWallNodes.Count - 1
                If BaseWallNodes(k - 1).y <= WT_y Then 'both nodes pre aquifer level
                    'find node indexes
                    Dim i_co0 As Integer = -1, i_co1 As Integer = -1
                    For io As Integer = 0 To ContactLeft.Count - 1
                        If Math.Round(BaseWallNodes(k - 1).y, 6) = Math.Round(ContactLeft(io).y, 6) Then i_co0 = io
                        If Math.Round(BaseWallNodes(k).y, 6) = Math.Round(ContactLeft(io).y, 6) Then i_co1 = io
                    Next
                    outputfile.writeline("pressureNodesToElement " & ContactLeft(i_co0).id & " " & 0 & " " & Elements(k - 1).eleid & " " & -1)
                    outputfile.writeline("pressureNodesToElement " & ContactLeft(i_co1).id & " " & 1 & " " & Elements(k - 1).eleid & " " & -1)
                End If
            Next
            For j = 0 To wallelements.Count - 1
                For k = 1 To CType(wallelements(j), FEWallElement).wallNodes.Count - 1
                    If CType(wallelements(j), FEWallElement).wallNodes(k - 1).y <= WT_y Then 'both nodes pre aquifer level
                        'find node indexes
                        Dim i_co0 As Integer = -1, i_co1 As Integer = -1
                        For io As Integer = 0 To ContactLeft.Count - 1
                            If Math.Round(CType(wallelements(j), FEWallElement).wallNodes(k - 1).y, 6) = Math.Round(ContactLeft(io).y, 6) Then i_co0 = io
                            If Math.Round(CType(wallelements(j), FEWallElement).wallNodes(k).y, 6) = Math.Round(ContactLeft(io).y, 6) Then i_co1 = io
                        Next
                        outputfile.writeline("pressureNodesToElement " & ContactLeft(i_co0).id & " " & 0 & " " & CType(wallelements(j), FEWallElement).Elements(k - 1).eleid & " " & -1)
                        outputfile.writeline("pressureNodesToElement " & ContactLeft(i_co1).id & " " & 1 & " " & CType(wallelements(j), FEWallElement).Elements(k - 1).eleid & " " & -1)
                    End If
                Next
            Next
            'RECORD pressures on the right of the wall
            WT_y = StageWaterTable.gety(x, 1) 'y-coordinate of water table on right side of the wall
            For k = 1 To BaseWallNodes.Count - 1
                If BaseWallNodes(k - 1).y <= WT_y Then 'both nodes pre aquifer level
                    'find node indexes
                    Dim i_co0 As Integer = -1, i_co1 As Integer = -1
                    For io As Integer = 0 To ContactRight.Count - 1
                        If Math.Round(BaseWallNodes(k - 1).y, 6) = Math.Round(ContactRight(io).y, 6) Then i_co0 = io
                        If Math.Round(BaseWallNodes(k).y, 6) = Math.Round(ContactRight(io).y, 6) Then i_co1 = io
                    Next
                    outputfile.writeline("pressureNodesToElement " & ContactRight(i_co0).id & " " & 0 & " " & Elements(k - 1).eleid & " " & 1)
                    outputfile.writeline("pressureNodesToElement " & ContactRight(i_co1).id & " " & 1 & " " & Elements(k - 1).eleid & " " & 1)
                End If
            Next
            For j = 0 To wallelements.Count - 1
                For k = 1 To CType(wallelements(j), FEWallElement).wallNodes.Count - 1
                    If CType(wallelements(j), FEWallElement).wallNodes(k - 1).y <= WT_y Then 'both nodes pre aquifer level
                        'find node indexes
                        Dim i_co0 As Integer = -1, i_co1 As Integer = -1
                        For io As Integer = 0 To ContactRight.Count - 1
                            If Math.Round(CType(wallelements(j), FEWallElement).wallNodes(k - 1).y, 6) = Math.Round(ContactRight(io).y, 6) Then i_co0 = io
                            If Math.Round(CType(wallelements(j), FEWallElement).wallNodes(k).y, 6) = Math.Round(ContactRight(io).y, 6) Then i_co1 = io
                        Next
                        outputfile.writeline("pressureNodesToElement " & ContactRight(i_co0).id & " " & 0 & " " & CType(wallelements(j), FEWallElement).Elements(k - 1).eleid & " " & 1)
                        outputfile.writeline("pressureNodesToElement " & ContactRight(i_co1).id & " " & 1 & " " & CType(wallelements(j), FEWallElement).Elements(k - 1).eleid & " " & 1)
                    End If
                Next
            Next
        Else

            'RECORD pressures on the left of the wall
            Dim x As Double = xwI
            Dim WT_y As Double = StageWaterTable.gety(x, 0) 'y-coordinate of water table on left side of the wall

            For k = 1 To wallNodes.Count - 1
                If wallNodes(k - 1).y <= WT_y Then 'both nodes pre aquifer level
                    If ContactLeft(k - 1).active And ContactLeft(k).active Then 'only records if contact elements are active
                        outputfile.writeline("pressureNodesToElement " & ContactLeft(k - 1).id & " " & 0 & " " & Elements(k - 1).eleid & " " & -1)
                        outputfile.writeline("pressureNodesToElement " & ContactLeft(k).id & " " & 1 & " " & Elements(k - 1).eleid & " " & -1)
                    End If
                End If
            Next

            'RECORD pressures on the right of the wall
            WT_y = StageWaterTable.gety(x, 1) 'y-coordinate of water table on right side of the wall
            For k = 1 To wallNodes.Count - 1
                If wallNodes(k - 1).y <= WT_y Then 'both nodes pre aquifer level
                    If ContactRight(k - 1).active And ContactRight(k).active Then 'only records if contact elements are active
                        outputfile.writeline("pressureNodesToElement " & ContactRight(k - 1).id & " " & 0 & " " & Elements(k - 1).eleid & " " & 1)
                        outputfile.writeline("pressureNodesToElement " & ContactRight(k).id & " " & 1 & " " & Elements(k - 1).eleid & " " & 1)
                    End If
                End If
            Next

        End If
    End Sub
    ''' <summary>
    ''' For a soil element whose centre xc lies right of the wall line, each of its six nodes on the
    ''' wall gets its id replaced by Order(id), e.g. id 40 becomes Order(40); elements left of or on
    ''' the line keep their ids. Right-side elements can thus refer to node ids different from
    ''' left-side ones at the same wall point.
    ''' </summary>
    Friend Overrides Sub InterfaceAdjustWall(ByRef SoilElement, ByRef Order)
        'check if nodes in order
        If SoilElement.xc > xwI Then
            If InWall(SoilElement.N1.x, SoilElement.N1.y) Then
                SoilElement.N1.id = Order(SoilElement.N1.id)
            End If
            If InWall(SoilElement.N2.x, SoilElement.N2.y) Then
                SoilElement.N2.id = Order(SoilElement.N2.id)
            End If
            If InWall(SoilElement.N3.x, SoilElement.N3.y) Then
                SoilElement.N3.id = Order(SoilElement.N3.id)
            End If
            If InWall(SoilElement.N4.x, SoilElement.N4.y) Then
                SoilElement.N4.id = Order(SoilElement.N4.id)
            End If
            If InWall(SoilElement.N5.x, SoilElement.N5.y) Then
                SoilElement.N5.id = Order(SoilElement.N5.id)
            End If
            If InWall(SoilElement.N6.x, SoilElement.N6.y) Then
                SoilElement.N6.id = Order(SoilElement.N6.id)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads one line per wall node in wallNodes order and stores the first value times ConvLD in
    ''' reversed order, so index 0 holds the last wall node. Stage 0 stores the value, later stages
    ''' add it to the previous stage's total, and resetDisp stores 0 while still consuming the line.
    ''' Example: ConvLD 1000, previous total 2 and a read value 0.001 give 3. In wall-element mode
    ''' the wall elements then read their own lines.
    ''' </summary>
    Friend Overrides Sub importDisp(ByRef stg As Integer, ByRef dx(,) As Double, ByRef El() As Double, ByRef sr As IO.StreamReader, ByRef ConvLD As Double, ByRef resetDisp As Boolean)
        Dim str() As String
        If HasWallElements = True Then
            For k = 0 To wallNodes.Count - 1
                ' El receives the node elevation in the same reversed order.
                El(wallNodes.Count - 1 - k) = wallNodes(k).y
                str = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                If stg = 0 And resetDisp = False Then
                    dx(wallNodes.Count - 1 - k, stg) = ConvLD * CDbl(str(0))
                ElseIf resetDisp Then
                    dx(wallNodes.Count - 1 - k, stg) = 0.0 * ConvLD * CDbl(str(0))
                Else
                    dx(wallNodes.Count - 1 - k, stg) = dx(wallNodes.Count - 1 - k, stg - 1) + ConvLD * CDbl(str(0))
                End If
            Next


            'Wall elements
            For k = 0 To wallelements.Count - 1
                wallelements(k).importdisp(sr)
            Next

            Return
        End If
        For k = 0 To wallNodes.Count - 1
            El(wallNodes.Count - 1 - k) = wallNodes(k).y
            str = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            If stg = 0 And resetDisp = False Then
                dx(wallNodes.Count - 1 - k, stg) = ConvLD * CDbl(str(0))
            ElseIf resetDisp Then
                dx(wallNodes.Count - 1 - k, stg) = 0.0 * ConvLD * CDbl(str(0))
            Else
                dx(wallNodes.Count - 1 - k, stg) = dx(wallNodes.Count - 1 - k, stg - 1) + ConvLD * CDbl(str(0))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reads one result line per base beam, in build order, and stores values scaled by wres.S in
    ''' rows counted from the far end of wallNodes: token 1 to P, token 5 to VI one row further,
    ''' token 2 negated to VJ, token 6 to M and token 3 negated to M one row further. Lines whose
    ''' token 1 is not numeric are skipped. Then one line per contact element is consumed, and in
    ''' wall-element mode each wall element reads its own lines.
    ''' </summary>
    Friend Overrides Sub importStress(ByRef wid As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef stg As Integer, ByRef wres As MOD_WallTemplate.WallResults, ByRef sr As IO.StreamReader)
        Dim str As String()
        If HasWallElements = True Then
            For k = 1 To BaseWallNodes.Count - 1
                str = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                If IsNumeric(str(1)) Then
                    'get wall node index (atention if excavation is to complex may be wrong)
                    Dim widx As Integer = -1
                    ' The row comes from the wallNodes entry with the same y at 7 decimals, the
                    ' last match winning; index 0 is never tested.
                    For j = 1 To wallNodes.Count - 1
                        If Math.Round(BaseWallNodes(k).y, 7) = Math.Round(wallNodes(j).y, 7) Then
                            widx = j
                        End If
                    Next

                    wres.P(wallNodes.Count - 1 - widx, stg) = wres.S * CDbl(str(1))
                    wres.VI(wallNodes.Count - 1 - widx + 1, stg) = wres.S * CDbl(str(5))
                    wres.VJ(wallNodes.Count - 1 - widx, stg) = -wres.S * CDbl(str(2))
                    wres.M(wallNodes.Count - 1 - widx, stg) = wres.S * CDbl(str(6))
                    wres.M(wallNodes.Count - 1 - widx + 1, stg) = -wres.S * CDbl(str(3))

                End If
            Next

        Else
            For k = 1 To wallNodes.Count - 1
                str = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                If IsNumeric(str(1)) Then
                    ' Example: 5 wall nodes and k = 1 write P, VJ and the first M to row 3, and VI
                    ' and the second M to row 4.
                    wres.P(wallNodes.Count - 1 - k, stg) = wres.S * CDbl(str(1))
                    wres.VI(wallNodes.Count - 1 - k + 1, stg) = wres.S * CDbl(str(5))
                    wres.VJ(wallNodes.Count - 1 - k, stg) = -wres.S * CDbl(str(2))
                    wres.M(wallNodes.Count - 1 - k, stg) = wres.S * CDbl(str(6))
                    wres.M(wallNodes.Count - 1 - k + 1, stg) = -wres.S * CDbl(str(3))
                End If
            Next

        End If
        ' No value from these lines is kept; reading them moves the reader past the
        ' contact-element output.
        If RigidInterface = False Then
            For k = 0 To contactElementsLeft.Count - 1
                str = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                If str(1) <> "deactivate" Then
                End If
            Next
            For k = 0 To contactElementsRight.Count - 1
                str = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                If str(1) <> "deactivate" Then
                End If
            Next
        End If

        If HasWallElements Then
            'Wall elements stress
            For k = 0 To wallelements.Count - 1

                ' find element  index in design section wall element list
                Dim iw As Integer = 0
                Dim index_wallelementincrease As Integer
                ' Finds the k-th entry of DS.WallElements whose WallIndex equals wid, matching
                ' wall elements to the design section in list order; if none is found, index 0 is
                ' used.
                For j = 0 To DS.WallElements.Count - 1
                    If DS.WallElements(j).WallIndex = wid Then
                        If iw = k Then
                            index_wallelementincrease = j
                            Exit For
                        Else
                            iw = iw + 1
                        End If
                    End If
                Next
                CType(wallelements(k), FEWallElement).importstress(DS.WallElements(index_wallelementincrease), sr, stg, wres.S)
            Next
        End If
    End Sub
End Class
