' Builds the consolidation coupling between free displacement DOFs and free pore-pressure DOFs,
' drives dynamic and strength-reduction analyses, and reads nodes, constraints and materials from
' whitespace-separated text files. The dynamic and strength-reduction drivers share one pattern.
' Each assembles the static load vector once, then repeatedly calls a stage solver that applies it
' in growing fractions, adding each converged increment into one displacement vector that is
' written out at the end. Strength reduction raises a factor on all material strengths until a
' stage fails to converge. The input routines fill the solver's node, restraint and material
' collections, which the analyses read later.
Imports System.IO
Imports System.Math

Partial Public Class FemSolver


    ''' <summary>
    ''' Gathers each element's displacement-to-pore-pressure coupling terms row by row, then sorts
    ''' every row by pore-pressure column. Only elements where both hasFlow and isElementOnFlow are
    ''' true contribute. Only pairs whose mapped row is a free displacement DOF and whose mapped
    ''' column is a free pressure DOF are kept.
    ''' </summary>
    Public Sub Consolidation_L()
        Dim i As Integer

        'To store vector vertically ,in order to apply it will have to
        'perform N*N items, while with diagonal stored matrices,Those proportinal to
        ' ne*ne or 2ne*2ne items are much faster,This method store all neccessary data
        'into Lists and then Vectors
        Dim IndexVecI(NfreeDofs - 1) As List(Of Integer)
        ' Entry r of IndexVecI and C_gradT_Vec is one global free-DOF row. Its column indices and
        ' coupling values are appended in step, so position n in both lists always describes the
        ' same entry.
        Dim C_gradT_Vec(NfreeDofs - 1) As List(Of Double)
        For i = 0 To IndexVecI.Length - 1
            IndexVecI(i) = New List(Of Integer)
            C_gradT_Vec(i) = New List(Of Double)
        Next
        Dim e As Integer
        Dim RowsOfelement As Integer
        Dim Nused As Integer
        Dim j As Integer
        Dim N As Integer
        ' Contributions from different elements to the same row and column are appended as
        ' separate entries. They are not summed here.
        For i = 0 To elements.Count - 1
            If elements(i).hasFlow Then
                If elements(i).isElementOnFlow Then
                    e = elements(i).NumDofs
                    RowsOfelement = elements(i).NumNodes * e
                    Nused = elements(i).NumNodes * e
                    ' Element-local row irow becomes node irow \ e, component irow Mod e. For
                    ' example, with e = 2 and node j = 1 at initialDof 5, N = 4, so rowsAr(2) =
                    ' MappingScheme(4) and rowsAr(3) = MappingScheme(5).
                    Dim rowsAr(Nused - 1) As Integer

                    For j = 0 To elements(i).NumNodes - 1
                        ' nodesId and initialDof are 1-based, so one is subtracted to index Nodes
                        ' and MappingScheme.
                        N = Nodes(elements(i).nodesId(j) - 1).initialDof - 1
                        For k As Integer = 0 To e - 1
                            rowsAr(e * j + k) = MappingScheme(N + k)
                        Next
                    Next
                    ' Each node carries one pressure unknown, so the coupling block has NumNodes
                    ' columns. The columns come from MappingSchemeFlow rather than from the
                    ' displacement mapping.
                    Dim RowFlowAR(elements(i).NumNodes - 1) As Integer
                    For j = 0 To elements(i).NumNodes - 1
                        RowFlowAR(j) = MappingSchemeFlow(elements(i).nodesId(j) - 1)
                    Next
                    For irow = 0 To Nused - 1
                        For Icol = 0 To elements(i).NumNodes - 1
                            ' Mapped indices at or above NfreeDofs (displacement) or Npwfree
                            ' (pressure) are treated as constrained and are dropped.
                            If rowsAr(irow) < NfreeDofs Then
                                If RowFlowAR(Icol) < Npwfree Then
                                    IndexVecI(rowsAr(irow)).Add(RowFlowAR(Icol))
                                    C_gradT_Vec(rowsAr(irow)).Add(elements(i).getLcons(irow, Icol))
                                End If
                            End If
                        Next
                    Next
                End If
            End If
        Next
        ' The total entry count over all rows sizes the flat column and value arrays below.
        Dim cleanListsize As Integer = 0
        For i = 1 To NfreeDofs
            cleanListsize += IndexVecI(i - 1).Count
        Next

        Dim ip As Integer(), jp As Integer()
        Dim xp As Double()
        Dim itemp As Integer, jPosition As Integer
        Dim vtemp As Double
        ' ip gets NfreeDofs + 1 slots, which leaves room for one start offset per row plus a
        ' closing offset.
        ReDim ip(NfreeDofs)
        ReDim jp(cleanListsize - 1)
        ReDim xp(cleanListsize - 1)
        For irow = 0 To NfreeDofs - 1
            ' Insertion sort per row, applied to the index list and the value list together so
            ' pairs stay aligned. A row with zero or one entry is skipped by the loop bounds.
            For k = 1 To IndexVecI(irow).Count - 1
                itemp = IndexVecI(irow).Item(k)
                vtemp = C_gradT_Vec(irow).Item(k)
                j = k - 1
                Do While (j >= 0)
                    ' Stopping at "<=" keeps equal column indices in arrival order. Duplicates
                    ' from neighbouring elements therefore end up adjacent, each still holding its
                    ' own value.
                    If IndexVecI(irow).Item(j) <= itemp Then
                        Exit Do
                    End If
                    IndexVecI(irow).Item(j + 1) = IndexVecI(irow).Item(j)
                    C_gradT_Vec(irow).Item(j + 1) = C_gradT_Vec(irow).Item(j)
                    j -= 1
                Loop
                IndexVecI(irow).Item(j + 1) = itemp
                C_gradT_Vec(irow).Item(j + 1) = vtemp
            Next
        Next
    End Sub


    ''' <summary>
    ''' Assembles the static load vector once, then calls stageSolverDynamic Nsteps + 1 times (i = 0
    ''' through Nsteps), passing time dt * i. Every call adds its converged increments into the same
    ''' UUvector, which is written out for the current stage at the end. FailedToconverge is shared
    ''' across all calls.
    ''' </summary>
    Public Sub SolveDynamicProblem(ByRef loadpatternid As Integer, ByRef FailedToconverge As Boolean, ByVal dt As Double, ByVal Nsteps As Integer)
        '**************************************************************************************'
        '                                                                                      '
        '             Initiates the procedure to solve Nonlinear Dynamic problem.             '
        '                                                                                      '
        '             Write results to file. if required                                       '
        '             status not passed here for                                               '
        '                                                                                      '
        '**************************************************************************************'
        Dim i As Integer
        Dim D As Integer, Ntotal As Integer

        ConsoleWrite("Stage:  " & currentStage - 1 & " Dynamic analysis initiation ...")

        ' The load vector covers only free DOFs, while the displacement vector spans all NDofs.
        Ntotal = NfreeDofs
        Dim loadvector(Ntotal - 1) As Double
        Dim UUvector(NDofs - 1) As Double
        calculateLoadVectorStatic(loadvector, D) ' the Variational Principle

        ' A minimum substep of 0.1 lets each call quarter its increment at most twice before
        ' giving up.
        For i = 0 To Nsteps
            Call stageSolverDynamic(UUvector, loadvector, FailedToconverge, 0.1, dt * i)
        Next


        OutPutDisp(UUvector, currentStage)
    End Sub
    ''' <summary>
    ''' Applies loadvector from the state Finitial in load fractions La + lineSearchB, where La is
    ''' the fraction already converged and lineSearchB is the current increment. Each converged
    ''' increment ddu is added to u. On failure the increment is quartered until it falls to
    ''' minsubstep or below, and the loop then exits with FailedToconverge still True. The t
    ''' argument is not read here.
    ''' </summary>
    Public Sub stageSolverDynamic(ByRef u() As Double, ByRef loadvector() As Double, ByRef FailedToconverge As Boolean, ByRef minsubstep As Double, ByRef t As Double)
        '**************************************************************************************'
        '                                                                                      '
        '             Solves the Nonlinear system of equations                                 '
        '                                                                                      '
        '             Makes incremental loading of vector R.                                   '
        '                                                                                      '
        '             At each increment R is constant by initial estimation.                   '
        '                                                                                      '
        '             Writes results to file. if requested                                     '
        '                                                                                      '
        '            statu variables and sizes are not declared inside here                    '
        '                     For the linesearchmodified.vb (lineNEW used NOT linesearch2)     '
        '                                                                                      ' 
        '                                                         Last Update: 19/06/2013      '
        '**************************************************************************************'
        Dim i As Integer
        Dim numDofs As Integer
        'Newton SOlver 
        numDofs = Me.NDofs
        Dim La As Double
        ' ddu is the trial increment for the current step. du keeps the last accepted increment,
        ' which seeds the retry after a failed step.
        Dim ddu(numDofs - 1), fvec(numDofs - 1) As Double, du(numDofs - 1) As Double
        Dim uInitial(u.GetUpperBound(0)) As Double
        Dim ReleasedrError As Double, stressErorr As Double
        Dim lineFactor As Double, lineSearchB As Double
        Dim maxIterations As Integer, relTolerance As Double
        Dim toleratedError As Double
        Dim Finitial(loadvector.GetUpperBound(0)) As Double, Fextern(loadvector.GetUpperBound(0)) As Double, Fcorr(loadvector.GetUpperBound(0)) As Double
        'Solver variables
        '**********************************************************
        Dim iterationsuccess As Boolean
        Dim Linesearch As Boolean

        maxIterations = 60
        Linesearch = False

        '***********************************************************************
        toleratedError = 100000
        Dim residual As New List(Of Double)
        La = 0
        lineSearchB = 1
        ' The prestress coefficients are reset to fraction 0 before createGlobalF builds Finitial
        ' from the still-zero ddu. This fixes the starting force state that each load fraction is
        ' interpolated from.
        set_prestress_coefficients(0)
        createGlobalF(ddu, Finitial)


        ' The increment is tried only while it does not overshoot full load. Starting from La = 0
        ' and lineSearchB = 1, the whole load is attempted in one step first.
        While (La + lineSearchB) <= 1
            '********************************************
            '       Incremental Loading of Load vector                                    '
            '********************************************
            Dim k As Integer
            k = 0

            toleratedError = 100000


            'Produce Corrector for the next iteration
            For i = 0 To loadvector.GetUpperBound(0)
                ' Linear interpolation between the initial and target forces. For example, at La =
                ' 0.25 and lineSearchB = 0.25, Fextern = Finitial + 0.5 * (loadvector - Finitial).
                Fextern(i) = Finitial(i) + (La + lineSearchB) * (loadvector(i) - Finitial(i))
            Next
            Call set_prestress_coefficients(La + lineSearchB)
            Call Apply_imposedStressStates(La + lineSearchB)
            ' Prestress and imposed stress states are set to the same fraction before errors are
            ' measured. The error measured with fvec sets the reference level for this step.
            ReleasedrError = du_error(fvec, Fextern, Fcorr)   'NON APPLIED dof ERROR

            ' The stress tolerance passed to the solvers is never smaller than 5, however small
            ' the reference error is.
            stressErorr = Max(ReleasedrError, 5)
            ' If the current trial increment gives a larger error than the reference,
            ' linesearch_DU_init is called to rework ddu before any iteration starts.
            If du_error(ddu, Fextern, Fcorr) > ReleasedrError Then
                Call linesearch_DU_init(ddu, Fcorr, Fextern, ReleasedrError)
            End If


            ' Imposed displacements are scaled by the increment size lineSearchB, not by the total
            ' fraction.
            Call Apply_imposedDisplacement(ddu, lineSearchB)

            ' SolverAlgorithm 0 tries tangent then modified Newton, and 1 tries modified then
            ' tangent. 2 tries Krylov, then tangent, then modified. The fallbacks run only when
            ' combineAlgorithms is set.
            If SolverAlgorithm = 0 Then
                Call tangent_solve_step(ddu, du, Fextern, k, toleratedError, stressErorr, La, lineSearchB, Linesearch, FailedToconverge)
                If FailedToconverge And combineAlgorithms Then
                    ' Before each fallback the iteration counter is restarted and the failure flag
                    ' is cleared, so the next algorithm starts fresh from the same ddu.
                    k = 0
                    ConsoleWrite("Try modified newton algorithm.")
                    FailedToconverge = False
                    Call modified_solve_step(ddu, du, Fextern, k, toleratedError, stressErorr, La, lineSearchB, Linesearch, FailedToconverge)
                End If
            ElseIf SolverAlgorithm = 1 Then
                Call modified_solve_step(ddu, du, Fextern, k, toleratedError, stressErorr, La, lineSearchB, Linesearch, FailedToconverge)
                If FailedToconverge And combineAlgorithms Then

                    k = 0
                    ConsoleWrite("Try newton with linesearch algorithm.")
                    FailedToconverge = False
                    Call tangent_solve_step(ddu, du, Fextern, k, toleratedError, stressErorr, La, lineSearchB, Linesearch, FailedToconverge)
                End If
            ElseIf SolverAlgorithm = 2 Then
                Call Krylov_solve_step(ddu, du, Fextern, k, toleratedError, stressErorr, La, lineSearchB, Linesearch, FailedToconverge)
                If FailedToconverge And combineAlgorithms Then
                    k = 0
                    ConsoleWrite("Try newton with linesearch algorithm.")
                    FailedToconverge = False
                    Call tangent_solve_step(ddu, du, Fextern, k, toleratedError, stressErorr, La, lineSearchB, Linesearch, FailedToconverge)
                End If
                If FailedToconverge And combineAlgorithms Then
                    k = 0
                    ConsoleWrite("Try modified newton algorithm.")
                    FailedToconverge = False
                    Call modified_solve_step(ddu, du, Fextern, k, toleratedError, stressErorr, La, lineSearchB, Linesearch, FailedToconverge)
                End If
            End If
            '******************************************'    
            '    if convergence is succesfull go to     '
            '    next incremental path. If not decrease '
            '    the incremental path to a quarter and  '
            '    try once more .                        '
            '******************************************'

            If Not FailedToconverge Then
                'Iteration achieved sufficient tolerance Load next step
                La = Round(La + lineSearchB, 7)
                ' On success, the increment is added to the total displacement and kept in du for
                ' a possible later retry. La was rounded to 7 decimals just above, which keeps the
                ' <= 1 test from drifting through accumulated rounding.
                For i = 0 To numDofs - 1
                    u(i) += ddu(i)
                    du(i) = ddu(i)
                Next
            Else
                ' With minsubstep 0.1, the increment sizes tried are 1, then 0.25, then 0.0625. A
                ' failure at 0.0625 is not above 0.1, so the loop exits. The increment is never
                ' enlarged again after a reduction.
                If lineSearchB > minsubstep Then
                    ConsoleWrite("Try decrease of substep.")
                    lineSearchB /= 4
                    ' The new trial increment is the last accepted increment scaled by 1/4,
                    ' matching the quartered load step. Before any step has converged, du is all
                    ' zeros.
                    For i = 0 To ddu.Count - 1
                        ddu(i) = du(i) / 4
                    Next
                    FailedToconverge = False

                Else
                    'Newton can not converge with the given tolerance and load increments
                    Exit While
                End If
            End If
        End While
        'end of step
        Call finalizeEQDOF_imposedDisplacement(u)

    End Sub
    ''' <summary>
    ''' Strength-reduction search. The strength factor starts at 1.05 and rises by 0.05 each pass;
    ''' each pass weakens all materials and elements by that factor and reruns stageSolver. The
    ''' search stops at the first factor that fails to converge. The search runs only if
    ''' FailedToconverge is False on entry; otherwise no factor is tried and only the output step
    ''' runs.
    ''' </summary>
    Public Sub SolveStrengthReductionProblem(ByRef loadpatternid As Integer, ByRef FailedToconverge As Boolean)
        '**************************************************************************************'
        '                                                                                      '
        '             Initiates the procedure to solve Nonlinear system of equations           '
        '             by stages any restart analysis made to start from the last result.       '
        '             Initial stressed could be reachable                                      '
        '             Writes results to file. if required                                      '
        '             status not passed here for                                               '
        '                                                                                      '
        '                                                                                      '
        '                                                                                      '
        '                                                                                      '
        '                                                                Last update: 3/7/2015 '
        '**************************************************************************************'
        Dim i As Integer, inclineft As Integer
        Dim par As Double, Ropt As Double
        Dim D As Integer, Ntotal As Integer
        Dim debug As Boolean = False
        Dim FSbracket As Double

        ConsoleWrite("Stage:  " & currentStage - 1 & " Strength Reduction Analysis ...")

        Ntotal = NfreeDofs
        Dim loadvector(Ntotal - 1) As Double
        Dim UUvector(NDofs - 1) As Double
        calculateLoadVectorStatic(loadvector, D) ' the Variational Principle

        ' The factor starts at 1 and is incremented before use, so the first factor analysed is
        ' 1.05.
        FSbracket = 1
        ' starts from Fs>1
        Ropt = 0
        Do While FailedToconverge = False
            FSbracket = FSbracket + 0.05
            changeMaterialsStrength(FSbracket)
            ' The minimum substep of 0.05 matches the factor step. Ropt is passed by reference and
            ' is used afterwards to interpolate inside the failed step.
            Call stageSolver(UUvector, loadvector, FailedToconverge, 0.05, Ropt)
            If FailedToconverge = False Then
                ConsoleWrite("converged on FS:  " & FSbracket & "...")
            End If
        Loop
        OutPutDisp(UUvector, currentStage)
        ' The reported factor is the last converged factor plus Ropt times the 0.05 step. For
        ' example, if 1.35 fails after 1.30 converged and Ropt is 0.4, the report is 1.30 + 0.02 =
        ' 1.32.
        OutPutFs(FSbracket - 0.05 + Ropt * 0.05, currentStage)
        ConsoleWrite("final value of Factor of Safety FS:  " & FSbracket - 0.05 + Ropt * 0.05)
        ' Failure is the expected way this search ends, so the flag is cleared before returning to
        ' the caller.
        FailedToconverge = False
    End Sub
    ''' <summary>
    ''' Passes the same factor to every material and then to every element, so both collections see
    ''' the same reduction.
    ''' </summary>
    Public Sub changeMaterialsStrength(ByRef FS As Double)

        'To check shear strength reduction method
        Dim i As Integer

        For i = 0 To materials.Count - 1
            materials(i).changeMaterialsStrength(FS)
        Next
        For i = 0 To elements.Count - 1
            elements(i).changeMaterialsStrength(FS)
        Next
    End Sub
    ''' <summary>
    ''' Node lines hold four whitespace- or tab-separated tokens, which go straight to the node2d
    ''' constructor. Each constraint line holds a node id followed by two or three restraint flags.
    ''' </summary>
    Public Sub input2DNodesAndConstraints(ByVal urlnodes As String, ByVal urlConstraints As String)
        Dim count As Integer, str() As String, urlstring As String, fileSR As StreamReader
        Dim tempNode As node2d

        'Nodes
        urlstring = urlnodes
        ' Each reader is disposed in a Finally block, so the file is released even if a line fails
        ' to parse.
        fileSR = New StreamReader(urlstring)
        Try
        While fileSR.EndOfStream <> True
            str = fileSR.ReadLine().Split(New String() {" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            ' Blank lines and lines made only of separators split to zero tokens and are skipped.
            If str.Length = 0 Then Continue While
            count += 1
            ' Tokens beyond the fourth are ignored, and a line with fewer than four tokens throws.
            tempNode = New node2d(str(0), str(1), str(2), str(3))
            Me.addNode(tempNode)
        End While
        Finally
        fileSR.Dispose()
        End Try
        'Constraints
        urlstring = urlConstraints
        fileSR = New StreamReader(urlstring)
        Try
        While fileSR.EndOfStream <> True
            str = fileSR.ReadLine().Split(New String() {" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If str.Length = 0 Then Continue While
            ' An upper bound of 3 means four tokens, so three restraint flags are passed. Any
            ' other count is read as two flags, and extra tokens are ignored.
            If UBound(str) = 3 Then
                Me.AddnodeRestrains2D(CInt(str(0)), {CBool(str(1)), CBool(str(2)), CBool(str(3))})
            Else
                Me.AddnodeRestrains2D(CInt(str(0)), {CBool(str(1)), CBool(str(2))})
            End If
        End While
        Finally
        fileSR.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Each line begins with a material tag that selects the constructor. Friction-type angles are
    ''' read in degrees and converted to radians as 2 * PI * value / 360; for example, 30 becomes
    ''' about 0.5236. Each tag has a fixed drainage-flag position. When that token reads
    ''' "undrained", the next token is passed as the undrained parameter; otherwise 0 is passed in
    ''' that position.
    ''' </summary>
    Public Sub inputMaterials(ByVal urlMaterials As String)
        Dim str() As String
        Dim urlstring As String = urlMaterials
        Dim fileSR As New StreamReader(urlstring)

        Try
        'Not reach End Of File
        While fileSR.EndOfStream <> True
            ' Splitting on both spaces and tabs with empty entries removed lets the columns be
            ' aligned with any mix of separators.
            str = fileSR.ReadLine().Split(New String() {" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            ' Blank lines and lines with a single token are skipped.
            If str.GetUpperBound(0) <= 0 Then
            ElseIf str(0) = "VonMisesOpt" Then
                ' The flag token must be present even for drained entries, because it is indexed
                ' before the comparison. A short line throws instead of being skipped.
                If str(5) = "undrained" Then
                    materials.Add(New VonMisesOpt(str(1), str(2), str(3), str(4), str(6)))
                Else
                    materials.Add(New VonMisesOpt(str(1), str(2), str(3), str(4), 0))
                End If
            ElseIf str(0) = "DruckerPragerOpt" Then
                If str(7) = "undrained" Then
                    ' For DruckerPragerOpt in the undrained case, the two tokens after the flag
                    ' are both passed. In the drained case both are replaced by 0, and the final
                    ' argument is always False.
                    materials.Add(New DruckerPragerOpt(str(1), str(2), str(3), str(4), 2 * PI * CDbl(str(5)) / 360, 2 * PI * CDbl(str(6)) / 360, str(8), str(9), False))
                Else
                    materials.Add(New DruckerPragerOpt(str(1), str(2), str(3), str(4), 2 * PI * CDbl(str(5)) / 360, 2 * PI * CDbl(str(6)) / 360, 0, 0, False))
                End If
            ElseIf str(0) = "MohrCoulombOpt" Then
                If str(7) = "undrained" Then
                    materials.Add(New MohrCoulombOpt(str(1), str(2), str(3), str(4), 2 * PI * CDbl(str(5)) / 360, 2 * PI * CDbl(str(6)) / 360, str(8)))
                Else
                    materials.Add(New MohrCoulombOpt(str(1), str(2), str(3), str(4), 2 * PI * CDbl(str(5)) / 360, 2 * PI * CDbl(str(6)) / 360, 0))
                End If
            ElseIf str(0) = "HardeningOpt" Then
                ' Tag "HardeningOpt" builds a hardeningSTEPBYSTEP object, and "HardeningSmallOpt"
                ' builds a hardeningSmallStrain object. The tag text and the class name differ.
                If str(10) = "undrained" Then
                    materials.Add(New hardeningSTEPBYSTEP(str(1), str(2), str(3), str(4), str(5), str(6), str(7), 2 * PI * CDbl(str(8)) / 360, 2 * PI * CDbl(str(9)) / 360, str(11)))
                Else
                    materials.Add(New hardeningSTEPBYSTEP(str(1), str(2), str(3), str(4), str(5), str(6), str(7), 2 * PI * CDbl(str(8)) / 360, 2 * PI * CDbl(str(9)) / 360, 0))
                End If
            ElseIf str(0) = "HardeningSmallOpt" Then
                If str(12) = "undrained" Then
                    materials.Add(New hardeningSmallStrain(str(1), str(2), str(3), str(4), str(5), str(6), str(7), str(8), str(9), 2 * PI * CDbl(str(10)) / 360, 2 * PI * CDbl(str(11)) / 360, str(13)))
                Else
                    materials.Add(New hardeningSmallStrain(str(1), str(2), str(3), str(4), str(5), str(6), str(7), str(8), str(9), 2 * PI * CDbl(str(10)) / 360, 2 * PI * CDbl(str(11)) / 360, 0))
                End If
            ElseIf str(0) = "ExponentialOpt" Then
                If str(10) = "undrained" Then
                    materials.Add(New ExponentialOpt(str(1), str(2), str(3), str(4), str(5), str(6), str(7), 2 * PI * CDbl(str(8)) / 360, 2 * PI * CDbl(str(9)) / 360, str(11)))
                Else
                    materials.Add(New ExponentialOpt(str(1), str(2), str(3), str(4), str(5), str(6), str(7), 2 * PI * CDbl(str(8)) / 360, 2 * PI * CDbl(str(9)) / 360, 0))
                End If
            ElseIf str(0) = "HoekBrown" Then
                If str(9) = "undrained" Then
                    materials.Add(New HoekBrown(str(1), str(2), str(3), str(4), str(5), str(6), str(7), 2 * PI * CDbl(str(8)) / 360, str(10)))
                Else
                    materials.Add(New HoekBrown(str(1), str(2), str(3), str(4), str(5), str(6), str(7), 2 * PI * CDbl(str(8)) / 360, 0))
                End If
            Else
                ' An unknown tag only logs a warning. Reading continues with the next line, so one
                ' bad entry does not stop the file.
                ConsoleWarning("Unknown Material tag.Material entry Ignored..")
            End If
        End While
        Finally
        ' The reader is released whether parsing completes or throws.
        fileSR.Dispose()
        End Try
    End Sub

End Class
