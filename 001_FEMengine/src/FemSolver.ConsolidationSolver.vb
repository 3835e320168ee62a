' Runs a staged consolidation analysis by finite elements. Nodal, stage and element loads are
' gathered into one load vector over the renumbered free degrees of freedom, and the stage is then
' advanced over equal time steps. Each step iterates: it adds the pore-pressure coupling term and
' hands assembly, solution and the residual norm to a consolidation routine, until the norm drops
' below the threshold, more than 60 iterations pass, or the norm is NaN. MappingScheme maps
' original DOF indices to renumbered ones with free DOFs first (below NfreeDofs), MappingSchemeInv
' reverses it, and SlavingMap (-1 for none) redirects a slaved DOF to its master before anything
' is stored.
Option Strict Off
Imports System.Math
Imports MathNet.Numerics.LinearAlgebra.Double
Imports MathNet.Numerics.LinearAlgebra
Imports System.Runtime.InteropServices
Partial Public Class FemSolver

    ''' <summary>
    ''' Builds the tangent stiffness over free DOFs in compressed row form: xa holds row start
    ''' pointers (xa(0) stays 0), Av holds column indices, Vs holds values, and NNZ is the final
    ''' count. Each row is first gathered as an unsorted list with repeated columns, then sorted and
    ''' merged.
    ''' </summary>
    Sub assemble_tangent_stiffness(ByRef du() As Double, ByRef xa() As Integer, ByRef Av() As Integer, ByRef Vs() As Double, ByRef NNZ As Integer)
        Dim e_i, e_j, NumElDofs, NumElnodes As Integer
        Dim LocalNodaldofId, globalDofId As Integer
        ' One list per free renumbered row; entries from several elements on the same column stay
        ' separate until the merge below.
        Dim listcol(NfreeDofs - 1) As List(Of Integer)
        Dim listval(NfreeDofs - 1) As List(Of Double)
        Dim rini(NfreeDofs - 1) As Double
        Dim s_col As Integer
        Dim s_val As Double
        Dim a, b As Integer
        For i = 0 To listcol.Length - 1
            listcol(i) = New List(Of Integer)
            listval(i) = New List(Of Double)
        Next

        For k = 0 To elements.Count - 1
            If elements(k).isElementOn = True Then
                NumElDofs = elements(k).NumDofs
                NumElnodes = elements(k).NumNodes
                Dim TotalDofs As Integer = NumElDofs * NumElnodes

                Dim dofs(TotalDofs - 1) As Integer
                Dim eldu As DenseMatrix = DenseMatrix.Create(TotalDofs, 1, 0)

                For i = 0 To elements(k).NumNodes - 1
                    ' Both nodesId and initialDof are 1-based, hence the -1. A node's DOFs are
                    ' consecutive from there, and component j of node i sits at NumElDofs * i + j.
                    LocalNodaldofId = Nodes(elements(k).nodesId(i) - 1).initialDof - 1
                    For j = 0 To NumElDofs - 1
                        dofs(NumElDofs * i + j) = MappingScheme(LocalNodaldofId + j)
                        eldu(NumElDofs * i + j, 0) = du(LocalNodaldofId + j)
                    Next

                Next

                For r = 0 To TotalDofs - 1
                    ' A slaved DOF is replaced by its master's renumbered index, so its terms land
                    ' on the master's row and column.
                    If Not SlavingMap(MappingSchemeInv(dofs(r))) = -1 Then
                        dofs(r) = MappingScheme(SlavingMap(MappingSchemeInv(dofs(r))))
                    End If
                Next

                Dim Ktan As DenseMatrix = DenseMatrix.Create(TotalDofs, TotalDofs, 0)
                Dim localf As DenseMatrix = DenseMatrix.Create(TotalDofs, 1, 0)
                ' Ktan is computed from the element increment eldu; localf is filled too but not
                ' read here.
                elements(k).calculateStiffnessForce(eldu, Ktan, localf)
                For i = 0 To TotalDofs - 1
                    ' Only pairs where both DOFs are free are kept; constrained DOFs (renumbered
                    ' at NfreeDofs or above) have no equation.
                    If dofs(i) < NfreeDofs Then
                        For j = 0 To TotalDofs - 1
                            If dofs(j) < NfreeDofs Then
                                listcol(dofs(i)).Add(dofs(j))
                                ' Row dofs(i) receives Ktan(j, i), so the element matrix is read
                                ' column by column.
                                listval(dofs(i)).Add(Ktan(j, i))
                            End If
                        Next
                    End If
                Next
            End If
        Next
        ' This raw count includes duplicates, so Av and Vs are sized as an upper bound and entries
        ' past the merged NNZ stay unused.
        NNZ = 0
        For i = 1 To NfreeDofs
            NNZ = NNZ + listcol(i - 1).Count
        Next
        ReDim xa(NfreeDofs)
        ReDim Av(NNZ - 1)
        ReDim Vs(NNZ - 1)

        For i = 0 To NfreeDofs - 1
            ' Insertion sort by column index, with each value moving together with its column. For
            ' columns [5, 2]: 5 shifts right to give [5, 5], the loop runs out with a = -1, and 2
            ' is written at position 0, giving [2, 5]. An equal column stops the shift, so
            ' duplicates keep their order.
            For j = 1 To listcol(i).Count - 1
                s_col = listcol(i)(j)
                s_val = listval(i)(j)
                'Insert value in the right place
                For a = j - 1 To 0 Step -1
                    If (listcol(i)(a) <= s_col) Then Exit For
                    listcol(i)(a + 1) = listcol(i)(a)
                    listval(i)(a + 1) = listval(i)(a)
                Next
                listcol(i)(a + 1) = s_col
                listval(i)(a + 1) = s_val
            Next
        Next

        ' b is the index of the last merged entry written, running continuously across all rows.
        b = -1
        For i = 0 To NfreeDofs - 1
            If listcol(i).Count = 0 Then
                ' A row with no entries is reported through a message box showing the node DOF
                ' from RenumberedDOFtoNodeDOF.
                MsgBox(RenumberedDOFtoNodeDOF(i))
            End If
            b = b + 1
            Av(b) = listcol(i)(0)
            Vs(b) = listval(i)(0)
            For j = 1 To listcol(i).Count - 1
                ' Sorting puts duplicates next to each other, so they are summed into one slot.
                ' For example, columns [1, 3, 3] with values [x, y, z] give Av entries 1 and 3
                ' with Vs entries x and y + z.
                If (listcol(i)(j) = listcol(i)(j - 1)) Then
                    Vs(b) = Vs(b) + listval(i)(j)
                Else
                    b = b + 1
                    Av(b) = listcol(i)(j)
                    Vs(b) = listval(i)(j)
                End If
            Next
            ' One past the last entry of row i, which is the start of row i + 1.
            xa(i + 1) = b + 1
        Next
        ' The merged count replaces the raw count.
        NNZ = xa(xa.Count - 1)
    End Sub
    ''' <summary>
    ''' Overwrites b with loadvector minus b, the out-of-balance residual, and returns its Euclidean
    ''' norm; residual entries 3 and 4 give 5.
    ''' </summary>
    Function assemble_b_tol(ByRef loadvector() As Double, ByRef b() As Double) As Double
        For i = 0 To NfreeDofs - 1
            b(i) = loadvector(i) - b(i)
        Next
        assemble_b_tol = 0
        For i = 0 To NfreeDofs - 1
            assemble_b_tol = assemble_b_tol + b(i) ^ 2
        Next
        assemble_b_tol = Sqrt(assemble_b_tol)
    End Function
    Sub solve_step(ByRef du() As Double, ByRef b() As Double, ByRef Av() As Integer, ByRef xa() As Integer, ByRef Vs() As Double, ByVal NNZ As Integer)

        ' a_d and supa_d start at zero, so constrained DOFs, which have no row in the system, get
        ' a zero increment.
        Dim a_d(NDofs - 1) As Double
        Dim supa_d(NDofs - 1) As Double
        ' The free part is copied so the caller's b is untouched; bfree is read back as the
        ' solution after SuperLUsolve.
        Dim bfree(NfreeDofs - 1) As Double
        For i = 0 To NfreeDofs - 1
            bfree(i) = b(i)
        Next
        Solvers.SuperLUsolve(Vs, bfree, Av, xa, NNZ, NfreeDofs)
        For i = 0 To NfreeDofs - 1
            ' Moves the solution from renumbered order back to original DOF order.
            supa_d(MappingSchemeInv(i)) = bfree(i)
        Next
        'renumber the solution  to include the solved unknowns and the slave solutions
        For i = 0 To NDofs - 1
            ' A slaved DOF takes its master's increment.
            If Not SlavingMap(i) = -1 Then
                a_d(i) = a_d(i) + supa_d(SlavingMap(i))
            Else
                a_d(i) = a_d(i) + supa_d(i)
            End If
        Next
        For i = 0 To NDofs - 1
            ' Added into du, so repeated calls build up the total increment.
            du(i) += a_d(i)
        Next
    End Sub
    ''' <summary>
    ''' Same direct solve as solve_step, but the solution is left in renumbered free order in
    ''' rvector, with no mapping back and no slave expansion.
    ''' </summary>
    Sub solve_step_Krylov(ByRef rvector As DenseVector, ByRef b() As Double, ByRef Av() As Integer, ByRef xa() As Integer, ByRef Vs() As Double, ByVal NNZ As Integer)

        Dim a_d(NDofs - 1) As Double
        Dim supa_d(NDofs - 1) As Double
        Dim bfree(NfreeDofs - 1) As Double
        For i = 0 To NfreeDofs - 1
            bfree(i) = b(i)
        Next
        Solvers.SuperLUsolve(Vs, bfree, Av, xa, NNZ, NfreeDofs)
        For i = 0 To NfreeDofs - 1
            rvector(i) = bfree(i)
        Next
    End Sub
    ''' <summary>
    ''' Calls update only on active elements; inactive ones are left as they are.
    ''' </summary>
    Sub update_all_elements()
        For i = 0 To elements.Count - 1
            If elements(i).isElementOn Then
                elements(i).update()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Gathers the stage's total load, then runs the time stepping. du starts at zero, so the
    ''' displacement passed to OutPutDisp is the change over this stage only.
    ''' </summary>
    Sub SolveConsolidationProblem(ByRef loadpatternid As Integer, ByRef FailedToconverge As Boolean, ByVal dt As Double, ByVal Nsteps As Integer)

        ConsoleWrite("Stage:  " & currentStage - 1 & " Consolidation analysis initiation ...")

        Dim p_vector(NfreeDofs - 1) As Double
        Dim du(NDofs - 1) As Double
        Dim k, ind As Integer
        For lp = 0 To loadPatterns(loadpatternid).nodeloads.Count - 1
            For nvec = 0 To loadPatterns(loadpatternid).nodeloads(lp).S.Count - 1
                ' Load components are taken consecutively from the node's first DOF; a slaved
                ' component is redirected to its master before renumbering.
                If Not SlavingMap(Nodes(loadPatterns(loadpatternid).nodeloads(lp).nodeId - 1).initialDof - 1 + nvec) = -1 Then
                    ind = MappingScheme(SlavingMap(Nodes(loadPatterns(loadpatternid).nodeloads(lp).nodeId - 1).initialDof - 1 + nvec))
                Else
                    ind = MappingScheme(Nodes(loadPatterns(loadpatternid).nodeloads(lp).nodeId - 1).initialDof - 1 + nvec)
                End If
                ' Loads on constrained DOFs are dropped because those DOFs carry no equation.
                If ind <= NfreeDofs - 1 Then
                    p_vector(ind) = p_vector(ind) + loadPatterns(loadpatternid).nodeloads(lp).S(nvec)
                End If
            Next
        Next


        'stage loads
        For lp = 0 To FemStages(currentStage).PointLoads.Count - 1
            For nvec = 0 To FemStages(currentStage).PointLoads(lp).S.Count - 1
                Dim dof = MappingScheme(Nodes(FemStages(currentStage).PointLoads(lp).nodeId - 1).initialDof - 1 + nvec)
                ' Same slave redirection as above, looked up through MappingSchemeInv on the
                ' renumbered index.
                If Not SlavingMap(MappingSchemeInv(dof)) = -1 Then
                    dof = MappingScheme(SlavingMap(MappingSchemeInv(dof)))
                End If
                If dof <= NfreeDofs - 1 Then
                    p_vector(dof) = p_vector(dof) + FemStages(currentStage).PointLoads(lp).S(nvec)
                End If
            Next
        Next

        'element loads
        Dim eldu As DenseMatrix
        For ie = 0 To elements.Count - 1
            If elements(ie).isElementOn = True Then
                If elements(ie).hasBodyForce Then
                    ' eldu is reused to hold the element's nodal load vector, laid out node by
                    ' node with NumDofs components each, as in assembly.
                    eldu = elements(ie).getBodyForce


                    For i = 0 To elements(ie).NumNodes - 1
                        For j = 0 To elements(ie).NumDofs - 1
                            Dim dof = MappingScheme(Nodes(elements(ie).nodesId(i) - 1).initialDof - 1 + j)
                            If Not SlavingMap(MappingSchemeInv(dof)) = -1 Then
                                dof = MappingScheme(SlavingMap(MappingSchemeInv(dof)))
                            End If
                            If (dof < NfreeDofs) Then
                                p_vector(dof) = p_vector(dof) + eldu(elements(ie).NumDofs * i + j, 0)
                            End If
                        Next
                    Next
                End If

                ' Distributed loads are added the same way as body forces, and an element may have
                ' both.
                If elements(ie).hasDistributedLoad Then
                    eldu = elements(ie).getDistributedLoad

                    For i = 0 To elements(ie).NumNodes - 1
                        For j = 0 To elements(ie).NumDofs - 1
                            Dim dof = MappingScheme(Nodes(elements(ie).nodesId(i) - 1).initialDof - 1 + j)
                            If Not SlavingMap(MappingSchemeInv(dof)) = -1 Then
                                dof = MappingScheme(SlavingMap(MappingSchemeInv(dof)))
                            End If
                            If (dof < NfreeDofs) Then
                                p_vector(dof) = p_vector(dof) + eldu(elements(ie).NumDofs * i + j, 0)
                            End If
                        Next
                    Next
                End If
            End If
        Next

        'stage solve       
        stageSolverConsolidation(du, p_vector, FailedToconverge, dt, Nsteps)
        OutPutDisp(du, currentStage)
    End Sub
    ''' <summary>
    ''' Solver is utilizing Newton-Raphson method to solve nonlinear system.
    ''' </summary>
    ''' <param name="u">Nodal values solution</param>
    ''' <param name="loadvector">Stage incremental load vector</param>
    ''' <param name="FailedToconverge">Is true when stage failed to converge.</param>
    ''' <remarks>
    ''' Please note here that a stage can have many steps in it and that they
    ''' can be controlled by using equal time Steps. 
    '''</remarks>

    Sub stageSolverConsolidation(ByRef u() As Double, ByRef loadvector() As Double, ByRef FailedToconverge As Boolean, ByVal dt As Double, ByVal N As Double)

        Dim NDofs1 As Integer = Me.NDofs
        Dim du(NDofs1 - 1) As Double
        Dim u_old(u.GetUpperBound(0)) As Double
        Dim loadvector_old(loadvector.GetUpperBound(0)) As Double
        ' Pore-pressure unknowns cover all consolidation DOFs, whether free, constrained or
        ' inactive; Pexcess, Qo and dpexcess are indexed over this full set.
        Dim NexcessDofs As Integer = Nconsolfree + NconsolConstrained + NconsolInactive
        Dim Pexcess(NexcessDofs - 1) As Double
        Dim Tolerance As Double
        ' With a denominator of 1, convergence is tested against SubstepingTolerance directly.
        Dim tolden As Double = 1
        Dim Qo(NexcessDofs - 1) As Double
        calculateQoInitial(Qo)
        ' Runs N equal steps of length dt; t is passed as ts so the step routine can tell the
        ' first step from later ones.
        For t = 1 To N
            Dim dusub(NDofs1 - 1) As Double
            Dim dpexcess(NexcessDofs - 1) As Double
            ' Reset to a large value so the iteration loop runs at least once in every step.
            Tolerance = 100000.0
            tangent_solve_step_Consolidation(Qo, dusub, dpexcess, dt, t, loadvector, Pexcess, Tolerance, tolden, FailedToconverge)

            ' On failure, this step's increments are discarded and later steps are skipped, but
            ' the pressures accumulated so far are still passed to updatePexcess.
            If FailedToconverge Then
                Exit For
            End If
            For i = 0 To NDofs1 - 1
                u(i) = u(i) + dusub(i)
            Next
            For i = 0 To NexcessDofs - 1
                Pexcess(i) += dpexcess(i)
            Next
        Next

        ' The final excess pressures are handed on once, after all steps.
        updatePexcess(Pexcess)

    End Sub
    ''' <summary>
    ''' Builds the internal force vector over free DOFs from du, with the same DOF gathering and
    ''' slave redirection as assemble_tangent_stiffness, but elements supply forces only, through
    ''' calculateForceConsol.
    ''' </summary>
    Sub createGlobalF_consolidation(ByRef du() As Double, ByRef b() As Double)
        StartTime = Now()
        Dim k, NumElDofs, NumElnodes As Integer
        Dim LocalNodaldofId As Integer
        ' Zeroed first because element contributions are added on top.
        For i = 0 To NfreeDofs - 1
            b(i) = 0
        Next
        For k = 0 To elements.Count - 1
            If elements(k).isElementOn = True Then
                NumElDofs = elements(k).NumDofs
                NumElnodes = elements(k).NumNodes

                Dim TotalDofs As Integer = NumElDofs * NumElnodes
                Dim dofs(TotalDofs - 1) As Integer
                Dim eldu As DenseMatrix = DenseMatrix.Create(TotalDofs, 1, 0)


                For i = 0 To NumElnodes - 1
                    LocalNodaldofId = Nodes(elements(k).nodesId(i) - 1).initialDof - 1
                    For j = 0 To NumElDofs - 1
                        dofs(NumElDofs * i + j) = MappingScheme(LocalNodaldofId + j)
                        eldu(NumElDofs * i + j, 0) = du(LocalNodaldofId + j)
                    Next

                Next

                For r = 0 To TotalDofs - 1
                    If Not SlavingMap(MappingSchemeInv(dofs(r))) = -1 Then
                        dofs(r) = MappingScheme(SlavingMap(MappingSchemeInv(dofs(r))))
                    End If
                Next
                Dim localf As DenseMatrix = DenseMatrix.Create(TotalDofs, 1, 0)

                elements(k).calculateForceConsol(eldu, localf)

                For i = 0 To TotalDofs - 1
                    ' Forces on constrained DOFs are dropped.
                    If dofs(i) < NfreeDofs Then
                        b(dofs(i)) = b(dofs(i)) + localf(i, 0)
                    End If
                Next

            End If

        Next

    End Sub
    ''' <summary>
    ''' FailedToconverge is a Double here. With Option Strict Off, the caller's Boolean is converted
    ''' in and back out, so the -1 written on failure returns as True.
    ''' </summary>
    Sub tangent_solve_step_Consolidation(ByRef qo() As Double, ByRef du() As Double, ByRef dp() As Double, ByRef dt As Double, ByRef ts As Double, ByRef loadvector() As Double, ByRef po() As Double, ByRef tolerance As Double, ByRef RelativeTolDenominator As Double, ByRef FailedToconverge As Double)
        Dim du_substep_norm As New List(Of Double)

        Dim count As Integer = 0
        ' maxIter is the last index of the pressure increment dp, not an iteration limit; the H, S
        ' and L triplet arrays are sized from it before being filled.
        Dim maxIter As Integer = dp.GetUpperBound(0)
        Dim hrow(maxIter) As Integer
        Dim hcol(maxIter) As Integer
        Dim Hval(maxIter) As Integer
        Dim hvalue(maxIter) As Double
        calculateHmatrix(hrow, hcol, Hval, hvalue)
        Dim srow(maxIter) As Double
        Dim scol(maxIter) As Double
        Dim sval(maxIter) As Double
        calculateSmatrix(srow, scol, sval)

        Dim lrow(maxIter) As Integer
        Dim lcol(maxIter) As Integer
        Dim lval(maxIter) As Double
        calculateLmatrix(lrow, lcol, lval)

        Dim Gp(maxIter) As Double
        ' From the second step on, Gp starts as the flow term computed from the pressures at the
        ' start of the step, po; on the first step it stays zero.
        If ts > 1 Then calculateQo(Gp, po, hrow, hcol, hvalue)


        For s = 0 To maxIter
            ' Adds the initial flow term and scales by the step length. For dt = 2, Gp(s) = 0.5
            ' and qo(s) = 1, the result is 3; on the first step Gp = dt * qo.
            Gp(s) = dt * (Gp(s) + qo(s))
        Next

        Dim CompStage As Boolean = True
        Do While tolerance >= SubstepingTolerance * RelativeTolDenominator
            Dim du_noL(NfreeDofs - 1) As Double

            ' L triplets map a pressure column (through MappingSchemeInvConsol) to a free
            ' displacement row and are applied to the total pressure po + dp. This is recomputed
            ' every iteration because dp changes.
            For j = 0 To lval.GetUpperBound(0)

                du_noL(lrow(j)) = du_noL(lrow(j)) + lval(j) * (dp(MappingSchemeInvConsol(lcol(j))) + po(MappingSchemeInvConsol(lcol(j))))

            Next

            ' Assembles and solves the coupled system, updating du, dp and tolerance; CompStage is
            ' True only on the first iteration of a step.
            dynamicStorageCSRassemblyLSS_consolidation(du_noL, du, dp, loadvector, Gp, dt, tolerance, SubstepingTolerance * RelativeTolDenominator, CompStage, hcol, Hval, hvalue, lrow, lcol, lval)

            count += 1
            du_substep_norm.Add(tolerance)

            If tolerance < SubstepingTolerance * RelativeTolDenominator Then
                ConsoleWrite("timestep t= " & ts * dt & " days  Converged at " & count & " iterations.")
                Return
            End If
            CompStage = False

            ' More than 60 iterations or a NaN norm ends the step as failed, and active elements
            ' are updated before returning.
            If count > 60 Or Double.IsNaN(tolerance) Then
                ConsoleWrite("Stage failed to Converge after " & count & " iterations, with tolerance:" & tolerance / RelativeTolDenominator)
                For k = 0 To elements.Count - 1
                    If elements(k).isElementOn Then elements(k).update()
                Next

                FailedToconverge = -1
                Return
            End If
        Loop

    End Sub

End Class
