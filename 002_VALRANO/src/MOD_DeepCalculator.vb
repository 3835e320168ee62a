' Computes the structural checks for the walls of a design section, one stage at a time. The main
' routine sizes the result arrays and gathers axial loads first. Bending and shear capacities then
' come from those loads, followed by lagging, plain-pile shear and wall-element capacities, and
' finally support and tunnel checks. Each stage's factor of safety is resolved from the stage
' settings, and the design approach code overrides them. Progress messages go to the top of a text
' box and to an optional scratch writer. Two helpers reset the per-stage XML results and copy
' code-case settings from the left wall's staging to the right wall's.
Option Strict Off
Option Explicit On
Imports System.Math
Imports VALRANO.MOD_SoilCodes

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Puts the new text in front of the old, so the latest message shows at the top; Refresh
    ''' repaints the box during a long calculation, and a null box is simply ignored.
    ''' </summary>
    Public Sub Update_TXTbox(ByRef TXTB As TextBox, ByRef TXT As String)
        If TXTB Is Nothing Then
            Exit Sub
        Else
            TXTB.Text = TXT & TXTB.Text
            TXTB.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Order matters: results are sized and reset, then axial loads fill the results, then bending
    ''' and shear read them per stage. Support and tunnel checks at the end run even when
    ''' DoNotPerformWallDesignB skips the wall design.
    ''' </summary>
    Public Sub Calculate_DesignSectionWallCapacities(ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef nStages As Integer, ByVal Windex As Integer, ByRef TXT_UP As Object, ByVal DSindex As Integer, ByRef UserSoilCodeIndex1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef DoNotPerformWallDesignB As Boolean, ByRef WSEC() As Wall, ByVal ResetAxialLoads As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)

        Dim nConcInstances As Integer
        Const ECHO As String = vbTab
        Dim tempCode1 As General_SoilCode
        ' ReDim gives S one slot so S(0) can be assigned; it is seeded from the first global soil
        ' code and then overwritten per stage by Return_TempUserCode.
        ReDim tempCode1.S(0)
        Dim MySpaceS As String
        Dim UseWflag1 As Boolean = False
        Dim F_factor1 As Double = 1.0
        Dim DriveEarthFactorMax As Double = 1
        tempCode1.S(0) = SoilCodes(0).S(0)
        Dim RT_WallB As Boolean = False
        Dim TempECHO As String
        TempECHO = ECHO
        Dim tempCode2 As General_SoilCode
        ReDim tempCode2.S(0)
        ' This one-entry copy of the caller's user code is the code object handed to the support
        ' and tunnel checks at the end.
        tempCode2.S(0) = tempUserCode.S(0)
        Dim iwall As Integer
        Dim retM() As Double
        If DoNotPerformWallDesignB Then
        Else
            Try
                ' If the wall lookup throws, nConcInstances stays 0 and the result arrays below
                ' are sized from that.
                nConcInstances = DS.Staging(Windex).MyWall.Nd
            Catch ex As Exception
            End Try
            'Redimensions old results and staging array for current wall to a saved or updated number of staging conditions
            DS.Staging(Windex).Wres.RedimCapacityAndStressCheckResults(nConcInstances, nStages, ResetAxialLoads)
            ' Clears XML output for this wall to the same instance and stage counts just used to
            ' size the capacity results.
            DS.Staging(Windex).Wres.Reset_Wall_XMLresults(nConcInstances, nStages)
            AssignSlabIndexToWall(DS.Staging(Windex), DS.GetWallSection(Windex, P3))
            Dim IL = DS.ConcCodeIndex

            ' For finite element solutions iExc is recomputed for every wall and stage; bounds are
            ' inclusive, so the Get counts act as last indices, and a failing stage is passed over
            ' without stopping the rest.
            If DS.UseFE Then
                Dim NocWalls = DS.GetNumberOfWalls
                For iFeWall = 0 To NocWalls
                    For k = 0 To DS.GetNumberOfStages
                        Try
                            DS.Staging(iFeWall).Wres.iExc(k) = Find_iExc(DS.Staging(iFeWall).Wres, DS.Staging(iFeWall).S(k))  ' locate min d
                        Catch ex As Exception
                        End Try
                    Next
                Next
            End If
            ' Called through the first element but given the whole element list, once per stage,
            ' for the current wall's results.
            If Not (DS.WallElements.Count = 0) Then
                Dim NOStage As Integer = DS.GetNumberOfStages
                For k = 0 To NOStage Step 1
                    Try
                        DS.WallElements(0).DeactivateBaseWallSTRaboveCurrentWallTop(k, DS.Staging(Windex).Wres, DS.WallElements, Windex)
                    Catch ex As Exception
                    End Try
                Next
            End If
            ' retM holds one value per node, indices 0 to Nd, and is reused as scratch for each
            ' stage's axial loads.
            ReDim retM(DS.Staging(Windex).MyWall.Nd)
            Dim tol As Integer
            Dim i As Integer
            ' Axial loads are recomputed only on request; otherwise the loads already stored in
            ' Wres.P are used below.
            If ResetAxialLoads Then
                Dim MaxStages = DS.GetNumberOfStages
                For i = 0 To MaxStages
                    Call Calc_AxialWallLoad(i, DS, Windex, retM, DS.Staging(0).S(i).UseWallAxial, WSEC, P3.Steel, P3.Concrete, P3.RebarSteel, P3)
                Next i
            End If

            Dim MaxStages1 = DS.GetNumberOfStages
            For i = 0 To MaxStages1 Step 1
                ' MaxStages - 1 is replaced by MaxStages to remove a bug that does not calculate the section capacities for the last condition (for older projects)
                If Not DS.BaseWallIsActive(Windex, i) Then Continue For
                ModMain.Calc_Message = "Calculating  structural capacity Wall: " & Windex & ": " & DS.Staging(Windex).MyWall.Name & vbNewLine
                Update_TXTbox(TXT_UP, Calc_Message)

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                'Finds the safety factor to be applied to the sections and lagging
                F_factor1 = 1.0                          'Initialize Factor of safety
                UseWflag1 = False                        'Initialize Use Factor of safety to be applied to the wall capacity
                If DS.Staging(0).S(i).UseWallFS Then     'Sets the Factor of safety to be used to the wall capacity if Factor of safety is used
                    UseWflag1 = True
                    F_factor1 = DS.Staging(0).S(i).FS_STR_Wall

                End If
                DS.Return_TempUserCode(i, UserSoilCodeIndex1, tempCode1)
                If tempCode1.S(0).UseWallFS Then     'Sets the Factor of safety to be used to the wall capacity if Factor of safety is used
                    UseWflag1 = True
                    F_factor1 = tempCode1.S(0).F_Wall
                    ModMain.Calc_Message = "Stage: " & i & " Design approach setting takes precedent: Ultimate Wall Cap divided by FS = " & F_factor1 & "(if applicable)" & vbNewLine
                    Update_TXTbox(TXT_UP, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)

                End If
                ' Copies column i of Wres.P, the node axial loads for this stage, into retM for
                ' the capacity routines.
                For tol = 0 To DS.Staging(Windex).Wres.Nd
                    retM(tol) = DS.Staging(Windex).Wres.P(tol, i)
                Next

                ' Bending capacity, then shear with the same axial loads and factor; both write
                ' into this wall's Wres.
                Call Update_WallCapacity_M(DS.Staging(Windex).Wres, retM, i, DS.ProjectInfo, Windex, DS.Staging(Windex).S(i), DS,
             P3.Concrete, P3.RebarSteel, UseWflag1, F_factor1, DS.GetWallSection(Windex, P3), DS.UseRT_Wall(Windex), P3)


                'shear capacity
                Call Update_WallCapacity_V(DS.GetWallSection(Windex, P3), retM, i, DS.ProjectInfo.UnitSystem, DS, Windex, UseWflag1, F_factor1, DS.ConcCodeIndex, DS.Staging(Windex).Wres, DS.UseRT_Wall(Windex), P3)


            Next i
            ' Lagging is examined when the left wall has WallType 0, or, with a right wall, when
            ' either wall does.
            If ((DS.UseRightWall = False AndAlso DS.Staging(0).MyWall.WallType = 0) OrElse (DS.UseRightWall = True AndAlso (DS.Staging(0).MyWall.WallType = 0 Or DS.Staging(1).MyWall.WallType = 0))) Then

                ModMain.Calc_Message = "Walls have lagging - examine loads and capacity" & vbNewLine
                Update_TXTbox(TXT_UP, Calc_Message)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                For i = 0 To DS.GetNumberOfStages
                    F_factor1 = 1.0                          'Initialize Factor of safety
                    UseWflag1 = False                        'Initialize Use Factor of safety to be applied to the wall capacity
                    If DS.Staging(0).S(i).UseWallFS Then     'Sets the Factor of safety to be used to the wall capacity if Factor of safety is used
                        UseWflag1 = True
                        F_factor1 = DS.Staging(0).S(i).FS_STR_Wall
                    End If
                    DS.Return_TempUserCode(i, UserSoilCodeIndex1, tempCode1)
                    If tempCode1.S(0).UseWallFS Then     'Sets the Factor of safety to be used to the wall capacity if Factor of safety is used
                        UseWflag1 = True
                        F_factor1 = tempCode1.S(0).F_Wall
                        ModMain.Calc_Message = "Stage: " & i & " Design approach setting takes precedent: Ultimate Wall Cap divided by FS = " & F_factor1 & "(if applicable)" & vbNewLine
                        Update_TXTbox(TXT_UP, Calc_Message)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)

                    End If

                    ' The lagging factor is the larger of the wall factor and a driving-earth
                    ' factor above 1. Example: F_factor1 1.0 with F_DriveEarth 1.35 gives 1.35;
                    ' F_factor1 1.5 with 1.35 stays 1.5; F_DriveEarth 1.0 leaves F_factor1.
                    DriveEarthFactorMax = F_factor1
                    If tempCode1.S(0).F_DriveEarth > 1 Then
                        DriveEarthFactorMax = Math.Max(DriveEarthFactorMax, tempCode1.S(0).F_DriveEarth)
                    End If
                    ' Every wall of the section is handled, not just Windex; each wall's concrete
                    ' lagging min/max checks are cleared before this stage's lagging design.
                    For iwall = 0 To DS.GetNumberOfWalls
                        Call MOD_Walls.ResetConcLaggingMinMaxRchecks(DS.Staging(iwall).Wres.ConcreteLaggingMinMaxR)
                        If DS.Staging(iwall).MyWall.WallType = E_WallType.CastInPlace Then
                            Call Lagging_Design(DS.Staging(iwall).Wres, i, DS.Staging(iwall).S(i), P3.TimberLaggingSections, P3.ConcreteLaggingSections, DS.ProjectInfo, UseWflag1, DriveEarthFactorMax, DS.GetWallSection(iwall, P3), P3)
                        End If
                    Next iwall
                Next i
            End If
            ' Plain concrete pile shear capacity per stage uses the same factor resolution; the
            ' drive-earth maximum is worked out but only F_factor1 is passed on.
            If DS.Staging(Windex).MyWall.WallType = E_WallType.PlainConcretePile And RT_WallB Then
                For i = 0 To DS.GetNumberOfStages
                    F_factor1 = 1.0                          'Initialize Factor of safety
                    UseWflag1 = False                        'Initialize Use Factor of safety to be applied to the wall capacity
                    If DS.Staging(0).S(i).UseWallFS Then     'Sets the Factor of safety to be used to the wall capacity if Factor of safety is used
                        UseWflag1 = True
                        F_factor1 = DS.Staging(0).S(i).FS_STR_Wall
                    End If
                    DS.Return_TempUserCode(i, UserSoilCodeIndex1, tempCode1)
                    If tempCode1.S(0).UseWallFS Then     'Sets the Factor of safety to be used to the wall capacity if Factor of safety is used
                        UseWflag1 = True
                        F_factor1 = tempCode1.S(0).F_Wall
                        ModMain.Calc_Message = "Stage: " & i & " Design approach setting takes precedent: Ultimate Wall Cap divided by FS = " & F_factor1 & "(if applicable)" & vbNewLine
                        Update_TXTbox(TXT_UP, Calc_Message)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)

                    End If
                    DriveEarthFactorMax = F_factor1
                    If tempCode1.S(0).F_DriveEarth > 1 Then
                        DriveEarthFactorMax = Math.Max(DriveEarthFactorMax, tempCode1.S(0).F_DriveEarth)
                    End If
                    'shear capacity
                    Call Vcapacity_PlainPileWall(i, DS.GetWallSection(Windex, P3), DS.ProjectInfo.UnitSystem, DS.ProjectInfo, True, F_factor1, DS.Staging(Windex).Wres)
                Next i
            End If
            Try
                ' Starts from the section's concrete code and may switch to a service code for
                ' this user code index when the section allows it; that index then selects
                ' ConcreteCodes.
                Dim ici = DS.ConcCodeIndex
                If DS.UseServiceConcreteCodeIfApplicable = True Then
                    ici = DS.ExamineIfServiceConcreteCodeCanBeApplied(ici, UserSoilCodeIndex1)
                End If
                If DS.WallElements Is Nothing Then
                Else
                    ' Only elements belonging to the current wall are calculated; each is wrapped
                    ' separately so one failure does not stop the others.
                    For i = 0 To DS.WallElements.Count - 1
                        Try
                            If DS.WallElements(i).WallIndex = Windex Then DS.WallElements(i).CalculateCapacity(i, UserSoilCodeIndex1, DS, DSindex, ConcreteCodes(ici), P3.WallSections, P3)
                        Catch ex As Exception
                        End Try
                    Next
                End If

            Catch ex As Exception
            End Try
        End If
        ' Support checks run for spring or finite element solutions, tunnel checks only for finite
        ' element ones.
        If DS.UseSprings Or DS.UseFE Then
            Call UpdateSupportChecks(DS, TXT_UP, Windex, UserSoilCodeIndex1, tempCode2, DSindex, UseCustomLineMode, MySpaceS, TempECHO, MyScratch, P3)
        End If
        If DS.UseFE Then
            Call UpdatetunnelChecks(DS, TXT_UP, Windex, UserSoilCodeIndex1, tempCode2, DSindex, UseCustomLineMode, MySpaceS, TempECHO, MyScratch, P3)
        End If


    End Sub

    ''' <summary>
    ''' For each stage, inclusive of the last, loads that stage's user code into tempCode1 and
    ''' updates the tunnel design with it. Both the single-code and multiple-code branches do the
    ''' same steps. Because tempCode1 is ByRef, the caller's code object ends up holding the last
    ''' stage's code. An exception in one stage skips only that stage.
    ''' </summary>
    Public Sub UpdatetunnelChecks(ByRef DS As DesignSection, ByRef TXT_UP As TextBox, ByRef Windex As Integer, ByRef UserSoilCodeIndex1 As Integer, _
                                  ByRef tempCode1 As General_SoilCode, ByRef DSindex As Integer, ByRef UseCustomLineMode As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, _
                                  ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        Dim maxstage As Integer = DS.GetNumberOfStages

        Dim ActA As Boolean


        For i = 0 To maxstage

            If Not DS.Staging(0).S(i).UseMultipleCodes Then
                Try
                    ModMain.Calc_Message = "Update tunnel capacity checks,stage: " & i & vbNewLine
                    Update_TXTbox(TXT_UP, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)

                    'We retrieve the soil  code for the stage from the parameters that were provided at the on load 
                    DS.Return_TempUserCode(i, UserSoilCodeIndex1, tempCode1)
                    ' Cleared for every stage before the tunnel update is called.
                    ActA = False

                    MOD_Tunnels.Update_TunnelDesign(i, DS.TunnelInstances, DS.Staging(Windex).MyWall, P3.Borings(DS.BoringIndex), P3.GeneralInfo.UnitSystem, P3.Soils, tempCode1, DS, DSindex, UseCustomLineMode,
                                             ActA, tempECHO, MySpaceS, P3)

                Catch ex As Exception
                End Try
            ElseIf DS.Staging(0).S(i).UseMultipleCodes = True Then
                Try

                    'we retrieve the soil code for the stage from the parameters that were provided at the on load 
                    ModMain.Calc_Message = "Update tunnel capacity checks ,stage: " & i & vbNewLine
                    Update_TXTbox(TXT_UP, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                    DS.Return_TempUserCode(i, UserSoilCodeIndex1, tempCode1)
                    ActA = False
                    MOD_Tunnels.Update_TunnelDesign(i, DS.TunnelInstances, DS.Staging(Windex).MyWall, P3.Borings(DS.BoringIndex), P3.GeneralInfo.UnitSystem, P3.Soils, tempCode1, DS, DSindex, UseCustomLineMode,
                                             ActA, tempECHO, MySpaceS, P3)

                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors the tunnel routine for the section's supports: for each stage, load the stage user
    ''' code and run Update_SupportDesign, with the message naming the wall index. Per-stage
    ''' exceptions are swallowed so the remaining stages still run.
    ''' </summary>
    Public Sub UpdateSupportChecks(ByRef DS As DesignSection, ByRef TXT_UP As TextBox, ByRef Windex As Integer, ByRef UserSoilCodeIndex1 As Integer, ByRef tempCode1 As General_SoilCode, ByRef DSindex As Integer, ByRef UseCustomLineMode As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        Dim maxstage As Integer = DS.GetNumberOfStages
        Dim ActA As Boolean
        For i = 0 To maxstage

            If DS.Staging(0).S(i).UseMultipleCodes = False Then

                Try
                    ModMain.Calc_Message = "Update support capacity checks for soil spring solution for wall & " & Windex & ",stage: " & i & vbNewLine
                    Update_TXTbox(TXT_UP, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)

                    'We retrieve the soil  code for the stage from the parameters that were provided at the on load 
                    DS.Return_TempUserCode(i, UserSoilCodeIndex1, tempCode1)
                    ' Cleared for every stage before the support update is called.
                    ActA = False

                    Update_SupportDesign(i, DS.Supports, DS.Staging(Windex).MyWall, P3.Borings(DS.BoringIndex), P3.GeneralInfo.UnitSystem, P3.Soils, tempCode1, DS, DSindex, UseCustomLineMode,
                                             ActA, tempECHO, MySpaceS, P3)

                Catch ex As Exception
                End Try
            ElseIf DS.Staging(0).S(i).UseMultipleCodes = True Then
                Try

                    'we retrieve the soil code for the stage from the parameters that were provided at the on load 
                    ModMain.Calc_Message = "Update support capacity checks for soil spring solution for wall & " & Windex & ",stage: " & i & vbNewLine
                    Update_TXTbox(TXT_UP, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                    DS.Return_TempUserCode(i, UserSoilCodeIndex1, tempCode1)
                    ActA = False

                    Update_SupportDesign(i, DS.Supports, DS.Staging(Windex).MyWall, P3.Borings(DS.BoringIndex), P3.GeneralInfo.UnitSystem, P3.Soils, tempCode1, DS, DSindex, UseCustomLineMode,
                                             ActA, tempECHO, MySpaceS, P3)


                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gives every wall and stage, inclusive bounds, a fresh MyXML_Result, dropping any earlier
    ''' output.
    ''' </summary>
    Public Sub ResetXMLcalcsForDS(ByRef DS As DesignSection)
        For jWalls = 0 To DS.GetNumberOfWalls
            For k = 0 To DS.GetNumberOfStages
                DS.Staging(jWalls).S(k).MyXML = New MyXML_Result
            Next
        Next
    End Sub

    ''' <summary>
    ''' Only when a right wall is used, copies earthquake, soil code and tieback settings stage by
    ''' stage from Staging(0) to Staging(1), so both walls are checked with the same code cases.
    ''' </summary>
    Public Sub CopyCodeCasesToRightWall(ByRef DS As DesignSection)
        Try
            If DS.UseRightWall Then
                Dim ist As Integer
                Dim j As Integer
                Dim ii As Integer
                For ist = 0 To DS.GetNumberOfStages
                    DS.Staging(1).S(ist).EQ_Use = DS.Staging(0).S(ist).EQ_Use
                    DS.Staging(1).S(ist).EQ_ax = DS.Staging(0).S(ist).EQ_ax
                    DS.Staging(1).S(ist).EQ_ay = DS.Staging(0).S(ist).EQ_ay
                    DS.Staging(1).S(ist).EQ_Method = DS.Staging(0).S(ist).EQ_Method
                    DS.Staging(1).S(ist).EQ_WallIsRigid = DS.Staging(0).S(ist).EQ_WallIsRigid
                    DS.Staging(1).S(ist).SoilCode_Case = DS.Staging(0).S(ist).SoilCode_Case
                    DS.Staging(1).S(ist).SoilCode_Index = DS.Staging(0).S(ist).SoilCode_Index
                    DS.Staging(1).S(ist).SoilCode_Use = DS.Staging(0).S(ist).SoilCode_Use
                    DS.Staging(1).S(ist).UseMultipleCodes = DS.Staging(0).S(ist).UseMultipleCodes
                    DS.Staging(1).S(ist).FS_TiebackGEO = DS.Staging(0).S(ist).FS_TiebackGEO
                    DS.Staging(1).S(ist).FS_TiebackSTR = DS.Staging(0).S(ist).FS_TiebackSTR
                    DS.Staging(1).S(ist).Use_UserTiebackGEOFS = DS.Staging(0).S(ist).Use_UserTiebackGEOFS
                    DS.Staging(1).S(ist).TiebackSTRmode = DS.Staging(0).S(ist).TiebackSTRmode
                    Try
                        ' If the left wall has no Mult_Codes array this throws, and the inner
                        ' catch skips only the array copy for that stage.
                        ii = DS.Staging(0).S(ist).Mult_Codes.GetUpperBound(0)
                        ' ReDim without Preserve discards the right wall's old entries; left bound
                        ' 3 gives right arrays of 4 entries, indices 0 to 3.
                        ReDim DS.Staging(1).S(ist).Mult_Codes(ii)
                        ReDim DS.Staging(1).S(ist).Mult_CodesIsIncluded(ii)
                        ' Copies the codes and their inclusion flags in step, index for index.
                        For j = 0 To ii
                            DS.Staging(1).S(ist).Mult_Codes(j) = DS.Staging(0).S(ist).Mult_Codes(j)
                            DS.Staging(1).S(ist).Mult_CodesIsIncluded(j) = DS.Staging(0).S(ist).Mult_CodesIsIncluded(j)
                        Next
                    Catch ex As Exception
                    End Try
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

End Module
