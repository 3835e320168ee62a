' Builds and solves the coupled displacement and pore-pressure system of a consolidation step, and
' assembles the separate flow, storage and coupling matrices. Global unknowns are renumbered so
' the first NfreeDofs rows are free mechanical dofs and the next Nconsolfree rows are free
' pressure dofs. Indices at or above those limits are constrained and are dropped, and slaved
' mechanical dofs are folded onto their master. Each assembler collects per-row column and value
' lists from active elements, insertion-sorts each row by column and sums repeated columns into a
' compressed layout. The coupled solve takes H arrays in the form calculateHmatrix produces and L
' triples in the form calculateLmatrix produces, and passes them to calc_dp_for_du in its line
' search.
Imports MathNet.Numerics.LinearAlgebra.Double

Partial Public Class FemSolver

    ' consolidation part

#Region "LSS utils"
    ''' <summary>
    ''' Performs one Newton step of the coupled consolidation problem. It assembles the tangent into
    ''' row lists and forms the out-of-balance vector. Only when tolerance exceeds
    ''' SolverAcceptanceTolerance does it build a CSR matrix, solve it, line-search the increment
    ''' and add the result to du and dp; otherwise it calls update on each active element. When
    ''' first_iter is False, tolerance is overwritten with the mechanical residual norm, and the
    ''' caller reads that value back.
    ''' </summary>
    Public Sub dynamicStorageCSRassemblyLSS_consolidation(ByRef L_dp As Double(), _
                                                     ByRef du As Double(), _
                                                     ByRef dp As Double(), _
                                                     ByRef loadvector As Double(), _
                                                     ByRef qvector As Double(), _
                                                     ByVal dt As Double, _
                                                     ByRef tolerance As Double, _
                                                     ByVal SolverAcceptanceTolerance As Double, _
                                                     ByVal first_iter As Boolean, _
                                                     ByRef Hj() As Integer, _
                                                     ByRef Hxa() As Integer, _
                                                     ByRef Hv() As Double, _
                                                     ByRef Li() As Integer, _
                                                     ByRef Lj() As Integer, _
                                                     ByRef Lv() As Double)
        Dim element As Integer
        Dim dimElement1 As Integer  'number of nodes per element
        Dim dimElement2mech As Integer
        Dim RowSizeElemf As Integer 'number of dofs of the element stiffness matrix

        Dim i As Integer
        Dim nnode As Integer
        Dim m As Integer
        Dim mapg() As Integer      'mapping from local to global indices
        Dim ElemStiffnessf As DenseMatrix
        Dim ElemDispf As DenseMatrix
        Dim ElemForcef As DenseMatrix

        ' consolidation part
        Dim dimElement_int As Integer

        Dim row As Integer
        Dim col As Integer
        Dim mapConsol() As Integer
        Dim iconsol As Integer

        ' start with assembly for deformation problem
        Dim Start_assembly = Now

        ' * Creates the global stiffness matrix *

        'create the qi vector is computed
        Dim rowColumns(NfreeDofs + Nconsolfree - 1) As List(Of Integer)
        ' One list pair per global row, with mechanical free dofs first and then free pressure
        ' dofs offset by NfreeDofs. Entries are appended unsorted and may repeat a column; the CSR
        ' step sorts them and sums the repeats.
        Dim rowValues(NfreeDofs + Nconsolfree - 1) As List(Of Double)
        Dim residual(NfreeDofs + Nconsolfree - 1) As Double
        Dim rowCount = rowColumns.Length
        For i = 0 To rowCount - 1
            rowColumns(i) = New List(Of Integer)()
            rowValues(i) = New List(Of Double)()
        Next

        Start_assembly = Now
        ' Assemble global objects
        For element = 0 To elements.Count - 1
            ' Switched-off elements add nothing to the matrix or to the force sums.
            If elements(element).isElementOn Then
                dimElement2mech = elements(element).NumDofs
                dimElement1 = elements(element).NumNodes
                RowSizeElemf = dimElement2mech * dimElement1

                mapg = New Integer(RowSizeElemf - 1) {}
                ElemDispf = DenseMatrix.Create(RowSizeElemf, 1, 0)

                For i = 0 To elements(element).NumNodes - 1
                    ' nodesId and initialDof are both 1-based, so nnode is the 0-based index of
                    ' the node's first dof in du and MappingScheme.
                    nnode = Nodes(elements(element).nodesId(i) - 1).initialDof - 1

                    ' Mapping
                    For m = 0 To dimElement2mech - 1
                        ' Local dofs are node-major: with 2 dofs per node, node i=1 and m=0 land
                        ' at local index 2. MappingScheme gives the renumbered index, where values
                        ' below NfreeDofs are free.
                        mapg(dimElement2mech * i + m) = MappingScheme(nnode + m)
                        ElemDispf(dimElement2mech * i + m, 0) = du(nnode + m)
                    Next
                Next

                For m = 0 To RowSizeElemf - 1
                    ' A slaved dof is redirected to its master. MappingSchemeInv returns the
                    ' original dof, SlavingMap gives the master's original dof, and MappingScheme
                    ' renumbers it, so the slave's stiffness and force go into the master's row
                    ' and column.
                    If (SlavingMap(MappingSchemeInv(mapg(m))) <> -1) Then
                        mapg(m) = MappingScheme(SlavingMap(MappingSchemeInv(mapg(m))))
                    End If
                Next

                ElemStiffnessf = DenseMatrix.Create(RowSizeElemf, RowSizeElemf, 0)
                ElemForcef = DenseMatrix.Create(RowSizeElemf, 1, 0)
                ' Calculates the element stiffness matrix and force vector:
                elements(element).calculateStiffnessForceConsol(ElemDispf, ElemStiffnessf, ElemForcef)

                ' Only free rows and columns are kept. Position (row, col) receives element entry
                ' (col, row), which is the same value when the element matrix is symmetric.
                For row = 0 To RowSizeElemf - 1
                    If (mapg(row) < NfreeDofs) Then
                        For col = 0 To RowSizeElemf - 1
                            If (mapg(col) < NfreeDofs) Then
                                rowColumns(mapg(row)).Add(mapg(col))
                                rowValues(mapg(row)).Add(ElemStiffnessf(col, row))
                            End If
                        Next
                        ' Element forces are summed here and later subtracted from the load to
                        ' give the out-of-balance force.
                        residual(mapg(row)) = residual(mapg(row)) + ElemForcef(row, 0)
                    End If
                Next

                ' CONSOLIDATION PART
                If elements(element).hasFlow Then
                    ' There is one pressure unknown per element node, numbered through
                    ' MappingSchemeConsol by node id; no slaving is applied to pressure.
                    dimElement_int = dimElement1
                    mapConsol = New Integer(dimElement_int - 1) {}

                    ' map the local node numbering to the global numbering consodering modifications by the slaving constrains        
                    For i = 0 To dimElement_int - 1
                        mapConsol(i) = MappingSchemeConsol(elements(element).nodesId(i) - 1)
                    Next


                    'calculate  flowpart of the matrixC

                    For row = 0 To dimElement_int - 1
                        For col = 0 To dimElement_int - 1
                            If (mapConsol(row) < Nconsolfree) Then
                                If (mapConsol(col) < Nconsolfree) Then
                                    rowColumns(NfreeDofs + mapConsol(row)).Add(NfreeDofs + mapConsol(col))
                                    ' The pressure block equals the matrix calculateHmatrix builds
                                    ' (getCflow divided by rho_gwater), scaled by -dt.
                                    ' calc_dp_for_du divides its right side by -dt so that both
                                    ' solve the same flow equation.
                                    rowValues(NfreeDofs + mapConsol(row)).Add(-dt * elements(element).getCflow(row, col) / rho_gwater) ' - sign because of newtons raphson use inverted value - signs cancels
                                End If
                            End If
                        Next
                    Next

                    For row = 0 To RowSizeElemf - 1
                        If (mapg(row) < NfreeDofs) Then
                            For col = 0 To dimElement_int - 1
                                If (mapConsol(col) < Nconsolfree) Then
                                    ' u,p part
                                    rowColumns(mapg(row)).Add(NfreeDofs + mapConsol(col)) ' true same element gets added to same row ones
                                    rowValues(mapg(row)).Add(elements(element).getLcons(row, col)) ' true same value gets added to same row ones
                                    'p,u part
                                    rowColumns(NfreeDofs + mapConsol(col)).Add(mapg(row))
                                    rowValues(NfreeDofs + mapConsol(col)).Add(elements(element).getLcons(row, col))
                                End If
                            Next
                        End If
                    Next
                End If

            End If
        Next

        ' Dimension of the original matrix
        ' ================================
        TimeAssembly = Now.Subtract(Start_assembly).TotalSeconds

        ' /////////////////////////////////////////////////////////////////////////////////////////////
        ' //////////////////////////////////////////////////////////////////////////////////////// CSR 2nd try
        ' //////////////////////////////////////////////////////////////////////////////////////////
        ' /////////////////////////////////////////////////////////////////////////////////////////////

        ' Time measurement for matrix creation:     
        Start_assembly = Now

        For i = 0 To NfreeDofs - 1
            ' Mechanical right side: the external load minus the summed element forces minus the
            ' given L_dp term.
            residual(i) = loadvector(i) - residual(i) - L_dp(i)
        Next
        For i = 0 To Nconsolfree - 1
            ' The flow rows of the right side are filled only on the first iteration. residual is
            ' a new zeroed array on each call and elements add nothing to these rows, so later
            ' iterations solve with a zero flow right side.
            If first_iter Then
                residual(NfreeDofs + i) = qvector(i)
            End If
        Next

        ' On later iterations the convergence measure is the Euclidean norm of the mechanical rows
        ' only; flow rows do not enter it. On the first iteration the value passed in is used
        ' unchanged, so the caller decides whether a solve happens.
        If Not first_iter Then
            tolerance = 0.0
            For i = 0 To NfreeDofs - 1
                tolerance += residual(i) ^ 2
            Next
            tolerance = Math.Sqrt(tolerance)
        End If
        If tolerance > SolverAcceptanceTolerance Then
            Dim NnonZeros As Integer = 0
            ' Counts stored entries before repeated columns are merged. Colin and Valin are sized
            ' by this count and may end with unused slots.
            For i = 1 To NfreeDofs + Nconsolfree
                NnonZeros += rowColumns(i - 1).Count
            Next
            ' Rowindex has one more slot than there are rows. Slot 0 stays zero from array
            ' creation, and slot r+1 is set to one past the last entry of row r.
            Dim Rowindex(NfreeDofs + Nconsolfree) As Integer '(i) gives the starting pointer for rowColumns()
            Dim Colin(NnonZeros - 1) As Integer
            Dim Valin(NnonZeros - 1) As Double

            For element = 0 To NfreeDofs + Nconsolfree - 1
                ' Insertion sort of each row by column, moving the value with it. The inner scan
                ' stops at the first column not greater than temp, so equal columns keep their
                ' order. If the scan runs out, m ends at -1 and the entry goes to position 0.
                For i = 1 To rowColumns(element).Count - 1
                    Dim temp = rowColumns(element)(i)
                    Dim temp2 = rowValues(element)(i)
                    For m = i - 1 To 0 Step -1
                        If rowColumns(element)(m) <= temp Then Exit For
                        rowColumns(element)(m + 1) = rowColumns(element)(m)
                        rowValues(element)(m + 1) = rowValues(element)(m)
                    Next
                    rowColumns(element)(m + 1) = temp
                    rowValues(element)(m + 1) = temp2
                Next
            Next

            iconsol = -1
            For element = 0 To NfreeDofs + Nconsolfree - 1
                ' A row without entries is reported in a message box built from
                ' RenumberedDOFtoNodeDOF for that row index.
                If rowColumns(element).Count = 0 Then
                    MsgBox(RenumberedDOFtoNodeDOF(element))
                End If
                iconsol += 1
                Colin(iconsol) = rowColumns(element)(0)
                Valin(iconsol) = rowValues(element)(0)
                ' Runs of equal columns are summed into one slot. For sorted columns [2,5,5] with
                ' values [b,a,c], Colin gets 2 and 5, and Valin gets b and a+c.
                For m = 1 To rowColumns(element).Count - 1
                    If rowColumns(element)(m) = rowColumns(element)(m - 1) Then
                        Valin(iconsol) = Valin(iconsol) + rowValues(element)(m)
                    Else
                        iconsol += 1
                        Colin(iconsol) = rowColumns(element)(m)
                        Valin(iconsol) = rowValues(element)(m)
                    End If
                Next
                Rowindex(element + 1) = iconsol + 1
            Next
            ' NnonZeros becomes the merged count, which is what the solver receives; slots of
            ' Colin and Valin beyond it are not used.
            NnonZeros = Rowindex(Rowindex.Count - 1)
            ' end of matrix creation
            TimeMatrixCreation = Now.Subtract(Start_assembly).TotalSeconds
            ' -----------------------------------------------------------------------------------------
            ' ------------------------------------------------------------------------------------ SOLVE
            ' -----------------------------------------------------------------------------------------

            ' Time measurement of solver time
            Start_assembly = Now


            'Solving the equation using the Newton-Raphson method
            '------------------------------------------------------------------------------------------
            Dim du_with As Double() = New Double(NDofs - 1) {}
            Dim du_with_i_solver As Double() = New Double(NDofs - 1) {}
            Dim dp_with_i_solver As Double() = New Double(Nconsolfree + NconsolConstrained + NconsolInactive - 1) {}


            ' Copy of the right side handed to the solver. The solution is read back from this
            ' array, while residual is reused in the line search.
            Dim residualRenumbered As Double() = New Double(NfreeDofs + Nconsolfree - 1) {}

            For i = 0 To NfreeDofs + Nconsolfree - 1
                residualRenumbered(i) = residual(i)
            Next

            ' Solves the coupled system. Afterwards residualRenumbered holds the increments in
            ' renumbered order, displacements first and then pressures.
            Solvers.SuperLUsolve(Valin, residualRenumbered, Colin, Rowindex, NnonZeros, NfreeDofs + Nconsolfree)

            For i = 0 To NfreeDofs - 1
                ' MappingSchemeInv sends each free renumbered row back to its original dof;
                ' constrained and slaved original dofs stay zero here.
                du_with_i_solver(MappingSchemeInv(i)) = residualRenumbered(i)
            Next

            For i = 0 To NDofs - 1
                ' Slaved dofs copy their master's increment, so both move together. du_with starts
                ' at zero, so the addition acts as an assignment.
                If (SlavingMap(i) <> -1) Then
                    du_with(i) = du_with(i) + du_with_i_solver(SlavingMap(i))
                Else
                    du_with(i) = du_with(i) + du_with_i_solver(i)
                End If
            Next

            For i = 0 To Nconsolfree - 1
                ' Pressure increments are put in original node order through
                ' MappingSchemeInvConsol; nodes without a free pressure dof stay zero.
                dp_with_i_solver(MappingSchemeInvConsol(i)) = residualRenumbered(NfreeDofs + i)
            Next

            ' make linesearch
            Dim s = 1.0
            ' Up to ten trial steps. du_with is scaled in place, so the factors compound: the
            ' first three tries use 1, 0.5 and 0.125 of the solver increment. If no try passes the
            ' norm test, the loop ends and the last scaled increment is still applied.
            For iconsol = 1 To 10
                For i = 0 To du_with.GetUpperBound(0)
                    du_with(i) = s * du_with(i)
                Next
                ' Trial total displacement: the current du plus the scaled increment.
                Dim xke(NDofs - 1) As Double
                For i = 0 To du_with.GetUpperBound(0)
                    xke(i) = du(i) + du_with(i)
                Next
                ' residual is recomputed for the trial displacement xke. The loop below subtracts
                ' it from the load in the same way as the internal force in the first residual.
                createGlobalF_consolidation(xke, residual)
                ' pe carries qvector only on the first iteration and is all zero otherwise,
                ' matching the flow right side of the coupled solve.
                Dim pe(qvector.GetUpperBound(0)) As Double
                If first_iter Then
                    For i = 0 To pe.GetUpperBound(0)
                        pe(i) = qvector(i)
                    Next
                End If
                Dim Rdp_with_i(NfreeDofs - 1) As Double
                ' For the trial increment, calc_dp_for_du overwrites the free-node entries of
                ' dp_with_i_solver with a pressure increment solved from the flow rows alone. It
                ' also fills Rdp_with_i with L times that increment, so the solver's own pressure
                ' increment is replaced.
                calc_dp_for_du(dt, Rdp_with_i, dp_with_i_solver, du_with, pe, Hj, Hxa, Hv, Li, Lj, Lv) ' calculates dp_with_i out off du_with_i

                For i = 0 To NfreeDofs - 1
                    ' Residual of the trial state: the load minus the internal force at xke, minus
                    ' the coupling force of the new pressure increment, minus L_dp.
                    residual(i) = loadvector(i) - residual(i) - Rdp_with_i(i) - L_dp(i)
                Next

                Dim normik = 0.0
                For i = 0 To NfreeDofs - 1
                    normik += residual(i) ^ 2
                Next
                normik = Math.Sqrt(normik)

                ' Accepts the first trial whose mechanical norm does not exceed the current
                ' tolerance; the jump skips the remaining halvings.
                If normik <= tolerance Then
                    GoTo 500
                Else
                    s = 0.5 * s
                End If
            Next

500:        ' linserach end label

            ' du_with now holds the accepted scaled increment, or the last one tried.
            For i = 0 To NDofs - 1
                du(i) = du(i) + du_with(i)
            Next
            ' dp and dp_with_i_solver are both in original node order, so every node is taken;
            ' constrained and inactive nodes add zero.
            For i = 0 To Nconsolfree + NconsolConstrained + NconsolInactive - 1
                dp(i) = dp(i) + dp_with_i_solver(i)
            Next
        Else
            ' Below the acceptance tolerance no solve is made; only each active element's update
            ' is called, and du and dp are left unchanged.
            For element = 0 To elements.Count - 1
                If elements(element).isElementOn Then
                    elements(element).update()
                End If
            Next
        End If ' update solution

        Timescaling = Timescaling
        TimeSolver = TimeSolver
        TimeAssembly = TimeAssembly
        TimeMatrixCreation = TimeMatrixCreation

    End Sub

    ''' <summary>
    ''' Takes a displacement increment du in original dof order and solves the flow rows of the
    ''' coupled system for the pressure increment. It forms (qo - L^T du) / (-dt) and solves with H,
    ''' which amounts to L^T du - dt H dp = qo. The result goes to dptest in original node order,
    ''' and L times it is added into L_dp. L_dp therefore has to arrive zeroed if it should hold
    ''' only this step's coupling force.
    ''' </summary>
    Public Sub calc_dp_for_du(ByRef dt As Double, ByRef L_dp As Double(), ByRef dptest As Double(), ByRef du As Double(), ByRef qo As Double(), ByRef Hj() As Integer, ByRef Hxa() As Integer, ByRef Hv() As Double, ByRef Li() As Integer, ByRef Lj() As Integer, ByRef Lv() As Double) ' do solve for dp_with
        Dim qnew(Nconsolfree - 1) As Double

        For i = 0 To Nconsolfree - 1
            qnew(i) = qo(i)
        Next
        For i = 0 To Lv.GetUpperBound(0)
            ' Li holds renumbered free mechanical rows, so MappingSchemeInv is needed to read du,
            ' which is in original order. Unused trailing triples have value zero and change
            ' nothing.
            qnew(Lj(i)) = qnew(Lj(i)) - Lv(i) * du(MappingSchemeInv(Li(i)))
        Next

        For i = 0 To qnew.GetUpperBound(0)
            qnew(i) = qnew(i) / (-dt)
        Next

        ' The last entry of Hxa is the merged entry count of H. qnew is overwritten with the
        ' solution, the pressure increment in renumbered order.
        Solvers.SuperLUsolve(Hv, qnew, Hj, Hxa, Hxa(Hxa.GetUpperBound(0)), Nconsolfree) ' solves (H-L*S^-1*dt)dp=Dp

        For i = 0 To Lv.GetUpperBound(0)
            ' Accumulates L times the pressure increment into the mechanical rows, using
            ' renumbered indices.
            L_dp(Li(i)) += Lv(i) * qnew(Lj(i))
        Next

        For i = 0 To Nconsolfree - 1

            ' Only free nodes are written; the other entries of dptest keep what they held.
            dptest(MappingSchemeInvConsol(i)) = qnew(i) ' for testing the correctness of dp
        Next

    End Sub

    ''' <summary>
    ''' Hands each active flow element its nodal pressure increments. dp is indexed by the 0-based
    ''' original node id, not through MappingSchemeConsol, so it must be in original node order, as
    ''' the coupled solve leaves it.
    ''' </summary>
    Public Sub updatePexcess(ByRef dp As Double())
        Dim dimElementc As Integer
        Dim mapconsol() As Integer
        Dim Elempvector() As Double

        For element = 0 To elements.Count - 1
            If elements(element).isElementOn Then
                If elements(element).hasFlow Then
                    dimElementc = elements(element).NumNodes
                    mapconsol = New Integer(dimElementc - 1) {}
                    For i = 0 To dimElementc - 1
                        mapconsol(i) = elements(element).nodesId(i) - 1
                    Next
                    Elempvector = New Double(dimElementc - 1) {}
                    For i = 0 To dimElementc - 1
                        Elempvector(i) = dp(mapconsol(i))
                    Next
                    elements(element).updateConsolidation(Elempvector)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Assembles the global flow matrix, each element's getCflow divided by rho_gwater, over free
    ''' pressure dofs. The output is both coordinate triples (Hi row, Hj column, Hv value) and row
    ''' pointers Hxa, with Hxa(0) left at zero. The arrays are sized before repeated columns merge,
    ''' so slots after Hxa(Nconsolfree) remain zero-valued entries at row 0, column 0.
    ''' </summary>
    Public Sub calculateHmatrix(ByRef Hi() As Integer, ByRef Hj() As Integer, ByRef Hxa() As Integer, ByRef Hv() As Double)
        Dim m As Integer

        Dim rowColumns As List(Of Integer)()
        Dim rowValues As List(Of Double)()
        ReDim rowColumns(Nconsolfree - 1)
        ReDim rowValues(Nconsolfree - 1)
        For i = 0 To rowColumns.Length - 1
            rowColumns(i) = New List(Of Integer)()
            rowValues(i) = New List(Of Double)()
        Next
        Dim NnonZeros As Integer
        Dim temp As Integer
        Dim temp2 As Double
        Dim iv As Integer
        Dim ijiv As Integer
        Dim mapConsol() As Integer

        Dim dimElementc As Integer


        ' CONSOLIDATION PART

        For element = 0 To elements.Count - 1
            If elements(element).hasFlow Then
                If elements(element).isElementOn Then
                    dimElementc = elements(element).NumNodes
                    mapConsol = New Integer(dimElementc - 1) {}

                    For iv = 0 To dimElementc - 1
                        mapConsol(iv) = MappingSchemeConsol(elements(element).nodesId(iv) - 1)
                    Next

                    ' Assembling global flow matrix

                    For iv = 0 To dimElementc - 1
                        For ijiv = 0 To dimElementc - 1
                            ' Only pairs where both nodes have a free pressure dof are kept.
                            If (mapConsol(iv) < Nconsolfree) Then
                                If (mapConsol(ijiv) < Nconsolfree) Then
                                    rowColumns(mapConsol(iv)).Add(mapConsol(ijiv))
                                    rowValues(mapConsol(iv)).Add(elements(element).getCflow(iv, ijiv) / rho_gwater)
                                End If
                            End If
                        Next
                    Next

                End If
            End If
        Next

        NnonZeros = 0
        For i = 1 To Nconsolfree
            NnonZeros += rowColumns(i - 1).Count
        Next


        ' ReDim replaces the caller's arrays with new zero-filled ones of the needed size.
        ReDim Hxa(Nconsolfree)

        ReDim Hi(NnonZeros - 1)
        ReDim Hj(NnonZeros - 1)
        ReDim Hv(NnonZeros - 1)

        ' Order the colgid in rising order
        For element = 0 To Nconsolfree - 1
            For i = 1 To rowColumns(element).Count - 1
                temp = rowColumns(element)(i)
                temp2 = rowValues(element)(i)
                For m = i - 1 To 0 Step -1
                    If rowColumns(element)(m) <= temp Then Exit For
                    rowColumns(element)(m + 1) = rowColumns(element)(m)
                    rowValues(element)(m + 1) = rowValues(element)(m)
                Next
                rowColumns(element)(m + 1) = temp
                rowValues(element)(m + 1) = temp2
            Next
        Next

        iv = -1
        For element = 0 To Nconsolfree - 1
            ' A free pressure dof with no flow entries is reported in a message box through
            ' RenumberedDOFtoNodeDOFConsol.
            If rowColumns(element).Count = 0 Then
                MsgBox(RenumberedDOFtoNodeDOFConsol(element))
            End If
            iv += 1
            Hi(iv) = element
            Hj(iv) = rowColumns(element)(0)
            Hv(iv) = rowValues(element)(0)

            For m = 1 To rowColumns(element).Count - 1

                If rowColumns(element)(m) = rowColumns(element)(m - 1) Then
                    Hv(iv) = Hv(iv) + rowValues(element)(m)
                Else
                    iv += 1
                    Hi(iv) = element
                    Hj(iv) = rowColumns(element)(m)
                    Hv(iv) = rowValues(element)(m)
                End If
            Next
            Hxa(element + 1) = iv + 1
        Next

    End Sub
    ''' <summary>
    ''' Assembles the storage matrix from getSflow over free pressure dofs, with the same sort and
    ''' merge as calculateHmatrix but without dividing by rho_gwater. The row pointers stay local,
    ''' so the caller receives only triples: Hi row, Hj column and Hv value. Hi and Hj hold
    ''' whole-number indices in Double arrays, and trailing slots beyond the merged count stay zero.
    ''' </summary>
    Public Sub calculateSmatrix(ByRef Hi() As Double, ByRef Hj() As Double, ByRef Hv() As Double)
        Dim m As Integer

        Dim rowColumns As List(Of Integer)()
        Dim rowValues As List(Of Double)()
        ReDim rowColumns(Nconsolfree - 1)
        ReDim rowValues(Nconsolfree - 1)
        For i = 0 To rowColumns.Length - 1
            rowColumns(i) = New List(Of Integer)()
            rowValues(i) = New List(Of Double)()
        Next
        Dim NnonZeros As Integer
        Dim Hxa() As Integer

        Dim temp As Integer
        Dim temp2 As Double
        Dim iv As Integer
        Dim ijiv As Integer
        Dim mapConsol() As Integer

        Dim dimElementc As Integer


        ' CONSOLIDATION PART

        For element = 0 To elements.Count - 1
            If elements(element).hasFlow Then
                If elements(element).isElementOn Then
                    dimElementc = elements(element).NumNodes
                    mapConsol = New Integer(dimElementc - 1) {}

                    For iv = 0 To dimElementc - 1
                        mapConsol(iv) = MappingSchemeConsol(elements(element).nodesId(iv) - 1)
                    Next

                    ' Assembling global storage matrix

                    For iv = 0 To dimElementc - 1
                        For ijiv = 0 To dimElementc - 1
                            If (mapConsol(iv) < Nconsolfree) Then
                                If (mapConsol(ijiv) < Nconsolfree) Then
                                    rowColumns(mapConsol(iv)).Add(mapConsol(ijiv))
                                    rowValues(mapConsol(iv)).Add(elements(element).getSflow(iv, ijiv)) ' Storativitet
                                End If
                            End If
                        Next
                    Next

                End If
            End If
        Next

        NnonZeros = 0
        For i = 1 To Nconsolfree
            NnonZeros += rowColumns(i - 1).Count
        Next


        ' Hxa is filled below but is discarded when the method returns.
        ReDim Hxa(Nconsolfree)

        ReDim Hi(NnonZeros - 1)
        ReDim Hj(NnonZeros - 1)
        ReDim Hv(NnonZeros - 1)

        ' Order the colgid in rising order        
        For element = 0 To Nconsolfree - 1
            For i = 1 To rowColumns(element).Count - 1
                temp = rowColumns(element)(i)
                temp2 = rowValues(element)(i)
                For m = i - 1 To 0 Step -1
                    If rowColumns(element)(m) <= temp Then Exit For
                    rowColumns(element)(m + 1) = rowColumns(element)(m)
                    rowValues(element)(m + 1) = rowValues(element)(m)
                Next
                rowColumns(element)(m + 1) = temp
                rowValues(element)(m + 1) = temp2
            Next
        Next

        iv = -1
        For element = 0 To Nconsolfree - 1
            If rowColumns(element).Count = 0 Then
                MsgBox(RenumberedDOFtoNodeDOFConsol(element))
            End If
            iv += 1
            Hi(iv) = element
            Hj(iv) = rowColumns(element)(0)
            Hv(iv) = rowValues(element)(0)

            For m = 1 To rowColumns(element).Count - 1

                If rowColumns(element)(m) = rowColumns(element)(m - 1) Then

                    Hv(iv) = Hv(iv) + rowValues(element)(m)
                Else
                    iv += 1
                    Hi(iv) = element
                    Hj(iv) = rowColumns(element)(m)
                    Hv(iv) = rowValues(element)(m)
                End If
            Next
            Hxa(element + 1) = iv + 1
        Next

    End Sub
    ''' <summary>
    ''' Assembles the coupling matrix, with rows on free mechanical dofs after slave-to-master
    ''' redirection and columns on free pressure dofs, both in renumbered order. Unlike in the
    ''' coupled assembly, columns are not offset by NfreeDofs. Output is triples only, and Hxa is
    ''' never filled. Mechanical rows of elements without flow get no entries.
    ''' </summary>
    Public Sub calculateLmatrix(ByRef Hi() As Integer, ByRef Hj() As Integer, ByRef Hv() As Double)
        Dim rowColumns(NfreeDofs - 1) As List(Of Integer)
        Dim rowValues(NfreeDofs - 1) As List(Of Double)
        Dim m As Integer
        Dim i As Integer

        For i = 0 To rowColumns.Length - 1
            rowColumns(i) = New List(Of Integer)()
            rowValues(i) = New List(Of Double)()
        Next
        Dim NnonZeros As Integer
        Dim Hxa() As Integer

        Dim temp As Integer
        Dim temp2 As Double
        Dim iv As Integer

        Dim element As Integer

        Dim col As Integer
        Dim row As Integer

        Dim nnode As Integer
        Dim mapg() As Integer

        Dim dimElement1 As Integer
        Dim dimElement2mech As Integer
        Dim dimelement_Lfmech As Integer

        Dim mapConsol() As Integer
        Dim dimElement_int As Integer


        StartTime = Now
        ' Assemble global objects
        For element = 0 To elements.Count - 1
            If elements(element).isElementOn Then
                dimElement2mech = elements(element).NumDofs
                dimElement1 = elements(element).NumNodes
                dimelement_Lfmech = dimElement2mech * dimElement1


                mapg = New Integer(dimelement_Lfmech - 1) {}


                For i = 0 To elements(element).NumNodes - 1
                    nnode = Nodes(elements(element).nodesId(i) - 1).initialDof - 1

                    ' Mapping
                    For m = 0 To dimElement2mech - 1
                        mapg(dimElement2mech * i + m) = MappingScheme(nnode + m)
                    Next
                Next
                ' Same slave-to-master redirection as in the coupled assembly, so the rows of L
                ' match the rows of that system.
                For m = 0 To dimelement_Lfmech - 1
                    If (SlavingMap(MappingSchemeInv(mapg(m))) <> -1) Then
                        mapg(m) = MappingScheme(SlavingMap(MappingSchemeInv(mapg(m))))
                    End If
                Next
                If elements(element).hasFlow Then
                    ' determine localnodename connected to the main node
                    ' take the mech dofs for the main node

                    ' take the dof of the side nodes
                    ' get the location within the nodlist of the element there are these dofs assigned.
                    dimElement_int = dimElement1

                    mapConsol = New Integer(dimElement_int - 1) {}

                    ' map the local node numbering to the global numbering consodering modifications by the slaving constrains         
                    For i = 0 To dimElement_int - 1
                        mapConsol(i) = MappingSchemeConsol(elements(element).nodesId(i) - 1)
                    Next

                    For row = 0 To dimelement_Lfmech - 1
                        If (mapg(row) < NfreeDofs) Then
                            For col = 0 To dimElement_int - 1
                                If (mapConsol(col) < Nconsolfree) Then
                                    ' u,p part
                                    rowColumns(mapg(row)).Add(mapConsol(col)) ' true same element gets added to same row ones
                                    rowValues(mapg(row)).Add(elements(element).getLcons(row, col)) ' true same value gets added to same row ones
                                End If
                            Next
                        End If
                    Next

                End If
            End If
        Next
        '----------------------------------------------------------------------------------

        NnonZeros = 0
        For i = 1 To NfreeDofs
            NnonZeros += rowColumns(i - 1).Count
        Next
        ReDim Hxa(NfreeDofs)
        ReDim Hi(NnonZeros - 1)
        ReDim Hj(NnonZeros - 1)
        ReDim Hv(NnonZeros - 1)

        ' Order the colgid in rising order
        For element = 0 To NfreeDofs - 1
            For i = 1 To rowColumns(element).Count - 1
                temp = rowColumns(element)(i)
                temp2 = rowValues(element)(i)
                For m = i - 1 To 0 Step -1
                    If rowColumns(element)(m) <= temp Then Exit For
                    rowColumns(element)(m + 1) = rowColumns(element)(m)
                    rowValues(element)(m + 1) = rowValues(element)(m)
                Next
                rowColumns(element)(m + 1) = temp
                rowValues(element)(m + 1) = temp2
            Next
        Next

        iv = -1
        For element = 0 To NfreeDofs - 1
            ' Empty rows are allowed here and produce nothing, since dofs outside flow elements
            ' have no coupling.
            If (rowColumns(element).Count > 0) Then
                iv += 1
                Hi(iv) = element
                Hj(iv) = rowColumns(element)(0)
                Hv(iv) = rowValues(element)(0)

                For m = 1 To rowColumns(element).Count - 1

                    If rowColumns(element)(m) = rowColumns(element)(m - 1) Then
                        Hv(iv) = Hv(iv) + rowValues(element)(m)
                    Else
                        iv += 1
                        Hi(iv) = element
                        Hj(iv) = rowColumns(element)(m)
                        Hv(iv) = rowValues(element)(m)
                    End If
                Next
            End If
        Next
    End Sub


    ''' <summary>
    ''' Adds H times po to q, reading the coordinate triples from calculateHmatrix. Hj is a
    ''' renumbered pressure column, so po is read in original node order through
    ''' MappingSchemeInvConsol. Looping over the whole Hi array includes the zero-valued trailing
    ''' slots, which add nothing.
    ''' </summary>
    Public Sub calculateQo(ByRef q() As Double, ByRef po() As Double, ByRef Hi() As Integer, ByRef Hj() As Integer, ByRef Hv() As Double)
        For i As Integer = 0 To Hi.GetUpperBound(0)
            q(Hi(i)) += Hv(i) * po(MappingSchemeInvConsol(Hj(i)))
        Next
    End Sub

    ''' <summary>
    ''' Adds each active flow element's getQo vector, divided by rho_gwater, into the free pressure
    ''' rows of q. The local positions of nodes without a free pressure dof are collected first and
    ''' handed to getQo with the output array. Entries for those nodes are not added to q.
    ''' </summary>
    Public Sub calculateQoInitial(ByRef q() As Double)
        Dim dimElementc As Integer

        '======================================================================================================================================================================

        For element = 0 To elements.Count - 1
            If elements(element).hasFlow Then
                If elements(element).isElementOn Then
                    dimElementc = elements(element).NumNodes
                    Dim mapConsol(dimElementc - 1) As Integer
                    Dim dimensions As New List(Of Integer)()
                    For iv = 0 To dimElementc - 1
                        mapConsol(iv) = MappingSchemeConsol(elements(element).nodesId(iv) - 1)

                        ' Indices at or above Nconsolfree mark nodes whose pressure dof is not
                        ' free.
                        If (mapConsol(iv) >= Nconsolfree) Then
                            dimensions.Add(iv)
                        End If
                    Next

                    Dim Varlocinp(dimElementc - 1) As Double
                    elements(element).getQo(Varlocinp, dimensions)
                    For iv = 0 To dimElementc - 1
                        If (mapConsol(iv) < Nconsolfree) Then
                            q(mapConsol(iv)) += Varlocinp(iv) / rho_gwater
                        End If
                    Next
                End If
            End If
        Next

    End Sub
#End Region
End Class
