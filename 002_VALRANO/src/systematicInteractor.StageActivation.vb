' Prepares a staged finite-element model for one construction stage and writes its text input:
' soil material lines, element records, boundary constraints, an empty load file and hydrostatic
' water records. ActivateForStage, or ActivateForGreenfieldStage for stage 0, first sets the
' active flags of walls, gravity walls, heel blocks, supports, nails and soil zones from the
' design section DS. It then re-evaluates nodes and soil elements against StageSurfaces(stg), and
' the hydrostatic writer reads the resulting soil element flags. The element collections are kept
' parallel to the matching DS lists by index, and node ids are one-based against the zero-based
' Nodes list.
Imports VALRANO.MODsoils
Imports VALRANO.MOD_DesignSectionClass

Partial Class systematicInteractor

    ''' <summary>
    ''' Writes one input line for material number i using soil record id; the keyword comes from
    ''' FEMmodel 0 to 5, and any other value writes nothing. Undrained branches put Su times ConvC
    ''' in the cohesion slot with 0.1 and 0.1 in the two angle slots, then k; drained branches put c
    ''' times ConvC, FR and FRmodified.
    ''' </summary>
    Sub userDefinedMaterials(i As Integer, id As Integer, outputfile As System.IO.StreamWriter)

        ' Fixed reference stress used only to scale E for the exponential model, giving E times
        ' 1.7.
        Dim sigma_ref As Double = 0.85
        ' Clamps yAngle to the range 5 to FR: yAngle 2 with FR 30 gives 5, 10 gives 10, 40 gives
        ' 30. If FR is below 5 the result is FR.
        Dim FRmodified As Double = Math.Min(Math.Max(5, Mysoils(id).yAngle), Mysoils(id).FR)
        ' This is E/(3(1-2v)), the elastic bulk modulus form, despite the name G; with E 30000 and
        ' v 0.3 it is 25000.
        Dim G As Double = Mysoils(id).E / 3 / (1 - 2 * Mysoils(id).v)
        ' Value written after the undrained keyword; it shrinks to zero as v reaches 0.495. With E
        ' 30000 and v 0.3: 300 × 0.195 × 25000 / 1.3 = 1125000.
        Dim k As Double = 300 * (0.495 - Mysoils(id).v) * G / (1 + Mysoils(id).v)

        If Mysoils(id).FEMmodel = 0 Then

            If Mysoils(id).IsUndrained Then
                ' Mohr-Coulomb undrained lines end with k and a trailing 0, as do the exponential
                ' and Drucker-Prager ones; the two hardening models omit the trailing 0.
                outputfile.WriteLine("MohrCoulombOpt " & i & " " & Mysoils(id).E & " " & Mysoils(id).v & " " & Mysoils(id).Su * DS.ProjectInfo.ConvC & " " & 0.1 & " " & 0.1 & " undrained " & k & " " & 0)
            Else
                outputfile.WriteLine("MohrCoulombOpt " & i & " " & Mysoils(id).E & " " & Mysoils(id).v & " " & Mysoils(id).c * DS.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & FRmodified & " drained ")
            End If
        ElseIf Mysoils(id).FEMmodel = 1 Then

            If Mysoils(id).IsUndrained Then
                ' The stiffness slot holds E × 2 × sigma_ref, and unlike Mohr-Coulomb the
                ' unloading stiffness rEur × E, exponent m and Pref are written too.
                outputfile.WriteLine("ExponentialOpt " & i & " " & Mysoils(id).E * 2 * sigma_ref & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).v & " " & Mysoils(id).Su * DS.ProjectInfo.ConvC & " " & 0.1 & " " & 0.1 & " undrained " & k & " " & 0)
            Else
                outputfile.WriteLine("ExponentialOpt " & i & " " & Mysoils(id).E * 2 * sigma_ref & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).v & " " & Mysoils(id).c * DS.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & FRmodified & " drained ")
            End If
        ElseIf Mysoils(id).FEMmodel = 2 Then
            If Mysoils(id).IsUndrained Then
                ' Hardening models write vur rather than v as the Poisson ratio, with E then rEur
                ' × E as the two stiffnesses.
                outputfile.WriteLine("HardeningOpt " & i & " " & Mysoils(id).E & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).vur & " " & Mysoils(id).Su * DS.ProjectInfo.ConvC & " " & 0.1 & " " & 0.1 & " undrained " & k)
            Else
                outputfile.WriteLine("HardeningOpt " & i & " " & Mysoils(id).E & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).vur & " " & Mysoils(id).c * DS.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & FRmodified & " drained ")
            End If

        ElseIf Mysoils(id).FEMmodel = 3 Then

            If Mysoils(id).IsUndrained Then
                ' Adds Go and g70 after the two stiffnesses; otherwise the layout matches
                ' HardeningOpt.
                outputfile.WriteLine("HardeningSmallOpt " & i & " " & Mysoils(id).E & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).Go & " " & Mysoils(id).g70 & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).vur & " " & Mysoils(id).Su * DS.ProjectInfo.ConvC & " " & 0.1 & " " & 0.1 & " undrained " & k)
            Else
                outputfile.WriteLine("HardeningSmallOpt " & i & " " & Mysoils(id).E & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).Go & " " & Mysoils(id).g70 & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).vur & " " & Mysoils(id).c * DS.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & FRmodified & " drained ")
            End If
        ElseIf Mysoils(id).FEMmodel = 4 Then
            ' as suggested by Simple simulation of the behaviour of stable tunnels in plastic ground supported by a shallow lining or a thin shell
            Dim HB_a As Double = 0.5 + (1 / 6) * (Math.Exp(-Mysoils(id).GSI / 15) - Math.Exp(-20 / 3))
            ' Together with HB_a, derives the Hoek-Brown parameters from GSI, the disturbance Dhb
            ' and mi. With GSI 100 and Dhb 0, s = 1, mb = mi and a = 0.5 since the two
            ' exponentials in a cancel. There is no undrained branch; the line always ends with
            ' FRmodified and drained.
            Dim HB_s As Double = Math.Exp((Mysoils(id).GSI - 100) / (9 - 3 * Mysoils(id).Dhb))
            Dim HB_mb As Double = Mysoils(id).mi * Math.Exp((Mysoils(id).GSI - 100) / (28 - 14 * Mysoils(id).Dhb))
            Dim HB_sci As Double = Mysoils(id).sci
            outputfile.WriteLine("HoekBrown " & i & " " & Mysoils(id).E & " " & Mysoils(id).v & " " & HB_a & " " & HB_s & " " & HB_mb & " " & HB_sci & " " & FRmodified & " drained ")

        ElseIf Mysoils(id).FEMmodel = 5 Then
            If Mysoils(id).IsUndrained Then
                ' Same slot layout as the Mohr-Coulomb line, under the Drucker-Prager keyword.
                outputfile.WriteLine("DruckerPragerOpt " & i & " " & Mysoils(id).E & " " & Mysoils(id).v & " " & Mysoils(id).Su * DS.ProjectInfo.ConvC & " " & 0.1 & " " & 0.1 & " undrained " & k & " " & 0)
            Else
                outputfile.WriteLine("DruckerPragerOpt " & i & " " & Mysoils(id).E & " " & Mysoils(id).v & " " & Mysoils(id).c * DS.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & FRmodified & " drained ")
            End If

        End If


    End Sub
    ''' <summary>
    ''' Writes elements.txt under dir, replacing any existing file, by letting each object record
    ''' itself in a fixed order: soil elements, walls, gravity walls, tunnels, heel blocks,
    ''' supports, support elements, then soil nails. Changing that order changes the file layout.
    ''' </summary>
    Sub recordElements(dir)
        Dim txtfilepath As String
        txtfilepath = dir & "\elements.txt"

        Using outputfile As New System.IO.StreamWriter(txtfilepath)

            For i = 0 To SoilElements.Count - 1
                SoilElements(i).record(outputfile)
            Next
            For i = 0 To walls.Count - 1
                walls(i).record((outputfile))
            Next
            For i = 0 To gravitywalls.Count - 1
                gravitywalls(i).record(outputfile)
            Next
            For i = 0 To tunnels.Count - 1
                tunnels(i).record(outputfile)
            Next
            For i = 0 To heelblocks.Count - 1
                heelblocks(i).record(outputfile)
            Next
            For i = 0 To Supports.Count - 1
                Supports(i).record(outputfile)
            Next


            For i = 0 To SupportElements.Count - 1
                SupportElements(i).record(outputfile)
            Next

            For i = 0 To SoilNails.Count - 1
                SoilNails(i).record(outputfile)
            Next

        End Using

    End Sub


    ''' <summary>
    ''' Writes constraints.txt with one line per restrained two-dof node: the id followed by two 0/1
    ''' flags. Nodes with any other ndofs are skipped.
    ''' </summary>
    Public Sub exportConstraints(dir)
        Dim txtfilepath As String
        txtfilepath = dir & "\constraints.txt"

        Dim i As Integer
        Using outputfile As New System.IO.StreamWriter(txtfilepath)

            For i = 0 To Nodes.Count - 1 ' Restrains
                If Nodes(i).ndofs = 2 Then
                    ' Positions are compared exactly against left, right and bottom, so a node off
                    ' only by rounding gets no line. Side nodes get 1 0, while a side node at the
                    ' bottom gets 1 1.
                    If Nodes(i).x = left Or Nodes(i).x = right Then
                        If Nodes(i).y = bottom Then
                            outputfile.WriteLine(Nodes(i).id & " " & 1 & " " & 1)
                        Else
                            outputfile.WriteLine(Nodes(i).id & " " & 1 & " " & 0)

                        End If

                    Else
                        ' Interior nodes are written only on the bottom edge, as 1 1; interior
                        ' nodes above it produce no line.
                        If Nodes(i).y = bottom Then
                            outputfile.WriteLine(Nodes(i).id & " " & 1 & " " & 1)
                        End If

                    End If
                End If
            Next

        End Using

    End Sub
    ''' <summary>
    ''' Opening the writer creates loads.txt or empties an existing one; nothing is written before
    ''' it closes, so the file is left empty.
    ''' </summary>
    Sub recordLoads(dir As String)
        Dim txtfilepath As String
        txtfilepath = dir + "\loads.txt"

        Using outputfile As New System.IO.StreamWriter(txtfilepath)


        End Using

    End Sub
    ''' <summary>
    ''' Evaluates nodes and soil elements against the stage-0 surface; gravity walls and heel blocks
    ''' cut out material only if their active flags are already set.
    ''' </summary>
    Sub ActivateForGreenfieldStage()

        DeactivateNodes(0)
        DeactivateSoilElements(0)

    End Sub
    ''' <summary>
    ''' Sets the activity of every structural object for stage stg, then re-evaluates nodes and soil
    ''' elements. The gravity wall and heel block flags must be set before DeactivateNodes and
    ''' DeactivateSoilElements, which read them.
    ''' </summary>
    Sub ActivateForStage(stg)
        Dim igw, iw As Integer
        ' Each Staging entry maps either to the next gravity wall or to the next wall, so igw and
        ' iw advance whether or not the wall is active, and both lists must follow Staging order.
        ' Walls are only switched on here, never off.
        For j = 0 To DS.Staging.Count - 1
            If DS.Staging(j).MyWall.UseRT_Wall = True And (DS.Staging(j).RT_Wal.GeneralType = 0 Or DS.Staging(j).RT_Wal.GeneralType = 3) Then
                ' Not binds looser than =, so this reads Not (AnyWallIsActive = False), which is
                ' true only when a wall is active in this stage.
                If Not DS.Staging(j).S(stg).AnyWallIsActive = False Then
                    gravitywalls(igw).active = True
                End If
                igw = igw + 1
            Else
                If Not DS.Staging(j).S(stg).AnyWallIsActive = False Then
                    walls(iw).active = True
                    Dim cnta As Integer = 0
                    If Not IsNothing(DS.WallElements) Then
                        ' Wall elements belonging to staging entry j are taken in their DS order
                        ' and copied into walls(iw).wallelements by a separate counter, so both
                        ' lists must hold that wall's elements in the same order.
                        For ie = 0 To DS.WallElements.Count - 1
                            If DS.WallElements(ie).WallIndex = j Then
                                walls(iw).wallelements(cnta).IsActive = DS.WallElements(ie).IsActive(stg)
                                cnta = cnta + 1
                            End If
                        Next
                    End If
                End If
                iw = iw + 1
            End If
        Next

        ' Tunnels are active in every stage.
        For i = 0 To tunnels.Count - 1
            tunnels(i).active = True
        Next
        ' These loops mirror DS flags by index, so each list must match its DS counterpart in
        ' length and order.
        For i = 0 To heelblocks.Count - 1
            If DS.HeelBlocks(i).IsActive(stg) Then
                heelblocks(i).active = True
            Else
                heelblocks(i).active = False
            End If
        Next
        For i = 0 To Supports.Count - 1
            If DS.Supports(i).IsActive(stg) Then
                Supports(i).active = True
            Else
                Supports(i).active = False
            End If
        Next

        For i = 0 To SupportElements.Count - 1
            If DS.SupportElements(i).IsActive(stg) Then
                SupportElements(i).active = True
            Else
                SupportElements(i).active = False
            End If
        Next

        For i = 0 To SoilNails.Count - 1
            If DS.SoilNails(i).IsActive(stg) Then
                SoilNails(i).active = True
            Else
                SoilNails(i).active = False
            End If
        Next
        For i = 0 To soilzones.Count - 1
            If DS.SoilZones(i).IsActive(stg) Then
                soilzones(i).active = True
            Else
                soilzones(i).active = False
            End If
        Next


        ' Runs after the flags above, so the gravity wall and heel block perimeters used inside
        ' reflect this stage.
        DeactivateNodes(stg)

        DeactivateSoilElements(stg)

        ' Runs after DeactivateNodes and overrides the state of every wall contact node with its
        ' own surface test.
        DeactivateNodesInWalls(stg)

        ' Done last so gravity wall nodes stay active even above the stage surface; node ids are
        ' one-based, hence id - 1.
        For i = 0 To gravitywalls.Count - 1
            If gravitywalls(i).active Then
                For j = 0 To gravitywalls(i).wallNodes.Count - 1
                    Nodes(gravitywalls(i).wallNodes(j).id - 1).active = True
                Next
            End If
        Next

        ' Loads are active in every stage.
        For i = 0 To Loads.Count - 1
            Loads(i).active = True
        Next


    End Sub
    ''' <summary>
    ''' Nodes with three dofs keep their previous state; every other node is active when on or below
    ''' the stage surface. Active gravity walls and heel blocks then switch off non-superstructure
    ''' nodes that satisfy withinperimeteR but not inperimeteR, and this pass never switches a node
    ''' back on.
    ''' </summary>
    Public Sub DeactivateNodes(stg)
        For n = 0 To Nodes.Count - 1
            If Not Nodes(n).ndofs = 3 Then
                If StageSurfaces(stg).isbelowOrOnSurface(Nodes(n).x, Nodes(n).y, 0) Then
                    Nodes(n).active = True
                Else
                    Nodes(n).active = False
                End If
            End If
        Next
        For igw = 0 To gravitywalls.Count - 1
            If gravitywalls(igw).active = True Then
                For n = 0 To Nodes.Count - 1
                    If Not Nodes(n).SuperStructure Then
                        If gravitywalls(igw).withinperimeteR(Nodes(n).x, Nodes(n).y) Then
                            If gravitywalls(igw).inperimeteR(Nodes(n).x, Nodes(n).y) = False Then
                                Nodes(n).active = False
                            End If


                        End If
                    End If
                Next
            End If

        Next

        For igw = 0 To heelblocks.Count - 1
            If heelblocks(igw).active = True Then
                For n = 0 To Nodes.Count - 1
                    If Not Nodes(n).SuperStructure Then
                        If heelblocks(igw).withinperimeteR(Nodes(n).x, Nodes(n).y) Then
                            If heelblocks(igw).inperimeteR(Nodes(n).x, Nodes(n).y) = False Then
                                Nodes(n).active = False
                            End If
                        End If
                    End If
                Next
            End If

        Next

    End Sub
    ''' <summary>
    ''' Soil elements are tested by centroid (xc, yc). Any element whose centroid satisfies
    ''' withinperimeteR of an active gravity wall or heel block is then switched off, whatever the
    ''' surface test gave.
    ''' </summary>
    Sub DeactivateSoilElements(stg)

        For i = 0 To SoilElements.Count - 1
            If StageSurfaces(stg).isbelowOrOnSurface(SoilElements(i).xc, SoilElements(i).yc, 0) Then
                SoilElements(i).active = True
            Else
                SoilElements(i).active = False
            End If
        Next
        For igw = 0 To gravitywalls.Count - 1
            If gravitywalls(igw).active = True Then
                For i = 0 To SoilElements.Count - 1
                    If gravitywalls(igw).withinperimeteR(SoilElements(i).xc, SoilElements(i).yc) Then
                        SoilElements(i).active = False
                    End If

                Next
            End If
        Next

        For igw = 0 To heelblocks.Count - 1
            If heelblocks(igw).active = True Then
                For i = 0 To SoilElements.Count - 1
                    If heelblocks(igw).withinperimeteR(SoilElements(i).xc, SoilElements(i).yc) Then
                        SoilElements(i).active = False
                    End If

                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Contact nodes on each wall side are set from the surface test, the left side with flag 0 and
    ''' the right with flag 1. The global node and the contact record always get the same state.
    ''' </summary>
    Sub DeactivateNodesInWalls(stg)
        Dim n As Integer
        For w = 0 To walls.Count - 1
            For i = 0 To walls(w).ContactLeft.Count - 1
                n = walls(w).ContactLeft(i).id - 1
                If StageSurfaces(stg).isbelowOrOnSurface(Nodes(n).x, Nodes(n).y, 0) Then
                    Nodes(n).active = True
                    walls(w).ContactLeft(i).active = True
                Else
                    Nodes(n).active = False
                    walls(w).ContactLeft(i).active = False
                End If
            Next
            For i = 0 To walls(w).ContactRight.Count - 1
                n = walls(w).ContactRight(i).id - 1
                If StageSurfaces(stg).isbelowOrOnSurface(Nodes(n).x, Nodes(n).y, 1) Then
                    Nodes(n).active = True
                    walls(w).ContactRight(i).active = True
                Else
                    Nodes(n).active = False
                    walls(w).ContactRight(i).active = False
                End If
            Next
        Next
        For igw = 0 To gravitywalls.Count - 1
            ' Each gravity wall updates its own interfaces from the stage surface.
            gravitywalls(igw).AreActiveInterfaces(StageSurfaces(stg))
        Next
    End Sub
    ''' <summary>
    ''' Uses the water unit weight of Staging(0), converted by ConvG, for every stage, together with
    ''' that stage's water table.
    ''' </summary>
    Sub recordStageHydrostatic(ByRef stg, ByRef outputfile)

        For iw = 0 To walls.Count - 1
            walls(iw).recordHydrostatic(DS.Staging(0).Water.g * DS.ProjectInfo.ConvG, StageWaterTable(stg), stg, outputfile)
        Next

    End Sub
    ''' <summary>
    ''' The DS parameter shadows any DS visible to the rest of the class, so all lookups here go
    ''' through the argument.
    ''' </summary>
    Sub recordStageHydrostaticSurfaceAbove(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef stg As Integer, ByRef outputfile As System.IO.StreamWriter)

        Dim plugRight(walls.Count - 1), plugLeft(walls.Count - 1) As Boolean
        ' A right-plugged stage plugs the right side of the first wall and the left side of the
        ' second, when there is one; a left-plugged stage plugs only the left of the first wall.
        ' Walls beyond the second are never plugged.
        If DS.Stages(stg).WaterIsPluggedRight Then
            plugRight(0) = True
            If walls.Count > 1 Then
                plugLeft(1) = True
            End If
        End If
        If DS.Stages(stg).WaterIsPluggedLeft Then
            plugLeft(0) = True
        End If
        For iw = 0 To walls.Count - 1
            walls(iw).recordHydrostaticSurfaceAbove(DS.Staging(0).Water.g * DS.ProjectInfo.ConvG, StageSurfaces(stg), StageWaterTable(stg), stg, outputfile, plugLeft(iw), plugRight(iw))
        Next
        For igw = 0 To gravitywalls.Count - 1
            gravitywalls(igw).recordHydrostaticSurfaceAbove(DS.Staging(0).Water.g * DS.ProjectInfo.ConvG, stg, StageWaterTable(stg), StageSurfaces(stg), outputfile)
        Next

        ' Soil elements are written only when active, so this must follow ActivateForStage for the
        ' same stg.
        For i = 0 To SoilElements.Count - 1
            If SoilElements(i).active Then
                recordhydrostaticsoilsurface(DS.Staging(0).Water.g * DS.ProjectInfo.ConvG, stg, StageWaterTable(stg), StageSurfaces(stg), i, outputfile)
            End If
        Next
    End Sub

End Class
