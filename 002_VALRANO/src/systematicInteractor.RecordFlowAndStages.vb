' Writes the staged-analysis input file stages.txt: a header per stage with its tolerances, the
' component activation for that stage, any analysis-type command, and the flow boundary
' conditions. recordStages controls the order of output. It writes stage 0, sets every non-soil
' component inactive, can impose K0 stresses, and then handles each configured stage: it activates
' components and writes consolidation, strength-reduction or dynamic commands before drainage and
' stress records. Three flow routines turn a stage's water table and ground surface into
' NodeDeactivate, ImposedHead and Seepage lines. They share the class's Nodes, walls, tunnels,
' StageWaterTable, StageSurfaces and the left, right and bottom boundary coordinates.
Imports System.IO

Partial Friend Class systematicInteractor


    ' Format
    '** steps
    'stage 0 tol 0.03 substeptol 0.03 substepdist 0.1
    ' ... flow
    ' ... assembly of supports new
    ' ... activation of soils
    ' ... activation of walls
    ' quietconstruction
    ' consolidation 10 365/10 *optional*
    ' record stress equilibrium
    ' ... nodes 
    '(repeat from stage 1 until last stage)
    '*****************************************

    Public Sub recordflowstageHydrostatic(dir, stg, outputfile, structuralNodes)
        ' Hydrostatic flow fixes the head at every active node outside walls, so the solver does
        ' not need to locate a free surface.
        outputfile.WriteLine("SteadyStateFlow")

        ' record deactivation of dry nodes
        For i = 0 To Nodes.Count - 1
            ' structuralNodes is indexed in parallel with Nodes. VB's Or evaluates both sides, so
            ' structuralNodes(i) must exist even for three-DOF nodes.
            If Nodes(i).ndofs = 3 Or structuralNodes(i) Then
                outputfile.WriteLine("NodeDeactivate " & Nodes(i).id)
            Else
                ' A node inside any wall gets no record at all. The wall loop runs to the end even
                ' after it finds a hit.
                Dim inwall As Boolean = False
                For j = 0 To walls.Count - 1
                    If walls(j).InWall(Nodes(i).x, Nodes(i).y) Then
                        inwall = True
                    End If
                Next
                If inwall = True Then Continue For
                ' A node on or above the water table gets a head equal to its own elevation, which
                ' means zero pore pressure. For example, a node at y 4 under a table at 2 writes
                ' "ImposedHead id 4".
                If StageWaterTable(stg).isaboveOrOnSurface(Nodes(i).x, Nodes(i).y) Then
                    'dry node: fix watertable beneath node
                    outputfile.WriteLine("ImposedHead " & Nodes(i).id & " " & Nodes(i).y)
                Else
                    ' A submerged node takes the table level as its head. For example, a node at y
                    ' -3 under a table at 2 gets head 2, which is 5 units of pressure head.
                    outputfile.WriteLine("ImposedHead " & Nodes(i).id & " " & StageWaterTable(stg).getY(Nodes(i).x))
                End If
            End If
        Next

        ' record imposed heads at wall contact nodes
        For i = 0 To walls.Count - 1
            ' Wall contact nodes are kept outside Nodes, so they get their own pass with the same
            ' dry/wet rule.
            For j = 0 To walls(i).ContactLeft.Count - 1
                If StageWaterTable(stg).isaboveOrOnSurface(walls(i).ContactLeft(j).x, walls(i).ContactLeft(j).y) Then
                    outputfile.WriteLine("ImposedHead " & walls(i).ContactLeft(j).id & " " & walls(i).ContactLeft(j).y)
                Else
                    outputfile.WriteLine("ImposedHead " & walls(i).ContactLeft(j).id & " " & StageWaterTable(stg).getY(walls(i).ContactLeft(j).x))
                End If
            Next j
            For j = 0 To walls(i).ContactRight.Count - 1
                ' The right-hand contacts pass the extra argument 1 to both the dry test and getY,
                ' so the test and the written head refer to the same side. The left loop uses the
                ' default.
                If StageWaterTable(stg).isaboveOrOnSurface(walls(i).ContactRight(j).x, walls(i).ContactRight(j).y, 1) Then
                    outputfile.WriteLine("ImposedHead " & walls(i).ContactRight(j).id & " " & walls(i).ContactRight(j).y)
                Else
                    outputfile.WriteLine("ImposedHead " & walls(i).ContactRight(j).id & " " & StageWaterTable(stg).getY(walls(i).ContactRight(j).x, 1))
                End If
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' The confined variant fixes heads only on dry nodes, lateral boundaries and submerged ground
    ''' surface. It deactivates nodes above the current ground, and any other node is written with
    ''' no condition.
    ''' </summary>
    Public Sub recordflowstageSteadyConfined(dir, stg, outputfile, structuralNodes)

        outputfile.WriteLine("SteadyStateFlow")

        ' record deactivation of dry nodes
        For i = 0 To Nodes.Count - 1
            If Nodes(i).ndofs = 3 Or structuralNodes(i) Then
                outputfile.WriteLine("NodeDeactivate " & Nodes(i).id)
            Else
                Dim inwall As Boolean = False
                For j = 0 To walls.Count - 1
                    If walls(j).InWall(Nodes(i).x, Nodes(i).y) Then
                        inwall = True
                    End If
                Next
                If inwall = True Then Continue For
                ' A node above the top surface has no elements around it, so it is removed from
                ' the flow problem.
                If NodesWithNoelements(Nodes(i).id, Nodes(i).x, Nodes(i).y) Then
                    outputfile.WriteLine("NodeDeactivate " & Nodes(i).id)
                ElseIf StageWaterTable(stg).isaboveOrOnSurface(Nodes(i).x, Nodes(i).y) Then
                    'dry node: fix watertable beneath node
                    outputfile.WriteLine("ImposedHead " & Nodes(i).id & " " & Nodes(i).y)
                ElseIf Nodes(i).y = bottom Then
                    ' The bottom check comes before the left and right checks, so bottom corner
                    ' nodes never receive a lateral fixed head.
                    Continue For
                ElseIf StageWaterTable(stg).isbelowOrOnSurface(Nodes(i).x, Nodes(i).y, 0) And Nodes(i).x = left Then
                    ' Lateral boundary nodes on or below the table get the table level as their
                    ' head. Nodes there that sit above the table fall through to the next test.
                    outputfile.WriteLine("ImposedHead " & Nodes(i).id & " " & StageWaterTable(stg).getY(Nodes(i).x))
                ElseIf StageWaterTable(stg).isbelowOrOnSurface(Nodes(i).x, Nodes(i).y, 0) And Nodes(i).x = right Then
                    outputfile.WriteLine("ImposedHead " & Nodes(i).id & " " & StageWaterTable(stg).getY(Nodes(i).x))
                ElseIf StageSurfaces(stg).isabove(Nodes(i).x, StageWaterTable(stg).getY(Nodes(i).x), 0) Then
                    ' The table lies above the ground at this x, which means ponded water. Only
                    ' nodes on the ground surface take the pond level as their head.
                    If StageSurfaces(stg).isonSurface(Nodes(i).x, Nodes(i).y, 0) Then
                        outputfile.WriteLine("ImposedHead " & Nodes(i).id & " " & StageWaterTable(stg).getY(Nodes(i).x))
                    End If
                End If

            End If
        Next

        ' record imposed heads and deactivation of wall contact nodes
        For i = 0 To walls.Count - 1
            For j = 0 To walls(i).ContactLeft.Count - 1
                If StageWaterTable(stg).isaboveOrOnSurface(walls(i).ContactLeft(j).x, walls(i).ContactLeft(j).y) Then
                    outputfile.WriteLine("ImposedHead " & walls(i).ContactLeft(j).id & " " & walls(i).ContactLeft(j).y)
                Else
                    If StageSurfaces(stg).isabove(walls(i).ContactLeft(j).x, StageWaterTable(stg).getY(walls(i).ContactLeft(j).x)) Then
                        If StageSurfaces(stg).isonSurface(walls(i).ContactLeft(j).x, walls(i).ContactLeft(j).y) Then
                            outputfile.WriteLine("ImposedHead " & walls(i).ContactLeft(j).id & " " & StageWaterTable(stg).getY(walls(i).ContactLeft(j).x))
                        End If
                    ElseIf StageSurfaces(stg).isabove(walls(i).ContactLeft(j).x, walls(i).ContactLeft(j).y) Then
                        ' The contact node lies above the ground and the water is not ponded, so
                        ' it is removed instead of being given a head.
                        outputfile.WriteLine("NodeDeactivate " & walls(i).ContactLeft(j).id)
                    End If

                End If
            Next j
            For j = 0 To walls(i).ContactRight.Count - 1
                If StageWaterTable(stg).isaboveOrOnSurface(walls(i).ContactRight(j).x, walls(i).ContactRight(j).y, 1) Then
                    outputfile.WriteLine("ImposedHead " & walls(i).ContactRight(j).id & " " & walls(i).ContactRight(j).y)
                Else
                    If StageSurfaces(stg).isabove(walls(i).ContactRight(j).x, StageWaterTable(stg).getY(walls(i).ContactRight(j).x, 1), 1) Then
                        If StageSurfaces(stg).isonSurface(walls(i).ContactRight(j).x, walls(i).ContactRight(j).y, 1) Then
                            outputfile.WriteLine("ImposedHead " & walls(i).ContactRight(j).id & " " & StageWaterTable(stg).getY(walls(i).ContactRight(j).x, 1))
                        End If
                    ElseIf StageSurfaces(stg).isabove(walls(i).ContactRight(j).x, walls(i).ContactRight(j).y, 1) Then
                        outputfile.WriteLine("NodeDeactivate " & walls(i).ContactRight(j).id)
                    End If

                End If
            Next j
        Next i
        For i = 0 To tunnels.Count - 1
            ' Each tunnel writes its own flow conditions into the same file after the wall
            ' records.
            tunnels(i).recordFlowStage(outputfile, stg)
        Next

    End Sub

    ''' <summary>
    ''' The unconfined variant lets the solver find the free surface itself. It supplies only a
    ''' starting water table and the seepage faces.
    ''' </summary>
    Public Sub recordflowstageSteadyUnconfined(stg, outputfile, structuralNodes)

        outputfile.WriteLine("SteadyStateFlowAuto IgnoreSuction")
        Dim line As String = "InitialWatertable "
        For i = 0 To StageWaterTable(stg).x.Count - 1
            line += " " & StageWaterTable(stg).x(i) & " " & StageWaterTable(stg).yL(i)
            ' Where the left and right levels differ at a point, a second pair with the same x is
            ' written to make a vertical step. For example, x 5 with yL 2 and yR 4 becomes " 5 2 5
            ' 4".
            If StageWaterTable(stg).yL(i) <> StageWaterTable(stg).yR(i) Then line += " " & StageWaterTable(stg).x(i) & " " & StageWaterTable(stg).yR(i)
        Next
        outputfile.WriteLine(line)
        ' record deactivation of structural nodes and seepage boundaries
        For i = 0 To Nodes.Count - 1
            If Nodes(i).ndofs = 3 Or structuralNodes(i) Then
                outputfile.WriteLine("NodeDeactivate " & Nodes(i).id)
            Else
                ' Bottom nodes are skipped before the lateral checks, so corners get no Seepage.
                ' Walls are not tested in this variant.
                If ((Nodes(i).y = bottom)) Then Continue For
                If (Nodes(i).x = left) Then
                    ' Nodes on the lateral boundaries and on the ground surface are marked as
                    ' seepage faces. Interior nodes get no record.
                    outputfile.WriteLine("Seepage " & Nodes(i).id)
                ElseIf (Nodes(i).x = right) Then
                    outputfile.WriteLine("Seepage " & Nodes(i).id)
                ElseIf (StageSurfaces(stg).isonSurface(Nodes(i).x, Nodes(i).y, 0)) Then
                    outputfile.WriteLine("Seepage " & Nodes(i).id)
                End If

            End If
        Next
        For i = 0 To tunnels.Count - 1
            tunnels(i).recordFlowStage(outputfile, stg)
        Next

    End Sub

    ''' <summary>
    ''' Returns True when the point lies above the surface from CalculateTopSurface. That surface is
    ''' rebuilt on every call, and id is not used.
    ''' </summary>
    Function NodesWithNoelements(id, xp, yp)
        Dim Surf As FEsurfaces = CalculateTopSurface()

        If Surf.isabove(xp, yp) Then
            Return True
        Else
            Return False
        End If
    End Function
    Sub recordStages(dir As String)

        Dim stagefilename As String = dir & "\" & "stages.txt"
        ' Using closes the writer when the block ends, including when an exception is thrown
        ' partway through.
        Using outputfile As New StreamWriter(stagefilename)
            ' initial stress analysis
            outputfile.WriteLine("stage " & 0 & " tol " & 0.03 & " substeptol " & 0.03 & " substepdist " & 0.1)


            ' Activate the supports
            ActivateForGreenfieldStage()

            ' De-activate all non-soil elements that may be active
            For wal = 0 To walls.Count - 1
                ' These resets run after ActivateForGreenfieldStage, so they override any
                ' activation that call set on these collections.
                walls(wal).active = False
            Next
            For wal = 0 To gravitywalls.Count - 1
                gravitywalls(wal).active = False
            Next
            For wal = 0 To tunnels.Count - 1
                tunnels(wal).active = False
            Next
            For wal = 0 To heelblocks.Count - 1
                heelblocks(wal).active = False
            Next

            For sup = 0 To Supports.Count - 1
                Supports(sup).active = False
            Next

            For sele = 0 To SupportElements.Count - 1
                SupportElements(sele).active = False
            Next


            For sn = 0 To SoilNails.Count - 1
                SoilNails(sn).active = False
            Next

            For sn = 0 To soilzones.Count - 1
                soilzones(sn).active = False
            Next

            If DS.FEMenableK0Conditions Then
                ' The K0 stresses are written before the stage 0 equilibrium record, so they are
                ' part of the initial stress stage.
                imposeK0stressState(outputfile)
            End If

            ' record stress equilibrium and conditions
            recordStage(0, outputfile) ' this is the HST

            ' for the remaining stages
            For i = 0 To Nstages - 1
                ' Stage numbers in the file are i + 1, while the staging index is i. tol stays
                ' fixed at 0.03, while the substep values come from each stage.
                outputfile.WriteLine("stage " & i + 1 & " tol " & 0.03 & " substeptol " & DS.Staging(0).S(i).FE_SubStepRelativeTolerance & " substepdist " & DS.Staging(0).S(i).FE_InitialSubStepIncrement)

                ' Activation happens before the analysis command, so the command follows the stage
                ' header directly in the file.
                ActivateForStage(i)
                If DS.Staging(0).S(i).AnalysisType = DesignSection.StageAnalysisTypes.CoupledConsolidationAnalysis Then
                    Dim Nsteps As Integer
                    Dim dt As Double
                    ' Consolidation always uses 30 equal steps. For example, a duration of 365
                    ' gives dt = 365 / 30 ≈ 12.17.
                    Nsteps = 30
                    dt = DS.Staging(0).S(i).Stage_Duration / Nsteps
                    outputfile.WriteLine("Consolidation " & Nsteps & " " & dt)

                    ' Consolidation boundaries are written only for coupled consolidation stages,
                    ' right after the Consolidation line.
                    Call recordConsolidationboundaries(i, outputfile)
                Else
                    If DS.Staging(0).S(i).AnalysisType = DesignSection.StageAnalysisTypes.CphiReductionAnalysis Then
                        outputfile.WriteLine("StrengthReduction")
                    Else
                        If DS.Staging(0).S(i).AnalysisType = DesignSection.StageAnalysisTypes.DynamicAnalysis Then
                            ' Stage types other than consolidation, strength reduction or dynamic
                            ' write no extra analysis command.
                            outputfile.WriteLine("Dynamic " & DS.Staging(0).S(i).dynaN & " " & DS.Staging(0).S(i).dynaDt)
                        End If
                    End If
                End If

                ' impose drainage conditions if applicable
                recordDrainage(i, outputfile)
                ' record stress equilibrium and conditions
                recordStage(i, outputfile)
            Next

        End Using

    End Sub

    Sub imposeK0stressState(outputfile As StreamWriter)

        ' loop over all elements
        Dim horizontalStress = New Double(2) {}
        ' The three-entry arrays are reused for every element, and each pass of the
        ' integration-point loop overwrites all three entries.
        Dim verticalStress = New Double(2) {}
        For i = 0 To SoilElements.Count - 1
            ' for all the integration points of the element
            For igp = 0 To 2
                Dim x, y As Double
                ' getXYgp sets x and y to the coordinates of integration point igp, where the K0
                ' stresses are evaluated.
                SoilElements(i).getXYgp(igp, x, y)
                ' The SVE_DS result is negated. horizontalStress scales it by the Ko_AtXYZ factor at the same
                ' point, so both keep the same sign. For example, 100 and 0.5 give verticalStress = -100 and
                ' horizontalStress = -50.
                verticalStress(igp) = -DS.SVE_DS(0, x, y, boring, True, Mysoils, DS, True, MOD_SoilCodes.SoilCodes(0), False, Project3D.Slabs, Project3D)
                horizontalStress(igp) = DS.Ko_AtXYZ(0, x, y, Project3D.Borings, Project3D.Soils, Project3D) * verticalStress(igp)
            Next
            Dim line As String
            ' The layout is three horizontalStress values, three verticalStress values, three zeros, then the three horizontalStress
            ' values again. The order must match what the reader of stages.txt expects.
            line = horizontalStress(0) & " " & horizontalStress(1) & " " & horizontalStress(2) & " " & verticalStress(0) & " " & verticalStress(1) & " " & verticalStress(2) & " 0 0 0 " & horizontalStress(0) & " " & horizontalStress(1) & " " & horizontalStress(2)
            ' Each soil element writes one line: its id followed by the twelve stress values.
            outputfile.WriteLine("ImposedStressState " & SoilElements(i).eleId & " " & line)

        Next
    End Sub


End Class
