' Runs the complete analysis of one design section. It first prepares the section: it copies
' settings from a linked section, resets results, runs consistency checks and stops early when a
' required module flag is set. An outer loop then walks the selected soil code cases. Inside it, a
' second loop repeats the analysis for statistical iterations, running the conventional stage
' analysis, an optional nonlinear spring run and finite element run, then capacities, envelopes,
' slope, settlement and support checks. When more than one code is selected, composite envelopes
' gathered across the cases are copied back to walls, supports, nails and reinforcements. Cost,
' warning, tip resistance and footing steps follow, and every path except the module-gate exits
' ends by removing DSindex from ToBeCalculatedDS.
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_ProjectManagement
Imports VALRANO.MOD_WallElements
Partial Module MOD_DeepCalculator


    Partial Public Class DeepCalculator
        ''' <summary>
        ''' Entry point for calculating design section DS at index DSindex of project P3. The text
        ''' boxes, progress bar and form only receive progress output. MyScratch may be Nothing, and
        ''' every write to it is guarded. CheckNonHelicalEnvelopes turns on the non-helical pile
        ''' envelope step. AskOptimizationFailed only decides whether a message box appears when toe
        ''' embedment optimization fails.
        ''' </summary>
        Public Shared Sub CalculateALLnew(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef DS As DesignSection, ByRef TXT_Up As TextBox, ByRef TXT_Msg As TextBox, ByRef DSindex As Integer, ByRef PBAR As ProgressBar, ByRef PBARbase As Integer, ByRef MyFRM As FormMainNew, ByVal CheckNonHelicalEnvelopes As Boolean, Optional ByVal AskOptimizationFailed As Boolean = True)

            ' Filled by several checks below, and also passed to UpdateSupportChecks and
            ' CalculateSupportElementCapacities.
            Dim ErrMsg As String
            Dim m As String
            Dim WallIdx As Integer
            Dim mystr As String
            Dim RightNd As Integer
            Dim TheCode As MOD_SoilCodes.General_SoilCode
            'composite envelope results for the left wall
            Dim EnvL1(,) As Double, EnvL2(,) As Double, EnvL3(,) As Double, EnvL5(,) As Double
            Dim EnvL4() As Double
            Dim FsL1() As Double, FsL2() As Double, FsL3() As Double, FsL4() As Double
            'composite envelope results for the right wall
            Dim EnvR1(,) As Double, EnvR2(,) As Double, EnvR3(,) As Double, EnvR5(,) As Double
            Dim EnvR4() As Double
            Dim FsR1() As Double, FsR2() As Double, FsR3() As Double, FsR4() As Double
            ' These support pressure arrays (supports × stages) are sized only when stage 0 uses
            ' multiple codes. Calculate_RsupportMaxMin fills them on each code case, and
            ' Copy_EnvelopesToSupportReactions reads them after the last case.
            Dim PressureTOPSTRUT(,) As Double
            Dim PressureBOTTOMSTRUTGlobal(,) As Double
            Dim PressureAverageStrut(,) As Double
            Dim PressureTOPSTRUTLocal(,) As Double
            Dim PressureBOTTOMSTRUTLocal(,) As Double
            Dim PressureAverageStrutLocal(,) As Double
            ' Holds one element count per wall. It is filled only for a conventional analysis
            ' without springs, and is read back at the end only for RT walls under the same
            ' conditions.
            Dim NdBackup() As Integer
            Dim bHold3 As Boolean = False
            Dim SprByDir As String
            Dim TabStr As String
            Dim iter1 As Integer
            Dim UseAnalysis As Boolean
            Dim bFM As Boolean, bABT As Boolean, bGRV As Boolean, bQuay As Boolean, bEXTR As Boolean
            Dim BoringHold As New MOD_BoringClass.Boring(False)
            Dim B As MOD_BoringClass.Boring = P3.Borings(DS.BoringIndex)
            Dim bcheck As Boolean
            Dim MsgFEM As String, MsgAbut As String, MsgGrav As String, MsgExtr As String
            Dim i As Integer
            Dim kk As Integer
            Dim NullError As Integer
            Dim iCodeO As Integer
            Dim itop As Integer
            ' Starts at 1 and is never reset. The toe embedment optimization (test OptPass < 2)
            ' therefore runs at most once per call, even with several code cases.
            Dim OptPass As Integer
            Dim OptimizeOK As Boolean, OptimizeOK2 As Boolean
            Dim SpringFail As Boolean
            Dim DEEP_RED As MOD_Redesign.DEEP_Redesign
            Dim iCodeCount As Integer
            Dim iter As Integer
            ' Becomes True once the statistical iteration count is reached. On those passes soils
            ' are not randomized, SoilsInitial is refilled from P3.Soils, and stage statistics are
            ' not collected.
            Dim IsLast As Boolean
            ' Element count of the left wall in stage 0 before any mesh resizing. It is restored
            ' on each statistical pass and on each new spring code case, because the mesh step
            ' overwrites Nd.
            Dim MaxNd As Integer
            Dim PI0 As MODprojectInfo.ProjectInformation
            Dim nstmax As Integer
            Dim bPreWarned As Boolean
            Dim CodeCounter As Integer
            Dim ShowWarning As Boolean
            Dim PI As MODprojectInfo.ProjectInformation
            Dim SoilsInitial() As MODsoils.Soil
            Dim NTotalIterations As Integer
            ' Index into UserSoilCodes of the code case currently being run. The code-selection
            ' loop advances it, and the end of the code case loop increments it.
            Dim MultiCodeCounter As Integer
            Dim ilastcode As Integer
            Dim ifirstcode As Integer
            Dim MC As Boolean
            ' One entry per stage (0 to stage count), reset to -1 on each pass and passed to the
            ' impact stress and optimization routines.
            Dim IndexByStage() As Integer
            ' Element length used to turn a wall length into an element count for the spring
            ' analysis.
            Dim MeshSize As Double
            Dim wlist As List(Of Integer)
            Dim CodeFound As Boolean
            Dim UpdateChecks As Boolean
            Dim NothingDone As Boolean
            Dim UseBonds As Boolean
            Dim NotFE As Boolean

            ' The two False arguments are copy options of CopyTo, passed as they stand.
            B.CopyTo(BoringHold, False, False)
            MOD_DrawDeepEX2D.Auto_SoilKP_Caquot = False
            'initialize some values.
            DS.RoundDesignSectionElevations(3, P3)
            MOD_Walls.Wall.PerformGFRPconsistencyChecks(P3.WallSections)

            ' Any exception while linking or examining dimensions is swallowed, so the calculation
            ' continues with DS in whatever state it reached.
            Try
                'linked design section.  copy all values
                'into the current design section
                If (DS.LinkToDesignSection) Then

                    ' A section whose link index equals its own index copies nothing. In that case
                    ' ExamineWallBottomAndModelDimensions is not called on this branch either.
                    If (DSindex <> DS.LinkIndex) Then
                        If (MyScratch IsNot Nothing) Then
                            MyScratch.WriteMSG("Design section " & CStr(DSindex) & " Is linked To design section " & DS.LinkIndex & ". Copy dimensions And settings To currend DS (Not design approaches).")
                        End If

                        ' UseAnalysis is always the inverse of DoNotLinkAnalysisType. Both values
                        ' go to Copy_DesignSection as separate arguments.
                        UseAnalysis = True
                        If (DS.DoNotLinkAnalysisType) Then UseAnalysis = False
                        P3.DesignSections(DS.LinkIndex).Copy_DesignSection(DS, True, True, True, True, True, True, False, False, False, False, DS.DoNotLinkAnalysisType, UseAnalysis, True, P3)

                        DS.ExamineWallBottomAndModelDimensions(P3)
                    End If

                    'linked.
                Else
                    'Not linked.
                    DS.ExamineWallBottomAndModelDimensions(P3)

                End If


            Catch ex As Exception


            End Try

            ' Replaced with a new list on every run, so surface settlement results from an earlier
            ' calculation are not carried over.
            DS.FemSurfaceSettlementResults = New List(Of MOD_TunnelSettlementCalcs.TunnelSettlementResults2D)

            ' Global coordinates are set before the wall instances are passed to the results and
            ' before the resets that follow.
            DS.SetGlobalXYcoordinatesForAllWalls(P3)

            DS.ApplyOnlyLEM()
            DS.PassWallInstanceToResultsAllWalls(P3)

            DS.ResetOtherResults()

            DS.SupportElementConsistencyCheck()

            ResetSupportElementResults(DS, False, P3)

            ' Runs before the wall friction setting and the module checks below.
            If (CheckNonHelicalEnvelopes) Then
                CalculateNonHelicalPileEnvelopes(DS, P3)
            End If
            Call MOD_DeepCommandCenter.DeepCommandCenter.Apply_AASHTO17_GSBTW2_WallFriction(DS, True)

            'Check for the existence of FM module
            bFM = CheckFM(DS)
            'Check for the existence of ABT module
            bABT = CheckABT(DS)

            ' bFM, bABT, bGRV, bQuay and bEXTR each lead to a message and Exit Sub further down
            ' when True.
            bGRV = CheckGRV(DS)
            bQuay = CheckQuayModule(DS)

            bEXTR = CheckEXTR(DS, P3)

            ' ExamineSameSurfaceZeroStage fills m. When it returns True, the message is shown and
            ' the whole Else branch is skipped, so nothing is calculated and execution drops to
            ' Epilog.
            bcheck = DS.ExamineSameSurfaceZeroStage(m)
            If (bcheck = True) Then
                m = m & lstr(5260) & DS.Name & lstr(5261)
                MsgBox(m, 0, lstr(5262))
            Else
                MsgFEM =
                    "Finite element analysis module not enabled. Please contact Example Vendor Inc. to purchase module"
                MsgAbut =
                    "Pile abutment analysis module not enabled. Please contact Example Vendor Inc. to purchase."
                MsgGrav =
                    "Gravity wall analysis module not enabled. Please contact Example Vendor Inc. to purchase."
                MsgExtr =
                    "HoloDeepEX module required to consider extruded structures from Google. Please contact Example Vendor Inc. to purchase."

                ' These preparation calls run before the module gates below. Any changes they make
                ' to DS stay in place even when a gate exits the method.
                MOD_PARATIE.PAR_EnableLEMiRequired(DS)
                MOD_Materials.PassAllConcreteMaterialParameters(P3.Concrete, P3.GeneralInfo)
                DS.SetStageWallActivations()
                MOD_SlopeStabl.EraseIntermediateSlopeSurfaces(DS)
                MODwater.Pass_LininingBooleansOnModeL(DS)
                DS.ExamineCustomSurfaceWaterSettings(ErrMsg)
                MOD_WallElements.WallElementsIntegrityCheck(DS, ErrMsg, P3)
                DS.ExamineCodeCompatibility()
                DS.PassDeadmanImpactFactorsToBothWalls()
                ResetXMLcalcsForDS(DS)
                MOD_SlopeActivePassive.ActivePassiveAutoSearchResetCalc(DS)
                DS.PassRTwallTypeFromSections(P3)
                DS.SetWaleSupportSpacingToOne()
                DS.SetSoilZoneSettings()
                ' A spring analysis with NL_ANALYSIS_TYPE 1 also switches on the conventional
                ' analysis. That conventional run then feeds the progress offset and the stage
                ' inclusion flags further down.
                If DS.UseSprings Then
                    If DS.NL_ANALYSIS_TYPE = 1 Then DS.UseConventional = True
                End If
                ' TabStr is one tab character and SprByDir is two. Both are only passed on to
                ' reporting routines.
                TabStr = vbTab
                SprByDir = Chr(9) & Chr(9)
                DS.STRmax = 0

                ' Each Exit Sub below leaves before Epilog, so DSindex is not removed from
                ' ToBeCalculatedDS when a module gate stops the run.
                If bFM Then
                    MsgBox(MsgFEM, MsgBoxStyle.OkOnly, ModMain.MyProgName & ":  FEM Module not enabled")
                    Exit Sub
                End If
                If bABT Then
                    MsgBox(MsgAbut, MsgBoxStyle.OkOnly, ModMain.MyProgName & ":  Abutment Module not enabled")
                    Exit Sub
                End If
                If bGRV Then
                    MsgBox(MsgGrav, MsgBoxStyle.OkOnly, ModMain.MyProgName & ":  Gravity Wall Module not enabled")
                    Exit Sub
                End If
                If bQuay Then
                    MsgBox(MsgGrav, MsgBoxStyle.OkOnly, ModMain.MyProgName & ":  Marine-Quay Wall Module note enabled")
                    Exit Sub
                End If
                If bEXTR Then
                    MsgBox(MsgExtr, MsgBoxStyle.OkOnly, ModMain.MyProgName & ":  HoloDeepEX Module note enabled")
                    Exit Sub
                End If

                ' kk is reused further down as a counter and as a trimmed element count, so this
                ' value does not last.
                kk = DS.GetNumberOfStages()
                OptPass = 1
                OptimizeOK = False
                DEEP_RED = DS.DEEP_RED
                iter = 0
                IsLast = False
                PI0 = Nothing
                ' Stage count saved once and passed to every wall capacity calculation.
                nstmax = DS.GetNumberOfStages()
                bPreWarned = False
                CodeCounter = 0

                ' Without multiple codes, TheCode keeps this reset state for the whole run.
                Call MOD_SoilCodes.Reset_SoilCode(TheCode)

                'Checks to see if cbshAdds values are within 0.0 and 1.0
                '8/1/13
                Call MOD_WallElements.WallElementClassicalWarning(DS)

                ' Runs before the per-stage Mult_Codes flags are read below, so the stage 0
                ' settings are already on all stages.
                Call PassZeroStageMultipleCodeSettingsToAllStages(DS)
                '1/17/2008
                DS.PassToDS_WallSec_Mat(P3.Steel, P3.RebarSteel, P3.Concrete, P3)

                ' In silent mode the axisymmetric property check runs without a warning dialog. A
                ' True result still ends the calculation at Epilog.
                ShowWarning = True
                If (RunInSilentMode) Then ShowWarning = False
                If (DS.CheckAxisymWallProp(ShowWarning, P3) = True) Then
                    GoTo Epilog
                End If

                ' A negative AutoTiebackMethod turns auto-sizing off. Linked sections are never
                ' auto-sized, because their supports come from the linked section.
                If (DS.AutoTiebackMethod >= 0 And DS.LinkToDesignSection = False) Then
                    'Calls a routine which automatically size the tieback supports
                    'Based on the wall geometry and the soil properties.
                    DS.AutoSizeTiebackSupports(P3.Soils, P3.Borings(DS.BoringIndex), DS.AutoTiebackMethod, DS.UseCustomLineMode, P3)
                End If

                'copy the code cases to the right wall.
                Call CopyCodeCasesToRightWall(DS)

                ' ReqWall and its flag array get one entry per wall, index 0 to GetNumberOfWalls;
                ' DET_ReqWall fills them after a statistical run. Without a right wall they hold a
                ' single entry.
                If (DS.UseRightWall And DS.GetNumberOfWalls() > 0) Then

                    Dim NumWalls As Integer = DS.GetNumberOfWalls()
                    ReDim DS.ReqWall_IsDetermined(0 To NumWalls)
                    ReDim DS.ReqWall(0 To NumWalls)
                    DS.ReqWall_IsDetermined(NumWalls) = False

                    DS.ReqWall_IsDetermined(NumWalls) = False

                Else

                    ReDim DS.ReqWall_IsDetermined(0 To 0)
                    ReDim DS.ReqWall(0 To 0)
                    DS.ReqWall_IsDetermined(0) = False
                End If

                ' Applied only for spring analyses, and only to the boring and soils of this
                ' section.
                If (DS.UseSprings) Then PARATIE_CLAY_FcvFpeakLimit(P3.Borings(DS.BoringIndex), P3.Soils)

                ' A positive result from ExamineVersionLimitations ends the calculation at Epilog.
                NullError = 0
                NullError = ExamineVersionLimitations(DS, TXT_Msg, P3)
                If NullError > 0 Then GoTo Epilog
                PI = DS.ProjectInfo


                'copy the soils array so that they can be restored
                'after multiple code cases are run.  It is important
                'to run the code case cases in the same sequences each time
                ReDim SoilsInitial(P3.Soils.GetUpperBound(0))
                ' SoilsInitial is filled from P3.Soils through CopyTo. It is the soil set passed
                ' to every analysis call that follows.
                For i = 0 To P3.Soils.GetUpperBound(0)
                    P3.Soils(i).CopyTo(SoilsInitial(i), False)
                Next

                ' Soil nail elements are set and their results reset before facing capacities are
                ' initialised, because the capacities are calculated over the nails just set.
                SoilNails_SetElementsAll(DS)
                SoilNailsFacing_ResetResults(DS)
                SoilNailFacings_CalculateCapacities(DS, DSindex, P3) ' 11-02-17 initialize all facing systems capacities to missing

                ' Passed as the top index of the statistics arrays. For example, STAT_nITER = 10
                ' gives 9, which covers iterations 0 to 9.
                NTotalIterations = DS.STAT_nITER - 1


                SetUP_AllStageStatistics(DS.Staging(0).S, NTotalIterations, DS.Supports, DS.STAT_Use)
                'backup the value of the left wall nd in stage 0
                MaxNd = DS.Staging(0).MyWall.Nd
                ' A second staging entry exists only with a right wall and more than one wall. Its
                ' statistics and element count are handled the same way as the left wall's.
                If (DS.UseRightWall And DS.GetNumberOfWalls() > 0) Then
                    'backup the value of the right wall nd in stage 0

                    SetUP_AllStageStatistics(DS.Staging(1).S, NTotalIterations, DS.Supports, DS.STAT_Use)
                    RightNd = DS.Staging(1).MyWall.Nd
                End If

                MultiCodeCounter = 0
                ilastcode = 0
                MC = False ' initialize variable

                ' Holds stage count + 1 entries, all set to -1. The array is rebuilt on every
                ' statistical pass.
                ReDim IndexByStage(DS.GetNumberOfStages())
                For i = 0 To IndexByStage.GetUpperBound(0)
                    IndexByStage(i) = -1
                Next

                iCodeO = 0
                ' Multiple code selection is read only from stage 0 of the left wall.
                If DS.Staging(0).S(0).UseMultipleCodes = True Then

                    ' Counts the selected codes and records the highest selected index. For
                    ' example, flags set at 2 and 5 give iCodeO = 2 and ilastcode = 5, so MC
                    ' becomes True.
                    For i = 0 To UserSoilCodes.GetUpperBound(0)
                        If DS.Staging(0).S(0).Mult_Codes(i) = True Then
                            iCodeO += 1
                            ilastcode = i
                        End If
                    Next

                    For i = UserSoilCodes.GetUpperBound(0) To 0 Step -1
                        If DS.Staging(0).S(0).Mult_Codes(i) = True Then
                            ifirstcode = i
                        End If
                    Next

                    'determine if composite envelope results need to be calculated
                    If iCodeO > 1 Then MC = True

                    ' Recreated for every stage, all False. The analysis then marks which code
                    ' cases count toward the composite results. The right wall gets its own
                    ' arrays.
                    For i = 0 To DS.GetNumberOfStages()
                        ReDim DS.Staging(0).S(i).Mult_CodesIsIncluded(UserSoilCodes.GetUpperBound(0)) ' keeps track of which multiple codes should be included in mult code results
                        If DS.UseRightWall Then ReDim DS.Staging(1).S(i).Mult_CodesIsIncluded(UserSoilCodes.GetUpperBound(0))
                    Next

                    Try

                        ' With no supports itop is -1. Any failure while sizing these arrays is
                        ' swallowed, and the later calls that use them are also wrapped in Try.
                        itop = DS.Supports.Count - 1  'number of supports
                        ReDim Preserve PressureTOPSTRUT(0 To itop, 0 To DS.GetNumberOfStages())
                        ReDim Preserve PressureBOTTOMSTRUTGlobal(0 To itop, 0 To DS.GetNumberOfStages())

                        ReDim Preserve PressureAverageStrut(0 To itop, 0 To DS.GetNumberOfStages())


                        ReDim Preserve PressureTOPSTRUTLocal(0 To itop, 0 To DS.GetNumberOfStages())
                        ReDim Preserve PressureBOTTOMSTRUTLocal(0 To itop, 0 To DS.GetNumberOfStages())
                        ReDim Preserve PressureAverageStrutLocal(0 To itop, 0 To DS.GetNumberOfStages())

                    Catch ex As Exception

                    End Try
                End If

                ' Outer loop, one pass per selected code case. It leaves through Exit Do after the
                ' last selected code, or through GoTo CalcComplete when composite results are not
                ' needed.
                Do  'code case loop

                    If DS.Staging(0).S(0).UseMultipleCodes = True Then

                        CodeFound = False
                        ' Scans forward from the current counter to the next selected code,
                        ' stepping over unselected ones. For example, a counter of 3 with only
                        ' code 5 selected ends at 5 with TheCode.S(0) taken from UserSoilCodes(5).
                        For i = MultiCodeCounter To ilastcode 'setup the code and increment to the next selected code
                            If DS.Staging(0).S(0).Mult_Codes(i) = False Then
                                MultiCodeCounter = MultiCodeCounter + 1

                            Else

                                ' Only element S(0) of the code is copied. CodeCounter mirrors the
                                ' index and is passed to the capacity and support routines.
                                TheCode.S(0) = UserSoilCodes(i).S(0)
                                MultiCodeCounter = i
                                CodeCounter = i
                                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    1.1.A. User defined code applied For this design section, number " & CStr(CodeCounter) & ", name: " & TheCode.Name)

                                CodeFound = True
                                Exit For 'force an exit.  The procedure will run the other procedures at a later date.
                            End If

                        Next
                        ' No selected code remains, so the composite copy block after the loop is
                        ' skipped.
                        If Not CodeFound Then GoTo CalcComplete
                    End If

                    ' Inner loop. Without statistics it runs once, unless the toe optimization
                    ' restarts it with Continue Do. With statistics it repeats as controlled at
                    ' the end of the pass.
                    Do  'statistical iteration loop

                        ReDim IndexByStage(DS.GetNumberOfStages())
                        For i = 0 To IndexByStage.GetUpperBound(0)
                            IndexByStage(i) = -1
                        Next

                        Try
                            ' Every support's IsPile flag is cleared at the start of each pass. A
                            ' failure here (for example, Supports being Nothing) is ignored.
                            For i = 0 To DS.Supports.Count - 1
                                DS.Supports(i).IsPile = False
                            Next
                        Catch ex As Exception

                        End Try

                        ' On statistical passes before the last one, the soils are varied with
                        ' SOIL_AllSoilsStatistical against SoilsInitial. On the last passes
                        ' SoilsInitial is instead refilled from P3.Soils.
                        If DS.STAT_Use And Not IsLast Then MODsoils.SOIL_AllSoilsStatistical(P3.Soils, SoilsInitial, 0)
                        If IsLast Then
                            For i = 0 To P3.Soils.GetUpperBound(0)
                                P3.Soils(i).CopyTo(SoilsInitial(i), False)
                            Next
                        End If

                        ' Element counts are restored first, because the mesh step below rewrites
                        ' Nd on each pass.
                        If DS.STAT_Use Then
                            DS.Staging(0).MyWall.Nd = MaxNd
                            If DS.UseRightWall And DS.GetNumberOfWalls() > 0 Then DS.Staging(1).MyWall.Nd = RightNd
                            Try
                                Calc_Message = "Statistical Analysis:" & vbCrLf
                                Update_TXTbox(TXT_Up, Calc_Message)
                                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Calc_Message)
                                ' The iteration line is added to the header message, so each
                                ' update shows both lines.
                                Calc_Message = Calc_Message & "Iteration " & CStr(iter)
                                Update_TXTbox(TXT_Up, Calc_Message)
                                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Calc_Message)
                            Catch ex As Exception

                            End Try
                        End If

                        iCodeCount = 0
                        MeshSize = DS.PARATIE_Mesh
                        ' A left wall with no elements gets 100, and the mesh size is derived from
                        ' it. For example, L = 20 gives MeshSize 0.2; otherwise MeshSize is the
                        ' section's PARATIE_Mesh.
                        If Not (DS.Staging(0).MyWall.Nd > 0) Then
                            DS.Staging(0).MyWall.Nd = 100
                            MeshSize = DS.Staging(0).MyWall.L / DS.Staging(0).MyWall.Nd
                        End If
                        If DS.UseSprings Then
                            For nw As Integer = 0 To DS.GetNumberOfWalls()
                                ' Every wall's element count becomes its length over the mesh
                                ' size, rounded by CInt (half to even). For example, L = 15.3 with
                                ' MeshSize 0.5 gives 30.6, which rounds to 31.
                                DS.Staging(nw).MyWall.Nd = CInt(DS.Staging(nw).MyWall.L / MeshSize)
                            Next
                        End If

                        ReDim NdBackup(DS.GetNumberOfWalls())
                        If DS.UseConventional And Not DS.UseSprings Then
                            For nw As Integer = 0 To DS.GetNumberOfWalls()
                                NdBackup(nw) = DS.Staging(nw).MyWall.Nd
                            Next
                        End If
                        ' Wall elements are reset only for conventional runs, before elevations
                        ' are set again below.
                        If DS.UseConventional Then MOD_WallElements.ResetWallElements(DS)

                        For nw As Integer = 0 To DS.GetNumberOfWalls()
                            ' Elevations and result arrays are rebuilt for every wall on every
                            ' pass, so results from an earlier code case or iteration are
                            ' replaced.
                            MOD_Walls.SetUpWallElevationsNew(DS.Supports, DS.Staging(nw), P3.Borings(DS.BoringIndex), DS, nw, True, P3)
                            MOD_Walls.RedimensionWallParameters(DS.Staging(nw).Wres, DS.GetNumberOfStages(), DS, True, nw, nw, DS.Staging(nw).MyWall, P3)

                            'Disconnect the result file from the scratch pad
                            DS.Staging(nw).Wres.dxSlave = Nothing

                            'Only set if elements have already been defined.
                            Try
                                If DS.WallElements IsNot Nothing Then DS.WallElements(0).SetElevationsAllElements(DS, nw)
                            Catch ex As Exception

                            End Try
                        Next

                        Try
                            ' Groundwater is set for stages 1 to Nstages of the left wall. A
                            ' failure leaves the earlier water state in place.
                            MODwater.Set_GroundWaterEL(DS.Staging(0).Water, 1, DS.Nstages, DS, 0)
                        Catch ex As Exception

                        End Try

                        If DS.UseConventional Then
                            ' Water pressures and vertical stresses are calculated here only for
                            ' the left wall, and only for conventional runs. Other walls are
                            ' handled through AnalyzeLEMspecificWall.
                            CalculateLEM_WaterPressuresAndVerticalStressesAllStages(DS.Staging(0).Wres, DS, DS.Staging(0).S, DS.Staging(0).Water, P3.Borings(DS.BoringIndex), SoilsInitial, TheCode, DS.UseCustomLineMode, iCodeCount, PI, DS.Staging(0).MyWall, MyScratch, P3)
                        End If
                        ' Soil spring strengths for the left wall are set up on every pass,
                        ' whatever the analysis type.
                        SetUp_SoilSpringStrengths(P3.Borings(DS.BoringIndex), DS.Staging(0).Wres, DS.Staging(0).S, DS.Staging(0).Water, SoilsInitial, TheCode, DS, True, 0, DS.UseCustomLineMode, True, DS.Staging(0).MyWall, MyScratch, P3.Borings, P3.Soils, P3.SPT_Records, P3.CPTlogs, P3)

                        If DS.Staging(0).MyWall.UseRT_Wall Then
                            For i1 As Integer = 0 To DS.GetNumberOfStages()
                                ' Soil pressures are placed only for stages where the base wall is
                                ' active.
                                If DS.Staging(0).S(i1).BaseWallIsActive = True Then
                                    Call Place_RT_Wal_SoilP(i1, P3.Borings(DS.BoringIndex), DS.Staging(0).S(i1), DS.Staging(0).MyWall, DS.Staging(0).RT_Wal, SoilsInitial, TheCode, DS.ProjectInfo.UnitSystem, DS, DS.UseCustomLineMode, P3)
                                End If
                            Next
                        End If

                        Try
                            ' With no soil change commands the update is skipped. When applying
                            ' them fails, the error is reported to the message box and the scratch
                            ' file, and the analysis goes on.
                            If DS.Soil_Changes.Count = 0 Then GoTo SC2 ' no changes to the soil parameters.. jump to the next section of code.

                            Dim kk2 As Integer = DS.Soil_Changes.Count - 1
                            If kk2 < 0 Then GoTo SC2
                            Calc_Message = "Updating Wall 0 change soil property commands"
                            Update_TXTbox(TXT_Up, Calc_Message)
                            If (MyScratch IsNot Nothing) Then MyScratch.WriteMSG("    " & Calc_Message)

                            MODIFY_WALLsprings_Change(0, DS.Staging(0).Wres, DS.Soil_Changes, DS.Staging(0).S, DS.ProjectInfo.UnitSystem, SoilsInitial, DS.ProjectInfo, P3.Soils)
                        Catch ex As Exception
                            Calc_Message = "Wall 0 change soil property commands were not applied: " & ex.Message
                            If (MyScratch IsNot Nothing) Then MyScratch.WriteMSG("    " & Calc_Message)
                            Update_TXTbox(TXT_Msg, Calc_Message & vbCrLf)
                        End Try

SC2:                    'Reset Support arrays if required.

                        ' Support result arrays are resized to the current stage count before any
                        ' stage analysis writes reactions.
                        REDIM_Support_Results(DS.GetNumberOfStages(), DS.Supports, True, P3.Slabs, P3.GeneralInfo)
                        MOD_Supports.Check_Support_WallIndexes(DS.Supports, DS.GetNumberOfWalls())

                        ' At-rest springs are set up and then reset for the left wall before the
                        ' stage loop.
                        SetUp_SoilSprings_AtRest(0, DS.Staging(0).Wres)

                        Reset_SoilSprings(0, DS.Staging(0).Wres)

                        ' Line loads and surcharges are assigned to walls before the stages read
                        ' them.
                        LineLoad_WallIndexes(DS.LineLoads, DS, DS.UseRightWall)
                        Surcharge_WallIndexes(DS.Surcharges, DS, DS.UseRightWall)

                        Try
                            If P3.UniformAreaSurcharges IsNot Nothing Then
                                ' The first element's method is called with the whole list, so it
                                ' assigns wall indexes for all area surcharges.
                                P3.UniformAreaSurcharges(0).PlaceWallIndexes(P3.UniformAreaSurcharges, DS)
                            End If
                        Catch ex As Exception

                        End Try

                        Try
                            ' JUNE 5, 2006
                            If bPreWarned = False Then
                                bPreWarned = True
                                ' the standard warnings table, in the section's units
                                MOD_Warnings.SetStandardWarnings(StandardWarnings, DS.ProjectInfo.UnitSystem, UnitConvert, LangNumber)
                                PerformPreWarningTests(DS, StandardWarnings, DSindex, True, P3)

                            End If

                        Catch ex As Exception
                            ' the warnings table could not be loaded: the user is told, as no warning can be raised
                            Update_TXTbox(TXT_Msg, "Standard warnings not loaded: " & ex.Message & vbCrLf)
                        End Try

                        ' Soil reinforcement elements are set per code case, because
                        ' MultiCodeCounter is passed in.
                        Call MOD_SoilReinforcement.SoilrEINF_SetElementsAll(DS, TheCode, MultiCodeCounter)

                        Call MOD_DesignSections.ThrustMode_ApplySettingsToDS(DS, ThrustModeAuto, ThrustUserMode, Global_KaMethod, Global_KpMethod, False, 0)

                        DS.SetInclinedWallAngles() ' sets the angle variable based on whether or not the wall has changed direction.

                        ' Footings with piles and abutment piles are analysed before the stage
                        ' loop, so the stage calculations can read their results.
                        AnalyzeAllFootingsWithPiles(DS, DSindex, P3.Footings, SoilsInitial, P3) ' 7/30/2020 added P3
                        ' the piles' results the stages read (the pile effects of a gravity wall on the walls beside it)
                        PreanalyzeAbutmentPiles(DS, DSindex, SoilsInitial, P3)

                        iCodeCount = 0
                        ' Conventional stage analysis of the left wall, one stage at a time in
                        ' increasing order.
                        For i = 0 To DS.GetNumberOfStages()

                            If DS.UseConventional = True Then

                                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    2.1.A." & CStr(i) & " CONVENTIONAL ANALYSIS FOR LEFT WALL (stage " & CStr(i) & ") .", i, P3)

                                ' Cleared before each conventional stage. Only the spring run sets
                                ' it again, and that value decides later which stages count as
                                ' converged.
                                DS.Staging(0).S(i).SpringIsCalculated = False

                                CalculateStage(i, DS.Staging(0).Wres, DS.Staging(0).S(i), DS.Supports, DS.Water(0, i), P3.Borings(DS.BoringIndex), PI, iCodeCount, SoilsInitial, TheCode, DS, TXT_Up, -1, DSindex, TXT_Msg, PBAR, PBARbase, DS.UseCustomLineMode, MyFRM, False, DS.OptUseDistributionSurchargeApproachLEM, DS.Staging(0).MyWall, DS.GetWallSection(0, P3), MyScratch, P3)

                            End If 'UseConventional


                            ' For multiple codes, spring runs start with the stage excluded (the
                            ' spring result may include it again later). Conventional-only runs
                            ' include the stage directly.
                            If DS.Staging(0).S(i).UseMultipleCodes = True Then
                                If DS.UseSprings = True Then
                                    DS.Staging(0).S(i).Mult_CodesIsIncluded(MultiCodeCounter) = False ' set value to false after performing a spring calculation
                                    bHold3 = True
                                Else
                                    If DS.UseConventional = True Then
                                        DS.Staging(0).S(i).Mult_CodesIsIncluded(MultiCodeCounter) = True
                                    End If
                                End If
                            End If
                        Next

                        ' Abutment piles are analysed after the left wall stages. Walls 1 and up
                        ' then get their own LEM analysis; wall 0 was done above.
                        AnalysisAbutmentPiles(DS, DSindex, SoilsInitial, 0, P3)
                        wlist = DS.WallListFromTopToLowEL()
                        For nw As Integer = 1 To DS.GetNumberOfWalls()
                            AnalyzeLEMspecificWall(DS, nw, SoilsInitial, TheCode, MultiCodeCounter, DSindex, PI, TXT_Up, TXT_Msg, PBAR, PBARbase, MyFRM, MyScratch, P3)
                        Next

                        If DS.UseConventional Then
                            ' Impact stresses between walls are calculated only when there is more
                            ' than one wall. wlist orders the walls from top to lowest elevation,
                            ' and failures are ignored.
                            If DS.GetNumberOfWalls() > 0 Then
                                Try
                                    CalculateImpactStresses(MultiCodeCounter, DS.Supports, SoilsInitial, PI, TheCode, DS, TXT_Up, IndexByStage, DSindex, TXT_Msg, PBAR, PBARbase, DS.UseCustomLineMode, SprByDir, MyFRM, True, DS.OptUseDistributionSurchargeApproachLEM, wlist, MyScratch, P3)
                                Catch ex As Exception

                                End Try
                            End If

                            If DS.UseConventional Then
                                ' Final support reactions are placed after all walls are analysed.
                                ' Support checks are redone only for ShapeType 3 or right-wall
                                ' sections when no spring analysis follows.
                                Place_SupportReactions_FINAL(DS.Supports, DS.GetNumberOfStages())
                                UpdateChecks = False
                                If DS.ShapeType = 3 Then
                                    Dim SPnew As New MOD_Supports.Support_New
                                    SPnew.AdjustReactionForOutOfPlane(DS.Supports)
                                    If Not DS.UseSprings Then UpdateChecks = True
                                End If
                                If DS.UseRightWall And Not DS.UseSprings Then UpdateChecks = True
                                If UpdateChecks Then
                                    UpdateSupportChecks(DS, TXT_Up, 0, CodeCounter, TheCode, DSindex, DS.UseCustomLineMode, ErrMsg, SprByDir, MyScratch, P3)
                                End If
                            End If

                            If DS.UseRightWall Then
                                If DS.UseConventional Then
                                    ' Dead-man safety factors are examined only for right-wall
                                    ' conventional sections.
                                    MOD_DesignSections.ExamineDeadManWallSafetyFactors(DS, True, P3.Borings(DS.BoringIndex), MultiCodeCounter, 0, mystr, TabStr, False, True, SoilsInitial, P3)
                                End If
                            End If

                            ' Statistical runs skip both the toe optimization and auto-design.
                            If DS.STAT_Use Then GoTo line2
                            If Not DS.UseConventional Then GoTo line2

                            ' Toe embedment is optimized once per call (OptPass), only for
                            ' conventional runs without springs and with Use_Toe_FS set.
                            If DS.DEEP_RED.Use_Toe_FS And OptPass < 2 And Not DS.UseSprings Then
                                iCodeCount = 0
                                Dim DCM As New MOD_DeepCalculationCenter.DeepCalculationManager
                                OptimizeOK = DCM.Optimize_ToeEmbedment(P3.Borings(DS.BoringIndex), DS.DEEP_RED, iCodeCount, SoilsInitial, TheCode, DS, TXT_Up, IndexByStage(WallIdx), DSindex, TXT_Msg, PBAR, PBARbase, DS.UseCustomLineMode, MyFRM, IndexByStage, SoilsInitial, MyScratch, P3)
                                ' The second wall is optimized only when there are exactly two
                                ' staging entries and the section allows it.
                                If DS.Staging.Count = 2 Then
                                    If DS.SecondWallCanOptEmbed() Then
                                        OptimizeOK2 = DCM.Optimize_ToeEmbedment(P3.Borings(DS.BoringIndex), DS.DEEP_RED, 1, SoilsInitial, TheCode, DS, TXT_Up, IndexByStage(1), DSindex, TXT_Msg, PBAR, PBARbase, DS.UseCustomLineMode, MyFRM, IndexByStage, SoilsInitial, MyScratch, P3)
                                    End If
                                End If
                                OptPass += 1
                                ' After a successful optimization, stage activations are reset and
                                ' the pass restarts with the new embedment. A failed optimization
                                ' also restarts the pass, but because OptPass is now 2, that pass
                                ' goes on to auto-design.
                                If OptimizeOK Then
                                    DS.SetStageWallActivations()
                                    Continue Do
                                End If
                                Beep()
                                mystr = "DeepEX failed to find required embedment within project coordinates" & vbCrLf
                                Update_TXTbox(TXT_Msg, mystr)
                                If AskOptimizationFailed Then
                                    MsgBox(lstr(5263), 0, lstr(5264))
                                End If
                                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(mystr)
                                Continue Do
                            End If

                            'Only perform this calculation if code is AutoDesign or AutoRedesign
                            If SkipRedesignRoutines = True Then GoTo line2

                            PerformAutoDesignLEM(DS, TXT_Up, DEEP_RED, CodeCounter, TXT_Msg, MyScratch, P3)
                        End If
line2:

                        Try
                            ' The flag is cleared just before it is tested, so the non-level
                            ' ground block is not entered from here.
                            Show_SpringNONLEVEL = False ' attempt to minimize repeated alert
                            If (Show_SpringNONLEVEL = True) Then
                                kk = -1
                                For nw As Integer = 0 To DS.GetNumberOfWalls()
                                    For i = 0 To DS.GetNumberOfStages()
                                        Try

                                            If DS.BaseWallIsActive(nw, i) Then
                                                DS.Staging(nw).Wres.iExc(i) = Find_iExc(DS.Staging(0).Wres, DS.Staging(nw).S(i))
                                                If CheckIsLevel(DS.Staging(nw).S(i), DS.Staging(nw).Wres, -1, 2, DS.Staging(nw).Wres.iExc(i)) = True Then kk += 1
                                                If CheckIsLevel(DS.Staging(nw).S(i), DS.Staging(nw).Wres, 1, 2, DS.Staging(nw).Wres.iExc(i)) = True Then kk += 1
                                            End If
                                        Catch ex As Exception
                                        End Try
                                    Next
                                Next
                                If kk >= 0 Then
                                    i = MsgBox("Non-level ground can not be captured directly by spring analysis" & vbCrLf & "Do you want to show this warning again?", MsgBoxStyle.YesNo, ModMain.MyProgName & ": WARNING SPRING ANALYSIS")
                                    Calc_Message = "For non-level ground please note that analysis makes simplification assumptions." & vbCrLf
                                    If (MyScratch IsNot Nothing) Then MyScratch.WriteMSG("    " & Calc_Message)

                                    Update_TXTbox(TXT_Up, Calc_Message)
                                    mystr = Calc_Message
                                    Update_TXTbox(TXT_Msg, mystr)
                                    If i <> MsgBoxResult.Yes And Show_SpringNONLEVEL = True Then Show_SpringNONLEVEL = False
                                End If
                            End If

                            If DS.UseSprings Then
                                'This section of code is only called when UseSpring is set to true. 12/16/2011
                                SpringFail = False
                                ' Temporary model files go under the program directory, or under
                                ' the user temporary directory when that option is set. The name
                                ' is built from the PARATIE_DES prefix and the section index.
                                mystr = ParentDirectory & "TempFiles\" & PARATIE_DES & CStr(DSindex)
                                If ModMain.WriteTemporaryFilesInMyDocuments = True Then
                                    mystr = PARATIE_TemporaryDirectory & PARATIE_DES & CStr(DSindex)
                                End If

                                iter1 = 0
                                ' The progress offset skips the conventional steps already shown.
                                ' For example, GetNumberOfStages 5 with one extra wall gives 6 × 2
                                ' = 12 steps plus PBARbase.
                                If DS.UseConventional = True Then iter1 = (DS.GetNumberOfStages() + 1) * (DS.GetNumberOfWalls() + 1)
                                iter1 = PBARbase + iter1
                                Update_TXTbox(TXT_Msg, "Generate NL Model, Design Section: " & CStr(DSindex) & ", " & DS.Name & vbCrLf)
                                If (MyScratch IsNot Nothing) Then MyScratch.WriteMSG("    Generate NL Model, Design Section: " & CStr(DSindex) & ", " & DS.Name, i, P3)

                                SpringFail = PARATIE_RunFile(mystr, PARATIE_DES & CStr(DSindex), SoilsInitial, CodeCounter, DS, TXT_Up, DSindex, PBAR, iter1, DS.UseCustomLineMode, MyFRM, MyScratch, DSindex, P3)

                                ' Out-of-plane reactions are adjusted and thermal loads are passed
                                ' to all stages after the spring run, whether or not it failed.
                                Dim SPtest As New MOD_Supports.Support_New
                                If DS.ShapeType = 3 Then SPtest.AdjustReactionForOutOfPlane(DS.Supports)
                                SPtest.PassThermalLoadsToSupportsAllStages(DS.Supports, True, P3)

                                ' After a failed spring run, each stage's inclusion in the
                                ' composite follows its own convergence. The right wall copies the
                                ' left wall's flag.
                                If SpringFail = True Then
                                    For i = 0 To DS.GetNumberOfStages()
                                        DS.Staging(0).S(i).Mult_CodesIsIncluded(MultiCodeCounter) = DS.Staging(0).S(i).SpringIsCalculated
                                        If DS.UseRightWall Then DS.Staging(1).S(i).Mult_CodesIsIncluded(MultiCodeCounter) = DS.Staging(0).S(i).SpringIsCalculated
                                    Next
                                End If
                                mystr = "NL Analysis Summary" & vbCrLf
                                For i = 0 To DS.GetNumberOfStages()
                                    If DS.Staging(0).S(i).SpringIsCalculated = False Then
                                        mystr = mystr & ("NL Analysis, Stage Number " & CStr(i) & " name: " & DS.Staging(0).S(i).Name & " did not converge - Results not available." & vbCrLf)
                                    Else
                                        mystr = mystr & ("NL Analysis, Stage Number " & CStr(i) & ", name: " & DS.Staging(0).S(i).Name & " converged - Results available." & vbCrLf)
                                    End If
                                Next
                                Update_TXTbox(TXT_Msg, mystr)
                                If (MyScratch IsNot Nothing) Then MyScratch.WriteMSG("    " & mystr)
                            End If

                            ' NothingDone is True unless the finite element run takes place. It is
                            ' passed to the wall capacity calculation.
                            NothingDone = True

                            ' The finite element analysis needs both the section option and the
                            ' global Enable_FEM flag.
                            If DS.UseFE And Enable_FEM = True Then
                                NothingDone = False
                                DS.PerformFEM(DSindex, DS, P3.Soils, MyScratch)
                            End If

                            MOD_DesignSections.ResetSupportInactiveReactions(DS)

                            ' Wall capacities are calculated from the highest wall index down to
                            ' 0.
                            For nw As Integer = DS.GetNumberOfWalls() To 0 Step -1
                                Calculate_DesignSectionWallCapacities(DS, TheCode, nstmax, nw, TXT_Up, DSindex, CodeCounter, DS.UseCustomLineMode, DS.DoNotPerformStructuralDesign, P3.WallSections, NothingDone, MyScratch, P3)
                            Next

                        Catch ex As Exception

                        End Try

                        Try
                            If DS.WaleBeams.Count <> 0 Then
                                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    4.1.A. WALE BEAM RESULTS")
                                ' Wale beams are solved only when the section has any, using the
                                ' section's steel and concrete codes.
                                DS.WaleBeams(0).SolveWaleBeams(DS.WaleBeams, DS, P3.WaleSections, CodeCounter, DSindex, MOD_SteelCodes.SteelCodes(DS.SteelCodeIndex), MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), MyScratch, P3)
                            End If
                        Catch ex As Exception

                        End Try

                        Try
                            CalculateSupportElementCapacities(DS, TheCode, BoringHold, SoilsInitial, DSindex, DS.UseCustomLineMode, False, ErrMsg, SprByDir, DS.UseFE, P3)
                        Catch ex As Exception

                        End Try

                        Try
                            ' A heel block failure is shown in a message box but does not stop the
                            ' calculation.
                            MOD_HeelBlocks.HeelBlocks_Analyze(DS, P3.Soils, CodeCounter, P3)
                        Catch ex As Exception
                            MsgBox(ex.ToString(), 0, lstr(5271))
                        End Try

                        ' Envelopes are calculated after all stage, spring and capacity results
                        ' are in place.
                        MOD_DesignSections.CalculateEnvelopes(DS, True, True, MyScratch, P3)

                        Try
                            ' Axial wall checks always use the first pile settings entry.
                            UseBonds = MOD_Piles.PileSettings(0).UseBonds
                            MOD_Piles.PileSettings(0).WallAxial_CalcGeoAxial(DS, MOD_Piles.PileSettings(0), P3.Soils, P3.Borings(DS.BoringIndex), UseBonds, MyScratch, P3)
                            MOD_Piles.PileSettings(0).WallAxial_SetLocalRatEnvelopes(DS)
                        Catch ex As Exception

                        End Try

                        CalcWaterFlowNetFE(DS, CodeCounter, BoringHold, SoilsInitial, MyScratch, P3)
                        ' The slope stability, Clough and settlement steps run on every pass,
                        ' using the same SoilsInitial as the stage analysis.
                        MOD_DesignSections.CalculateSlopeDS(DS, TXT_Up, SoilsInitial, TheCode, MyFRM, MyScratch, False, P3)

                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbCrLf & TabStr & "6.1.A Calculate all factors for Clough etc for all stages")
                        ErrMsg = ""
                        MOD_DesignSections.CalculateCloughAndSettlements(DS, TXT_Up, SoilsInitial, TheCode, TabStr, SprByDir, DSindex, MyScratch, P3)

                        If DS.UseRightWall And DS.GetNumberOfWalls() > 0 Then
                            Calc_Message = "Calculate combined settlements between left and right walls for all stages." & vbCrLf
                            Update_TXTbox(TXT_Up, Calc_Message)
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    7.1.C Calculate combined settlements between left and right walls for all stages.")
                            ' Left and right wall settlements are combined only when a right wall
                            ' exists.
                            MOD_BasalFS.Combine_Settlements_DS(DS, True)
                        End If

                        ' Stage statistics are collected only on randomized passes, with the pass
                        ' number iter.
                        If DS.STAT_Use And Not IsLast Then
                            Calc_Message = "Determine stage statistics. Statistical analysis complete." & vbCrLf
                            Update_TXTbox(TXT_Up, Calc_Message)
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    8.1.A " & Calc_Message)
                            For nw As Integer = 0 To DS.GetNumberOfWalls()
                                CALC_StageStatistics(DS.Staging(nw).S, DS.Staging(nw).Wres, DS.Supports, iter, DS.UseSprings, MyScratch)
                            Next
                        End If

                        ' Worked example for STAT_nITER = 3: passes with iter 0, 1 and 2 are
                        ' randomized; iter then reaches 3 and sets IsLast; two more passes run
                        ' with IsLast before iter reaches 5, which exceeds 4 and ends the loop. A
                        ' Continue Do from the optimization skips this increment.
                        If DS.STAT_Use Then
                            iter += 1
                            If iter = DS.STAT_nITER Then
                                IsLast = True
                                Continue Do
                            End If
                            If Not (iter > DS.STAT_nITER + 1) Then
                                Continue Do
                            End If
                        End If
                        Exit Do
                    Loop

                    ' Confidence levels are calculated once after all statistical passes. Each
                    ' wall's element count is then trimmed to the moment array size before the
                    ' moment envelope is rebuilt.
                    If DS.STAT_Use Then
                        Calc_Message = "Calculating confidence levels for statistical analysis." & vbCrLf
                        Update_TXTbox(TXT_Up, Calc_Message)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    8.1.B " & Calc_Message)
                        For nw As Integer = 0 To DS.GetNumberOfWalls()
                            CALC_ConfidenceLevels(DS.Staging(nw).S, DS.Staging(nw).Wres, DS.Supports, DS.STAT_Confidence, DS)
                        Next
                        For nw As Integer = 0 To DS.GetNumberOfWalls()
                            Try
                                ' Nd and the MenvN/MenvP arrays are kept to the same upper index.
                                ' For example, Nd 120 with M sized to 100 gives 100 for both.
                                kk = Math.Min(DS.Staging(nw).MyWall.Nd, DS.Staging(nw).Wres.M.GetUpperBound(0))
                                ReDim Preserve DS.Staging(nw).Wres.MenvN(kk)
                                ReDim Preserve DS.Staging(nw).Wres.MenvP(kk)
                                DS.Staging(nw).MyWall.Nd = kk
                                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    8.1.C. Recalculate moment envelope for wall " & CStr(nw))
                                Calculate_Menvelope(DS.Staging(nw).Wres, DS, False, False, DS.Staging(nw).S, DS.GetWallSection(nw, P3), MyScratch, nw, P3)
                            Catch ex As Exception

                            End Try
                        Next
                    End If

                    ' Without multiple codes, or with only one selected, no composite results are
                    ' built and the code case loop ends here.
                    If Not (DS.Staging(0).S(0).UseMultipleCodes And MC) Then GoTo CalcComplete

                    Try
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    9.1.A. Calculate composite results for left wall")
                        ' The same local envelope and safety factor arrays are passed on every
                        ' code case, so whatever the routine keeps in them carries across cases.
                        Calculate_CompositeWallEnvelopes(DS.Staging(0).Wres, EnvL1, EnvL2, EnvL3, EnvL4, EnvL5, False, FsL1, FsL2, FsL3, FsL4, DS.Staging(0).S, DS, 0, DS.Staging(0).MyWall, P3)
                    Catch ex As Exception

                    End Try

                    If DS.UseRightWall And DS.GetNumberOfWalls() > 0 Then
                        Try
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    9.1.B. Calculate composite results for right wall")
                            Calculate_CompositeWallEnvelopes(DS.Staging(1).Wres, EnvR1, EnvR2, EnvR3, EnvR4, EnvR5, False, FsR1, FsR2, FsR3, FsR4, DS.Staging(1).S, DS, 1, DS.Staging(1).MyWall, P3)
                        Catch ex As Exception

                        End Try
                    End If

                    Try
                        ' Support pressures are collected into the pressure arrays sized before
                        ' the loop.
                        Calculate_RsupportMaxMin(DS.Supports, DS.Staging(0).S, PressureTOPSTRUT, PressureBOTTOMSTRUTGlobal, PressureAverageStrut, PressureTOPSTRUTLocal, PressureBOTTOMSTRUTLocal, PressureAverageStrutLocal, DS.UseSprings)
                    Catch ex As Exception

                    End Try

                    ' Ends the code case loop after the highest selected code has run.
                    If Not (MultiCodeCounter < ilastcode) Then Exit Do

                    MultiCodeCounter += 1
                    ' Spring runs resized the walls, so the element counts are restored before the
                    ' next case.
                    If DS.UseSprings Then
                        DS.Staging(0).MyWall.Nd = MaxNd
                        If DS.UseRightWall And DS.GetNumberOfWalls() > 0 Then DS.Staging(1).MyWall.Nd = RightNd
                    End If

                    'restore the soils before the next code case
                    For i = 0 To P3.Soils.GetUpperBound(0)
                        P3.Soils(i).CopyTo(SoilsInitial(i), False)
                    Next
                Loop

                ' Composite results are applied only when the loop ended at the last selected
                ' code, which happens only through the Exit Do above.
                If MultiCodeCounter = ilastcode Then
                    Try
                        ' The envelope arrays are passed in the order EnvL1, EnvL4, EnvL2, EnvL3,
                        ' EnvL5, and the safety factors as FsL4, FsL3, FsL1, FsL2. Any change must
                        ' keep those positions matched to what Calculate_CompositeWallEnvelopes
                        ' fills.
                        MOD_Walls.Copy_Results_ToWall(DS.Staging(0).Wres, EnvL1, EnvL4, EnvL2, EnvL3, EnvL5, True, DS.Staging(0).S, True, DS, 0, DS.Staging(0).MyWall, P3)
                        Copy_Results_ToStageFS(DS.Staging(0).S, FsL4, FsL3, FsL1, FsL2)
                        If DS.UseRightWall And DS.GetNumberOfWalls() > 0 Then
                            MOD_Walls.Copy_Results_ToWall(DS.Staging(1).Wres, EnvR1, EnvR4, EnvR2, EnvR3, EnvR5, True, DS.Staging(1).S, True, DS, 1, DS.Staging(1).MyWall, P3)
                            Copy_Results_ToStageFS(DS.Staging(1).S, FsR4, FsR3, FsR1, FsR2)
                        End If

                        ' Same trimming as after the statistical run, so the final moment envelope
                        ' matches the composite results.
                        For nw As Integer = 0 To DS.GetNumberOfWalls()
                            Try
                                kk = Math.Min(DS.Staging(nw).MyWall.Nd, DS.Staging(nw).Wres.M.GetUpperBound(0))
                                ReDim Preserve DS.Staging(nw).Wres.MenvN(kk)
                                ReDim Preserve DS.Staging(nw).Wres.MenvP(kk)
                                DS.Staging(nw).MyWall.Nd = kk
                                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("   9.2.A Last calculation of wall moment envelope " & CStr(nw))
                                Calculate_Menvelope(DS.Staging(nw).Wres, DS, False, False, DS.Staging(nw).S, DS.GetWallSection(nw, P3), MyScratch, nw, P3)
                            Catch ex As Exception

                            End Try
                        Next
                    Catch ex As Exception

                    End Try

                    Try
                        ' The pressure envelopes are copied to the support reactions before the
                        ' support envelopes are calculated from them.
                        Copy_EnvelopesToSupportReactions(DS.Supports, DS.Staging(0).S, PressureTOPSTRUT, PressureBOTTOMSTRUTGlobal, PressureAverageStrut, PressureTOPSTRUTLocal, PressureBOTTOMSTRUTLocal, PressureAverageStrutLocal, DS)
                    Catch ex As Exception

                    End Try

                    Try
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("   9.2.C Calculate support envelopes")
                        Calculate_RsupportEnvelopes(DS.Supports, DS, MyScratch)
                    Catch ex As Exception

                    End Try

                    Try
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("   9.3.A Calculate soil nail envelopes")
                        ' Soil nail envelopes are built through the first nail, with the whole
                        ' list, and the global envelopes are then started from them. Soil
                        ' reinforcements follow the same pattern.
                        DS.SoilNails(0).Calculate_Envelopes(DS.SoilNails, DS, MyScratch)
                        DS.SoilNails(0).SetInitialGlobalEnvelopes(DS.SoilNails)
                    Catch ex As Exception

                    End Try

                    Try
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("   9.3.B Calculate soil reinforcement envelopes")
                        DS.SoilReinforcements(0).Calculate_Envelopes(DS.SoilReinforcements, DS, MyScratch)
                        DS.SoilReinforcements(0).SetInitialGlobalEnvelopes(DS.SoilReinforcements)
                    Catch ex As Exception

                    End Try

                    Try
                        ' Capacities are recalculated from the composite results, flagged as
                        ' non-FE unless the section uses finite elements.
                        NotFE = True
                        If DS.UseFE Then NotFE = False
                        For nw As Integer = DS.GetNumberOfWalls() To 0 Step -1
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    10.1.A. Calculate wall capacity for wall " & CStr(nw))
                            Calculate_DesignSectionWallCapacities(DS, TheCode, nstmax, nw, TXT_Up, DSindex, CodeCounter, DS.UseCustomLineMode, DS.DoNotPerformStructuralDesign, P3.WallSections, NotFE, MyScratch, P3)
                        Next
                    Catch ex As Exception

                    End Try

                    Try
                        ' Wall element envelopes are set last, after the wall capacities.
                        DS.WallElements(0).SetEnvelopes(DS.WallElements, DS)
                    Catch ex As Exception

                    End Try
                End If

' All normal paths reach this point, including a missing code and a single-code run. Both the
' section and the program are marked as calculated.
CalcComplete:
                DS.IsCalculated = True
                ModMain.IsCalculated = True
                MOD_Walls.CalculateBucklingHoop_DesignSection(DS, MyScratch, P3)

                Try
                    ' An expense tracking failure is reported in a message box, the message text
                    ' box and the scratch file.
                    GenerateExpenseTracking(ExpenseTrack, Expenses)
                Catch ex As Exception
                    mystr = lstr(5272)
                    MsgBox(ex.ToString(), 0, lstr(5272))
                    mystr &= vbCrLf
                    Update_TXTbox(TXT_Msg, mystr)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        EXPENSE TRACKING CALCULATION ERROR")
                End Try

                Try
                    MOD_COST.COST_PerformAllCalculationsForDesignSection(DS, TXT_Up, TXT_Msg, TheCode, SoilsInitial, MyScratch, P3)
                Catch ex As Exception

                End Try

                ' For statistical runs, each wall's required section is determined and its flag
                ' stored, using the confidence setting for automatic structural design.
                If DS.STAT_Use Then
                    Try
                        For nw As Integer = 0 To DS.GetNumberOfWalls()
                            DS.ReqWall_IsDetermined(nw) = MOD_Walls.DET_ReqWall(DS.Staging(nw).Wres, DS.Staging(nw).S, DS.ReqWall(nw), DS.Supports, DS.DEEP_RED, DS.ProjectInfo, DS.STAT_AutoSTRconfidence, DS, CodeCounter, nw, DS.GetWallSection(nw, P3), DS.Staging(nw).MyWall, MyScratch, P3)
                        Next
                    Catch ex As Exception

                    End Try
                End If

                Try
                    ' The total apparent pressure envelope is generated through the left wall's
                    ' first entry.
                    DS.Staging(0).Wres.TotalApparentEnv(0).GenerateForDS(DS)
                Catch ex As Exception

                End Try

                Try
                    ' Tunnel settlements are calculated and then added onto the section's
                    ' settlements, in that order.
                    MOD_TunnelSettlementCalcs.TunnelSettlementCalculator.CalculateTunnelSettlementsAllStages(DS, BoringHold, SoilsInitial, P3)
                    MOD_TunnelSettlementCalcs.TunnelSettlementCalculator.SuperImposeOnDesignSectionSettlements(DS)
                Catch ex As Exception

                End Try

                Try
                    ' Post-analysis warnings are checked, and each warning is written to the
                    ' scratch file when one exists.
                    MOD_Warnings.PerformPostAnalysisWarningChecks(DS, DS.MyWarnings, StandardWarnings, DSindex, P3)
                    If MyScratch IsNot Nothing Then
                        For Each Wn As MOD_Warnings.Warning In DS.MyWarnings
                            MyScratch.WriteMSG("    Warning " & Wn.BaseID & ": " & Wn.Subject & ". " & Wn.Description & ", value " & Wn.Value & " (limit " & Wn.ValueRec & "). " & Wn.Recommend)
                        Next
                    End If
                Catch ex As Exception

                End Try

                Try
                    ' Tip resistances are calculated only for spring analyses, against the boring
                    ' copy taken on entry.
                    If DS.UseSprings Then DS.CalculateTipResistances(0, SoilsInitial, BoringHold, P3)
                Catch ex As Exception

                End Try

                Try
                    ' Footing piles are analysed again here for the effect of the completed
                    ' excavation results.
                    AnalyzeAllFootingsWithPilesForSOEimpact(DS, DSindex, P3.Footings, SoilsInitial, P3)
                Catch ex As Exception

                End Try

                Try
                    MOD_DesignSections.Examine_CalculationStateDesignSection(DS)
                Catch ex As Exception

                End Try

                Try
                    ' For conventional-only runs, RT walls get back the element counts saved in
                    ' NdBackup during the last pass.
                    If DS.UseConventional And Not DS.UseSprings And Not DS.UseFE Then
                        For nw As Integer = 0 To DS.GetNumberOfWalls()
                            If DS.Staging(nw).MyWall.UseRT_Wall Then DS.Staging(nw).MyWall.Nd = NdBackup(nw)
                        Next
                    End If
                Catch ex As Exception

                End Try
            End If

Epilog:
            ' Reached after a normal run and after every GoTo Epilog abort, so the section is
            ' always removed from the pending list except after a module-gate Exit Sub.
            ToBeCalculatedDS.Remove(DSindex)

        End Sub
    End Class
End Module
