Imports FEMengine.Solvers
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double
Partial Public Class FemSolver

    ' Dofs and free dofs

    'Mapping variables


    ''' <summary>
    ''' Assembles stiffness and residual from active elements and solves when the residual norm
    ''' exceeds SolverAcceptanceTolerance. The increment, after the line search, is added to du.
    ''' Element matrices come from calculateStiffnessForceElastic when SolverAlgorithm is 1 and
    ''' calculateStiffnessForce otherwise (algorithm 2 falls back here with the tangent). MATrow and
    ''' MATval hold one index list and one value list per renumbered free dof.
    ''' </summary>
    Sub dynamicStorageCSRassemblyLSS(ByRef du() As Double, ByRef loadvector() As Double,
                                  ByRef tolerance As Double, SolverAcceptanceTolerance As Double)
        Dim el As Integer
        Dim i, j As Integer

        Dim ndof As Integer
        Dim nnodes As Integer
        Dim elementdofs As Integer
        Dim nodedofs As Integer

        ' start LSS

        'shared nodes coefficent
        Dim LSScoeff As Double = 1.0
        ' This local shadows the field StartTime, so createGlobalF, which resets the field during
        ' the line search, does not disturb the timings taken here.
        Dim StartTime As Date = Now

        'Lists for setting up the stiffness matrix
        Dim MATrow(NfreeDofs - 1) As List(Of Integer)
        Dim MATval(NfreeDofs - 1) As List(Of Double)
        Dim VECf(NfreeDofs - 1) As Double
        For ir = 0 To MATrow.Length - 1
            MATrow(ir) = New List(Of Integer)
            MATval(ir) = New List(Of Double)
        Next


        StartTime = Now
        For el = 0 To elements.Count - 1
            If elements(el).isElementOn Then
                'current degrees of freedom
                ndof = elements(el).NumDofs
                nnodes = elements(el).NumNodes

                'total dofs per element
                elementdofs = ndof * nnodes

                'elements degrees of freedom idices (and slaves)
                Dim MappedNodes(elementdofs - 1) As Integer
                Dim eldu As DenseMatrix = DenseMatrix.Create(elementdofs, 1, 0)

                For i = 0 To elements(el).NumNodes - 1
                    'initial dof position of the node
                    nodedofs = Nodes(elements(el).nodesId(i) - 1).initialDof - 1

                    'copy the dofs to the local vector of total degrees
                    For j = 0 To ndof - 1
                        ' Element dofs are stored node by node, with node i's dof j at slot ndof *
                        ' i + j. With 2 dofs per node, the second node's first dof is slot 2. Node
                        ' ids and initialDof are 1-based, hence the - 1 terms.
                        MappedNodes(ndof * i + j) = MappingScheme(nodedofs + j)
                        'displacement of the node
                        eldu(ndof * i + j, 0) = du(nodedofs + j)
                    Next
                Next


                ' set slaves
                For i = 0 To elementdofs - 1
                    ' SlavingMap is indexed by original dof and holds -1 or the master's original
                    ' dof, while MappedNodes holds renumbered indices. So the index is mapped
                    ' back, looked up, and mapped forward again, and slave stiffness and force
                    ' land on the master's row and column.
                    If SlavingMap(MappingSchemeInv(MappedNodes(i))) <> -1 Then MappedNodes(i) = MappingScheme(SlavingMap(MappingSchemeInv(MappedNodes(i))))
                Next


                'create the local stiffness matrix assuming that it will be stored in the MATrow and MATval 
                Dim locstiffness As DenseMatrix = DenseMatrix.Create(elementdofs, elementdofs, 0)
                Dim locforce As DenseMatrix = DenseMatrix.Create(elementdofs, 1, 0)    'Vector f
                If SolverAlgorithm = 1 Then

                    elements(el).calculateStiffnessForceElastic(eldu, locstiffness, locforce)

                Else

                    elements(el).calculateStiffnessForce(eldu, locstiffness, locforce)

                End If

                ' assemble the local stiffness matrix to the global stiffness matrix
                'row is the idx (mind the reverse stiffness storage, from csr to csc)
                For i = 0 To elementdofs - 1
                    ' Renumbered indices at or above NfreeDofs are fixed dofs. They get neither a
                    ' row, a column nor a force entry.
                    If MappedNodes(i) < NfreeDofs Then  'do not consider ficed boundaries

                        For j = 0 To elementdofs - 1
                            If MappedNodes(j) < NfreeDofs Then  'do not consider ficed boundaries
                                'adding to MAT lists
                                MATrow(MappedNodes(i)).Add(MappedNodes(j))
                                ' locstiffness(j, i) is stored under list i, so each global list
                                ' receives the transposed element entries.
                                MATval(MappedNodes(i)).Add(locstiffness(j, i)) 'mind reversing the assemble

                            End If

                        Next
                        'update global tempvector
                        VECf(MappedNodes(i)) += locforce(i, 0)
                    End If
                Next
            End If
        Next
        TimeAssembly = Now.Subtract(StartTime).TotalSeconds


        ''''dynamic MATRIX CREATION
        StartTime = Now

        'appending the loadvector to the out of balance forces
        For i = 0 To NfreeDofs - 1
            ' With LSScoeff at 1 this is the plain out-of-balance force, load minus internal
            ' force, for free dofs only.
            VECf(i) = LSScoeff * (loadvector(i) - VECf(i))
        Next

        tolerance = 0.0
        For i = 0 To NfreeDofs - 1
            tolerance += VECf(i) ^ 2
        Next
        ' Euclidean norm of the residual, returned through tolerance. The line search below
        ' compares against this value.
        tolerance = Math.Sqrt(tolerance)

        ' At or below the acceptance value no solve is done; instead, active elements call update.
        ' A NaN tolerance takes the solve branch, so no element commits a NaN state.
        If Not tolerance <= SolverAcceptanceTolerance Then

            'mind SUPERLU input does not need the zero diag entries
            Dim NNZ As Integer = 0
            For k = 1 To NfreeDofs
                NNZ += MATrow(k - 1).Count
            Next



            Dim xa(NfreeDofs) As Integer    'row idx
            Dim Av(NNZ - 1) As Integer      'column index
            Dim Vs(NNZ - 1) As Double       'value

            Dim k1 As Integer
            Dim a As Integer
            Dim rowval As Double

            For ir = 0 To NfreeDofs - 1
                ' Insertion sort of each row by column index, moving values in step so each value
                ' stays with its column.
                For ic = 1 To MATrow(ir).Count - 1
                    k1 = MATrow(ir)(ic)
                    rowval = MATval(ir)(ic)
                    a = ic - 1
                    While a >= 0 AndAlso MATrow(ir)(a) > k1
                        MATrow(ir)(a + 1) = MATrow(ir)(a)
                        MATval(ir)(a + 1) = MATval(ir)(a)
                        a -= 1
                    End While
                    MATrow(ir)(a + 1) = k1
                    MATval(ir)(a + 1) = rowval
                Next ic
            Next ir

            'check for missing diagonals
            Dim diag_idx As Integer = -1
            For ir = 0 To NfreeDofs - 1
                ' An empty row means no active element contributes stiffness to that dof. The
                ' message names its node and dof.
                If MATrow(ir).Count = 0 Then
                    MsgBox(RenumberedDOFtoNodeDOF(ir))
                    xa(ir + 1) = diag_idx + 1
                    Continue For
                End If
                'Sets to system matrix (vector per vector)
                diag_idx += 1

                Av(diag_idx) = MATrow(ir)(0)
                Vs(diag_idx) = MATval(ir)(0)
                For ic = 1 To MATrow(ir).Count - 1
                    ' The row is sorted, so repeated column indices are adjacent and are summed
                    ' into one entry. Example: columns 4, 2, 4 with values 1, 5, 3 sort to 2, 4, 4
                    ' and are stored as columns 2 and 4 with values 5 and 4.
                    If MATrow(ir)(ic) = MATrow(ir)(ic - 1) Then
                        Vs(diag_idx) += MATval(ir)(ic)
                        Continue For
                    End If

                    diag_idx += 1
                    Av(diag_idx) = MATrow(ir)(ic)
                    Vs(diag_idx) = MATval(ir)(ic)
                Next
                ' xa(ir + 1) is the running count of merged entries, so row ir occupies Av and Vs
                ' from xa(ir) to xa(ir + 1) - 1. xa(0) stays 0 from the array allocation.
                xa(ir + 1) = diag_idx + 1
            Next ir


            ' After merging, NNZ is the real entry count passed to the solver.
            NNZ = xa(xa.Count - 1)
            TimeMatrixCreation = Now.Subtract(StartTime).TotalSeconds

            'call SuperLU solver
            StartTime = Now

            'tu duvector 3d DOFs
            Dim duTotal(NDofs - 1) As Double
            Dim duSolved(NDofs - 1) As Double
            Dim duRed(NfreeDofs - 1) As Double

            For i = 0 To NfreeDofs - 1
                duRed(i) = VECf(i)
            Next

            ' duRed enters holding the residual and is read back afterwards as the solved
            ' increment in renumbered order.
            SuperLUsolve(Vs, duRed, Av, xa, NNZ, NfreeDofs)

            'write free du to arrays AND extend DOF to slaved ones
            For i = 0 To NfreeDofs - 1
                ' duSolved is indexed by original dof. Fixed dofs are never written here and keep
                ' a zero increment.
                duSolved(MappingSchemeInv(i)) = duRed(i)
            Next

            TimeSolver = Now.Subtract(StartTime).TotalSeconds

            StartTime = Now

            For i = 0 To NDofs - 1
                'check for slaves!
                If SlavingMap(i) <> -1 Then
                    ' A slaved dof takes the increment of its master, so tied dofs move together.
                    duTotal(i) += duSolved(SlavingMap(i))
                Else : duTotal(i) += duSolved(i)
                End If
            Next

            Dim LSSbeta As Double = 1.0
            Dim toleranceLS As Double

            For iLS = 1 To 20

                'Scale the displacement increment by LSS beta
                For iLSs = 0 To duTotal.GetUpperBound(0)
                    ' Each try rebuilds the increment from duSolved, so the applied fractions of
                    ' the solved increment are 1, 0.5, 0.25 and so on.
                    duTotal(iLSs) = LSSbeta * duSolved(If(SlavingMap(iLSs) <> -1, SlavingMap(iLSs), iLSs))
                Next

                Dim utotalLS(NDofs - 1) As Double
                For iTot = 0 To duTotal.GetUpperBound(0)
                    ' The trial state is the incoming du plus the scaled increment. du itself is
                    ' not changed inside the loop.
                    utotalLS(iTot) = du(iTot) + duTotal(iTot)
                Next
                'reevaluate forces in newton rahpson
                createGlobalF(utotalLS, VECf)

                For i = 0 To NfreeDofs - 1
                    VECf(i) = LSScoeff * (loadvector(i) - VECf(i))
                Next

                toleranceLS = 0.0
                For i = 0 To NfreeDofs - 1
                    toleranceLS += VECf(i) ^ 2
                Next
                toleranceLS = Math.Sqrt(toleranceLS)

                ' A try is accepted when its residual norm does not exceed the norm before the
                ' solve. If all 20 tries fail, the increment from the last try is still added to
                ' du below.
                If toleranceLS <= tolerance Then
                    'LSS gives an estimation of the increment
                    Exit For
                Else : LSSbeta /= 2
                End If
            Next

            'du is the only output, we need to update the previous substep

            For j = 0 To NDofs - 1
                ' du leaves this method as the updated total, not as the increment alone.
                du(j) += duTotal(j)
            Next


            Timescaling = Now.Subtract(StartTime).TotalSeconds


        Else
            For el = 0 To elements.Count - 1
                If elements(el).isElementOn Then
                    elements(el).update()
                End If
            Next
        End If

        Timescaling = Timescaling
        TimeSolver = TimeSolver
        TimeAssembly = TimeAssembly
        TimeMatrixCreation = TimeMatrixCreation
    End Sub

    ''' <summary>
    ''' Same assembly and solve as the line-search variant, but always with calculateStiffnessForce
    ''' whatever SolverAlgorithm holds. There is no line search, and the solved increment goes
    ''' straight into du. It also collects nodes whose residual exceeds tol.
    ''' </summary>
    Sub dynamicStorageCSRassemblyFAIL(ByRef du() As Double, ByRef loadvector() As Double,
                                  ByRef tolerance As Double, SolverAcceptanceTolerance As Double, ByRef ListFailNodes As List(Of Integer), ByVal tol As Double)

        Dim el As Integer
        Dim i, j As Integer

        Dim elementdofs As Integer

        Dim MATrow(NfreeDofs - 1) As List(Of Integer)
        Dim MATval(NfreeDofs - 1) As List(Of Double)
        Dim VECf(NfreeDofs - 1) As Double
        For ir = 0 To MATrow.Length - 1
            MATrow(ir) = New List(Of Integer)
            MATval(ir) = New List(Of Double)
        Next


        For el = 0 To elements.Count - 1
            If elements(el).isElementOn Then
                'total dofs per element
                elementdofs = elements(el).NumDofs * elements(el).NumNodes

                'elements degrees of freedom idices (and slaves)
                Dim MappedNodes(elementdofs - 1) As Integer
                Dim eldu As DenseMatrix = DenseMatrix.Create(elementdofs, 1, 0)

                For i = 0 To elements(el).NumNodes - 1
                    'copy the dofs to the local vector of total degrees
                    For j = 0 To elements(el).NumDofs - 1
                        MappedNodes(elements(el).NumDofs * i + j) = MappingScheme(Nodes(elements(el).nodesId(i) - 1).initialDof - 1 + j)
                        'displacement of the node
                        eldu(elements(el).NumDofs * i + j, 0) = du(Nodes(elements(el).nodesId(i) - 1).initialDof - 1 + j)
                    Next
                Next


                ' set slaves
                For i = 0 To elementdofs - 1
                    If SlavingMap(MappingSchemeInv(MappedNodes(i))) <> -1 Then MappedNodes(i) = MappingScheme(SlavingMap(MappingSchemeInv(MappedNodes(i))))
                Next


                'create the local stiffness matrix assuming that it will be stored in the MATrow and MATval 
                Dim locstiffness As DenseMatrix = DenseMatrix.Create(elementdofs, elementdofs, 0)
                Dim locforce As DenseMatrix = DenseMatrix.Create(elementdofs, 1, 0)    'Vector f
                elements(el).calculateStiffnessForce(eldu, locstiffness, locforce)

                ' assemble the local stiffness matrix to the global stiffness matrix
                'row is the idx (mind the reverse stiffness storage, from csr to csc)
                For i = 0 To elementdofs - 1
                    If MappedNodes(i) < NfreeDofs Then  'do not consider ficed boundaries

                        For j = 0 To elementdofs - 1
                            If MappedNodes(j) < NfreeDofs Then  'do not consider ficed boundaries

                                'adding to MAT lists
                                MATrow(MappedNodes(i)).Add(MappedNodes(j))
                                MATval(MappedNodes(i)).Add(locstiffness(j, i)) 'mind reversing the assemble

                            End If

                        Next

                        'update global tempvector
                        VECf(MappedNodes(i)) += locforce(i, 0)
                    End If

                Next

            End If
        Next

        For i = 0 To NfreeDofs - 1
            VECf(i) = loadvector(i) - VECf(i)
            ' Checked per dof, so a node with several out-of-balance dofs is added once for each.
            ' The list is appended to, never cleared here.
            If Math.Abs(VECf(i)) > tol Then ListFailNodes.Add(RenumberedDOFtoNode(i))
        Next
        'VECf is now the out of balance forces

        tolerance = 0.0
        For i = 0 To NfreeDofs - 1
            tolerance += VECf(i) ^ 2
        Next
        tolerance = Math.Sqrt(tolerance)


        If tolerance > SolverAcceptanceTolerance Then
            'mind SUPERLU input does not need the zero diag entries
            Dim NNZ As Integer = 0
            For k = 1 To NfreeDofs
                NNZ += MATrow(k - 1).Count
            Next
            Dim xa(NfreeDofs) As Integer    'row idx
            Dim Av(NNZ - 1) As Integer      'column index
            Dim Vs(NNZ - 1) As Double       'value

            Dim k1 As Integer
            Dim a As Integer
            Dim rowval As Double

            For ir = 0 To NfreeDofs - 1
                For ic = 1 To MATrow(ir).Count - 1
                    k1 = MATrow(ir)(ic)
                    rowval = MATval(ir)(ic)
                    a = ic - 1
                    While a >= 0 AndAlso MATrow(ir)(a) > k1
                        MATrow(ir)(a + 1) = MATrow(ir)(a)
                        MATval(ir)(a + 1) = MATval(ir)(a)
                        a -= 1
                    End While
                    MATrow(ir)(a + 1) = k1
                    MATval(ir)(a + 1) = rowval
                Next ic
            Next ir

            'check for missing diagonals
            Dim diag_idx As Integer = -1
            For ir = 0 To NfreeDofs - 1
                If MATrow(ir).Count = 0 Then
                    MsgBox(RenumberedDOFtoNodeDOF(ir))
                    xa(ir + 1) = diag_idx + 1
                    Continue For
                End If
                'Sets to system matrix (vector per vector)
                diag_idx += 1

                Av(diag_idx) = MATrow(ir)(0)
                Vs(diag_idx) = MATval(ir)(0)
                For ic = 1 To MATrow(ir).Count - 1
                    If MATrow(ir)(ic) = MATrow(ir)(ic - 1) Then
                        Vs(diag_idx) += MATval(ir)(ic)
                        Continue For
                    End If

                    diag_idx += 1
                    Av(diag_idx) = MATrow(ir)(ic)
                    Vs(diag_idx) = MATval(ir)(ic)
                Next
                xa(ir + 1) = diag_idx + 1
            Next ir

            NNZ = xa(xa.Count - 1)

            'call SuperLU solver
            Dim duTotal(NDofs - 1) As Double
            Dim duRed(NfreeDofs - 1) As Double

            For i = 0 To NfreeDofs - 1
                duRed(i) = VECf(i)
            Next

            SuperLUsolve(Vs, duRed, Av, xa, NNZ, NfreeDofs)

            For i = 0 To NfreeDofs - 1
                duTotal(MappingSchemeInv(i)) = duRed(i)
            Next

            For j = 0 To NDofs - 1
                If SlavingMap(j) <> -1 Then
                    du(j) += duTotal(SlavingMap(j))
                Else : du(j) += duTotal(j)
                End If
            Next

        Else
            For el = 0 To elements.Count - 1
                If elements(el).isElementOn Then
                    elements(el).update()
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' creates the global force vector based on the stresses arising from the velocity field and returns the reordered fi vector
    ''' </summary>
    Sub createGlobalF(ByRef du() As Double, ByRef b() As Double)
        StartTime = Now

        Dim ndof As Integer
        Dim nnodes As Integer
        Dim elementdofs As Integer
        Dim nodedofs As Integer

        'erase forces

        For i = 0 To NfreeDofs - 1
            ' Only the first NfreeDofs entries are cleared and filled, so b must hold at least
            ' that many.
            b(i) = 0
        Next

        For el = 0 To elements.Count - 1
            If elements(el).isElementOn Then
                'current degrees of freedom
                ndof = elements(el).NumDofs
                nnodes = elements(el).NumNodes

                'total dofs per element
                elementdofs = ndof * nnodes

                'elements degrees of freedom idices (and slaves)
                Dim MappedNodes(elementdofs - 1) As Integer
                Dim eldu As DenseMatrix = DenseMatrix.Create(elementdofs, 1, 0)

                For i = 0 To nnodes - 1
                    'initial dof position of the node
                    nodedofs = Nodes(elements(el).nodesId(i) - 1).initialDof - 1

                    'copy the dofs to the local vector of total degrees
                    For j = 0 To ndof - 1
                        MappedNodes(ndof * i + j) = MappingScheme(nodedofs + j)
                        eldu(ndof * i + j, 0) = du(nodedofs + j)
                    Next


                Next

                ' set slaves
                For i = 0 To elementdofs - 1
                    If SlavingMap(MappingSchemeInv(MappedNodes(i))) <> -1 Then MappedNodes(i) = MappingScheme(SlavingMap(MappingSchemeInv(MappedNodes(i))))
                Next


                Dim locforce As DenseMatrix = DenseMatrix.Create(elementdofs, 1, 0)    'Vector f

                elements(el).calculateForce(eldu, locforce)


                ' assemble the local force vector to the global force vector
                For i = 0 To elementdofs - 1
                    If MappedNodes(i) < NfreeDofs Then
                        'update global tempvector
                        b(MappedNodes(i)) += locforce(i, 0)
                    End If

                Next

            End If
        Next
    End Sub

    Sub set_prestress_coefficients(substep As Double)

        For el = 0 To elements.Count - 1
            If elements(el).isElementOn Then
                elements(el).SubstepCoeffcicient(substep)
            End If
        Next
    End Sub

    Sub Apply_imposedStressStates(substep As Double)

        For el = 0 To elements.Count - 1
            If elements(el).isElementOn Then
                If elements(el).hasImposeStressState Then
                    elements(el).ImposeStressState(substep)
                End If
            End If
        Next
    End Sub

    Sub Apply_imposedDisplacement(ByRef du() As Double, substep As Double)
        'For each imposed displacement within the stage
        For i = 0 To FemStages(currentStage).imposedDisplacements.Count - 1
            'The dof
            Dim dof As Integer = FemStages(currentStage).imposedDisplacements(i).ndof - 1
            ' The imposed value is overwritten, not added, and scales with substep: substep 0.25
            ' and dudisp 0.04 give 0.01. ndof and nodeid are 1-based.
            du(Nodes(FemStages(currentStage).imposedDisplacements(i).nodeid - 1).initialDof - 1 + dof) = substep * FemStages(currentStage).imposedDisplacements(i).dudisp

        Next
    End Sub

    Sub finalizeEQDOF_imposedDisplacement(ByRef du() As Double)
        'For each imposed displacement within the stage
        For i = 0 To FemStages(currentStage).imposedDisplacements.Count - 1
            'The dof
            Dim dof As Integer = FemStages(currentStage).imposedDisplacements(i).ndof - 1
            ' Every slaved dof whose master is the imposed dof gets the full dudisp, not a substep
            ' fraction. All dofs are scanned once per imposed displacement.
            For j = 0 To SlavingMap.Count - 1
                If SlavingMap(j) <> -1 Then
                    If SlavingMap(j) = Nodes(FemStages(currentStage).imposedDisplacements(i).nodeid - 1).initialDof - 1 + dof Then
                        du(j) = FemStages(currentStage).imposedDisplacements(i).dudisp
                    End If
                End If

            Next
        Next

    End Sub

    ''' <summary>
    ''' Residual norm of du against stepload over free dofs. currentInternal is overwritten with the
    ''' internal forces.
    ''' </summary>
    Function du_error(ByRef du() As Double, ByRef stepload() As Double, ByRef currentInternal() As Double) As Double

        createGlobalF(du, currentInternal)
        Dim errorDu As Double

        For i = 0 To NfreeDofs - 1
            errorDu += (stepload(i) - currentInternal(i)) ^ 2
        Next

        Return Math.Sqrt(errorDu)
    End Function

    Sub linesearch_DU_init(ByRef du() As Double, ByRef currentInternal() As Double, ByRef stepload As Double(), ByRef errorDuzero As Double)
        Dim dum As Integer = du.GetUpperBound(0)
        Dim errorDucalc As Double = 0.0
        ' Each pass shrinks every entry of du, imposed dofs included, by a further 30 percent.
        ' After k passes du is 0.7^k of its input, about 0.028 after all 10. It stops at the first
        ' pass whose error is strictly below errorDuzero.
        For times = 1 To 10
            For j = 0 To dum
                du(j) = du(j) * 0.7
            Next
            'Check if it is reducing the error (done only for begining)
            createGlobalF(du, currentInternal)

            errorDucalc = 0.0
            For i = 0 To NfreeDofs - 1
                errorDucalc += (stepload(i) - currentInternal(i)) ^ 2
            Next
            errorDucalc = Math.Sqrt(errorDucalc)

            If errorDucalc < errorDuzero Then
                'du already calculated so just stop
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the first number on each line of x.txt in outputUrl to duIt. Line k belongs to
    ''' renumbered dof k - 1, which MappingSchemeInv turns into the original dof. The text is
    ''' converted to Double implicitly, so it follows the current culture's number format.
    ''' </summary>
    Sub readDU(ByRef duIt() As Double)

        Dim i As Integer
        Dim url As String
        url = outputUrl
        Dim sr As New IO.StreamReader(url & "\x.txt")
        While Not (sr.EndOfStream)
            i += 1
            Dim myArray() As String

            'Assign it into a string() array, by splitting a string at each space or tab character.
            myArray = sr.ReadLine.Split(New String() {" ", Chr(9)}, StringSplitOptions.RemoveEmptyEntries)

            duIt(MappingSchemeInv(i - 1)) += myArray(0)
        End While
        sr.Dispose()
    End Sub

    ''' <summary>
    ''' Same file and format as readDU, but lines map through MappingSchemeInvFlow into HIt.
    ''' </summary>
    Sub readH(ByRef HIt() As Double)

        Dim i As Integer
        Dim url As String
        url = outputUrl
        Dim sr As New IO.StreamReader(url & "\x.txt")
        While Not (sr.EndOfStream)
            i += 1
            Dim myArray() As String

            'Assign it into a string() array, by splitting a string at each space or tab character.
            myArray = sr.ReadLine.Split(New String() {" ", Chr(9)}, StringSplitOptions.RemoveEmptyEntries)

            HIt(MappingSchemeInvFlow(i - 1)) += myArray(0)
        End While
        sr.Dispose()
    End Sub


    'Assembles the global stiffness (Ke) at the initial configuration (thus regardless of the current F) xa Av Vs returns the number of NZZ neccessary
    Sub assemble_initial_stiffness(ByRef xa() As Integer, ByRef Av() As Integer, ByRef Vs() As Double, ByRef NNZ As Integer)
        'Solver

        Dim tvalue As Double


        'Lists for setting up the stiffness matrix
        Dim MATrow(NfreeDofs - 1) As List(Of Integer)
        Dim MATval(NfreeDofs - 1) As List(Of Double)
        For ir = 0 To MATrow.Length - 1
            MATrow(ir) = New List(Of Integer)
            MATval(ir) = New List(Of Double)
        Next


        For el = 0 To elements.Count - 1
            If elements(el).isElementOn Then
                'current degrees of freedom
                Dim ndof As Integer = elements(el).NumDofs
                Dim nnodes As Integer = elements(el).NumNodes

                'total dofs per element
                Dim elementdofs As Integer = ndof * nnodes

                'elements degrees of freedom idices (and slaves)
                Dim MappedNodes(elementdofs - 1) As Integer


                For i = 0 To elements(el).NumNodes - 1
                    'initial dof position of the node
                    Dim nodedofs As Integer = Nodes(elements(el).nodesId(i) - 1).initialDof - 1

                    'copy the dofs to the local vector of total degrees
                    For j = 0 To ndof - 1
                        MappedNodes(ndof * i + j) = MappingScheme(nodedofs + j)
                    Next


                Next

                ' set slaves
                For i = 0 To elementdofs - 1
                    If SlavingMap(MappingSchemeInv(MappedNodes(i))) <> -1 Then MappedNodes(i) = MappingScheme(SlavingMap(MappingSchemeInv(MappedNodes(i))))
                Next


                'create the local stiffness matrix assuming that it will be stored in the MATrow and MATval 
                Dim locstiffness As DenseMatrix = DenseMatrix.Create(elementdofs, elementdofs, 0)

                ' Only the elastic stiffness is used; no displacement is passed and no force is
                ' assembled.
                elements(el).calculateStiffnessElastic(locstiffness)


                ' assemble the local stiffness matrix to the global stiffness matrix
                'row is the idx (mind the reverse stiffness storage, from csr to csc)
                For i = 0 To elementdofs - 1
                    If MappedNodes(i) < NfreeDofs Then  'do not consider ficed boundaries

                        For j = 0 To elementdofs - 1
                            If MappedNodes(j) < NfreeDofs Then  'do not consider ficed boundaries

                                MATrow(MappedNodes(i)).Add(MappedNodes(j))
                                MATval(MappedNodes(i)).Add(locstiffness(j, i)) 'mind reversing the assemble

                            End If

                        Next

                    End If
                Next
            End If
        Next

        'Getting the Dims
        NNZ = 0
        For k = 1 To NfreeDofs
            NNZ += MATrow(k - 1).Count
        Next



        ' ReDim replaces the caller's arrays. Av and Vs keep the pre-merge length, so callers must
        ' use only the first NNZ entries, with NNZ reset at the end to the merged count.
        ReDim xa(NfreeDofs), Av(NNZ - 1), Vs(NNZ - 1)

        'local variables
        Dim k1 As Integer
        Dim a As Integer


        For ir = 0 To NfreeDofs - 1
            For ic = 1 To MATrow(ir).Count - 1
                k1 = MATrow(ir)(ic)
                tvalue = MATval(ir)(ic)

                a = ic - 1
                While a >= 0 AndAlso MATrow(ir)(a) > k1
                    MATrow(ir)(a + 1) = MATrow(ir)(a)
                    MATval(ir)(a + 1) = MATval(ir)(a)

                    a = a - 1
                End While

                MATrow(ir)(a + 1) = k1
                MATval(ir)(a + 1) = tvalue
            Next ic
        Next ir

        'check for missing diagonals
        Dim idx As Integer = -1
        For i = 0 To NfreeDofs - 1
            If MATrow(i).Count = 0 Then
                MsgBox(RenumberedDOFtoNodeDOF(i))
                xa(i + 1) = idx + 1
                Continue For
            End If
            'Sets to system matrix (vector per vector)
            idx += 1

            Av(idx) = MATrow(i)(0)
            Vs(idx) = MATval(i)(0)

            For j = 1 To MATrow(i).Count - 1
                If MATrow(i)(j) = MATrow(i)(j - 1) Then
                    Vs(idx) += MATval(i)(j)
                    Continue For
                End If

                idx += 1
                Av(idx) = MATrow(i)(j)
                Vs(idx) = MATval(i)(j)


            Next

            xa(i + 1) = idx + 1
        Next

        NNZ = xa(xa.Count - 1)
    End Sub

End Class
