' Turns the soil mesh, walls and water tables into load lines for an external finite element run,
' starts that run, and prepares and reads back its results. The two record routines write text
' lines to an output writer passed in by the caller. RunAnalysis starts FEMengine.exe, waits for
' it, and uses its exit code to set per-stage calculated and results-available flags in the design
' section. ImportData must then size every result container before its import calls fill them from
' output files, which are numbered from 1 by stage. ImportData and getDuAtSpecificXY skip stages
' whose FEM_IsCalculated flag is not set.
Imports System.IO

Partial Class systematicInteractor



    ''' <summary>
    ''' Writes at most one Traction line for a soil element: one for the first side (1-2, then 3-1,
    ''' then 2-3) whose two end nodes both lie on the given surface and both lie below the stage
    ''' water table. If no side qualifies, nothing is written.
    ''' </summary>
    Sub recordhydrostaticsoilsurface(rhog As Double, stg As Integer, StageWaterTable As FEsurfaces, surface As FEsurfaces, soilid As Integer, outputfile As Object)
        ' Lining exclusion applies only when the stage has water plugged on the right and uses a
        ' lining. An element whose centroid lies strictly between the first wall and the second
        ' wall gets no pressure. With one wall, the model's right bound is used instead of a
        ' second wall.
        If DS.Stages(stg).WaterIsPluggedRight Then
            Dim leftx As Double
            Dim rightx As Double
            leftx = Me.walls(0).xwI
            rightx = Me.right
            If Me.walls.Count > 1 Then
                rightx = Me.walls(1).xwI
            End If
            If DS.Staging(0).S(stg).Water.UseLining Then
                If Me.SoilElements(soilid).xc > Math.Min(leftx, rightx) Then
                    If Me.SoilElements(soilid).xc < Math.Max(leftx, rightx) Then
                        'NO PRESSURES TO BE APPLIED IN WATER UNDER CONCRETE LINING
                        Exit Sub
                    End If
                End If
            End If
        End If


        '######### 1-2 #########################
        Dim x_1 As Double
        Dim x_2 As Double
        Dim y_1 As Double
        Dim y_2 As Double
        ' Each side's ends are ordered by ascending x, so x_1 <= x_2. The left end is checked with
        ' flag 1 and the right end with flag 0, for both the surface test and the water table
        ' lookup.
        If Me.SoilElements(soilid).N1.x < Me.SoilElements(soilid).N2.x Then
            x_1 = Me.SoilElements(soilid).N1.x
            x_2 = Me.SoilElements(soilid).N2.x
            y_1 = Me.SoilElements(soilid).N1.y
            y_2 = Me.SoilElements(soilid).N2.y
        Else
            x_1 = Me.SoilElements(soilid).N2.x
            x_2 = Me.SoilElements(soilid).N1.x
            y_1 = Me.SoilElements(soilid).N2.y
            y_2 = Me.SoilElements(soilid).N1.y
        End If
        If surface.isonSurface(x_1, y_1, 1) And surface.isonSurface(x_2, y_2, 0) Then
            'we are on side1-2
            Dim WSS1 As Double
            Dim WSS2 As Double
            WSS1 = StageWaterTable.getY(x_1, 1)
            WSS2 = StageWaterTable.getY(x_2, 0)
            ' Both ends must be strictly below the water table. A side that is only partly
            ' submerged is skipped, and the next side is tried.
            If y_1 < WSS1 And y_2 < WSS2 Then
                'we are activated!
                'pressures are normal to surface which has length equal to element side
                'pressures = height difference times unit weight of water.
                'we have a traction load
                Dim P_1 As Double
                Dim P_2 As Double
                Dim beta As Double
                ' Pressure is negative below water. For example, with rhog = 10, y_1 = 2 and WSS1
                ' = 5, P_1 = -30.
                P_1 = (y_1 - WSS1) * rhog
                P_2 = (y_2 - WSS2) * rhog
                ' beta is minus the side's slope angle. When x_2 equals x_1, the division gives an
                ' infinity, so Atan returns ±π/2, and 0/0 gives NaN.
                beta = -Math.Atan((y_2 - y_1) / (x_2 - x_1))
                Dim P1x As Double
                Dim P1y As Double
                Dim P2x As Double
                Dim P2y As Double
                ' Worked example: a side from (0,0) to (2,1) gives beta = -atan(0.5) ≈ -0.464, cos
                ' ≈ 0.894 and sin ≈ -0.447. So P = -30 splits into Px ≈ -26.8 and Py ≈ 13.4. A
                ' horizontal side puts the whole pressure in the cosine part.
                P1x = P_1 * Math.Cos(beta)
                P1y = P_1 * Math.Sin(beta)
                P2x = P_2 * Math.Cos(beta)
                P2y = P_2 * Math.Sin(beta)
                'the normals are aligned from node 1 to node 2
                If Me.SoilElements(soilid).N1.x < Me.SoilElements(soilid).N2.x Then
                    outputfile.WriteLine("Traction " & soilid + 1 & " " & P1y & " " & P2y & " 0 0 0 0 " & P1x & " " & P2x & " 0 0 0 0 ")
                Else
                    outputfile.WriteLine("Traction " & soilid + 1 & " " & P2y & " " & P1y & " 0 0 0 0 " & P2x & " " & P1x & " 0 0 0 0 ")
                End If

                ' Leaving here stops the other sides from also being written for this element.
                Exit Sub
            End If
        End If
        '######### 3-1 #########################
        If Me.SoilElements(soilid).N1.x < Me.SoilElements(soilid).N3.x Then
            x_1 = Me.SoilElements(soilid).N1.x
            x_2 = Me.SoilElements(soilid).N3.x
            y_1 = Me.SoilElements(soilid).N1.y
            y_2 = Me.SoilElements(soilid).N3.y
        Else
            x_1 = Me.SoilElements(soilid).N3.x
            x_2 = Me.SoilElements(soilid).N1.x
            y_1 = Me.SoilElements(soilid).N3.y
            y_2 = Me.SoilElements(soilid).N1.y
        End If
        If surface.isonSurface(x_1, y_1, 1) And surface.isonSurface(x_2, y_2, 0) Then
            'we are on side3-1
            Dim WSS1 As Double
            Dim WSS2 As Double
            WSS1 = StageWaterTable.getY(x_1, 1)
            WSS2 = StageWaterTable.getY(x_2, 0)
            If y_1 < WSS1 And y_2 < WSS2 Then
                'we are activated!
                'pressures are normal to surface which has length equal to element side
                'pressures = height difference times unit weight of water.
                'we have a traction load
                Dim P_1 As Double
                Dim P_2 As Double
                Dim beta As Double
                P_1 = (y_1 - WSS1) * rhog
                P_2 = (y_2 - WSS2) * rhog
                beta = -Math.Atan((y_2 - y_1) / (x_2 - x_1))
                Dim P1x As Double
                Dim P1y As Double
                Dim P2x As Double
                Dim P2y As Double
                P1x = P_1 * Math.Cos(beta)
                P1y = P_1 * Math.Sin(beta)
                P2x = P_2 * Math.Cos(beta)
                P2y = P_2 * Math.Sin(beta)
                'the normals are aligned from node 1 to node 2
                If Me.SoilElements(soilid).N1.x < Me.SoilElements(soilid).N3.x Then
                    ' Side 3-1 fills y slots 3-4 and x slots 9-10. The remaining slots are written
                    ' as zeros.
                    outputfile.WriteLine("Traction " & soilid + 1 & " 0 0 " & P1y & " " & P2y & " 0 0 " & " 0 0 " & P1x & " " & P2x & " 0 0 ")
                Else
                    outputfile.WriteLine("Traction " & soilid + 1 & " 0 0 " & P2y & " " & P1y & " 0 0 " & " 0 0 " & P2x & " " & P1x & " 0 0 ")

                End If
                Exit Sub
            End If
        End If
        '######### 2-3 #########################
        If Me.SoilElements(soilid).N2.x < Me.SoilElements(soilid).N3.x Then
            x_1 = Me.SoilElements(soilid).N2.x
            x_2 = Me.SoilElements(soilid).N3.x
            y_1 = Me.SoilElements(soilid).N2.y
            y_2 = Me.SoilElements(soilid).N3.y
        Else
            x_1 = Me.SoilElements(soilid).N3.x
            x_2 = Me.SoilElements(soilid).N2.x
            y_1 = Me.SoilElements(soilid).N3.y
            y_2 = Me.SoilElements(soilid).N2.y
        End If
        If surface.isonSurface(x_1, y_1, 1) And surface.isonSurface(x_2, y_2, 0) Then
            'we are on side2-3
            Dim WSS1 As Double
            Dim WSS2 As Double
            WSS1 = StageWaterTable.getY(x_1, 1)
            WSS2 = StageWaterTable.getY(x_2, 0)
            If y_1 < WSS1 And y_2 < WSS2 Then
                'we are activated!
                'pressures are normal to surface which has length equal to element side
                'pressures = height difference times unit weight of water.
                'we have a traction load
                Dim P_1 As Double
                Dim P_2 As Double
                Dim beta As Double
                P_1 = (y_1 - WSS1) * rhog
                P_2 = (y_2 - WSS2) * rhog
                beta = -Math.Atan((y_2 - y_1) / (x_2 - x_1))
                Dim P1x As Double
                Dim P1y As Double
                Dim P2x As Double
                Dim P2y As Double
                P1x = P_1 * Math.Cos(beta)
                P1y = P_1 * Math.Sin(beta)
                P2x = P_2 * Math.Cos(beta)
                P2y = P_2 * Math.Sin(beta)
                'the normals are aligned from node 1 to node 2
                If Me.SoilElements(soilid).N2.x < Me.SoilElements(soilid).N3.x Then
                    ' Side 2-3 fills y slots 5-6 and x slots 11-12. There are no trailing zeros.
                    outputfile.WriteLine("Traction " & soilid + 1 & " 0 0 0 0 " & P1y & " " & P2y & " 0 0 0 0 " & P1x & " " & P2x)
                Else
                    outputfile.WriteLine("Traction " & soilid + 1 & " 0 0 0 0 " & P2y & " " & P1y & " 0 0 0 0 " & P2x & " " & P1x)
                End If
            Else

            End If

        Else

        End If
    End Sub


    ''' <summary>
    ''' Hands the stage's water table to each wall in list order, so that each wall writes its own
    ''' steady-state water lines to the same output writer.
    ''' </summary>
    Sub recordStageSteadyState(ByRef stg As Object, ByRef outputfile As Object)
        For i = 0 To walls.Count - 1
            ' The unit weight of water is the water g scaled by the project's gravity conversion
            ' factor. The same product serves as rhog for the soil tractions.
            walls(i).recordSteadyState(DS.Staging(0).Water.g * DS.ProjectInfo.ConvG, Me.StageWaterTable(stg), stg, outputfile)

        Next
    End Sub

    ''' <summary>
    ''' Runs the external solver synchronously, then sets stage flags for every wall from its exit
    ''' code. An exit code of -1 means every stage converged. Any other value is taken as the
    ''' 1-based number of the first stage that failed.
    ''' </summary>
    Sub RunAnalysis(ByVal nsection As Integer, ByVal analysisUrl As String, ByVal ModelUrl As String, ByVal PostProcessingUrl As String,
             ByRef DS As DesignSection, ByRef FEMengineDIR As String, ByRef algorithm As Int32, ByRef combinealgos As Int32)

        Dim runProcess As New System.Diagnostics.ProcessStartInfo
        ' FEMengineDIR is joined directly to the file name, so it must end with a path separator.
        runProcess.FileName = FEMengineDIR & "FEMengine.exe"
        ' The model and post-processing paths are quoted so that paths with spaces stay single
        ' arguments. The two algorithm integers follow as plain numbers.
        runProcess.Arguments = Chr(34) & ModelUrl & Chr(34) & " " & Chr(34) & PostProcessingUrl & Chr(34) & " " & algorithm & " " & combinealgos
        runProcess.WorkingDirectory = analysisUrl
        runProcess.WindowStyle = ProcessWindowStyle.Normal
        Dim proc = System.Diagnostics.Process.Start(runProcess)
        ' Blocks the calling thread until the solver exits. There is no timeout.
        proc.WaitForExit()
        Dim exitCode As Integer = proc.ExitCode
        proc.Dispose()
        If exitCode = 255 Then exitCode = -1 ' -1 reads back as 255 where exit codes are one byte
        If exitCode = -1 Then
            'Every thing went well
            'all sections are ok
            For n = 0 To DS.GetNumberOfWalls()
                ' Both loops include the value returned by GetNumberOfWalls and GetNumberOfStages,
                ' so those values are used as last indices.
                For m = 0 To DS.GetNumberOfStages()
                    DS.Staging(n).S(m).FEM_IsCalculated = True
                    DS.Staging(n).S(m).IsCalculated = DS.Staging(n).S(m).FEM_IsCalculated
                    DS.Staging(n).S(m).FEM_ResultsAvailable = True
                Next
            Next
        Else
            'one section of the FEM model has not converged
            For n = 0 To DS.GetNumberOfWalls()
                ' Example: exit code 3 marks stages 0 and 1 as done and stage 2 as failed, and
                ' leaves later stages untouched. Exit codes 1 and 0, and negatives other than -1,
                ' run no iterations and mark stage 0 as failed.
                For m = 0 To exitCode - 2
                    DS.Staging(n).S(m).FEM_IsCalculated = True
                    DS.Staging(n).S(m).IsCalculated = DS.Staging(n).S(m).FEM_IsCalculated
                    DS.Staging(n).S(m).FEM_ResultsAvailable = True
                Next
                ' The failed stage keeps FEM_ResultsAvailable True even though IsCalculated is
                ' False, so its partial output can still be imported. Exit code 0 (the initial
                ' stage failed) marks stage 0.
                DS.Staging(n).S(Math.Max(exitCode - 1, 0)).FEM_IsCalculated = False
                DS.Staging(n).S(Math.Max(exitCode - 1, 0)).IsCalculated = False
                DS.Staging(n).S(Math.Max(exitCode - 1, 0)).FEM_ResultsAvailable = True
            Next
        End If

    End Sub


    ''' <summary>
    ''' Sizes all result containers for walls, gravity walls, tunnels and supports, then fills them
    ''' from the solver output in url. Nothing happens if pre-analysis failed.
    ''' </summary>
    Sub ImportData(url As String, DSindex As Integer, ByRef DS As DesignSection)
        If Me.PreAnalysisFail Then Exit Sub

        For i = 0 To walls.Count - 1
            Dim wi As Integer
            wi = Me.walls(i).WallIndex
            If Me.walls(i).HasWallElements Then
                ' Nd stores the last node index, not the node count. So a wall with 5 nodes gets
                ' EL(0 To 4) and Nd = 4.
                ReDim DS.Staging(wi).Wres.EL(0 To Me.walls(i).wallNodes.Count - 1)
                DS.Staging(wi).Wres.RedimWallResults(DS.GetNumberOfStages, Me.walls(i).wallNodes.Count - 1)
                DS.Staging(wi).MyWall.Nd = Me.walls(i).wallNodes.Count - 1
                Dim j As Int32
                j = 0
                ' DS.WallElements entries whose WallIndex equals the loop index i are paired in
                ' list order with this wall's wallelements through counter j. Both lists must
                ' therefore list a wall's elements in the same order.
                For m = 0 To DS.WallElements.Count - 1
                    If DS.WallElements(m).WallIndex = i Then
                        ReDim DS.WallElements(m).EL(0 To Me.walls(i).wallelements(j).wallNodes.Count - 1)
                        DS.WallElements(m).ResetResultElements(DS.WallElements(m).EL.Length - 1, DS.GetNumberOfStages)
                        For mm = 0 To Me.walls(i).wallelements(j).wallNodes.Count - 1
                            ' Node elevations are stored reversed. Nodes with y = 0, -1, -2 give
                            ' EL = -2, -1, 0.
                            DS.WallElements(m).EL(Me.walls(i).wallelements(j).wallNodes.Count - 1 - mm) = Me.walls(i).wallelements(j).wallNodes(mm).y
                        Next
                        j += 1
                    End If
                Next
            Else
                ReDim DS.Staging(wi).Wres.EL(0 To Me.walls(i).wallNodes.Count - 1)
                DS.Staging(wi).Wres.RedimWallResults(DS.GetNumberOfStages, Me.walls(i).wallNodes.Count - 1)
                DS.Staging(wi).MyWall.Nd = Me.walls(i).wallNodes.Count - 1
            End If


        Next
        For i = 0 To gravitywalls.Count - 1
            Dim wi As Integer
            wi = Me.gravitywalls(i).wallindex
            ' Gravity walls always get a fixed set of 91 result points (indices 0 to 90), whatever
            ' their geometry.
            ReDim DS.Staging(wi).Wres.EL(0 To 90)
            DS.Staging(wi).Wres.RedimWallResults(DS.GetNumberOfStages, 90)
            DS.Staging(wi).MyWall.Nd = 90
            Me.gravitywalls(i).redimresults(DS.Staging(wi))
        Next
        For i = 0 To tunnels.Count - 1
            tunnels(i).redimResults(DS.TunnelInstances(i))
        Next


        ' Every support element gets fresh results for each stage, in both its own FEMres and its
        ' MySupport's FEMres, so no values remain from an earlier import.
        For i = 0 To DS.SupportElements.Count - 1
            ReDim DS.SupportElements(i).FEMres(0 To Nstages - 1)
            ReDim DS.SupportElements(i).MySupport.FEMres(0 To Nstages - 1)
            For j = 0 To Nstages - 1
                DS.SupportElements(i).FEMres(j) = New supportElement_FEMresults(DS.ProjectInfo)
                DS.SupportElements(i).MySupport.FEMres(j) = New supportElement_FEMresults(DS.ProjectInfo)
            Next
        Next

        For i = 0 To DS.Supports.Count - 1
            ReDim DS.Supports(i).FEMres(0 To Nstages - 1)
            For j = 0 To Nstages - 1
                DS.Supports(i).FEMres(j) = New supportElement_FEMresults(DS.ProjectInfo)
            Next
        Next

        ' One settlement result per stage, added in stage order, so list index equals stage index.
        DS.FemSurfaceSettlementResults.Clear()
        For i = 0 To Nstages - 1
            DS.FemSurfaceSettlementResults.Add(New TunnelSettlementResults2D)
        Next

        ' These imports run only after the containers above are sized, because they write into
        ' those arrays.
        ImportSuperStructureDisplacements(url, DSindex, DS)
        ImportSuperStructureStress(url, DSindex, DS)
        ImportSuperStructureStressFromMesh(url, DSindex, SoilNodeNum, DS)
        ImportSurfaceDisps(url, DSindex, SoilNodeNum, DS)

        For i = 0 To tunnels.Count - 1
            For stg = 0 To Nstages - 1
                ' Output files are numbered from 1, so stage 0 reads OUTdisp1.txt.
                Dim soilLossFile = url & "/OUTdisp" & stg + 1 & ".txt"
                tunnels(i).importSoilLoss(soilLossFile, SoilNodeNum, stg, DS.TunnelInstances(i).calcSoilLoss, DS.Staging(0).S(stg).FE_resetdisps)
            Next
        Next

        For s = 0 To DS.GetNumberOfStages()
            ' A strength reduction result is read only for stages that requested it and that the
            ' solver calculated. A missing OUTfs file for such a stage raises an exception from
            ' StreamReader.
            If DS.Staging(0).S(s).PerformStrengthReductionAnalysis And DS.Stages(s).FEM_IsCalculated Then
                Dim reducedstrengthfile As String
                reducedstrengthfile = url & "/OUTfs" & s + 1 & ".txt"
                Using disps As New StreamReader(reducedstrengthfile)
                Dim line As String
                Dim temp() As String
                line = disps.ReadLine
                ' Only the first token of the first line is used, after splitting on spaces and
                ' tabs. It is assigned to FS_FEM_C_PHI through implicit string conversion.
                temp = line.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                DS.Staging(0).S(s).FS_FEM_C_PHI = temp(0)
                End Using
            End If
        Next

    End Sub

    ''' <summary>
    ''' Samples the vertical displacement of a calculated stage at each point (xl(i), yl(i)) and
    ''' stores it, negated, in settlement(i), so downward movement comes out positive. For a stage
    ''' that is not calculated, nothing is changed.
    ''' </summary>
    Sub getDuAtSpecificXY(url As String, DSindex As Integer, stg As Integer, ByRef xl As List(Of Double), ByRef yl As List(Of Double), ByRef settlement() As Double)
        If DS.Stages(stg).FEM_IsCalculated Then
            Dim resultTriangles As New List(Of ResultTriangle)
            ' Builds the stage's interpolation triangles from the post-processing output in url.
            resultTriangles = CreatePostProcessTriangles(url, DSindex, stg, DS)

            'IMPORT the results for soil elements
            Dim ux(0 To yl.Count - 1) As Double
            Dim uy(0 To yl.Count - 1) As Double
            ' The first active triangle containing the point supplies its values. A point outside
            ' every active triangle leaves settlement(i) at its previous value. settlement and xl
            ' must each have at least yl.Count entries.
            For i = 0 To yl.Count - 1
                For j = 0 To resultTriangles.Count - 1
                    If resultTriangles(j).active Then
                        If resultTriangles(j).PointInTriangle(xl(i), yl(i)) Then
                            ux(i) = resultTriangles(j).GetValuesAtPointUX(xl(i), yl(i))
                            ' Negating UY turns a downward displacement of -0.01 into a settlement
                            ' of 0.01.
                            settlement(i) = -resultTriangles(j).GetValuesAtPointUY(xl(i), yl(i))
                            Exit For
                        End If
                    End If
                Next
            Next

        End If
    End Sub
End Class
