' Reads two whitespace-separated text inputs, one for construction stages and one for their
' groundwater settings, filling the FemStages list, and writes per-stage result text files into
' the outputUrl folder. inputStages must run before inputWaterStages, because the water reader
' only addresses stages by index and never creates them. In both readers the first token of a line
' picks a branch, and the remaining tokens go through Visual Basic's implicit string conversion,
' so a non-numeric token where a number is expected throws. The output routines map each node's
' one-based initialDof into zero-based positions of a solution vector and write one line per node.
' Messages are passed to worker.ReportProgress, tagged with analysiscurrentstage.
Option Explicit On
Imports System.IO 'for the stream writer
Imports System.Math
Imports MathNet.Numerics.LinearAlgebra

Partial Public Class FemSolver

    ''' <summary>
    ''' Only a "stage" line adds to FemStages, through addStage. Every other tag edits the last
    ''' entry, FemStages(FemStages.Count - 1), so those tags belong after the stage line they
    ''' describe.
    ''' </summary>
    Public Sub inputStages(ByVal urlStages As String)

        Using objReader As New System.IO.StreamReader(urlStages)

        Do While objReader.EndOfStream = False
            'reading row
            Dim stringArray() As String = objReader.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            If stringArray.Length = 0 Then Continue Do

            If stringArray(0) = "stage" Then
                ' The choice depends on the token count. Two tokens ("stage N") use
                ' SolverAcceptanceTolerance. Four tokens pass token 3 as the tolerance, so "stage
                ' 2 tol 1e-4" calls addStage(1e-4). Any other count passes tokens 3, 5 and 7 to
                ' the three-argument overload.
                If stringArray.GetUpperBound(0) = 1 Then
                    addStage(SolverAcceptanceTolerance)
                ElseIf stringArray.GetUpperBound(0) = 3 Then
                    addStage(CDbl(stringArray(3)))
                Else
                    addStage(CObj(stringArray(3)), CObj(stringArray(5)), CObj(stringArray(7)))
                End If

            ElseIf stringArray(0) = "Plastic" Then
                ' The AnalysisType codes set in this method are 0 Plastic, 1 Consolidation, 2
                ' Dynamic and 3 StrengthReduction.
                FemStages(FemStages.Count - 1).AnalysisType = 0
            ElseIf stringArray(0) = "StrengthReduction" Then
                FemStages(FemStages.Count - 1).AnalysisType = 3
            ElseIf stringArray(0) = "Consolidation" Then
                FemStages(FemStages.Count - 1).AnalysisType = 1
                ' Token 1 gives the step count and token 2 the time step, stored for
                ' consolidation. Dynamic below uses the same layout.
                FemStages(FemStages.Count - 1).nsteps_cons = stringArray(1)
                FemStages(FemStages.Count - 1).dt_cons = stringArray(2)
            ElseIf stringArray(0) = "Dynamic" Then
                FemStages(FemStages.Count - 1).AnalysisType = 2
                FemStages(FemStages.Count - 1).nsteps_dyn = stringArray(1)
                FemStages(FemStages.Count - 1).dt_dyn = stringArray(2)
            ElseIf stringArray(0) = "EleDeactivate" Then
                ' AlreadyInList keeps the deactivated element list unique, so repeating the same
                ' line in one stage adds nothing.
                If CheckOrderAndDuplicateRoutines.AlreadyInList(FemStages(FemStages.Count - 1).DeactivateElements,
                                                                 stringArray(1)) = False Then
                    FemStages(FemStages.Count - 1).DeactivateElements.Add(stringArray(1))
                End If
            ElseIf stringArray(0) = "ElePartialDeactivate" Then
                Dim tinyStage As New StagePartialDeactivation(stringArray(1), stringArray(2))
                FemStages(FemStages.Count - 1).PartialDeactivateElements.Add(tinyStage)
            ElseIf stringArray(0) = "NodeDeactivate" Then
                If CheckOrderAndDuplicateRoutines.AlreadyInList(FemStages(FemStages.Count - 1).DeactivateNodes,
                                                                stringArray(1)) = False Then
                    FemStages(FemStages.Count - 1).DeactivateNodes.Add(stringArray(1))
                End If
            ElseIf stringArray(0) = "DefinePrestress" Then
                ' PrestressedEles and PrestressedValues are parallel lists, so entry i of one
                ' pairs with entry i of the other. They are not checked for duplicates.
                FemStages(FemStages.Count - 1).PrestressedEles.Add(stringArray(1))
                FemStages(FemStages.Count - 1).PrestressedValues.Add(stringArray(2))
            ElseIf stringArray(0) = "BodyLoad" Then
                ' A nine-token BodyLoad line builds a BodyForceEXint from eight values. Any other
                ' length uses only tokens 1 to 3, and extra tokens are ignored.
                If UBound(stringArray) = 8 Then
                    FemStages(FemStages.Count - 1).BodyForceExIntersect.Add(
                        New BodyForceEXint(stringArray(1), stringArray(2), stringArray(3), stringArray(4),
                                           stringArray(5), stringArray(6), stringArray(7), stringArray(8)))
                Else
                    FemStages(FemStages.Count - 1).BodyForceEx.Add(New BodyForceEX(stringArray(1), stringArray(2), stringArray(3)))
                End If
            ElseIf stringArray(0) = "Traction" Then

                ' A traction line needs at least fourteen tokens. A shorter line throws on the
                ' missing index.
                FemStages(FemStages.Count - 1).ElementTractionForces.Add(
                    New TriangleTraction(stringArray(1), stringArray(2), stringArray(3), stringArray(4),
                                         stringArray(5), stringArray(6), stringArray(7), stringArray(8),
                                         stringArray(9), stringArray(10), stringArray(11), stringArray(12), stringArray(13)))
            ElseIf stringArray(0) = "pointload" Then
                ' Four tokens give a two-component load {Fx, Fy}. Otherwise token 4 is read as Fz,
                ' so the line must then have at least five tokens.
                If UBound(stringArray) = 3 Then
                    Dim Fx As Double = stringArray(2)
                    Dim Fy As Double = stringArray(3)
                    FemStages(FemStages.Count - 1).PointLoads.Add(New NodeLoad(stringArray(1), {Fx, Fy}))
                Else
                    Dim Fx As Double = stringArray(2)
                    Dim Fy As Double = stringArray(3)
                    Dim Fz As Double = stringArray(4)
                    FemStages(FemStages.Count - 1).PointLoads.Add(New NodeLoad(stringArray(1), {Fx, Fy, Fz}))
                End If
            ElseIf stringArray(0) = "equalDof" Then
                ' With three tokens, the number of tied dofs is the smaller numDof of the two
                ' nodes. Node numbers are one-based, hence the "- 1". For example, nodes of 3 and
                ' 2 dofs give 2. This requires Nodes to be loaded already. A fourth token states
                ' the count explicitly.
                If stringArray.GetUpperBound(0) = 2 Then
                    Dim sMinimumNumberOfDofs As Integer =
                            Math.Min(Nodes(stringArray(1) - 1).numDof, Nodes(stringArray(2) - 1).numDof)
                    FemStages(FemStages.Count - 1).equalDofs.Add(New equalDof(stringArray(1), stringArray(2), sMinimumNumberOfDofs))
                Else
                    FemStages(FemStages.Count - 1).equalDofs.Add(New equalDof(stringArray(1), stringArray(2), stringArray(3)))
                End If
            ElseIf stringArray(0) = "trapezoidload" Then
                FemStages(FemStages.Count - 1).trapezoidLoads.Add(
                    New trapezoidload(stringArray(1), stringArray(2), stringArray(3), stringArray(4), stringArray(5)))
            ElseIf stringArray(0) = "undrained" Then
                FemStages(FemStages.Count - 1).undrainedStatus.Add(stringArray(1))
            ElseIf stringArray(0) = "StrengthChange" Then
                FemStages(FemStages.Count - 1).ChangedStrength.Add(New StageStrength(stringArray(1), stringArray(2),
                                                                    stringArray(3), stringArray(4)))
            ElseIf stringArray(0) = "changeElementMaterial" Then
                FemStages(FemStages.Count - 1).ChangeElementMaterial.Add(
                    New StageChangeMat(stringArray(1), stringArray(2)))
            ElseIf stringArray(0) = "ImposedPressure" Then
                FemStages(FemStages.Count - 1).imposeDPnodesCons.Add(
                    New excessPressureRestrain(stringArray(1)))
            ElseIf stringArray(0) = "ImposedDisplacement" Then
                FemStages(FemStages.Count - 1).imposedDisplacements.Add(
                    New ImposedDisplacement(stringArray(1), stringArray(2), stringArray(3)))
            ElseIf stringArray(0) = "NodeDeactivateCons" Then
                If CheckOrderAndDuplicateRoutines.AlreadyInList(FemStages(FemStages.Count - 1).DeactivateNodesCons,
                                                                         stringArray(1)) = False Then
                    FemStages(FemStages.Count - 1).DeactivateNodesCons.Add(stringArray(1))
                End If
            ElseIf stringArray(0) = "ImposedStressState" Then
                ' Tokens 2 to 13 are grouped in threes into s1, s2, s3 and sL, so the line needs
                ' fourteen tokens. Token 1 is passed first to StressState.
                Dim s1 As Double() = {stringArray(2), stringArray(3), stringArray(4)}
                Dim s2 As Double() = {stringArray(5), stringArray(6), stringArray(7)}
                Dim s3 As Double() = {stringArray(8), stringArray(9), stringArray(10)}
                Dim sL As Double() = {stringArray(11), stringArray(12), stringArray(13)}
                FemStages(FemStages.Count - 1).ImposedStressStates.Add(
                    New StressState(stringArray(1), s1, s2, s3, sL))

            ElseIf stringArray(0) = "contraction" Then
                FemStages(FemStages.Count - 1).contractions.Add(
                    New Contraction(stringArray(1), stringArray(2)))
            Else
                ' Unknown tags are reported and skipped, and reading continues with the next line.
                ConsoleWarning("Unknown Stage Tag.Element entry Ignored..")
            End If

        Loop
        End Using

    End Sub

    ''' <summary>
    ''' stage starts at the Integer default of 0, so lines before the first "stage" line apply to
    ''' FemStages(0). A "stage N" line then switches to FemStages(N), using N directly as a
    ''' zero-based index into stages already created by inputStages.
    ''' </summary>
    Public Sub inputWaterStages(ByVal urlWaterStages As String)

        Dim stage As Integer

        Dim objReader As New System.IO.StreamReader(urlWaterStages)
        Do While objReader.EndOfStream = False
            'reading row
            Dim stringArray() As String = objReader.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            If stringArray.Length = 0 Then Continue Do

            If stringArray(0) = "SteadyStateFlow" Then
                ' The FlowAnalysisType codes set here are 0 Dry, 1 SteadyStateFlow and 2
                ' SteadyStateFlowAuto.
                FemStages(stage).FlowAnalysisType = 1
            ElseIf stringArray(0) = "Dry" Then
                FemStages(stage).FlowAnalysisType = 0
            ElseIf stringArray(0) = "SteadyStateFlowAuto" Then
                FemStages(stage).FlowAnalysisType = 2
            ElseIf stringArray(0) = "stage" Then
                stage = stringArray(1)
            ElseIf stringArray(0) = "EleDeactivate" Then
                If CheckOrderAndDuplicateRoutines.AlreadyInList(FemStages(stage).DeactivateElementsFlow,
                                                                 stringArray(1)) = False Then
                    FemStages(stage).DeactivateElementsFlow.Add(stringArray(1))
                End If
            ElseIf stringArray(0) = "NodeDeactivate" Then
                ' A node is deactivated for flow only if it is not already deactivated and has no
                ' imposed head in this stage. Together with the ImposedHead branch, this means
                ' whichever of the two lines comes first wins for that node.
                If CheckOrderAndDuplicateRoutines.AlreadyInList(FemStages(stage).DeactivateNodesFlow,
                                                                stringArray(1)) = False Then
                    If CheckOrderAndDuplicateRoutines.AlreadyInListHead(FemStages(stage).imposeHnodesFlow,
                                                                    stringArray(1)) = False Then
                        FemStages(stage).DeactivateNodesFlow.Add(stringArray(1))
                    End If
                End If
            ElseIf stringArray(0) = "ImposedHead" Then
                ' The mirror of the deactivation check: a head is imposed only on a node that has
                ' no head yet and is not deactivated for flow.
                If CheckOrderAndDuplicateRoutines.AlreadyInListHead(FemStages(stage).imposeHnodesFlow,
                                                                    stringArray(1)) = False Then
                    If CheckOrderAndDuplicateRoutines.AlreadyInList(FemStages(stage).DeactivateNodesFlow,
                                                               stringArray(1)) = False Then
                        FemStages(stage).imposeHnodesFlow.Add(New HeadRestrain(stringArray(1), stringArray(2)))
                    End If
                End If
            ElseIf stringArray(0) = "Imposedflux" Then
                ' Flux entries are not checked for duplicates, so repeated lines add repeated
                ' restraints.
                FemStages(stage).imposeQnodesFlow.Add(New QRestrain(stringArray(1), stringArray(2)))
            ElseIf stringArray(0) = "pressureNodesToElement" Then
                FemStages(stage).PressureToStructuralentries.Add(
                    New pressureToStructural(stringArray(1), stringArray(2), stringArray(3), stringArray(4)))
            ElseIf stringArray(0) = "waterRo*g" Then
                ' NOT PROPER PLACE FOR THAT BUT Q.A.
                rho_gwater = stringArray(1)
            ElseIf stringArray(0) = "permeabilityBoundary" Then
                ' Tokens 1 and 2 are one-based node numbers resolved to Nodes entries. Tokens 3 to
                ' 6 are passed on unchanged.
                Dim permBoundaryElement As _
                    New PermeabilityBoundary(Nodes(stringArray(1) - 1), Nodes(stringArray(2) - 1),
                                             stringArray(3), stringArray(4), stringArray(5), stringArray(6))
                FemStages(stage).permeabilityBoundaries.Add(permBoundaryElement)
            ElseIf stringArray(0) = "InitialWatertable" Then
                Dim watercoord, waterLevel As New List(Of Double)
                ' After the tag, tokens come in coordinate/level pairs. Seven tokens give an upper
                ' bound of 6, and 6 / 2 - 1 = 2, so the loop reads pairs (1,2), (3,4) and (5,6).
                For iWT As Integer = 0 To stringArray.GetUpperBound(0) / 2 - 1
                    watercoord.Add(stringArray(1 + iWT * 2))
                    waterLevel.Add(stringArray(2 + iWT * 2))
                Next
                ' This assignment replaces any water table read earlier for the same stage.
                FemStages(stage).watertableInit = New WaterTable(watercoord, waterLevel)
            ElseIf stringArray(0) = "Seepage" Then
                FemStages(stage).SeepageNodes.Add(stringArray(1))
            Else
                ConsoleWarning("Unknown Water Stage Tag.Element entry Ignored..")
            End If
        Loop
        objReader.Dispose()

    End Sub

    ''' <summary>
    ''' ConsoleWarning and ConsoleWrite do the same thing. Each passes the text as the report's user
    ''' state, with the current stage number as the progress value.
    ''' </summary>
    Public Sub ConsoleWarning(ByVal TEXT As String)
        worker.ReportProgress(analysiscurrentstage, TEXT)
        Exit Sub
    End Sub

    Public Sub ConsoleWrite(ByVal TEXT As String)
        worker.ReportProgress(analysiscurrentstage, TEXT)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Writes one line per 2- or 3-dof node to OUTb-F&lt;id&gt;.txt. Dof numbers are one-based, so
    ''' a node with initialDof 7 prints u(6) and u(7). Nodes with other dof counts produce no line.
    ''' u is late-bound, so any indexable object with GetUpperBound works.
    ''' </summary>
    Public Sub OutPutRestoringForce(ByVal u As Object, ByVal id As Object)
        Using writer As New System.IO.StreamWriter(outputUrl & Convert.ToString("/OUTb-F" & id & ".txt"))
            For iNode = 0 To Nodes.Count - 1
                If Nodes(iNode).numDof = 2 Then
                    ' If a two-dof node's first dof lies beyond the end of u, the line prints "0
                    ' 0", so the line count stays aligned with those nodes.
                    If Nodes(iNode).initialDof <= u.getupperbound(0) Then
                        Dim firstDof As Integer = Nodes(iNode).initialDof
                        writer.WriteLine(u(Nodes(iNode).initialDof - 1) & "  " & u(Nodes(iNode).initialDof))
                    Else
                        writer.WriteLine("0 0")
                    End If
                ElseIf Nodes(iNode).numDof = 3 Then
                    writer.WriteLine(u(Nodes(iNode).initialDof - 1) & "  " & u(Nodes(iNode).initialDof) & "  " &
                                     u(Nodes(iNode).initialDof + 1))
                End If
            Next

        End Using
    End Sub

    Public Sub OutPutDisp(ByVal u As Double(), ByVal istage As Integer)
        ' The layout is the same as the restoring-force output, written to OUTdisp<istage>.txt. u
        ' must cover every dof of every 2- and 3-dof node, since no bounds check is made here.
        Using writer As New System.IO.StreamWriter(outputUrl & Convert.ToString("/OUTdisp" & istage & ".txt"))
            For iNode = 0 To Nodes.Count - 1
                If Nodes(iNode).numDof = 2 Then
                    Dim firstDof As Integer = Nodes(iNode).initialDof
                    writer.WriteLine(u(Nodes(iNode).initialDof - 1) & "  " & u(Nodes(iNode).initialDof))
                ElseIf Nodes(iNode).numDof = 3 Then
                    writer.WriteLine(u(Nodes(iNode).initialDof - 1) & "  " & u(Nodes(iNode).initialDof) & "  " &
                                     u(Nodes(iNode).initialDof + 1))
                End If
            Next
        End Using
    End Sub

    Public Sub OutPutFs(ByVal FS As Double, ByVal istage As Integer)
        Using writer As New System.IO.StreamWriter(outputUrl & Convert.ToString("/OUTfs" & istage & ".txt"))
            ' The file holds only the single safety factor value for the stage.
            writer.WriteLine(FS)
        End Using
    End Sub
    Public Sub OutPutNonConvergingNodes(ByRef percentage As Double, ByVal FailedNodes As List(Of Integer))
        ' The first line is the percentage. Each following line holds a failed node's number and
        ' its x and y. FailedNodes holds one-based node numbers, hence the "- 1".
        Using writer As New System.IO.StreamWriter(outputUrl & Convert.ToString("/FailToConverge.txt"))
            writer.WriteLine(percentage)
            For inode = 0 To FailedNodes.Count - 1
                writer.WriteLine(FailedNodes(inode) & " " & Nodes(FailedNodes(inode) - 1).x & " " &
                                                Nodes(FailedNodes(inode) - 1).y)
            Next
        End Using
    End Sub

    Public Sub OutPutHead(ByVal H As Double(), ByVal istage As Integer)
        ' Heads are written in Nodes order, one per line. H is indexed by node position and must
        ' have at least Nodes.Count entries.
        Using writer As New System.IO.StreamWriter(outputUrl & Convert.ToString("/OUThead" & istage & ".txt"))
            For iNode = 0 To Nodes.Count - 1
                writer.WriteLine(H(iNode))
            Next
        End Using
    End Sub

    Public Sub OutPutPressureWithSuction(ByVal H As Double(), ByVal istage As Integer)
        Using writer As New System.IO.StreamWriter(outputUrl & Convert.ToString("/OUTpressureSuction" & istage & ".txt"))
            For iNode = 0 To Nodes.Count - 1
                ' Subtracting the node's y from its head gives pressure head, which is negative
                ' where the head lies below the node. For example, H = 10 at y = 12 writes -2.
                writer.WriteLine(H(iNode) - Nodes(iNode).y)
            Next
        End Using
    End Sub

End Class
