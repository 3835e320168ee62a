' Runs a staged static finite-element analysis. StageUpdate copies a stage's tolerances and calls
' elementUpdate, which resets every element and then applies that stage's activations, loads and
' material changes. SolveStaticProblem builds the external load vector over the free dofs and
' passes it to stageSolver. stageSolver applies the load in proportional substeps, iterating with
' tangent, modified or Krylov-accelerated steps. All routines share one dof numbering:
' MappingScheme reorders dofs so free ones come first below NfreeDofs, and SlavingMap redirects
' slaved dofs to their master. StageUpdate must run before SolveStaticProblem, because load
' assembly reads FemStages(currentStage).
Imports System.Math
Imports MathNet.Numerics
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.[Double]
Partial Public Class FemSolver

    ''' <summary>
    ''' Rebuilds each element's per-stage state from scratch, so a stage sees only its own
    ''' deactivations, loads and contractions. The reset loops must run first, because the later
    ''' loops set flags that a reset would otherwise clear. Element ids in every stage list are
    ''' 1-based, hence the -1 on each lookup. The undrained flag, strength changes and material-law
    ''' changes are not undone in this method.
    ''' </summary>
    Sub elementUpdate(stageId As Integer)

        For i As Integer = 0 To elements.Count - 1
            'Activate everything
            elements(i).isElementOn = True
            elements(i).partialdeactivation = False
            elements(i).hasContraction = False
            elements(i).hasImposeStressState = False
            elements(i).partialdeactivationPer = 0.0
        Next

        ' Flow is switched back on for every element that has flow, and the stage's
        ' DeactivateElementsFlow list switches some off again further down.
        For i As Integer = 0 To elements.Count - 1
            'Activate flow for elements with flow
            If elements(i).hasFlow Then elements(i).isElementOnFlow = True
        Next

        ' Old distributed loads are cleared before this stage's trapezoid loads are added, so
        ' loads from different stages never accumulate.
        For i As Integer = 0 To elements.Count - 1
            If elements(i).hasDistributedLoad Then elements(i).clearDistributedLoad()
        Next

        For i As Integer = 0 To elements.Count - 1
            ' Tractions are cleared here before editTraction applies the stage's new ones below,
            ' so the new tractions replace the old ones.
            If elements(i).hasBodyForce Then elements(i).clearBodyForcesandTractions()
        Next

        For j As Integer = 0 To FemStages(stageId).DeactivateElements.Count - 1
            'Deactivate elements at specific loading stage
            elements(FemStages(stageId).DeactivateElements(j) - 1).isElementOn = False
        Next


        ' The element keeps both the partial flag and the deactivation percentage given by the
        ' stage.
        For j As Integer = 0 To FemStages(stageId).PartialDeactivateElements.Count - 1
            'Partially deactivate elements at specific loading stage
            elements(FemStages(stageId).PartialDeactivateElements(j).eleid - 1).partialdeactivation = True
            elements(FemStages(stageId).PartialDeactivateElements(j).eleid - 1).partialdeactivationPer = FemStages(stageId).PartialDeactivateElements(j).deactivationper
        Next

        For j As Integer = 0 To FemStages(stageId).contractions.Count - 1
            ' The stage supplies the target displacement that the contraction works toward.
            elements(FemStages(stageId).contractions(j).eleId - 1).hasContraction = True
            elements(FemStages(stageId).contractions(j).eleId - 1).editContraction(FemStages(stageId).contractions(j).TargetDisp)
        Next

        For j As Integer = 0 To FemStages(stageId).ImposedStressStates.Count - 1
            elements(FemStages(stageId).ImposedStressStates(j).eleid - 1).hasImposeStressState = True
            elements(FemStages(stageId).ImposedStressStates(j).eleid - 1).editImposedStress(FemStages(stageId).ImposedStressStates(j))
        Next

        For j As Integer = 0 To FemStages(stageId).DeactivateElementsFlow.Count - 1
            'Deactivate flow of elements at specific loading stage
            If elements(FemStages(stageId).DeactivateElementsFlow(j) - 1).hasFlow Then elements(FemStages(stageId).DeactivateElementsFlow(j) - 1).isElementOnFlow = False
        Next

        ' This runs after clearBodyForcesandTractions, so the traction set here is the only one
        ' the element holds.
        For j As Integer = 0 To FemStages(stageId).ElementTractionForces.Count - 1
            'update if we have external updated bodyforce for specific element
            elements(FemStages(stageId).ElementTractionForces(j).elementId - 1).editTraction(FemStages(stageId).ElementTractionForces(j))
        Next

        For j As Integer = 0 To FemStages(stageId).trapezoidLoads.Count - 1
            elements(FemStages(stageId).trapezoidLoads(j).elementId - 1).addexternalDistributedLoad(FemStages(stageId).trapezoidLoads(j).Qx1, FemStages(stageId).trapezoidLoads(j).qx2)
        Next

        'turn to undrained all the elements that have materials defined as undrained at this stage
        For j As Integer = 0 To FemStages(stageId).undrainedStatus.Count - 1
            ' Each listed material id is checked against every soil element that has shape
            ' functions. Other elements are skipped even when they share the material id.
            For k As Integer = 0 To elements.Count() - 1
                If elements(k).hasShapeFunctions Then
                    If elements(k).IsSoilElement Then
                        If elements(k).getMATid() = FemStages(stageId).undrainedStatus(j) Then
                            elements(k).undrained = True
                        End If
                    End If
                End If
            Next
        Next

        For j As Integer = 0 To FemStages(stageId).ChangedStrength.Count - 1
            Dim c As Double = FemStages(stageId).ChangedStrength(j).c
            Dim phi As Double = FemStages(stageId).ChangedStrength(j).phi
            Dim psi As Double = FemStages(stageId).ChangedStrength(j).psi
            For k As Integer = 0 To elements.Count() - 1
                If elements(k).hasShapeFunctions Then
                    If elements(k).IsSoilElement Then
                        If elements(k).getMATid() = FemStages(stageId).ChangedStrength(j).MatId Then
                            ' ModifyStrength is called for indices 0, 1 and 2 with the same
                            ' values. Friction and dilation angles arrive in degrees and are
                            ' converted to radians; for example, phi = 30 gives 30 × 2π/360 ≈
                            ' 0.5236.
                            For mm As Integer = 0 To 2
                                elements(k).ModifyStrength(mm, c, phi * 2.0 * PI / 360, psi * 2.0 * PI / 360)
                            Next
                        End If
                    End If
                End If
            Next
        Next

        For j As Integer = 0 To FemStages(stageId).ChangeElementMaterial.Count - 1
            ' Material ids are 1-based like element ids, and the element takes its law from the
            ' shared materials list.
            elements(FemStages(stageId).ChangeElementMaterial(j).EleId - 1).changeMaterialLaw(materials(FemStages(stageId).ChangeElementMaterial(j).MatId - 1))
        Next

        For j As Integer = 0 To FemStages(stageId).BodyForceEx.Count - 1
            ' Setting hasBodyForce is what makes calculateLoadVectorStatic scatter this element's
            ' body force into the load vector.
            elements(FemStages(stageId).BodyForceEx(j).elementId - 1).hasBodyForce = True
            elements(FemStages(stageId).BodyForceEx(j).elementId - 1).editExternalBodyForces(FemStages(stageId).BodyForceEx(j).bodyforceX, FemStages(stageId).BodyForceEx(j).bodyforceZ)
        Next

        For j As Integer = 0 To FemStages(stageId).BodyForceExIntersect.Count - 1
            ' The intersected case also sets the partial body-force flag, and the triangle and
            ' trapezoid components and r1 to r3 are passed through unchanged.
            elements(FemStages(stageId).BodyForceExIntersect(j).elementId - 1).hasBodyForce = True
            elements(FemStages(stageId).BodyForceExIntersect(j).elementId - 1).changeHasPartialBodyforce(True)
            Dim bodyforceXtriang As Double = FemStages(stageId).BodyForceExIntersect(j).bodyforceXtriang
            Dim bodyforceZtriang As Double = FemStages(stageId).BodyForceExIntersect(j).bodyforceZtriang
            Dim bodyforceXtrap As Double = FemStages(stageId).BodyForceExIntersect(j).bodyforceXtrap
            Dim bodyforceZtrap As Double = FemStages(stageId).BodyForceExIntersect(j).bodyforceZtrap
            Dim r1 As Double = FemStages(stageId).BodyForceExIntersect(j).r1
            Dim r2 As Double = FemStages(stageId).BodyForceExIntersect(j).r2
            Dim r3 As Double = FemStages(stageId).BodyForceExIntersect(j).r3
            elements(FemStages(stageId).BodyForceExIntersect(j).elementId - 1).editExternalBodyForcesintersected(bodyforceXtriang, bodyforceZtriang, bodyforceXtrap, bodyforceZtrap, r1, r2, r3)
        Next

    End Sub

    ''' <summary>
    ''' Order matters: currentStage and the tolerances are set first, because SolveStaticProblem
    ''' later reads FemStages(currentStage). SubstepingInitialDist becomes the first substep size in
    ''' stageSolver.
    ''' </summary>
    Sub StageUpdate(stageId As Integer)

        currentStage = stageId
        SolverAcceptanceTolerance = FemStages(stageId).StageTolerance
        SubstepingTolerance = FemStages(stageId).substepTolerance
        SubstepingInitialDist = FemStages(stageId).substepDist
        elementUpdate(stageId)
        PrestressValuesUpdate(stageId)
    End Sub

    ''' <summary>
    ''' Solves one stage by building loads over the free dofs (NfreeDofs long), solving for all dofs
    ''' (NDofs long) and writing the result out. The smallest allowed substep is fixed at 0.0001 of
    ''' the stage load, and stageSolver sets FailedToconverge.
    ''' </summary>
    Public Sub SolveStaticProblem(ByRef loadpatternid As Integer, ByRef FailedToconverge As Boolean)

        ' Stage 0 is reported as greenfield, and later stages are printed one lower; for example,
        ' currentStage 3 prints "Stage: 2".
        If currentStage = 0 Then
            ConsoleWrite("Stage:  Greenfield Conditions analysis initiation ...")
        Else
            ConsoleWrite("Stage:  " + CStr(currentStage - 1) + " analysis initiation ...")
        End If

        ' Both arrays start at zero. calculateLoadVectorStatic only adds into loadvector, so it
        ' relies on this fresh allocation.
        Dim loadvector(NfreeDofs - 1) As Double

        Dim displacements(NDofs - 1) As Double
        Dim DofIndex As Integer

        calculateLoadVectorStatic(loadvector, DofIndex)

        stageSolver(displacements, loadvector, FailedToconverge, 0.0001)  'analysis + rhs assembly
        OutPutDisp(displacements, currentStage)

    End Sub

    ''' <summary>
    ''' Adds the current stage's point loads and the body forces and distributed loads of active
    ''' elements into loadvector, in the reordered numbering. Entries whose index falls at or above
    ''' NfreeDofs are dropped. On return, DofIndex holds only the last point-load index computed.
    ''' </summary>
    Sub calculateLoadVectorStatic(ByRef loadvector() As Double, ByRef DofIndex As Integer)

        Dim eleDofIndex As Integer

        'convert external loadings to 1d vector

        For i As Integer = 0 To FemStages(currentStage).PointLoads.Count - 1
            ' S holds one component per dof of the loaded node. Component k goes to the node's
            ' 1-based initialDof plus k; for example, initialDof 7 with k = 1 reads original index
            ' 7, which MappingScheme turns into the reordered index.
            Dim ssdim As Integer = FemStages(currentStage).PointLoads(i).S.Count - 1
            For k As Integer = 0 To ssdim
                DofIndex = MappingScheme(Nodes(FemStages(currentStage).PointLoads(i).nodeId - 1).initialDof - 1 + k)
                ' A slaved dof hands its load to its master. The index is mapped back to the
                ' original numbering, the master is looked up there, and the result is mapped
                ' forward again.
                If Not SlavingMap(MappingSchemeInv(DofIndex)) = -1 Then
                    DofIndex = MappingScheme(SlavingMap(MappingSchemeInv(DofIndex)))
                End If
                'Only the free dofs get loads; restrained dofs are handled when their reaction forces are calculated
                If DofIndex <= NfreeDofs - 1 Then
                    loadvector(DofIndex) = loadvector(DofIndex) + (FemStages(currentStage).PointLoads(i).S(k))
                End If
            Next
        Next

        'add body forces and distributed loading because half of them serves as external loading
        For j As Integer = 0 To elements.Count - 1
            ' Deactivated elements add no load, whatever their body-force or distributed-load
            ' flags say.
            If elements(j).isElementOn Then
                If elements(j).hasBodyForce Then
                    ' The element vector stacks dofs node by node, so local node nk and dof kk sit
                    ' at row NumDofs*nk + kk. For example, with 2 dofs per node, the third node
                    ' (nk = 2) and dof 1 give row 5.
                    Dim Bforce As DenseMatrix = CType(elements(j).getBodyForce, DenseMatrix)
                    For nk As Integer = 0 To elements(j).NumNodes - 1
                        For kk As Integer = 0 To elements(j).NumDofs - 1
                            eleDofIndex = MappingScheme(Nodes(elements(j).nodesId(nk) - 1).initialDof - 1 + kk)
                            If Not SlavingMap(MappingSchemeInv(eleDofIndex)) = -1 Then
                                eleDofIndex = MappingScheme(SlavingMap(MappingSchemeInv(eleDofIndex)))
                            End If
                            If eleDofIndex < NfreeDofs Then
                                'Only the free dofs are considered in the loadVector becauese the rest of its elements are equal to zero since they represent known values of displacements
                                loadvector(eleDofIndex) = loadvector(eleDofIndex) + Bforce(elements(j).NumDofs * nk + kk, 0)
                            End If
                        Next
                    Next
                End If
                ' This uses the same scatter and slaving as the body forces, applied to the
                ' element's distributed-load vector.
                If elements(j).hasDistributedLoad = True Then
                    Dim DistrLoad As DenseMatrix = CType(elements(j).getDistributedLoad, DenseMatrix)
                    For nk As Integer = 0 To elements(j).NumNodes - 1
                        For kk As Integer = 0 To elements(j).NumDofs - 1
                            eleDofIndex = MappingScheme(Nodes(elements(j).nodesId(nk) - 1).initialDof - 1 + kk)
                            If Not SlavingMap(MappingSchemeInv(eleDofIndex)) = -1 Then
                                eleDofIndex = MappingScheme(SlavingMap(MappingSchemeInv(eleDofIndex)))
                            End If
                            If eleDofIndex < NfreeDofs Then
                                'Only the free dofs are considered in the loadVector becauese the rest of its elements are equal to zero since they represent known values of displacements
                                loadvector(eleDofIndex) = loadvector(eleDofIndex) + DistrLoad(elements(j).NumDofs * nk + kk, 0)
                            End If
                        Next
                    Next
                End If
            End If
        Next


    End Sub

    ''' <summary>
    ''' Applies the stage load proportionally. The factor distancedone rises from 0 to 1 in
    ''' substeps, and each substep is solved iteratively for the increment du, which is added to u
    ''' only after convergence. A failed substep is retried at a quarter of its size until it would
    ''' drop below minsubstep. du carries over between substeps, so each substep starts from the
    ''' previous converged increment. On failure, PercentageFail receives the fraction of load
    ''' reached (0 to 1), not a percentage.
    ''' </summary>
    Sub stageSolver(ByRef u() As Double, ByRef loadvector() As Double, ByRef FailedToconverge As Boolean, ByRef minsubstep As Double, Optional ByRef PercentageFail As Double = 0.0)

        Dim kk As Integer

        kk = NDofs

        Dim du(kk - 1) As Double   'unknown increment
        Dim duprev(kk - 1) As Double
        Dim dutest(kk - 1) As Double

        Dim stepload(u.GetUpperBound(0)) As Double
        Dim tolerance As Double = 100000
        Dim toleranceAll As New List(Of Double)
        Dim distancedone As Double = 0
        Dim distancestep As Double = SubstepingInitialDist
        ' du is still all zeros when createGlobalF fills du0 below, so du0 is the force state
        ' before any of this stage's load is added.
        Dim du0(loadvector.GetUpperBound(0)) As Double  'load vector before any increment
        Dim Dtot(loadvector.GetUpperBound(0)) As Double
        Dim D1(loadvector.GetUpperBound(0)) As Double
        Dim iterationLimit As Integer = 60
        Dim Frozenstep As Boolean = False
        Dim iterations As Integer = 0
        'initialize parameters for proportional loading
        set_prestress_coefficients(0.0)

        'assemble base load vector for initial displacement

        createGlobalF(du, du0)

        'multistep increments till load is applied
        While distancedone < 1.0
            ' The last substep is clipped so the factor ends exactly at 1. For example, 0.9 done
            ' with a step of 0.25 becomes a step of 0.1, and rounding to 7 decimals keeps float
            ' drift from leaving a tiny remainder.
            If distancedone + distancestep > 1.0 Then distancestep = Math.Round(1.0 - distancedone, 7)
            iterations = 0
            ' Resetting tolerance far above any threshold makes tangent_solve_step and
            ' modified_solve_step enter their loops at least once.
            tolerance = 100000
            Dim errorPrev, RelativeTolDenominator, errorCurrent As Double

            'Predictor step
            For i = 0 To loadvector.GetUpperBound(0)
                ' The target force interpolates between du0 and the stage load at the new factor.
                ' For example, du0 = 0, a load of 100 and a factor of 0.25 give 25.
                D1(i) = du0(i) + (distancedone + distancestep) * (loadvector(i) - du0(i))
            Next

            'set stress state at this level of loading

            set_prestress_coefficients(distancedone + distancestep)
            ' Prestress coefficients and imposed stresses use the same factor as the target force,
            ' so all three stay in proportion.
            Apply_imposedStressStates(distancedone + distancestep)

            ' errorPrev rates the previous converged increment against the new target and also
            ' scales the convergence threshold. The floor of 5 keeps that threshold at least
            ' SubstepingTolerance × 5.
            errorPrev = du_error(duprev, D1, Dtot)
            RelativeTolDenominator = Max(errorPrev, 5)
            errorCurrent = du_error(du, D1, Dtot)

            ' After a converged substep du equals duprev, so this is skipped. After a failure du
            ' is duprev/4, and the line search runs only if that gives the larger error.
            If errorCurrent > errorPrev Then
                linesearch_DU_init(du, Dtot, D1, errorPrev)
            End If

            Apply_imposedDisplacement(du, distancestep)

            ' With combineAlgorithms set, a failure falls through to the other methods in a fixed
            ' order. Each fallback restarts the iteration count but keeps du and tolerance from
            ' the failed attempt. The solve routines take FailedToconverge ByRef as Double and
            ' write -1 on failure, which converts back to True on return.
            If SolverAlgorithm = 0 Then
                tangent_solve_step(du, duprev, D1, iterations, tolerance, RelativeTolDenominator, distancedone, distancestep, Frozenstep, FailedToconverge)

                If FailedToconverge = True And combineAlgorithms Then
                    iterations = 0
                    ConsoleWrite("Try modified newton algorithm.")
                    FailedToconverge = False
                    modified_solve_step(du, duprev, D1, iterations, tolerance, RelativeTolDenominator, distancedone, distancestep, Frozenstep, FailedToconverge)
                End If

            ElseIf SolverAlgorithm = 1 Then
                'fixed Iteration Algorithm with tangent stiffness, not optimal choice in speed, but efficient in convergence
                modified_solve_step(du, duprev, D1, iterations, tolerance, RelativeTolDenominator, distancedone, distancestep, Frozenstep, FailedToconverge)

                If FailedToconverge = True And combineAlgorithms Then
                    iterations = 0
                    ConsoleWrite("Try newton with linesearch algorithm.")
                    FailedToconverge = False
                    tangent_solve_step(du, duprev, D1, iterations, tolerance, RelativeTolDenominator, distancedone, distancestep, Frozenstep, FailedToconverge)
                End If

            ElseIf SolverAlgorithm = 2 Then
                'Krylov method
                Krylov_solve_step(du, duprev, D1, iterations, tolerance, RelativeTolDenominator, distancedone, distancestep, Frozenstep, FailedToconverge)

                If FailedToconverge = True And combineAlgorithms Then
                    iterations = 0
                    ConsoleWrite("Try newton with linesearch algorithm.")
                    FailedToconverge = False
                    tangent_solve_step(du, duprev, D1, iterations, tolerance, RelativeTolDenominator, distancedone, distancestep, Frozenstep, FailedToconverge)
                End If

                If FailedToconverge = True And combineAlgorithms Then
                    iterations = 0
                    ConsoleWrite("Try modified newton algorithm.")
                    FailedToconverge = False
                    modified_solve_step(du, duprev, D1, iterations, tolerance, RelativeTolDenominator, distancedone, distancestep, Frozenstep, FailedToconverge)
                End If

            End If

            ' Cancellation counts as a failure and ends the loop without retrying a smaller
            ' substep.
            If worker.CancellationPending Then
                FailedToconverge = True
                OutPutNonConvergingNodes(distancestep, New List(Of Integer))
                Exit While
            End If

            If FailedToconverge = False Then
                'increment load distance done
                distancedone = Math.Round(distancedone + distancestep, 7)
                For i = 0 To kk - 1
                    u(i) = u(i) + du(i)  'update total solution
                    duprev(i) = du(i)
                Next
            Else
                ' Quartering from a step of 0.1 gives 0.025, 0.00625, 0.0015625, 0.000390625 and
                ' then 0.0000977. A failure at that last size is final, since it is not above
                ' 0.0001.
                If distancestep > minsubstep Then
                    ConsoleWrite("Try decrease of substep.")
                    distancestep = distancestep / (4)
                    For i = 0 To du.Count - 1
                        ' The starting guess shrinks with the step, so the retry begins from a
                        ' quarter of the last converged increment.
                        du(i) = duprev(i) / (4)
                    Next
                    FailedToconverge = False
                Else
                    OutPutNonConvergingNodes(distancestep, New List(Of Integer))
                    Exit While
                End If
            End If

        End While
        ' distancedone counts only converged substeps, so this is the share of the stage load
        ' actually reached.
        If FailedToconverge = True Then
            PercentageFail = distancedone
        End If

        'update final values
        finalizeEQDOF_imposedDisplacement(u)

    End Sub

    ''' <summary>
    ''' Repeats dynamicStorageCSRassemblyLSS, which updates du and writes the new residual into
    ''' tolerance, until tolerance falls below SubstepingTolerance × RelativeTolDenominator. There
    ''' is no hard iteration cap: past MaxIterations it stops only when progress stalls.
    ''' </summary>
    Public Sub tangent_solve_step(ByRef du() As Double, ByRef dupr() As Double, ByRef stepload() As Double, ByRef iterations As Integer, ByRef tolerance As Double, ByRef RelativeTolDenominator As Double, ByRef distanceDone As Double, ByRef distancestep As Double, ByRef reduceStep As Double, ByRef FailedToconverge As Double)
        'iterate till tolerance criterion is met.
        Dim toleranceAll As New List(Of Double)
        ' Not < rather than >=, so a NaN tolerance left by a failed algorithm still enters the loop and fails.
        While Not tolerance < SubstepingTolerance * RelativeTolDenominator
            dynamicStorageCSRassemblyLSS(du, stepload, tolerance, SubstepingTolerance * RelativeTolDenominator)
            iterations += 1
            toleranceAll.Add(tolerance)
            ' A NaN residual is reported and flagged as a failure at once.
            If Double.IsNaN(tolerance) Then
                ConsoleWrite("Stage failed to Converge after " + CStr(iterations) + " iterations, with tolerance:" + CStr(tolerance / RelativeTolDenominator))
                FailedToconverge = -1
                Exit While
            End If
            If tolerance < SubstepingTolerance * RelativeTolDenominator Then
                ConsoleWrite("Stage substep Converged at " + CStr(Math.Round((distanceDone + distancestep) * 100.0, 1)) + "% of total step at " + CStr(iterations) + " iterations.")
                Exit While
            Else
                If iterations > MaxIterations Then
                    ' This is the stall test: the drop over the last two iterations, divided by
                    ' the denominator, must reach 0.005. For example, denominator 5 with
                    ' tolerances 0.30 then 0.285 gives 0.003 and fails. Reading three entries back
                    ' needs MaxIterations of at least 2.
                    If (toleranceAll.Item(toleranceAll.Count - 3) - toleranceAll.Item(toleranceAll.Count - 1)) / RelativeTolDenominator < 0.005 Then
                        ConsoleWrite("Stage failed to Converge after " + CStr(iterations) + " iterations, with tolerance:" + CStr(tolerance / RelativeTolDenominator))
                        FailedToconverge = -1
                        Exit While
                    End If
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' Modified Newton: the stiffness is assembled once and reused for every solve, while the force
    ''' vector is recomputed from the current du each pass. It stops on convergence, after 100
    ''' solves, or on a NaN residual.
    ''' </summary>
    Public Sub modified_solve_step(ByRef du() As Double, ByRef dupr() As Double, ByRef stepload() As Double, ByRef iterations As Integer, ByRef tolerance As Double, ByRef RelativeTolDenominator As Double, ByRef distanceDone As Double, ByRef distancestep As Double, ByRef reduceStep As Double, ByRef FailedToconverge As Double)
        'assembly matrix most cases and solve iteratively till the stage is solved.

        Dim toleranceAll As New List(Of Double)
        Dim NNZ As Integer
        Dim rowStart(0 To NfreeDofs) As Integer   'assembly initialization
        ' These arrays are placeholders passed ByRef, so assemble_initial_stiffness can resize
        ' them. rowStart has NfreeDofs + 1 entries, as compressed-row storage needs.
        Dim colIndex(0 To 1) As Integer      'assembly initialization
        Dim Tval(0 To 1) As Double        'assembly initialization

        assemble_initial_stiffness(rowStart, colIndex, Tval, NNZ)  'initial tangent matrix

        Dim du0(0 To NfreeDofs - 1) As Double
        ' Not < rather than >=, so a NaN tolerance left by a failed algorithm still enters the loop and fails.
        While Not tolerance < SubstepingTolerance * RelativeTolDenominator

            ' du0 is reused here as the force vector for the current du, not as a displacement.
            createGlobalF(du, du0)

            ' The residual between stepload and these forces becomes the tolerance checked next.
            tolerance = assemble_b_tol(stepload, du0)

            If tolerance < SubstepingTolerance * RelativeTolDenominator Then
                ConsoleWrite("Stage substep Converged at " + CStr(Math.Round((distanceDone + distancestep) * 100.0, 1)) + "% of total step at " + CStr(iterations) + " iterations.")
                ' update_all_elements runs only after convergence, never after an unconverged
                ' iterate.
                update_all_elements()
                Exit While
            End If

            solve_step(du, du0, colIndex, rowStart, Tval, NNZ)

            iterations += 1
            toleranceAll.Add(tolerance)

            ' This cap is a fixed 100, independent of the MaxIterations used by
            ' tangent_solve_step.
            If iterations > 100 Or Double.IsNaN(tolerance) Then
                ConsoleWrite("Stage failed to Converge after " + CStr(iterations) + " iterations, with tolerance:" + CStr(tolerance / RelativeTolDenominator))
                FailedToconverge = -1
                Exit While
            End If
        End While

    End Sub

    ''' <summary>
    ''' Accelerated modified Newton: each raw solve uses a stiffness reassembled only every
    ''' krylovSteps + 1 iterations. The raw solve is then corrected by a least-squares combination
    ''' of earlier solves. Uk holds differences between consecutive raw solves, and Wk holds the
    ''' corrections actually applied, one column per iteration since the last reassembly.
    ''' </summary>
    Public Sub Krylov_solve_step(ByRef du() As Double, ByRef dupr() As Double, ByRef stepload() As Double, ByRef iterations As Integer, ByRef tolerance As Double, ByRef RelativeTolDenominator As Double, ByRef distanceDone As Double, ByRef distancestep As Double, ByRef reduceStep As Double, ByRef FailedToconverge As Double)
        'assembly matrix most cases and solve iteratively till the stage is solved.
        Dim toleranceAll As New List(Of Double)

        ' At most 3 directions are stored, fewer when the model has fewer free dofs. The stiffness
        ' is reassembled every krylovSteps + 1 iterations, and the stored history restarts with it.
        Dim krylovSteps As Integer = Math.Min(NfreeDofs, 3)
        ' Starting above krylovSteps makes the first pass assemble the stiffness.
        Dim kk As Integer = krylovSteps + 1

        Dim rowStart(0 To NfreeDofs) As Integer   'assembly initialization
        Dim colIndex(0 To 1) As Integer           'at least a value is needed (row size is at least 2)
        Dim Tval(0 To 1) As Double        'assembly initialization
        Dim NNZ As Integer

        ' There are krylovSteps + 1 columns, indexed by kk from 0 to krylovSteps.
        Dim Uk(0 To NfreeDofs - 1, 0 To krylovSteps) As Double
        Dim Wk(0 To NfreeDofs - 1, 0 To krylovSteps) As Double
        Dim fres(0 To NfreeDofs - 1) As Double


        'initialization
        createGlobalF(du, fres)
        'evaluate initial tolerance
        tolerance = assemble_b_tol(stepload, fres)

        ' If the starting du already meets the threshold, the elements are updated and the loop
        ' below never runs.
        If tolerance < SubstepingTolerance * RelativeTolDenominator Then
            ConsoleWrite("Stage substep Converged at " + CStr(Math.Round((distanceDone + distancestep) * 100.0, 1)) + "% of total step at " + CStr(iterations) + " iterations.")
            update_all_elements()
        End If

        Dim deltaKrylov As New DenseVector(NfreeDofs)
        While tolerance >= SubstepingTolerance * RelativeTolDenominator

            If kk > krylovSteps Then
                assemble_initial_stiffness(rowStart, colIndex, Tval, NNZ)
                kk = 0
            End If
            ' deltaKrylov receives the raw solve of the current stiffness against the residual
            ' fres.
            solve_step_Krylov(deltaKrylov, fres, colIndex, rowStart, Tval, NNZ)

            iterations += 1

            For i = 0 To NfreeDofs - 1
                Uk(i, kk) = deltaKrylov.Item(i)
            Next
            ' From the second iteration after a reassembly, column kk - 1 becomes the previous raw
            ' solve minus this one. The kk columns are then fitted to deltaKrylov by QR least
            ' squares. The system has NfreeDofs rows and kk columns, and kk never exceeds
            ' NfreeDofs because krylovSteps is capped by it.
            If kk > 0 Then
                For i = 0 To NfreeDofs - 1
                    Uk(i, kk - 1) -= deltaKrylov.Item(i)
                Next
                Dim mA11 As DenseMatrix = New DenseMatrix(NfreeDofs, kk)  'to be used for qr decomposition
                Dim b2 As New DenseVector(kk)  'to be used for qr decomposition
                For i = 0 To NfreeDofs - 1
                    For j = 0 To kk - 1
                        mA11.Item(i, j) = (Uk(i, j))
                    Next
                Next

                '  Solving:::
                b2 = mA11.QR.Solve(deltaKrylov)

                For i = 0 To NfreeDofs - 1
                    For j = 0 To kk - 1
                        ' The correction is delta + Σ (Wk − Uk)·b. For example, with one stored
                        ' column, b = 0.5, a Wk entry of 2 and a Uk entry of 1 add 0.5 to that
                        ' entry.
                        deltaKrylov.Item(i) = deltaKrylov.Item(i) + Wk(i, j) * b2.Item(j) - Uk(i, j) * b2.Item(j)
                    Next
                Next
            End If

            Dim deltaU(NDofs - 1) As Double
            Dim deltaU1(NDofs - 1) As Double
            For i = 0 To NfreeDofs - 1
                ' The free-dof result is mapped back to original numbering, and restrained entries
                ' stay zero.
                deltaU1(MappingSchemeInv(i)) = deltaKrylov.Item(i)
            Next

            For i = 0 To NDofs - 1
                ' A slaved dof takes its master's increment, so tied dofs move together.
                If Not SlavingMap(i) = -1 Then
                    deltaU(i) = deltaU(i) + deltaU1(SlavingMap(i))
                Else
                    deltaU(i) = deltaU(i) + deltaU1(i)
                End If
            Next

            Dim tprime As Double
            ' The full step is always taken, and this method applies no line search.
            tprime = 1.0
            'update displacement.
            For i = 0 To NDofs - 1
                du(i) = du(i) + tprime * deltaU(i)
            Next
            For i = 0 To NfreeDofs - 1
                ' The corrected increment is stored so the next fit pairs it with the raw-solve
                ' difference in Uk.
                Wk(i, kk) = deltaKrylov.Item(i)
            Next

            createGlobalF(du, fres)
            tolerance = assemble_b_tol(stepload, fres)
            toleranceAll.Add(tolerance)
            ' Once kk passes krylovSteps, the next pass reassembles the stiffness and overwrites
            ' the columns from 0.
            kk += 1

            If tolerance < SubstepingTolerance * RelativeTolDenominator Then
                ConsoleWrite("Stage substep Converged at " + CStr(Math.Round((distanceDone + distancestep) * 100.0, 1)) + "% of total step at " + CStr(iterations) + " iterations.")
                update_all_elements()

                Exit While
            End If

            ' The same fixed cap of 100 applies as in modified_solve_step.
            If iterations > 100 Or Double.IsNaN(tolerance) Then
                ConsoleWrite("Stage failed to Converge after " + CStr(iterations) + " iterations, with tolerance:" + CStr(tolerance / RelativeTolDenominator))
                FailedToconverge = -1
                Exit While
            End If
        End While

    End Sub

    ''' <summary>
    ''' Backtracking search on the trial increment dutest. Each try after the first halves dutest in
    ''' place, computes forces at du + dutest, and accepts when the Euclidean residual norm over the
    ''' free dofs is at most tolerance. lambda halves on each rejection; for example, acceptance on
    ''' the third try leaves dutest at a quarter and returns 0.25. The caller's dutest is changed,
    ''' but du is not.
    ''' </summary>
    Function linesearch(ByRef du() As Double, ByRef tolerance As Double, ByRef dutest() As Double, ByRef loadvector() As Double, ByRef Nls As Integer) As Object
        Dim restest(), lambda, rsum As Double

        lambda = 1.0

        For i = 1 To Nls

            For j = 0 To dutest.GetUpperBound(0)
                If i > 1 Then dutest(j) = dutest(j) / 2.0
            Next

            Dim du0(NDofs - 1) As Double
            For j = 0 To dutest.GetUpperBound(0)
                du0(j) = du(j) + dutest(j)
            Next
            ' restest receives the forces and is then turned in place into the load-minus-force
            ' residual.
            createGlobalF(du0, restest)
            For j = 0 To NfreeDofs - 1
                restest(j) = loadvector(j) - restest(j)
            Next
            rsum = 0.0

            For kk = 0 To NfreeDofs - 1
                rsum = rsum + (restest(kk)) ^ 2.0
            Next
            rsum = Sqrt(rsum)
            If (rsum <= tolerance) Then
                Exit For

            Else
                lambda = lambda / 2.0
            End If
        Next

        Return lambda

    End Function

End Class
