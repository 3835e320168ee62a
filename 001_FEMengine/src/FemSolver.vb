Partial Public Class FemSolver

    Dim StartTime As DateTime
    Public analysiscurrentstage As Integer
    Dim TimeAssembly, TimeMatrixCreation, TimeSolver, Timescaling As Double
    Public timerAnalysis(19) As Double


    ''' <summary>
    ''' Holds one of the three Algo constants below.
    ''' </summary>
    Public SolverAlgorithm As Integer
    Public Const AlgolinesearchNewton = 0
    Public Const AlgoModifiedNewton = 1
    Public Const AlgoKrylovNewton = 2
    Public combineAlgorithms As Boolean = False

    Dim elements As New List(Of Element)
    Dim Nodes As New List(Of node2d)
    Dim loadPatterns As New List(Of LoadPattern)
    Dim RestrainedNodes As New List(Of Integer)


    Dim FemStages As New List(Of FemStage)

    Dim materials As New List(Of Object)

    'the backgroundworker is passed from the GUI so as to report the percentage of the analysis+
    Dim worker As System.ComponentModel.BackgroundWorker
    Dim currentStage As Integer = 0
    Dim currentLoadPattern As Integer = 0


    'the mapping scheme is a vector whose indexs contain the  current mapping of the dof
    'ex MappingScheme(0)=13 means that the first dof of the node 1 as it is renumberred is the 14 dof of the node as it is imported by the imput file
    Private NDofs, NconstrainedDofs, NfreeDofs, NinactiveDofs As Integer
    Private MappingScheme() As Integer
    Private MappingSchemeInv() As Integer
    Private SlavingMap() As Integer

    'tolerance of the solver ideally 1% but metimes to run faster has to be increased
    Dim SolverAcceptanceTolerance As Double = 0.01
    Dim SubstepingTolerance As Double = 0.01
    Dim MaxIterations As Integer = 60
    Dim SubstepingInitialDist As Double = 0.05

    ' optional variable used to endudre that all the temporary input or ouput files are stored in the same space
    Dim analysisUrl, outputUrlPath As String
    '------------------------
    'hydraulic analysis
    Dim rho_gwater As Double = 0
    Dim NpwInactive As Integer
    '------------------------------

    ' -----------------------------
    ' consolidation analysis
    Dim Nconsolfree, NconsolConstrained, NconsolInactive As Integer
    Dim MappingSchemeConsol() As Integer
    Dim MappingSchemeInvConsol() As Integer


    Public runonlyflow As Boolean = False

    Public Sub New(Optional ByVal worker As System.ComponentModel.BackgroundWorker = Nothing)
        ' Without a worker the field stays Nothing.
        If IsNothing(worker) Then
        Else
            Me.worker = worker
        End If
    End Sub

#Region "addnew elements to the analysis"

    'add elements to the analysis
    Public Sub addElement(ByRef element As Element)
        elements.Add(element)
    End Sub


    Public Sub addNode(ByRef node As node2d)
        ' Nodes must be added in id order, since everywhere else a node id n is read as Nodes(n -
        ' 1).
        node.mapDofs(NDofs)
        Nodes.Add(node)
    End Sub

    Public Sub AddnodeRestrains2D(ByVal nodeid As Integer, ByRef NodeRestrains As Boolean())

        ' nodeid is 1-based and the node must already be added; the restraint array is stored, and
        ' each True entry adds one constrained dof.
        RestrainedNodes.Add(nodeid - 1)
        Nodes(nodeid - 1).Restrains = NodeRestrains
        ' calculate number of constrained dofs
        For i As Integer = 0 To NodeRestrains.Count - 1
            If (NodeRestrains(i) = True) Then
                NconstrainedDofs += 1
            End If
        Next

    End Sub
    Public Sub addLoadPattern(ByRef loadPattern As Object)

        loadPatterns.Add(loadPattern)
    End Sub
    Public Sub addStage(ByVal StageTolerance As Double)


        FemStages.Add(New FemStage(StageTolerance))

    End Sub

    Public Sub addStage(StageTolerance, substepTolerance, initialDist)

        FemStages.Add(New FemStage(StageTolerance, substepTolerance, initialDist))
    End Sub


    ' optional variable used to endudre that all the temporary input or ouput files are stored in the same space
    Public Sub addAnalysisUrl(analurl, outputurl)
        analysisUrl = analurl
        Me.outputUrl = outputurl
    End Sub

#End Region

#Region "Preprocessing subroutines"

    ' calculate the shape functions for each suitable element
    Public Sub preprocessingSubroutines()

        ' ReNumbering sets NinactiveDofs, so NfreeDofs can only be taken after it.
        Call parametrizeConstants()
        Call ShapeFunctionCalculation2D()
        Call ReNumbering()
        NfreeDofs = NDofs - NinactiveDofs
    End Sub

    'calculation of the derivatives of the shape functions in global coordinates ensoport the Jacobian to solve the Izaxoparametric transformation of the shape functions
    Public Sub ShapeFunctionCalculation2D()
        For i As Integer = 0 To elements.Count - 1


            If (elements(i).hasShapeFunctions = True) Then

                ' UBound gives the last index, so nnodes is one less than the node count and the
                ' arrays below hold exactly one slot per node.
                Dim nnodes As Integer = UBound(elements(i).nodesId, 1)

                Dim ex(nnodes) As Double
                Dim ey(nnodes) As Double

                For j As Integer = 0 To nnodes
                    ex(j) = Nodes(elements(i).nodesId(j) - 1).x
                    ey(j) = Nodes(elements(i).nodesId(j) - 1).y
                Next
                elements(i).calculateShapeFunction(ex, ey)
            End If
        Next

    End Sub


    'renumbering of the dofs, an indirect addresing is done instead of reassigning the nodeid to the nodes
    'the correspondance between the ititial numebering of ecah dof and the reordering is stored in the mappingscheme vector
    'mapping scheme in->out : ex MappingScheme(13)=2  means that the 14 dof of the initial enumeraion as it is imported becomes the 3rd dof for the solver
    'ex 2 : MappingSchemeInv(1)=4 means that the second dof for the solver is the fifth ofthe import original file
    Public Sub ReNumbering()


        '-------------------------------------
        'the elements that differ with each stage are the inactive modelparts, the forces and the displacement restrains from nodes
        '----------------------


        Dim InactiveDofs(NDofs - 1) As Boolean
        ' Both maps hold one entry per dof of the whole model, so every node must be added before
        ' renumbering, and they are rebuilt on every call.
        MappingScheme = New Integer(NDofs - 1) {}
        MappingSchemeInv = New Integer(NDofs - 1) {}
        Dim tempcounter1, tempcounter2 As Integer
        tempcounter1 = 0
        tempcounter2 = 0


        'inactive dofs are those that are constrained
        ' firstly asign inactive constrained and store them
        For i As Integer = 0 To RestrainedNodes.Count - 1
            For j As Integer = 0 To Nodes(RestrainedNodes(i)).numDof - 1
                ' initialDof is 1-based, so the node's first dof sits at initialDof - 1.
                InactiveDofs(Nodes(RestrainedNodes(i)).initialDof - 1 + j) = Nodes(RestrainedNodes(i)).Restrains(j)
            Next j
        Next i

        'after the inactive assignation the constrained dofs change constantly thats why different variable with same value are used
        NinactiveDofs = NconstrainedDofs

        'assign inactive nodes / each stage because they differ
        For i As Integer = 0 To FemStages(currentStage).DeactivateNodes.Count - 1
            For j As Integer = 0 To Nodes(FemStages(currentStage).DeactivateNodes(i) - 1).numDof - 1
                If (InactiveDofs(Nodes(FemStages(currentStage).DeactivateNodes(i) - 1).initialDof - 1 + j) = False) Then
                    NinactiveDofs += 1
                End If
                InactiveDofs(Nodes(FemStages(currentStage).DeactivateNodes(i) - 1).initialDof - 1 + j) = True
            Next j
        Next

        'check for imposed displacements
        For i As Integer = 0 To FemStages(currentStage).imposedDisplacements.Count - 1
            Dim disp = FemStages(currentStage).imposedDisplacements(i)
            ' ndof is 1-based like nodeid, so both are shifted by one.
            If InactiveDofs(Nodes(disp.nodeid - 1).initialDof - 1 + disp.ndof - 1) = False Then
                NinactiveDofs += 1
            End If
            InactiveDofs(Nodes(disp.nodeid - 1).initialDof - 1 + disp.ndof - 1) = True
        Next

        'check for equal dofs
        For i As Integer = 0 To FemStages(currentStage).equalDofs.Count - 1

            ' Slave dofs become inactive for this stage; only their master dofs stay in the
            ' system.
            For j As Integer = 0 To FemStages(currentStage).equalDofs(i).NumberOfDOFs - 1
                If (InactiveDofs(Nodes(FemStages(currentStage).equalDofs(i).SlaveNodeId - 1).initialDof - 1 + j) = False) Then
                    NinactiveDofs += 1
                End If
                InactiveDofs(Nodes(FemStages(currentStage).equalDofs(i).SlaveNodeId - 1).initialDof - 1 + j) = True

            Next j
        Next

        'Grouping of degrees of freedom, position on top free dofs
        For i As Integer = 0 To NDofs - 1
            If (InactiveDofs(i) = False) Then
                MappingScheme(i) = tempcounter1
                MappingSchemeInv(tempcounter1) = i
                tempcounter1 += 1
            Else

                ' Inactive dofs follow the free ones, from index NDofs - NinactiveDofs. With NDofs
                ' = 6 and dofs 1 and 4 inactive, dofs 0, 2, 3, 5 map to 0 to 3, and 1, 4 map to 4,
                ' 5. NinactiveDofs must equal the number of True flags, or these slots clash with
                ' the free ones or run past the array.
                MappingScheme(i) = tempcounter2 + NDofs - NinactiveDofs
                MappingSchemeInv(tempcounter2 + NDofs - NinactiveDofs) = i
                tempcounter2 += 1
            End If
        Next

        SlavingMap = New Integer(NDofs - 1) {}
        For i As Integer = 0 To NDofs - 1
            SlavingMap(i) = -1
        Next
        'get the slave nodes
        ' its a mutli pass procedure
        ' firstlty  create the mapping scheme for the master dofs
        ' secondly do the same for the slave but the mapping is not carried out on nodes but on the intial dofs because some other slaves could have them as masters

        For i As Integer = 0 To FemStages(currentStage).equalDofs.Count - 1
            For j As Integer = 0 To FemStages(currentStage).equalDofs(i).NumberOfDOFs - 1
                ' SlavingMap holds -1 for a dof that is not a slave. If the master is already a
                ' slave from an earlier entry, the new slave takes that entry's master, so chains
                ' resolve through earlier entries only and the order of equalDofs matters.
                If (SlavingMap(Nodes(FemStages(currentStage).equalDofs(i).MasterNodeId - 1).initialDof - 1 + j) = -1) Then
                    SlavingMap(Nodes(FemStages(currentStage).equalDofs(i).SlaveNodeId - 1).initialDof - 1 + j) = Nodes(FemStages(currentStage).equalDofs(i).MasterNodeId - 1).initialDof - 1 + j
                Else
                    SlavingMap(Nodes(FemStages(currentStage).equalDofs(i).SlaveNodeId - 1).initialDof - 1 + j) = SlavingMap(Nodes(FemStages(currentStage).equalDofs(i).MasterNodeId - 1).initialDof - 1 + j)

                End If

            Next
        Next

    End Sub

    'Renumbering of the degrees of freedom of the flow analysis. Only deals with the first DOF of each node. 

    Public Sub ReNumberingFlow()
        ' These counts are taken from the final flags below, so overlapping or repeated node lists
        ' do not upset the numbering.
        NpwConstrained = 0
        NpwInactive = 0
        Npwfree = 0

        'flag 0 if the dof is left free, 1 if constrained,2 if inactive
        Dim flag(Nodes.Count - 1) As Integer
        MappingSchemeFlow = New Integer(Nodes.Count - 1) {}
        MappingSchemeInvFlow = New Integer(Nodes.Count - 1) {}

        Dim tempcounter0, tempcounter1, tempcounter2 As Integer

        For i As Integer = 0 To FemStages(currentStage).imposeHnodesFlow.Count - 1
            flag(FemStages(currentStage).imposeHnodesFlow(i).NodeId - 1) = 1
        Next i


        ' Deactivation is written after the imposed heads, so an inactive node with an imposed
        ' head ends up inactive.
        For i As Integer = 0 To FemStages(currentStage).DeactivateNodesFlow.Count - 1
            flag(FemStages(currentStage).DeactivateNodesFlow(i) - 1) = 2
        Next i

        For i As Integer = 0 To flag.Count - 1
            If (flag(i) = 0) Then
                Npwfree += 1
            ElseIf (flag(i) = 1) Then
                NpwConstrained += 1
            ElseIf (flag(i) = 2) Then
                NpwInactive += 1
            End If
        Next

        For i As Integer = 0 To Nodes.Count - 1
            If (flag(i) = 0) Then
                MappingSchemeFlow(i) = tempcounter0
                MappingSchemeInvFlow(tempcounter0) = i
                tempcounter0 += 1

            ElseIf (flag(i) = 1) Then

                MappingSchemeFlow(i) = tempcounter1 + Npwfree
                MappingSchemeInvFlow(tempcounter1 + Npwfree) = i
                tempcounter1 += 1
            Else

                MappingSchemeFlow(i) = tempcounter2 + Npwfree + NpwConstrained

                MappingSchemeInvFlow(tempcounter2 + Npwfree + NpwConstrained) = i
                tempcounter2 += 1
            End If
        Next


    End Sub

    Public Sub ReNumberingFlowUnconfined(ByRef watertable As WaterTable)
        'flag 0 if the dof is left free, 1 if constrained,2 if inactive
        Dim flag(Nodes.Count - 1) As Integer
        MappingSchemeFlow = New Integer(Nodes.Count - 1) {}
        MappingSchemeInvFlow = New Integer(Nodes.Count - 1) {}

        Dim tempcounter0, tempcounter1, tempcounter2 As Integer

        For i As Integer = 0 To FemStages(currentStage).imposeHnodesFlow.Count - 1
            flag(FemStages(currentStage).imposeHnodesFlow(i).NodeId - 1) = 1
        Next i


        ' A seepage node below the given water table is treated as a constrained head node, so the
        ' split changes with the water table passed in.
        For i As Integer = 0 To FemStages(currentStage).SeepageNodes.Count - 1
            If (watertable.below(Nodes(FemStages(currentStage).SeepageNodes(i) - 1).x, Nodes(FemStages(currentStage).SeepageNodes(i) - 1).y)) Then
                flag(FemStages(currentStage).SeepageNodes(i) - 1) = 1
            End If
        Next


        For i As Integer = 0 To FemStages(currentStage).DeactivateNodesFlow.Count - 1
            flag(FemStages(currentStage).DeactivateNodesFlow(i) - 1) = 2
        Next i

        ' Here the counts are taken from the final flags, so repeated or overlapping node lists do
        ' not upset the numbering.
        NpwConstrained = 0
        NpwInactive = 0
        Npwfree = 0
        For i As Integer = 0 To flag.Count - 1
            If (flag(i) = 0) Then
                Npwfree += 1
            ElseIf (flag(i) = 1) Then
                NpwConstrained += 1
            ElseIf (flag(i) = 2) Then
                NpwInactive += 1
            End If

        Next

        For i As Integer = 0 To Nodes.Count - 1
            If (flag(i) = 0) Then
                MappingSchemeFlow(i) = tempcounter0
                MappingSchemeInvFlow(tempcounter0) = i
                tempcounter0 += 1

            ElseIf (flag(i) = 1) Then

                MappingSchemeFlow(i) = tempcounter1 + Npwfree
                MappingSchemeInvFlow(tempcounter1 + Npwfree) = i
                tempcounter1 += 1
            Else

                MappingSchemeFlow(i) = tempcounter2 + Npwfree + NpwConstrained

                MappingSchemeInvFlow(tempcounter2 + Npwfree + NpwConstrained) = i
                tempcounter2 += 1
            End If
        Next


    End Sub


    Public Sub ReNumberingConsolidation()
        ' Same rule as the flow numbering: the imposed and deactivated lists must be disjoint and
        ' free of repeats.
        NconsolConstrained = FemStages(currentStage).imposeDPnodesCons.Count
        NconsolInactive = FemStages(currentStage).DeactivateNodesCons.Count
        Nconsolfree = Nodes.Count - NconsolConstrained - NconsolInactive

        'flag 0 if the dof is left free, 1 if constrained,2 if inactive
        Dim flag(Nodes.Count - 1) As Integer
        MappingSchemeConsol = New Integer(Nodes.Count - 1) {}
        MappingSchemeInvConsol = New Integer(Nodes.Count - 1) {}

        Dim tempcounter0, tempcounter1, tempcounter2 As Integer

        For i As Integer = 0 To FemStages(currentStage).imposeDPnodesCons.Count - 1
            flag(FemStages(currentStage).imposeDPnodesCons(i).NodeId - 1) = 1
        Next i


        For i As Integer = 0 To FemStages(currentStage).DeactivateNodesCons.Count - 1
            flag(FemStages(currentStage).DeactivateNodesCons(i) - 1) = 2
        Next i

        For i As Integer = 0 To Nodes.Count - 1
            If (flag(i) = 0) Then
                MappingSchemeConsol(i) = tempcounter0
                MappingSchemeInvConsol(tempcounter0) = i
                tempcounter0 += 1

            ElseIf (flag(i) = 1) Then

                MappingSchemeConsol(i) = tempcounter1 + Nconsolfree
                MappingSchemeInvConsol(tempcounter1 + Nconsolfree) = i
                tempcounter1 += 1
            Else

                MappingSchemeConsol(i) = tempcounter2 + Nconsolfree + NconsolConstrained

                MappingSchemeInvConsol(tempcounter2 + Nconsolfree + NconsolConstrained) = i
                tempcounter2 += 1
            End If
        Next

    End Sub
    Public Function getInitialNumberingDOF(ByVal renumberedDOFid As Integer)
        Return MappingSchemeInv(renumberedDOFid)
    End Function
    Public Function getInitialNumberingDOFflow(ByVal renumberedDOFid As Integer)
        Return MappingSchemeInvFlow(renumberedDOFid)
    End Function
    Public Function getInitialNumberingDOFConsol(ByVal renumberedDOFid As Integer)
        Return MappingSchemeInvConsol(renumberedDOFid)
    End Function

    ''' <summary>
    ''' Flow dofs are one per node, so the initial number is the node index. Returns a string, or 0
    ''' if the number matches no node.
    ''' </summary>
    Public Function RenumberedDOFtoNodeDOFflow(ByVal renumberedDOFid As Integer)
        Dim initNumb As Integer = getInitialNumberingDOFflow(renumberedDOFid)
        Dim temp As Integer = 0
        For i As Integer = 0 To Nodes.Count - 1

            If temp = initNumb Then
                Return "node " & (i + 1) & "direction"

            End If
            temp += 1
        Next
        Return 0

    End Function
    Public Function RenumberedDOFtoNodeDOFConsol(ByVal renumberedDOFid As Integer)
        Dim initNumb As Integer = getInitialNumberingDOFConsol(renumberedDOFid)
        Dim temp As Integer = 0
        For i As Integer = 0 To Nodes.Count - 1

            If temp = initNumb Then
                Return "node " & (i + 1)
            End If
            temp += 1
        Next
        Return 0

    End Function
    ''' <summary>
    ''' Walks the nodes in order adding up numDof, which assumes initial dof numbers run
    ''' consecutively node by node. Returns a string, or 0 if nothing matches.
    ''' </summary>
    Public Function RenumberedDOFtoNodeDOF(ByVal renumberedDOFid As Integer)

        'gets the numbering of the dof as it is imported into the solver
        Dim initNumb As Integer = getInitialNumberingDOF(renumberedDOFid)

        Dim temp As Integer = 0
        For i As Integer = 0 To Nodes.Count - 1
            For j As Integer = 0 To Nodes(i).numDof - 1
                If temp = initNumb Then
                    Return "node " & i + 1 & "direction" & j + 1

                End If
                temp += 1
            Next
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Returns a 1-based {node, direction} pair, or 0 when no dof matches, so callers must check
    ''' the type.
    ''' </summary>
    Public Function RenumberedDOFtoNodeDOFlist(ByVal renumberedDOFid As Integer)

        'gets the numbering of the dof as it is imported into the solver
        Dim initNumb As Integer = getInitialNumberingDOF(renumberedDOFid)

        Dim temp As Integer = 0
        For i As Integer = 0 To Nodes.Count - 1
            For j As Integer = 0 To Nodes(i).numDof - 1
                If temp = initNumb Then
                    Return {i + 1, j + 1}

                End If
                temp += 1
            Next
        Next
        Return 0
    End Function



    ''' <summary>
    ''' Returns the 1-based node id, or 0 when no dof matches.
    ''' </summary>
    Public Function RenumberedDOFtoNode(ByVal renumberedDOFid As Integer)

        'gets the numbering of the dof as it is imported into the solver
        Dim initNumb As Integer = getInitialNumberingDOF(renumberedDOFid)

        Dim temp As Integer = 0
        For i As Integer = 0 To Nodes.Count - 1
            For j As Integer = 0 To Nodes(i).numDof - 1
                If temp = initNumb Then
                    Return i + 1
                End If
                temp += 1
            Next
        Next
        Return 0
    End Function

#End Region

#Region "solution Methodologies"


    'Multistagea analysis
    Public Function RunMultistageAnalysis() As Integer

        'flag to dete if there is failure
        Dim fail As Boolean = False

        For i As Integer = 0 To FemStages.Count - 1

            ' The stage has to be updated before preprocessing, because renumbering reads
            ' currentStage rather than i.
            Call StageUpdate(i)
            Call preprocessingSubroutines()

            ' With runonlyflow set every stage is flow only, whatever its AnalysisType.
            If (runonlyflow = True) Then
                Call run_onlyFlow_analysis(i, fail)
                GoTo JumpHere
            End If


            ' An AnalysisType outside 0 to 3 runs nothing and the stage counts as passed.
            Select Case FemStages(i).AnalysisType

                Case 0
                    Call run_plastic_analysis(i, fail)

                Case 1
                    Call run_consolidation_analysis(i, fail, FemStages(i).dt_cons, FemStages(i).nsteps_cons)

                Case 2
                    Call run_dynamic_analysis(i, fail, FemStages(i).dt_dyn, FemStages(i).nsteps_dyn)

                Case 3
                    Call run_StrengthReduction_analysis(i, fail)

            End Select

JumpHere:
            'in case of analysis failure the analysis is discontinued and the stage in which the failure accured is returned
            If (fail = True) Then
                Return i
            End If
            ' analysiscurrentstage only grows, by one per successful stage, and is never reset
            ' here.
            analysiscurrentstage += 1
        Next

        Return -1
    End Function

    'GW only analysis any type of gw (pore pressure field needs to be calculated to proceed)
    Public Sub run_onlyFlow_analysis(ByRef i As Integer, ByRef FailedToConverge As Boolean)

        'flux through model boundaries are calculated
        Dim TempFlux As Object

        ' A FlowAnalysisType other than 1 or 2 computes no pore pressure field.
        Select Case FemStages(i).FlowAnalysisType
            Case 1
                ReNumberingFlow()
                TempFlux = SolveSteadyFlowProblem()
            Case 2
                SolveUnconfinedSteadyFlowProblem()
        End Select


        ' a dummy edge displacement vector is passed because sometimes dof can be restrained (valid only for plastic consolidation analysis)
        Dim dispb(NDofs - 1) As Double
        'update output displacement arrays

        OutPutDisp(dispb, currentStage)
        ' updated stress output arrays, this function need to be moved to a post processing
        outPutStress(i)
        ' update output reactions (calculate support reactions)
        outputReactions(i)
        ' update yielding output
        outPutYielding(i)
        'update state of elements
        outPutState(i)

    End Sub


    Public Sub run_plastic_analysis(ByRef i As Integer, ByRef FailedToConverge As Boolean)

        'flux through model boundaries are calculated
        Dim TempFlux As Object

        'calculating pwf and nodal flow 
        Select Case FemStages(i).FlowAnalysisType
            Case 1
                ReNumberingFlow()
                TempFlux = SolveSteadyFlowProblem()
                ' heads that are not numbers (a soil without permeability) fail the stage
                If CType(TempFlux, Double()).Any(Function(h) Double.IsNaN(h)) Then
                    ConsoleWrite("Flow analysis failed: the heads are not numbers (check the permeabilities).")
                    FailedToConverge = True
                    Exit Sub
                End If
            Case 2
                SolveUnconfinedSteadyFlowProblem()
        End Select

        ' calculate total displacement field due to plastic analysis
        SolveStaticProblem(0, FailedToConverge)

        ' updated stress output arrays, this function need to be moved to a post processing
        outPutStress(i)
        ' update output reactions (calculate support reactions)
        outputReactions(i)
        ' update yielding output
        outPutYielding(i)
        'update state of elements
        outPutState(i)
    End Sub


    'Generalized consolidation analysis
    Public Sub run_consolidation_analysis(ByRef i As Integer, ByRef FailedToConverge As Boolean, ByVal dt As Double, ByVal nsteps As Integer)


        Dim TempFlux As Object

        Select Case FemStages(i).FlowAnalysisType
            ' The pore pressure field is solved before the static step in every analysis type, so
            ' the static step runs with this stage's flow results.
            Case 1
                ReNumberingFlow()
                TempFlux = SolveSteadyFlowProblem()
            Case 2
                SolveUnconfinedSteadyFlowProblem()
        End Select

        SolveStaticProblem(0, FailedToConverge)
        If (FailedToConverge = False) Then

            ' Consolidation dofs are numbered only after the static step converges; on failure the
            ' outputs below are still written.
            ReNumberingConsolidation()
            ' do consolidation analysis for all suitable stages.
            SolveConsolidationProblem(0, FailedToConverge, dt, nsteps)


        End If
        ' updated stress output arrays
        outPutStress(i)
        ' update output reactions (calculate support reactions)
        outputReactions(i)
        ' update yielding output
        outPutYielding(i)
        'update state of elements
        outPutState(i)


    End Sub

    'Generalized dynamic analysis
    Public Sub run_dynamic_analysis(ByRef i As Integer, ByRef FailedToConverge As Boolean, ByVal dt As Double, ByVal nsteps As Integer)


        Dim TempFlux As Object

        Select Case FemStages(i).FlowAnalysisType
            Case 1
                ReNumberingFlow()
                TempFlux = SolveSteadyFlowProblem()
            Case 2
                SolveUnconfinedSteadyFlowProblem()
        End Select

        SolveStaticProblem(0, FailedToConverge)

        ' On a failed static step the dynamic step is skipped, but the outputs are still written.
        If (FailedToConverge = False) Then

            ' do dynamic analysis
            SolveDynamicProblem(0, FailedToConverge, dt, nsteps)

        End If
        ' updated stress output arrays
        outPutStress(i)
        ' update output reactions (calculate support reactions)
        outputReactions(i)
        ' update yielding output
        outPutYielding(i)
        'update state of elements
        outPutState(i)


    End Sub


    'Strength reduction analysis
    Public Sub run_StrengthReduction_analysis(ByRef i As Integer, ByRef FailedToConverge As Boolean)


        Dim TempFlux As Object

        Select Case FemStages(i).FlowAnalysisType
            Case 1
                ReNumberingFlow()
                TempFlux = SolveSteadyFlowProblem()
            Case 2
                SolveUnconfinedSteadyFlowProblem()
        End Select

        SolveStaticProblem(0, FailedToConverge)
        ' Strength reduction starts from the converged static state and is skipped when that state
        ' fails.
        If FailedToConverge = False Then


            SolveStrengthReductionProblem(0, FailedToConverge)
        End If


        outPutStress(i)
        ' update output reactions (calculate support reactions)
        outputReactions(i)
        ' update yielding output
        outPutYielding(i)

        'update state of elements
        outPutState(i)

    End Sub


    ' pre stres all those element that has been stressed and activated from previous analysis
    Public Sub PrestressValuesUpdate(ByVal stageId As Integer)

        ' PrestressedValues is matched to PrestressedEles by index. Elements that are switched off
        ' are skipped and their values are ignored.
        For i As Integer = 0 To FemStages(stageId).PrestressedEles.Count - 1
            If (elements(FemStages(stageId).PrestressedEles(i) - 1).isElementOn = True) Then

                ' inform the elements that they are prestressed
                elements(FemStages(stageId).PrestressedEles(i) - 1).changeInstalationStage(True)

                ' give the prestress values to the elements
                elements(FemStages(stageId).PrestressedEles(i) - 1).changeprestressedForce(FemStages(stageId).PrestressedValues(i))

            End If

        Next

    End Sub

#End Region

End Class
