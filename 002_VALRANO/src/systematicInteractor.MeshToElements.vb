' Builds the finite-element model of a soil section. A triangle mesh becomes six-node soil
' triangles with soil properties, the nodes are renumbered by ascending y, and nodes on walls are
' duplicated for interface elements. Structural nodes and elements are then added, and flow data
' is written for each stage. All steps share Nodes and SoilElements and assume each node's id
' equals its list index plus one. CreateSoilElementsAndNodes fixes the order mesh, sort, then wall
' duplication, and CreateStructuralElementsAndNodes passes running element and node counters
' through every structure kind.
Imports MODsoils
Imports renvevo
Imports deepexcloud
Partial Friend Class systematicInteractor

    ''' <summary>
    ''' Turns each mesh triangle into a six-node triangle, adding shared midside nodes and assigning
    ''' soil layer, permeability and unit weight from the triangle's centroid.
    ''' </summary>
    Public Sub createQuadTriangleMesh(ByRef Mesh As meshGMSH)
        Dim ilayer As Integer
        Dim n1 As Integer, n2 As Integer, n3 As Integer, n4 As Integer, n5 As Integer, n6 As Integer
        Dim newnodeList As New List(Of FENode)
        Dim nodenum As Integer

        ' Corner nodes get ids 1..Count in list order, so id = index + 1 holds before any midside
        ' node is added.
        For i = 0 To Mesh.meshpoints.Count - 1
            Me.Nodes.Add(New FENode(i + 1, Mesh.meshpoints(i).x, Mesh.meshpoints(i).y, 2))
        Next
        ' nodenum is the last id used; GetExistingNodeId increments it by reference, so midside
        ' ids continue right after the corners.
        nodenum = Nodes.Count

        For i = 0 To Mesh.meshtriangles.Count - 1
            Try
                ' Mesh node numbers are 1-based; subtracting 1 gives list indexes into Nodes.
                n1 = Mesh.meshtriangles(i).node1 - 1
                n2 = Mesh.meshtriangles(i).node2 - 1
                n3 = Mesh.meshtriangles(i).node3 - 1
                ' Adjacent triangles produce the same edge midpoint, so the second lookup returns
                ' the first id. For example, edge (0,0)-(2,0) gives (1,0) once for both triangles;
                ' the minus 1 works because new nodes are appended in id order.
                n4 = Me.GetExistingNodeId(Nodes, newnodeList, (Nodes(n1).x + Nodes(n2).x) / 2, (Nodes(n1).y + Nodes(n2).y) / 2, nodenum) - 1
                n5 = Me.GetExistingNodeId(Nodes, newnodeList, (Nodes(n2).x + Nodes(n3).x) / 2, (Nodes(n2).y + Nodes(n3).y) / 2, nodenum) - 1
                n6 = Me.GetExistingNodeId(Nodes, newnodeList, (Nodes(n3).x + Nodes(n1).x) / 2, (Nodes(n3).y + Nodes(n1).y) / 2, nodenum) - 1
            Catch ex As Exception

            End Try


            Try
                Dim Cx As Object
                Cx = (Nodes(n1).x + Nodes(n2).x + Nodes(n3).x) / 3
                Dim Cy As Object
                Cy = (Nodes(n1).y + Nodes(n2).y + Nodes(n3).y) / 3
                ' The first stage whose lookup at the centroid finds a layer (index above -1)
                ' decides the layer.
                For i12 = 0 To Me.Nstages - 1
                    ilayer = ModMain.SoilIndexAt_XYZ(i12, Cx, Cy, boring, DS, DS.UseCustomLineMode, MOD_3D_Project.Project3D.Soils, MOD_3D_Project.Project3D)
                    If ilayer > -1 Then
                        Exit For
                    End If
                Next
                ' If no stage finds a layer at the centroid, the lookup is repeated half the first
                ' wall's W lower.
                If ilayer = -1 Then
                    For i12 = 0 To Me.Nstages - 1
                        ilayer = ModMain.SoilIndexAt_XYZ(i12, Cx, Cy - Me.DS.Staging(0).MyWall.W / 2, boring, DS, DS.UseCustomLineMode, MOD_3D_Project.Project3D.Soils, MOD_3D_Project.Project3D)
                        If ilayer > -1 Then
                            Exit For
                        End If
                    Next
                End If
                If ilayer = -1 Then
                    ilayer = 1
                End If
                ' lindx is the position in boring.MyLayers of the matching LayerIndx; it stays 0
                ' when none matches.
                Dim lindx As Integer = 0
                For i12 = 0 To Me.boring.MyLayers.Count - 1
                    If boring.MyLayers(i12).LayerIndx = ilayer Then
                        lindx = i12
                        Exit For
                    End If
                Next

                ' Multiplying by 3600 * 24 turns a per-second value into a per-day value, e.g.
                ' 1e-5 becomes 0.864.
                Dim Kx As Double = Me.Mysoils(ilayer).Kx * 3600 * 24
                Dim Kz As Double = Me.Mysoils(ilayer).Kz * 3600 * 24
                Dim gr As Double = -Me.Mysoils(ilayer).gt
                gr = gr * DS.ProjectInfo.ConvG
                Dim ndof As Integer = 0

                ' The element id is the triangle index plus one. The element holds node copies, so
                ' later renumbering changes the element's copies, not the entries in Nodes.
                Me.SoilElements.Add(New FEquadTriangle(i + 1, Me.Nodes(n1).copyme, Me.Nodes(n2).copyme, Me.Nodes(n3).copyme, Me.Nodes(n4).copyme, Me.Nodes(n5).copyme, Me.Nodes(n6).copyme, Cx, Cy, lindx, ndof, gr, Kx, Kz))

            Catch ex As Exception
                Throw
            End Try

        Next
    End Sub

    ''' <summary>
    ''' Renumbers nodes in ascending y order and remaps every soil element's six node ids to the new
    ''' numbering.
    ''' </summary>
    Public Sub SortNodesByDepthLocation()
        Dim y(Nodes.Count - 1) As Double
        Dim nid(Nodes.Count - 1) As Integer
        Dim invnid(Nodes.Count - 1) As Integer
        Dim NewNodeList As List(Of FENode)
        For i = 0 To Nodes.Count - 1
            y(i) = Nodes(i).y
            nid(i) = Nodes(i).id - 1
        Next

        Call qsort(y, nid, 0, Nodes.Count - 1)

        ' A snapshot is needed because Nodes is cleared next; NewNodeList(nid(i)) relies on id - 1
        ' being the node's index.
        NewNodeList = New List(Of FENode)
        For i = 0 To Nodes.Count - 1
            NewNodeList.Add(New FENode(Nodes(i).id, Nodes(i).x, Nodes(i).y, Nodes(i).ndofs))
        Next
        Nodes.Clear()
        For i = 0 To NewNodeList.Count - 1
            Nodes.Add(New FENode(i + 1, NewNodeList(nid(i)).x, NewNodeList(nid(i)).y, NewNodeList(nid(i)).ndofs))
        Next
        ' invnid maps old index to new index. For y = [5, 1, 3], nid sorts to [1, 2, 0], so invnid
        ' = [2, 0, 1], and an element that used old id 1 now uses id 3.
        For i = 0 To Nodes.Count - 1
            invnid(nid(i)) = i
        Next

        For i = 0 To SoilElements.Count - 1
            SoilElements(i).N1.id = invnid(SoilElements(i).N1.id - 1) + 1
            SoilElements(i).N2.id = invnid(SoilElements(i).N2.id - 1) + 1
            SoilElements(i).N3.id = invnid(SoilElements(i).N3.id - 1) + 1
            SoilElements(i).N4.id = invnid(SoilElements(i).N4.id - 1) + 1
            SoilElements(i).N5.id = invnid(SoilElements(i).N5.id - 1) + 1
            SoilElements(i).N6.id = invnid(SoilElements(i).N6.id - 1) + 1
        Next
    End Sub

    ''' <summary>
    ''' Recursive quicksort of a over the inclusive range l..r; id is permuted alongside so each
    ''' value keeps its node index.
    ''' </summary>
    Public Sub qsort(ByRef a() As Double, ByRef id() As Integer, ByVal l As Integer, ByVal r As Integer)
        Dim j As Integer
        If r > l Then
            j = partition(a, id, l, r)
            Call qsort(a, id, l, j - 1)
            Call qsort(a, id, j + 1, r)
        End If
    End Sub

    ''' <summary>
    ''' Lomuto partition with a(r) as pivot: smaller values move left, and the pivot's final index
    ''' is returned. For a = [3, 1, 2], 1 swaps to the front, giving [1, 2, 3] and the result 1.
    ''' </summary>
    Public Function partition(ByRef a() As Double, ByRef id() As Integer, ByVal l As Integer, ByVal r As Integer)
        Dim j As Integer
        Dim t As Double
        Dim tid As Integer
        Dim pivot As Double = a(r)
        Dim pivotId As Integer = id(r)
        Dim i As Integer = l
        For j = l To r - 1
            If a(j) < pivot Then
                t = a(j)
                a(j) = a(i)
                a(i) = t
                tid = id(j)
                id(j) = id(i)
                id(i) = tid
                i = i + 1
            End If
        Next
        ' Places the pivot at i; values equal to the pivot stay on the right side.
        a(r) = a(i)
        a(i) = pivot
        id(r) = id(i)
        id(i) = pivotId
        Return i
    End Function

    ''' <summary>
    ''' Duplicates every node lying in a wall so the soil on each side can be given separate nodes,
    ''' then lets tunnels, gravity walls and heel blocks locate their interfaces.
    ''' </summary>
    Public Sub restructTrianglesForWallInterfaces()
        ' idcross is indexed by 1-based id and maps an original node to its duplicate's id.
        Dim idcross(Nodes.Count) As Integer
        Dim i As Integer
        ' Duplicate ids continue after the existing 1-based ids, so id = index + 1 still holds.
        Dim elestartIndex As Integer = Nodes.Count + 1
        For j = 0 To walls.Count - 1
            ' The For bound is evaluated once, so duplicates appended during this wall's scan are
            ' not scanned again by it.
            For i = 0 To Nodes.Count - 1
                If Me.walls(j).InWall(Nodes(i).x, Nodes(i).y) Then
                    Me.Nodes.Add(New FENode(elestartIndex, Nodes(i).x, Nodes(i).y, 2))
                    ' The left contact keeps the original node id, and the right contact takes the
                    ' duplicate's id.
                    Me.walls(j).ContactLeft.Add(New FENode(i + 1, Nodes(i).x, Nodes(i).y, 2))
                    Me.walls(j).ContactRight.Add(New FENode(elestartIndex, Nodes(i).x, Nodes(i).y, 2))
                    idcross(i + 1) = elestartIndex
                    elestartIndex += 1
                    Continue For
                End If
            Next

            For i = 0 To Me.SoilElements.Count - 1
                Me.walls(j).InterfaceAdjustWall(Me.SoilElements(i), idcross)
            Next

        Next
        ' Tunnels receive the same counter and map after all walls are processed.
        For j = 0 To Me.tunnels.Count - 1
            Me.tunnels(j).adjustinterface(Me.Nodes, Me.SoilElements, elestartIndex, idcross)
        Next
        For j = 0 To Me.gravitywalls.Count - 1
            Me.gravitywalls(j).locateInterface(Me.Nodes)
        Next
        For j = 0 To Me.heelblocks.Count - 1
            Me.heelblocks(j).locateInterface(Me.Nodes)
        Next
    End Sub

    ''' <summary>
    ''' Returns the id of a node in NodeList at (x, y), or creates one with the next id, adds it to
    ''' both lists and returns that id.
    ''' </summary>
    Public Function GetExistingNodeId(ByRef orNodeList As List(Of FENode), ByRef NodeList As List(Of FENode), ByRef x As Double, ByRef y As Double, ByRef nodeId As Integer)
        Dim i As Integer
        For i = 0 To NodeList.Count - 1
            ' Coordinates match when equal after rounding to 7 decimals. Only NodeList (the
            ' midside nodes) is searched, not the corner nodes.
            If Math.Round(x, 7) = Math.Round(NodeList(i).x, 7) And Math.Round(y, 7) = Math.Round(NodeList(i).y, 7) Then
                Return NodeList(i).id
            End If
        Next
        nodeId += 1
        NodeList.Add(New FENode(nodeId, x, y, 2))
        orNodeList.Add(New FENode(nodeId, x, y, 2))
        GetExistingNodeId = nodeId
    End Function

    ''' <summary>
    ''' The order matters: sorting needs the fresh id = index + 1 numbering, and wall duplicates are
    ''' added afterwards so the sort does not reorder them.
    ''' </summary>
    Public Sub CreateSoilElementsAndNodes(ByRef Mesh)
        Me.createQuadTriangleMesh(Mesh)
        Me.SortNodesByDepthLocation()
        Me.restructTrianglesForWallInterfaces()
        ' SoilNodeNum counts the soil nodes including the interface duplicates, before any
        ' structural nodes are added.
        Me.SoilNodeNum = Me.Nodes.Count
    End Sub

    ''' <summary>
    ''' eleid and nodeid are passed by reference as running counters, so each structure's ids
    ''' continue from the previous one's.
    ''' </summary>
    Public Sub CreateStructuralElementsAndNodes(ByRef eleid As Integer, ByRef nodeid As Integer)

        Dim i As Integer
        For i = 0 To Me.walls.Count - 1
            Me.walls(i).CreateNodes(nodeid, Me.Nodes)
            Me.walls(i).CreateElements(eleid)
            Me.walls(i).CreateInterfaceElements(eleid, Me.DS, Me.boring, Me.Mysoils)
            Me.walls(i).CreateWallElements(eleid)
        Next
        For i = 0 To Me.gravitywalls.Count - 1
            Me.gravitywalls(i).CreateNodes(nodeid, Me.Nodes)
            Me.gravitywalls(i).CreateElements(eleid)
            Me.gravitywalls(i).CreateInterfaceElements(eleid, Me.DS, Me.boring, Me.Mysoils)
        Next
        For i = 0 To Me.tunnels.Count - 1
            Me.tunnels(i).CreateNodes(nodeid, Me.Nodes)
            Me.tunnels(i).CreateElements(eleid)
            Me.tunnels(i).CreateInterfaceElements(eleid, Me.DS, Me.boring, Me.Mysoils)
        Next
        For i = 0 To Me.heelblocks.Count - 1
            Me.heelblocks(i).CreateNodes(nodeid, Me.Nodes)
            Me.heelblocks(i).CreateElements(eleid)
            Me.heelblocks(i).CreateInterfaceElements(eleid, Me.DS, Me.boring, Me.Mysoils)
        Next
        ' Supports come after walls, gravity walls and heel blocks because their nodes are looked
        ' up in those lists.
        For i = 0 To Me.Supports.Count - 1
            Me.Supports(i).FindAddNodes(nodeid, Me.Nodes, Me.walls, Me.gravitywalls, Me.heelblocks)
            Me.Supports(i).CreateElements(eleid)
            Me.Supports(i).CreateInterfaceElements(eleid, Me.DS, Me.boring, Me.Mysoils)
        Next
        For i = 0 To Me.SupportElements.Count - 1
            Me.SupportElements(i).FindAddNodes(nodeid, Me.Nodes, Me.walls)
            Me.SupportElements(i).CreateElements(eleid)
            Me.SupportElements(i).CreateInterfaceElements(eleid, Me.DS, Me.boring, Me.Mysoils)
        Next

        ' This runs as a separate loop so every support element exists before any rigid
        ' connections are made.
        For i = 0 To Me.SupportElements.Count - 1
            Me.SupportElements(i).createRigidcConnections(Me.Supports, Me.SupportElements)
        Next

        For i = 0 To Me.SoilNails.Count - 1
            Me.SoilNails(i).FindAddNodes(nodeid, Me.Nodes, Me.walls)
            Me.SoilNails(i).CreateElements(eleid)
            Me.SoilNails(i).createRigidcConnections(Supports)
        Next
        ' Soil zones collect their soil elements last.
        For i = 0 To Me.soilzones.Count - 1
            Me.soilzones(i).findElements(Me.SoilElements)
        Next
    End Sub
    Public Sub recordFlowStages(ByVal dir)
        Dim wholefilename As String
        wholefilename = dir & "\flowstages.txt"
        Using fileWriter As New System.IO.StreamWriter(wholefilename)
            ' The first line holds the water unit weight scaled by ConvG.
            fileWriter.WriteLine("waterRo*g " & DS.Staging(0).Water.g * DS.ProjectInfo.ConvG)

            fileWriter.WriteLine("stage " & 0)

            recordflowstage(dir, 0, fileWriter)
            ' "stage " & i30 + 1 adds before concatenating, so the header is one ahead of the
            ' index passed; headers 0 and 1 both write data for staging index 0.
            For i30 = 0 To Me.Nstages - 1
                fileWriter.WriteLine("stage " & i30 + 1)
                recordflowstage(dir, i30, fileWriter)
            Next
        End Using
    End Sub
    Public Sub recordflowstage(ByVal dir, ByVal stg, ByVal outputfile)

        ' One flag per node, all False at first, which support elements set so a node's flow is
        ' not reported twice.
        Dim alreadyReportedFlow(Me.Nodes.Count - 1) As Boolean
        For j = 0 To Me.SupportElements.Count - 1
            SupportElements(j).recordFlowAnalysis(alreadyReportedFlow)
        Next

        ' The water mode of Staging(0).S(stg) selects the writer; any mode other than hydrostatic
        ' or steady unconfined goes to the confined writer.
        If DS.Staging(0).S(stg).Water.Mode = enumWaterMode.Hydrostatic Then
            recordflowstageHydrostatic(dir, stg, outputfile, alreadyReportedFlow)
        ElseIf DS.Staging(0).S(stg).Water.Mode = enumWaterMode.SteadyUnconfined Then
            recordflowstageSteadyUnconfined(stg, outputfile, alreadyReportedFlow)
        Else
            recordflowstageSteadyConfined(dir, stg, outputfile, alreadyReportedFlow)
        End If


    End Sub
End Class
