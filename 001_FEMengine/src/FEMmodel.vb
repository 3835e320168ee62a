' Runs steady-state groundwater flow solutions for a staged finite element model and writes
' per-stage result files. Both solve entry points build a flux vector Q over the free flow dofs
' and a vector of prescribed heads over the constrained dofs. They use MappingSchemeFlow, which
' numbers free dofs first and constrained dofs after them. NewtonRaphsonSolverFlow calls
' dynamicStorageCSRassemblyFlow, which assembles the free-free matrix in CSR form, moves the
' prescribed-head contribution to the right-hand side and solves. Solved heads go to output files
' and, as pore pressures, into the flow elements; most methods read currentStage, so it must point
' at the stage being solved.
Imports MathNet.Numerics.LinearAlgebra.Factorization
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double
Imports MathNet.Numerics.LinearAlgebra.Solvers
Imports System.Math
Partial Public Class FemSolver

#Region "Fields"




    ''' <summary>
    ''' Folder for every output file; each writer appends "/OUT&lt;name&gt;&lt;stage&gt;.txt" to it.
    ''' </summary>
    Private outputUrl As String

    ''' <summary>
    ''' Number of free flow dofs; after renumbering they take indices 0 to Npwfree-1.
    ''' </summary>
    Private Npwfree As Integer
    ''' <summary>
    ''' Number of prescribed-head dofs, numbered right after the free ones (Npwfree to
    ''' Npwfree+NpwConstrained-1); mapped indices beyond that range are ignored by the assembly.
    ''' </summary>
    Private NpwConstrained As Integer
    ''' <summary>
    ''' Maps a 0-based node index to its renumbered flow dof.
    ''' </summary>
    Private MappingSchemeFlow() As Integer
    ''' <summary>
    ''' Inverse map for free dofs only: free dof index to 0-based node index, used to scatter the
    ''' solution back onto nodes.
    ''' </summary>
    Private MappingSchemeInvFlow() As Integer

#End Region


    ''' <summary>
    ''' Each element writes its own Krel record; the 0-based element index is passed along with the
    ''' shared writer.
    ''' </summary>
    Public Sub OutPutKrel(ByVal istage As Integer)
        Using writer As New IO.StreamWriter(outputUrl.ToString + Convert.ToString("/OUTKrel" & istage & ".txt"))

            For i = 0 To Me.elements.Count - 1
                elements(i).getKrel(writer, i)
            Next

        End Using
    End Sub

    ''' <summary>
    ''' Each element derives its specific discharge from the full nodal head array H and writes it
    ''' itself.
    ''' </summary>
    Public Sub OutPutDischarge(ByVal H() As Double, ByVal istage As Integer)
        Using writer As New IO.StreamWriter(outputUrl.ToString + Convert.ToString("/OUTdischarge" & istage & ".txt"))

            For i = 0 To Me.elements.Count - 1
                Me.elements(i).GetspecificQ(H, writer, i)
            Next

        End Using

    End Sub
    ''' <summary>
    ''' One "x y" line per water table point, in stored order.
    ''' </summary>
    Public Sub OutPutWatertable(ByVal watertable As WaterTable, ByVal istage As Integer)
        Using writer As New IO.StreamWriter(outputUrl.ToString + Convert.ToString("/OUTwatertable" & istage & ".txt"))

            For i = 0 To watertable.x.Count - 1
                writer.WriteLine(watertable.x(i).ToString + " " + watertable.y(i).ToString)
            Next

        End Using

    End Sub

    ''' <summary>
    '''  out field stress per node
    ''' </summary>
    ''' <param name="istage"></param>
    ''' <remarks></remarks>
    Public Sub outPutStress(ByVal istage As Integer)
        ' Each element writes its own stress record, given the 0-based element index.
        Using writer As New IO.StreamWriter(outputUrl.ToString + Convert.ToString("/OUTstress" & istage & ".txt"))

            For i = 0 To Me.elements.Count - 1
                Me.elements(i).getStress(writer, i)
            Next

        End Using

    End Sub


    ''' <summary>
    ''' One line per node: its 1-based id, then one value per dof, the reaction for restrained dofs
    ''' and 0 for free ones.
    ''' </summary>
    Public Sub outputReactions(istage As Integer)
        Using writer As New IO.StreamWriter(outputUrl.ToString + Convert.ToString("/OUTreactions" & istage & ".txt"))

            For i = 0 To Me.Nodes.Count - 1
                Dim txt As String = ""
                For j = 0 To Me.Nodes(i).numDof - 1
                    If Me.Nodes(i).Restrains(j) Then
                        txt = txt & " " & calcreaction(i + 1, j) 'convert to 1 base index
                    Else
                        txt = txt & " 0 "
                    End If
                Next
                writer.WriteLine((i + 1).ToString & " " & txt)
            Next

        End Using
    End Sub

    ''' <summary>
    ''' Reaction = sum of every element's internal force contribution at the dof minus the current
    ''' stage's point loads on that node. nodeid is 1-based to match PointLoads nodeId; dof is
    ''' 0-based into S. Example: elements contribute 12 and a point load of 5 acts on that dof,
    ''' giving 7. With no contributions the result stays 0.
    ''' </summary>
    Public Function calcreaction(ByVal nodeid As Integer, ByVal dof As Integer) As Double
        calcreaction = 0
        'contributions from element internal forces
        For i = 0 To Me.elements.Count - 1
            calcreaction = calcreaction + Me.elements(i).returnForceContributiontoDOF(nodeid, dof)
        Next
        'contributions from applied nodal forces
        For i = 0 To Me.FemStages(Me.currentStage).PointLoads.Count - 1
            ' Every matching point load is subtracted, so several loads on one node add up.
            If nodeid = Me.FemStages(Me.currentStage).PointLoads(i).nodeId Then
                calcreaction = calcreaction - Me.FemStages(Me.currentStage).PointLoads(i).S(dof)
            End If
        Next

    End Function

    ''' <summary>
    ''' Only elementType 0 elements get a line, with a 1-based id and their yield flag.
    ''' </summary>
    Public Sub outPutYielding(ByVal istage As Integer)
        Using writer As New IO.StreamWriter(outputUrl.ToString + Convert.ToString("/OUTyielding" & istage & ".txt"))

            For i = 0 To Me.elements.Count - 1
                If Me.elements(i).elementType = 0 Then
                    writer.WriteLine((i + 1).ToString & " " & Me.elements(i).isyielded)
                End If
            Next

        End Using
    End Sub

    ''' <summary>
    ''' Same filter as outPutYielding, writing StateLocation instead.
    ''' </summary>
    Public Sub outPutState(ByVal istage As Integer)
        Using writer As New IO.StreamWriter(outputUrl.ToString + Convert.ToString("/OUTstate" & istage & ".txt"))

            For i = 0 To Me.elements.Count - 1
                If Me.elements(i).elementType = 0 Then
                    writer.WriteLine((i + 1).ToString & " " & Me.elements(i).StateLocation)
                End If
            Next

        End Using
    End Sub
    ''' <summary>
    ''' Only active elements of type 2 are written: 1-based id, then leftLoad and Rightload
    ''' interleaved for index 0 and then index 1.
    ''' </summary>
    Public Sub outputPressure(ByVal istage As Integer)
        Using writer As New IO.StreamWriter(outputUrl.ToString + Convert.ToString("/OUTPressureonWall" & istage & ".txt"))

            For i = 0 To Me.elements.Count - 1
                If Me.elements(i).elementType = 2 Then
                    If Me.elements(i).isElementOn Then
                        writer.WriteLine((i + 1).ToString & " " & Me.elements(i).leftLoad(0).ToString & " " & Me.elements(i).Rightload(0).ToString & " " & Me.elements(i).leftLoad(1).ToString & " " & Me.elements(i).Rightload(1).ToString)
                    End If
                End If

            Next

        End Using
    End Sub

    ''' <summary>
    ''' Confined steady flow: builds Q and the prescribed heads, solves, writes head and discharge
    ''' files and passes pore pressures to elements. Returns the nodal head array; with no declared
    ''' return type it comes back as Object. MappingSchemeFlow, Npwfree and NpwConstrained must
    ''' already describe the current stage.
    ''' </summary>
    Public Function SolveSteadyFlowProblem()

        ' The printed stage number is currentStage minus one.
        ConsoleWrite("Stage:  " & (currentStage - 1).ToString & " Flow analysis initiation ...")

        ' Ho is indexed by 0-based node; prescribed heads are stored here, and free entries start
        ' at 0 and receive the solved increment.
        Dim Ho(Nodes.Count - 1) As Double 'incremental pore pressure array with respect to dissipated one
        ' Q covers free dofs only; El_imposedV is indexed by mapped dof minus Npwfree.
        Dim Q(Me.Npwfree - 1) As Double
        Dim El_imposedV(Me.NpwConstrained - 1) As Double

        Dim mapped As Integer
        'reasemble incremental nodal force vector, boundary flow contributio
        For i = 0 To Me.FemStages(Me.currentStage).imposeQnodesFlow.Count - 1
            ' NodeId is 1-based, hence the -1; fluxes on prescribed nodes are dropped because
            ' those rows are not solved.
            mapped = Me.MappingSchemeFlow(Me.FemStages(Me.currentStage).imposeQnodesFlow(i).NodeId - 1)
            If mapped <= Me.Npwfree - 1 Then
                Q(mapped) = Q(mapped) + Me.FemStages(Me.currentStage).imposeQnodesFlow(i).Q
            Else
                'do nothing
            End If
        Next

        'reasemble incremental nodal force vector
        For i = 0 To elements.Count - 1
            ' Element flow loads are summed per local node into the free dof each node maps to.
            If elements(i).isElementOnFlow Then
                For alocals = 0 To Me.elements(i).NumNodes - 1
                    mapped = Me.MappingSchemeFlow(Me.Nodes(Me.elements(i).nodesId(alocals) - 1).nodeId - 1)
                    If mapped <= Me.Npwfree - 1 Then
                        Q(mapped) = Q(mapped) + Me.elements(i).getQflow(alocals)
                    Else
                        'do nothing
                    End If

                Next
            End If

        Next

        'reasemble incremental nodal force vector,boundary types 1 and 2
        For i = 0 To Me.FemStages(Me.currentStage).permeabilityBoundaries.Count - 1
            ' Each permeability boundary contributes through exactly two nodes, local 0 and 1.
            For alocals = 0 To 1
                mapped = Me.MappingSchemeFlow(Me.Nodes(Me.FemStages(Me.currentStage).permeabilityBoundaries(i).nodesId(alocals) - 1).nodeId - 1)
                If mapped <= Me.Npwfree - 1 Then
                    Q(mapped) = Q(mapped) + Me.FemStages(Me.currentStage).permeabilityBoundaries(i).getQflow(alocals)
                Else
                    'do nothing
                End If
            Next
        Next
        'reasemble incremental nodal displacement vector
        For i = 0 To Me.FemStages(Me.currentStage).imposeHnodesFlow.Count - 1
            mapped = Me.MappingSchemeFlow(Me.FemStages(Me.currentStage).imposeHnodesFlow(i).NodeId - 1)
            If mapped <= Me.Npwfree + Me.NpwConstrained - 1 Then
                ' Example: Npwfree = 40 and mapped = 42 fill El_imposedV(2). The head is also
                ' written into Ho, because the solver adds a zero increment to constrained nodes,
                ' so Ho keeps this value.
                El_imposedV(mapped - Me.Npwfree) = Me.FemStages(Me.currentStage).imposeHnodesFlow(i).H
                Ho(Me.FemStages(Me.currentStage).imposeHnodesFlow(i).NodeId - 1) = Me.FemStages(Me.currentStage).imposeHnodesFlow(i).H

            End If

        Next

        'solution of linear system
        If Me.Npwfree > 0 Then
            ' Skipped when every dof is prescribed; Ho then holds only the imposed heads and
            ' zeros.
            Me.NewtonRaphsonSolverFlow(Ho, Q, El_imposedV, False)

        End If
        Me.OutPutHead(Ho, Me.currentStage)
        Me.OutPutDischarge(Ho, Me.currentStage)

        ' Must follow the solve, since it converts the final heads into element pore pressures.
        pressureToSoilElements(Ho)
        Return Ho

    End Function

    ''' <summary>
    ''' Unconfined variant: before each pass it renumbers dofs from the water table and prescribes
    ''' seepage-face nodes below it to the water table head, then updates Krel after the solve. The
    ''' loop condition allows one pass; later passes would switch the free-free matrix to the Krel
    ''' version.
    ''' </summary>
    Public Sub SolveUnconfinedSteadyFlowProblem()
        ConsoleWrite("Stage:  " & (currentStage - 1).ToString & " Unconfined Flow analysis initiation ...")
        Dim iteration As Integer = 0
        'iterate because Krel may change all the soil domain due to watertable
        Dim watertable As WaterTable
        Dim Ho() As Double
        watertable = Me.FemStages(Me.currentStage).watertableInit.copyme
        'iterate because Krel may change all the soil domain due to watertable
        While iteration < 1 ' increase to larger if update krel is activated, consider a less time consuming approach
            ConsoleWrite(" Flow analysis iteration i =" & iteration)
            'renumbering according to WT position, dof to the right shall be first
            ReNumberingFlowUnconfined(watertable)

            ' These arrays are sized after ReNumberingFlowUnconfined and reallocated on every
            ' pass, so they use the counts current at that point.
            ReDim Ho(Nodes.Count - 1) 'incremental pore pressure array with respect to dissipated one
            Dim Q(Me.Npwfree - 1) As Double
            Dim El_imposedV(Me.NpwConstrained - 1) As Double

            Dim mapped As Integer
            'reasemble incremental nodal force vector,imposed flow 
            For i = 0 To Me.FemStages(Me.currentStage).imposeQnodesFlow.Count - 1
                mapped = Me.MappingSchemeFlow(Me.FemStages(Me.currentStage).imposeQnodesFlow(i).NodeId - 1)
                If mapped <= Me.Npwfree - 1 Then
                    Q(mapped) = Q(mapped) + Me.FemStages(Me.currentStage).imposeQnodesFlow(i).Q
                Else
                    'do nothing
                End If
            Next
            'reasemble incremental nodal force vector, oven
            For i = 0 To elements.Count - 1
                If elements(i).isElementOnFlow Then
                    For alocals = 0 To Me.elements(i).NumNodes - 1
                        mapped = Me.MappingSchemeFlow(Me.Nodes(Me.elements(i).nodesId(alocals) - 1).nodeId - 1)
                        If mapped <= Me.Npwfree - 1 Then
                            Q(mapped) = Q(mapped) + Me.elements(i).getQflow(alocals)
                        Else
                            'do nothing
                        End If

                    Next
                End If

            Next
            'reasemble incremental nodal force vector,boundary fluxes type1 and 2
            For i = 0 To Me.FemStages(Me.currentStage).permeabilityBoundaries.Count - 1
                For alocals = 0 To 1
                    mapped = Me.MappingSchemeFlow(Me.Nodes(Me.FemStages(Me.currentStage).permeabilityBoundaries(i).nodesId(alocals) - 1).nodeId - 1)
                    If mapped <= Me.Npwfree - 1 Then
                        Q(mapped) = Q(mapped) + Me.FemStages(Me.currentStage).permeabilityBoundaries(i).getQflow(alocals)
                    Else
                        'do nothing
                    End If
                Next
            Next


            'reasemble incremental nodal displacement vector, imposed head
            For i = 0 To Me.FemStages(Me.currentStage).imposeHnodesFlow.Count - 1
                mapped = Me.MappingSchemeFlow(Me.FemStages(Me.currentStage).imposeHnodesFlow(i).NodeId - 1)
                If mapped <= Me.Npwfree + Me.NpwConstrained - 1 Then
                    El_imposedV(mapped - Me.Npwfree) = Me.FemStages(Me.currentStage).imposeHnodesFlow(i).H
                    'use an array that is ordered in serial to be used in  dynamicStorageCSRassembly sub...
                    Ho(Me.FemStages(Me.currentStage).imposeHnodesFlow(i).NodeId - 1) = Me.FemStages(Me.currentStage).imposeHnodesFlow(i).H

                End If

            Next
            'imposed seepage face
            For i = 0 To Me.FemStages(Me.currentStage).SeepageNodes.Count - 1
                ' A seepage node becomes prescribed only when watertable.below reports it under
                ' the water table; otherwise nothing is imposed on it.
                If watertable.below(Nodes(Me.FemStages(Me.currentStage).SeepageNodes(i) - 1).x, Nodes(Me.FemStages(Me.currentStage).SeepageNodes(i) - 1).y) Then
                    mapped = Me.MappingSchemeFlow(Me.FemStages(Me.currentStage).SeepageNodes(i) - 1)
                    ' The prescribed head is the value getYwater returns at the node's
                    ' coordinates.
                    Dim waterTableHead As Double = watertable.getYwater(Nodes(Me.FemStages(Me.currentStage).SeepageNodes(i) - 1).x, Nodes(Me.FemStages(Me.currentStage).SeepageNodes(i) - 1).y)
                    If mapped <= Me.Npwfree + Me.NpwConstrained - 1 Then
                        El_imposedV(mapped - Me.Npwfree) = waterTableHead
                        Ho(Me.FemStages(Me.currentStage).SeepageNodes(i) - 1) = waterTableHead
                    End If
                End If
            Next

            'solution of linear system
            If Me.Npwfree > 0 Then
                ' The first pass passes False (plain Cflow); any later pass passes True.
                Me.NewtonRaphsonSolverFlow(Ho, Q, El_imposedV, If(iteration = 0, False, True))

            End If
            ' Krel is refreshed from the new heads, ready for a following pass.
            updateKrel(Ho)
            iteration = iteration + 1
        End While
        Me.OutPutKrel(Me.currentStage)

        ' Written before the suction clamp below, so this file still contains negative pressure
        ' heads.
        OutPutPressureWithSuction(Ho, currentStage)
        ' With ignoreSuction, heads below node elevation are raised to it: y = 5 and H = 3 give H
        ' = 5, zero pressure head. Head, discharge and element pressures written afterwards use
        ' the clamped values.
        If Me.FemStages(Me.currentStage).ignoreSuction Then
            For i = 0 To Nodes.Count - 1
                If Ho(i) < Nodes(i).y Then
                    Ho(i) = Nodes(i).y
                End If
            Next
        End If

        Me.OutPutHead(Ho, Me.currentStage)
        Me.OutPutDischarge(Ho, Me.currentStage)
        Me.OutPutWatertable(watertable, currentStage)

        pressureToSoilElements(Ho)
    End Sub

    ''' <summary>
    ''' For each active element with flow, pressure head H - y at each of its nodes (H indexed by
    ''' 1-based node id minus 1) goes to the element's updateKrel. Example: H = 8 at y = 10 gives
    ''' -2.
    ''' </summary>
    Public Sub updateKrel(ByRef H() As Double)
        'for elements with flow convert pressure head to unsaturated seepage
        For i = 0 To Me.elements.Count - 1
            If Me.elements(i).isElementOn Then
                If Me.elements(i).hasFlow Then
                    Dim NumNodes As Integer = Me.elements(i).NumNodes
                    Dim indexes(NumNodes - 1) As Integer
                    Dim pressurehead As New List(Of Double)
                    For n = 0 To NumNodes - 1
                        Dim aPressureHead = H(Me.elements(i).nodesId(n) - 1) - Me.Nodes(Me.elements(i).nodesId(n) - 1).y
                        pressurehead.Add(aPressureHead)
                    Next
                    Me.elements(i).updateKrel(pressurehead)

                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' convert the pressure head to Pwp
    ''' </summary>
    ''' <param name="H"></param>
    ''' <remarks></remarks>
    Public Sub pressureToSoilElements(ByRef H() As Double)
        'for elements with flow convert pressure head to soil behavior
        For i = 0 To Me.elements.Count - 1
            If Me.elements(i).isElementOn Then
                If Me.elements(i).hasFlow Then
                    Dim NumNodes As Integer = Me.elements(i).NumNodes
                    Dim indexes(NumNodes - 1) As Integer
                    Dim Pwp As New List(Of Double)
                    For n = 0 To NumNodes - 1
                        ' Pore pressure is pressure head times rho_gwater; H = 12 at y = 10 gives
                        ' 2 * rho_gwater. The per-node list goes to the element's addPsteady.
                        Dim aPwp = (H(Me.elements(i).nodesId(n) - 1) - Me.Nodes(Me.elements(i).nodesId(n) - 1).y) * rho_gwater
                        Pwp.Add(aPwp)
                    Next
                    Me.elements(i).addPsteady(Pwp)

                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' H is the nodal head array updated in place, Q the free-dof fluxes, Ho the prescribed heads
    ''' by constrained index. Increments accumulate in dh across passes and are added to H only
    ''' once, after the loop; prescribed nodes get a zero increment.
    ''' </summary>
    Public Sub NewtonRaphsonSolverFlow(ByRef H() As Double, ByRef Q() As Double, ByRef Ho() As Double, ByRef Includekrel As Boolean)
        Dim Nnodes = Nodes.Count
        Dim dh(Nnodes - 1) As Double
        ' A large starting value makes the loop body run at least once.
        Dim tolerance As Double = 100000
        Dim counter As Integer = 0
        While tolerance >= SolverAcceptanceTolerance 'CONVERGENCE MAY BE ACHIEVED FROM 1ST ITERATION
            'solution update internal variabels
            dynamicStorageCSRassemblyFlow(dh, Q, Ho, tolerance, SolverAcceptanceTolerance, Includekrel)  'Q righthand vector in case of flow is incremental discharge for which sum seepage is zero(excluding seepage face)
            counter = counter + 1
            If tolerance < SolverAcceptanceTolerance Then
                ConsoleWrite("flow analysis Converged at " & counter & " iterations.")
                Exit While
            End If
            ' When the limit is passed the loop stops, and H still receives whatever dh has
            ' accumulated.
            If counter > MaxIterations Then 'for acceleration convergence keep the maximum number of iterations low here
                ConsoleWrite("flow analysis failed to Converge after " & counter & " iterations, with tolerance:" & tolerance)
                Exit While
            End If
        End While

        For i = 0 To Nnodes - 1
            H(i) = H(i) + dh(i)
        Next
    End Sub
    ''' <summary>
    ''' One linear solve of K11 dH = Q - K12 Hc over free dofs. Free rows collect unsorted (column,
    ''' value) pairs, coupling to prescribed dofs goes into the sparse L, equal-dof pairs add
    ''' penalty terms, then rows are sorted and merged into CSR arrays, solved, and the result is
    ''' added into dH.
    ''' </summary>
    Public Sub dynamicStorageCSRassemblyFlow(ByRef dH() As Double, ByRef Q() As Double, ByRef Ho() As Double, ByRef tolerance As Double, ByVal SolverAcceptanceTolerance As Double, ByVal includeKrel As Boolean)
        Dim i As Integer
        ' rowind(r) and Values(r) are parallel lists of column and value for row r; repeated
        ' columns are kept until the CSR merge sums them.
        Dim rowind(Me.Npwfree - 1) As List(Of Integer)
        Dim Values(Me.Npwfree - 1) As List(Of Double)
        Dim QminusQb(Me.Npwfree - 1) As Double
        ' L is the free-by-constrained block, later multiplied by the prescribed heads.
        Dim L As SparseMatrix = New SparseMatrix(Me.Npwfree, Me.NpwConstrained) 'imposed displacements found left hand side from reaction (Fconstrained=L*di)
        Dim DiConstrained As SparseMatrix
        Dim LxConstrained As Matrix(Of Double)

        For i = 0 To rowind.Length - 1
            rowind(i) = New List(Of Integer)
            Values(i) = New List(Of Double)
        Next
        'elements, row and valealues
        For elid = 0 To elements.Count - 1
            If elements(elid).hasFlow Then 'use

                If elements(elid).isElementOnFlow Then
                    Dim numNodes = elements(elid).NumNodes
                    Dim indexes(numNodes - 1) As Integer
                    'find free dof friom table
                    For i = 0 To numNodes - 1
                        indexes(i) = Me.MappingSchemeFlow(Me.elements(elid).nodesId(i) - 1)

                    Next
                    ''part k11 and k12
                    For i = 0 To numNodes - 1
                        For j = 0 To numNodes - 1
                            ' Only rows of free dofs are assembled; rows of prescribed dofs are
                            ' not needed because their values are known.
                            If indexes(i) < Me.Npwfree Then
                                If indexes(j) < Me.Npwfree Then
                                    rowind(indexes(i)).Add(indexes(j))

                                    ' Only the free-free entries switch to getCflowKrel; the L
                                    ' entries below always use getCflow.
                                    If includeKrel Then
                                        Values(indexes(i)).Add(elements(elid).getCflowKrel(i, j))
                                    Else
                                        Values(indexes(i)).Add(elements(elid).getCflow(i, j))
                                    End If

                                ElseIf indexes(j) < Me.Npwfree + Me.NpwConstrained Then
                                    ' L entries are summed immediately rather than listed.
                                    L(indexes(i), indexes(j) - Me.Npwfree) = L(indexes(i), indexes(j) - Me.Npwfree) + elements(elid).getCflow(i, j)
                                Else
                                    'do nothing

                                End If
                            End If

                        Next
                    Next


                End If
            End If
        Next
        'boundary conditions types 1 and 2
        For b = 0 To Me.FemStages(Currentstage).permeabilityBoundaries.Count - 1
            ' Boundaries have two nodes and follow the same free/constrained split as elements.
            Dim NumNodes As Integer = 2
            Dim indexes(NumNodes - 1) As Integer
            'find free dof friom table
            For i = 0 To NumNodes - 1

                indexes(i) = Me.MappingSchemeFlow(Me.FemStages(Currentstage).permeabilityBoundaries(b).nodesId(i) - 1)

            Next
            'assemble to general stiffness matrix
            ''part k11 and k12
            For i = 0 To NumNodes - 1
                For j = 0 To NumNodes - 1
                    If indexes(i) < Me.Npwfree Then
                        If indexes(j) < Me.Npwfree Then
                            rowind(indexes(i)).Add(indexes(j))
                            Values(indexes(i)).Add(Me.FemStages(Currentstage).permeabilityBoundaries(b).getCflow(i, j))

                        ElseIf indexes(j) < Me.Npwfree + Me.NpwConstrained Then
                            L(indexes(i), indexes(j) - Me.Npwfree) = L(indexes(i), indexes(j) - Me.Npwfree) + Me.FemStages(Currentstage).permeabilityBoundaries(b).getCflow(i, j)
                        Else
                            'do nothing
                        End If
                    End If
                Next
            Next
        Next

        'CONSTRAINTED ID EQUALITY imposed PWP multipoint  constraint!! (Psteady_master=Psteady_slave)
        For i = 0 To Me.FemStages(Currentstage).equalDofs.Count - 1
            Dim NnodesEqualDof As Integer = 2
            Dim indexesEqualDof(NnodesEqualDof - 1) As Integer
            'find free dof from table
            indexesEqualDof(0) = Me.MappingSchemeFlow(Me.FemStages(Currentstage).equalDofs(i).MasterNodeId - 1)
            indexesEqualDof(1) = Me.MappingSchemeFlow(Me.FemStages(Currentstage).equalDofs(i).SlaveNodeId - 1)
            'only assemble for the unknown (free)dofs
            If indexesEqualDof(0) < Me.Npwfree And indexesEqualDof(1) < Me.Npwfree Then
                ' Penalty of 100000: the master row gains 100000*(Hm - Hs) and the slave row the
                ' opposite, pulling both heads together. Pairs where either dof is prescribed are
                ' skipped.
                rowind(indexesEqualDof(0)).Add(indexesEqualDof(0))
                Values(indexesEqualDof(0)).Add(100000)

                rowind(indexesEqualDof(1)).Add(indexesEqualDof(1))
                Values(indexesEqualDof(1)).Add(100000)

                rowind(indexesEqualDof(0)).Add(indexesEqualDof(1))
                Values(indexesEqualDof(0)).Add(-100000)

                rowind(indexesEqualDof(1)).Add(indexesEqualDof(0))
                Values(indexesEqualDof(1)).Add(-100000)
            End If

        Next

        ' Column vector of prescribed heads; Ho must have NpwConstrained entries.
        DiConstrained = New SparseMatrix(Me.NpwConstrained, 1)
        For i = 0 To Ho.GetUpperBound(0)
            DiConstrained(i, 0) = Ho(i)

        Next

        ' Example: an L row of [2, -1], prescribed heads [10, 4] and Q = 5 give 5 - (20 - 4) =
        ' -11.
        LxConstrained = L.Multiply(DiConstrained)
        For i = 0 To Npwfree - 1
            QminusQb(i) = Q(i) - LxConstrained(i, 0)
        Next
        'convert sparse matrix CSR representation
        Dim nonzero As Integer
        ' Upper bound on CSR entries: contributions per row, at least 1 to leave room for an
        ' empty-row placeholder; merging duplicates lowers the real count.
        For i = 1 To Npwfree
            nonzero = nonzero + Max(rowind(i - 1).Count, 1)
        Next
        Dim ig(0 To Npwfree) As Integer
        Dim jg(0 To nonzero - 1) As Integer
        Dim ag(0 To nonzero - 1) As Double

        Dim row As Integer
        ' Stable insertion sort of each row by column index, carrying the values along.
        For row = 0 To Npwfree - 1
            Dim key As Integer
            Dim value As Double
            Dim j As Integer
            For j = 1 To rowind(row).Count - 1
                key = rowind(row)(j)
                value = Values(row)(j)

                i = j - 1
                While i >= 0
                    If rowind(row)(i) <= key Then Exit While
                    rowind(row)(i + 1) = rowind(row)(i)
                    Values(row)(i + 1) = Values(row)(i)
                    i = i - 1
                End While
                rowind(row)(i + 1) = key
                Values(row)(i + 1) = value
            Next
        Next


        ' k is the last written CSR position; ig(row+1) holds the entry count through that row,
        ' and ig(0) stays 0.
        Dim k As Integer = -1
        For row = 0 To Npwfree - 1
            ' A row with no contributions shows a message box naming the node dof, then gets a
            ' unit diagonal and zero right-hand side, so that dof solves to 0.
            If rowind(row).Count = 0 Then
                MsgBox(RenumberedDOFtoNodeDOFflow(row))
                rowind(row).Add(row)
                Values(row).Add(1)
                QminusQb(row) = 0
            End If
            k = k + 1
            jg(k) = rowind(row)(0)
            ag(k) = Values(row)(0)
            For i = 1 To rowind(row).Count - 1
                ' Equal adjacent columns are summed: columns [1,3,3] with values [b,a,c] give jg
                ' 1,3 and ag b, a+c.
                If rowind(row)(i) = rowind(row)(i - 1) Then
                    ag(k) = ag(k) + Values(row)(i)
                Else
                    k = k + 1
                    jg(k) = rowind(row)(i)
                    ag(k) = Values(row)(i)
                End If
            Next
            ig(row + 1) = k + 1
        Next

        ' Actual number of stored entries after merging.
        nonzero = ig(ig.Count - 1)

        'solver call 
        Solvers.SuperLUsolve(ag, QminusQb, jg, ig, nonzero, Npwfree)


        'Create an extended dh vector with zeros for the prescribed dofs  
        Dim dHextended(Nodes.Count - 1) As Double
        ' After the solver call QminusQb is read as the free-dof solution and scattered to nodes
        ' through MappingSchemeInvFlow; prescribed and unmapped nodes stay 0.
        For i = 0 To Npwfree - 1
            dHextended(MappingSchemeInvFlow(i)) = QminusQb(i)
        Next

        ' Added rather than assigned, so dH accumulates across calls. Tolerance is then set to 0,
        ' so with a positive SolverAcceptanceTolerance the caller stops after this one solve.
        For i = 0 To Nodes.Count - 1
            dH(i) = dH(i) + dHextended(i)

        Next


        'achieve equilibrium criteria for tolerance
        tolerance = 0

    End Sub

#Region "utility output"

    ''' <summary>
    ''' Returns the model's own list, so changes made by the caller affect the model.
    ''' </summary>
    Public Function getNodes() As List(Of node2d)
        Return Me.Nodes
    End Function
    Public Function getElements() As List(Of Element)
        Return elements
    End Function

    ''' <summary>
    ''' RestrainedNodes entries are used directly as 0-based indices, unlike the 1-based ids in the
    ''' getters below.
    ''' </summary>
    Public Function getrestrainedNodes() As List(Of node2d)
        getrestrainedNodes = New List(Of node2d)
        For i = 0 To RestrainedNodes.Count - 1
            getrestrainedNodes.Add(Me.Nodes(RestrainedNodes(i)))

        Next

    End Function
    ''' <summary>
    ''' DeactivateNodes of the current stage hold 1-based ids, hence the -1.
    ''' </summary>
    Public Function getDeactivateNodes() As List(Of node2d)
        getDeactivateNodes = New List(Of node2d)
        For i = 0 To FemStages(currentStage).DeactivateNodes.Count - 1
            getDeactivateNodes.Add(Me.Nodes(FemStages(currentStage).DeactivateNodes(i) - 1))
        Next

    End Function

    Public Function getDeactivateNodesFlow() As List(Of node2d)
        getDeactivateNodesFlow = New List(Of node2d)
        For i = 0 To FemStages(currentStage).DeactivateNodesFlow.Count - 1
            getDeactivateNodesFlow.Add(Me.Nodes(FemStages(currentStage).DeactivateNodesFlow(i) - 1))
        Next

    End Function

    ''' <summary>
    ''' One entry per head prescription in the current stage, so a node prescribed twice appears
    ''' twice.
    ''' </summary>
    Public Function getHonodes() As List(Of node2d)
        getHonodes = New List(Of node2d)
        For i = 0 To FemStages(currentStage).imposeHnodesFlow.Count - 1
            getHonodes.Add(Me.Nodes(FemStages(currentStage).imposeHnodesFlow(i).NodeId - 1))
        Next

    End Function

    ''' <summary>
    ''' Declared without a type, so the count comes back as Object.
    ''' </summary>
    Public Function getNstages()
        Return FemStages.Count
    End Function

#End Region
#Region "Diagnostic sub"
    Public Sub rundiagnostic()
        For i = 0 To elements.Count - 1

        Next
    End Sub


#End Region
End Class


#Region "Friend utility classes"
''' <summary>
''' Plain data holder; the untyped constructor arguments are converted to the field types on
''' assignment, so a non-numeric argument fails here.
''' </summary>
Public Class trapezoidload
    Public elementId As Integer
    Public Qx1 As Double
    Public qx2 As Double
    Public qz1 As Double
    Public qz2 As Double
    Public Sub New(ByVal eleid, ByVal qx1, ByVal qx2, ByVal qz1, ByVal qz2)
        Me.elementId = eleid
        Me.Qx1 = qx1
        Me.qx2 = qx2
        Me.qz1 = qz1
        Me.qz2 = qz2

    End Sub
End Class

''' <summary>
''' Holds an element id and twelve traction values, copied in constructor order; the untyped
''' arguments are converted on assignment as in trapezoidload.
''' </summary>
Public Class TriangleTraction
    Public elementId As Integer
    Public Tx12 As Double
    Public Tx21 As Double
    Public Tx13 As Double
    Public Tx31 As Double
    Public Tx23 As Double
    Public Tx32 As Double

    Public Ty12 As Double
    Public Ty21 As Double
    Public Ty13 As Double
    Public Ty31 As Double
    Public Ty23 As Double
    Public Ty32 As Double
    Public Sub New(ByVal elementid, ByVal Tx12, ByVal Tx21, ByVal Tx13, ByVal Tx31, ByVal Tx23, ByVal Tx32, ByVal Ty12, ByVal Ty21, ByVal Ty13, ByVal Ty31, ByVal Ty23, ByVal Ty32)
        Me.elementId = elementid
        Me.Tx12 = Tx12
        Me.Tx21 = Tx21
        Me.Tx13 = Tx13
        Me.Tx31 = Tx31
        Me.Tx23 = Tx23
        Me.Tx32 = Tx32

        Me.Ty12 = Ty12
        Me.Ty21 = Ty21
        Me.Ty13 = Ty13
        Me.Ty31 = Ty31
        Me.Ty23 = Ty23
        Me.Ty32 = Ty32
    End Sub

End Class

#End Region
