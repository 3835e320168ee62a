' Pushes user commands from the desktop into the per-wall, per-stage entries
' Staging(wall).S(stage) of design sections, and builds new geometry and project areas. Command
' updates resolve the parent section first and settle the stage range, either through a Yes/No
' prompt or caller flags. They then decode the command code nB into one or more field writes.
' Wall-condition and consolidation changes go to the parent section first, then to every section
' linked to it, and calculated results are reset after each. Tiered tieback walls are built in
' order: a wall is added on the right, its surfaces and water are aligned, excavation and tieback
' stages are appended, and water tables are clamped to the ground. Project areas are copied from a
' surface line or map points and returned only when the user confirms the form.
Partial Module MOD_DeepCommandCenter

    Partial Public Class DeepCommandCenters


        Public Shared Sub ApplyUpdateCommandWithAsk(ByRef P3 As Project3D_Deep, ByRef nDES As Integer, ByRef StageCur As Integer, ByVal nB As Integer, ByVal VALID As Boolean, ByVal MySIDE As Integer, ByVal ApplyToAllWallsB As Boolean, ByVal WallNumber As List(Of Integer), ByRef ValueParameterInteger As Integer, ByVal SelectedWallIndx As Integer, ByVal TitleS As String, ByVal tempMSG As String, Optional ByVal AskApplyToAllStages As Boolean = True, Optional ByRef ForceApplyToAllStages As Boolean = False)
            Try
                Dim myDsParent As Integer
                myDsParent = nDES
                ' The command always targets the parent section returned by GetMyDSparent, not
                ' necessarily the section index the caller passed.
                myDsParent = GetMyDSparent(P3.DesignSections, myDsParent)

                Dim myStageIndex As Integer
                myStageIndex = StageCur

                Dim myWallIndex As Integer : myWallIndex = 0
                myWallIndex = SelectedWallIndx
                myWallIndex = Math.Max(myWallIndex, 0)

                Dim myStageApply As Boolean
                Dim mymsg As String
                mymsg = Reports.lstr(5092)

                ' With zero stages there is nothing to choose, so all stages are used without a
                ' prompt. Otherwise the user is asked when AskApplyToAllStages is set. When it is
                ' not set, ForceApplyToAllStages decides, and a False there keeps only StageCur.
                If P3.DesignSections(myDsParent).GetNumberOfStages > 0 Then

                    If AskApplyToAllStages = True Then

                        If MsgBox(mymsg, MsgBoxStyle.YesNo, Title:=TitleS) = MsgBoxResult.Yes Then
                            myStageApply = True
                        End If
                    Else
                        If ForceApplyToAllStages = True Then
                            myStageApply = True
                        End If
                    End If

                Else

                    myStageApply = True
                End If


                ' The caller's list is copied so that the changes below never touch it. An empty
                ' or Nothing list falls back to wall 0.
                Dim mywallNumber As New List(Of Integer)
                If Not WallNumber Is Nothing Then
                    mywallNumber.AddRange(WallNumber)
                End If

                If mywallNumber.Count = 0 Then
                    mywallNumber.Add(0)
                End If

                ' Applying to all walls replaces the list with indexes 0 through GetNumberOfWalls
                ' inclusive. The count is taken from section nDES, while the update below runs on
                ' the parent section.
                If ApplyToAllWallsB Then
                    mywallNumber.Clear()


                    For wallIndex = 0 To P3.DesignSections(nDES).GetNumberOfWalls
                        mywallNumber.Add(wallIndex)
                    Next
                End If

                Update_Calc_CommandNewDS(P3.DesignSections(myDsParent), StageCur, nB, VALID, MySIDE, myStageApply, ApplyToAllWallsB, mywallNumber, ValueParameterInteger)


                ' The ByRef flag reports a Yes answer back to the caller. Later calls can then
                ' pass AskApplyToAllStages False with ForceApplyToAllStages True, and no new
                ' prompt appears.
                If AskApplyToAllStages And myStageApply Then
                    ForceApplyToAllStages = True
                End If

            Catch ex As Exception
                Throw
            End Try


        End Sub
        ''' <summary>
        ''' Runs the single-wall overload once for each entry of WallNumber, in list order, with the
        ''' same command and stage settings. An empty list makes no changes.
        ''' </summary>
        Public Shared Sub Update_Calc_CommandNewDS(ByRef DS As DesignSection, ByVal MyN1 As Integer, ByVal nB As Integer, ByVal VALID As Boolean, ByVal MySIDE As Integer, ByVal ApplyToAllStagesB As Boolean, ByVal ApplyToAllWallsB As Boolean, ByVal WallNumber As List(Of Integer), ByRef ValueParameterInteger As Integer)


            For i = 0 To WallNumber.Count - 1
                Update_Calc_CommandNewDS(DS, MyN1, nB, VALID, MySIDE, ApplyToAllStagesB, ApplyToAllWallsB, WallNumber(i), ValueParameterInteger)
            Next


        End Sub
        ''' <summary>
        ''' Decodes command code nB into the field writes it triggers. j ranges over walls and i
        ''' over stages, and both ranges are inclusive. Some commands write only at [j, i]. Others
        ''' write to wall 0 and copy to walls 1 through the wall count, or span all stages
        ''' regardless of i. Most writes happen only when MySIDE is sectorAll or sectorBoth.
        ''' </summary>
        Public Shared Sub Update_Calc_CommandNewDS(ByRef DS As DesignSection, ByVal MyN1 As Integer, ByVal nB As Integer, ByVal VALID As Boolean, ByVal MySIDE As Integer, ByVal ApplyToAllStagesB As Boolean, ByVal ApplyToAllWallsB As Boolean, ByVal WallNumber As Integer, ByRef ValueParameterInteger As Integer)

#Region "Dimensions"
            Dim iST As Integer
            Dim myDsParent As Integer

            Dim i As Integer
            Dim mi1 As Integer
            Dim mi2 As Integer


            Dim sList As String

            mi1 = MyN1
            mi2 = MyN1
            mi1 = MyN1
            mi2 = MyN1

            ' All stages means stage indexes 0 through GetNumberOfStages inclusive. Otherwise only
            ' stage MyN1 is touched.
            If ApplyToAllStagesB = True Then
                mi1 = 0
                mi2 = DS.GetNumberOfStages
            End If

            Dim j As Integer
            Dim MyVAL As Double

            Dim WC As Integer = DS.GetNumberOfWalls

            Dim wP1 As Integer
            Dim wP2 As Integer

            wP1 = WallNumber
            wP2 = WallNumber

            ' ApplyToAllWallsB overrides WallNumber, so each call then walks every wall, 0 through
            ' the wall count.
            If ApplyToAllWallsB = True Then
                wP1 = 0
                wP2 = WC
            End If

#End Region
            For j = wP1 To wP2

                For i = mi1 To mi2


                    ' The wall-displacement flags are skipped for a negative wall index unless all
                    ' walls are requested. This check does not depend on MySIDE.
                    If WallNumber >= 0 Or ApplyToAllWallsB Then


                        Select Case nB

                            Case _DesktopCommands.Result_WallDisplacement_apply2Left
                                DS.Staging(j).S(i).UseWallKaC = VALID

                            Case _DesktopCommands.Result_WallDisplacement_apply2right
                                DS.Staging(j).S(i).UseWallKpC = VALID


                        End Select
                    End If

                    ' Every command handled inside this block is ignored for any other side value.
                    ' Commands after the block, from Stab_UseToe onward, apply whatever MySIDE is.
                    If MySIDE = _Global.sectorAll Or MySIDE = _Global.sectorBoth Then


                        ' In Visual Basic, And binds tighter than Or. The test is therefore the
                        ' range from CHECK_ACTIVE_SIDE_PRESSURE_METHOD to its PRONTO variant, or
                        ' any of the three single codes. The range only works while those codes
                        ' stay contiguous. A code inside the range with no matching Case below
                        ' leaves Drive_PressureMethod unchanged.
                        If nB >= _DesktopCommands.CHECK_ACTIVE_SIDE_PRESSURE_METHOD And nB <= _DesktopCommands.CHECK_ACTIVE_SIDE_PRESSURE_METHOD_PRONTO Or nB = _DesktopCommands.CHECK_ACTIVE_SIDE_PRESSURE_METHOD_TRITER_AEP Or nB = _DesktopCommands.Drive_CalculateUsingAashto97Pressures Or nB = _DesktopCommands.Drive_CalculateUsingCaquot Then


                            Select Case nB
                                Case _DesktopCommands.CHECK_ACTIVE_SIDE_PRESSURE_METHOD
                                    DS.Staging(j).S(i).Drive_PressureMethod = _DrivingMethod.VerticalSoilStress
                                Case _DesktopCommands.CHECK_ACTIVE_SIDE_PRESSURE_METHOD_MINIMUM_ACTIVE
                                    DS.Staging(j).S(i).Drive_PressureMethod = _DrivingMethod.MinimumActive

                                Case _DesktopCommands.CHECK_ACTIVE_SIDE_PRESSURE_METHOD_STRENGTH_REDUCTION
                                    DS.Staging(j).S(i).Drive_PressureMethod = _DrivingMethod.StrengthReduction

                                Case _DesktopCommands.CHECK_ACTIVE_SIDE_PRESSURE_METHOD_CUT_SLOPE_INTERSECTION
                                    DS.Staging(j).S(i).Drive_PressureMethod = _DrivingMethod.CutSlopeIntersection

                                Case _DesktopCommands.CHECK_ACTIVE_SIDE_PRESSURE_METHOD_CAQUOT
                                    DS.Staging(j).S(i).Drive_PressureMethod = _DrivingMethod.Caquot_in1946

                                Case _DesktopCommands.CHECK_ACTIVE_SIDE_PRESSURE_METHOD_CULMANN
                                    DS.Staging(j).S(i).Drive_PressureMethod = _DrivingMethod.Culmann

                                Case _DesktopCommands.CHECK_ACTIVE_SIDE_PRESSURE_METHOD_PRONTO
                                    DS.Staging(j).S(i).Drive_PressureMethod = _DrivingMethod.ProntoStrutLoads

                                Case _DesktopCommands.CHECK_ACTIVE_SIDE_PRESSURE_METHOD_TRITER_AEP
                                    DS.Staging(j).S(i).Drive_PressureMethod = _DrivingMethod.TRITER_AEP

                                Case _DesktopCommands.Drive_CalculateUsingAashto97Pressures
                                    DS.Staging(j).S(i).Drive_PressureMethod = _DrivingMethod.Semin_Aashto97

                                Case _DesktopCommands.Drive_CalculateUsingCaquot
                                    DS.Staging(j).S(i).Drive_PressureMethod = _DrivingMethod.TessariAppliedPressures


                            End Select

                        End If

                        If nB = _DesktopCommands.Drive_cantileverAnchored Then
                            DS.Staging(j).S(i).Drive_PressureMethod = _DrivingMethod.DrivingMethod_CantileverdAnchored
                        End If

                        If nB = _DesktopCommands.Drive_PassiveVerticalFullHeightIfEmbedmentPresent Then
                            DS.Staging(j).S(i).UseWallFRA = VALID
                        End If


                        ' This range test likewise assumes the ground resistance codes from the
                        ' base code to SHERMAN are contiguous. Bowles and Terzaghi-Peck are tested
                        ' separately below.
                        If nB >= _DesktopCommands.CHECK_GROUND_RESISTANCE_PRESSURE And nB <= _DesktopCommands.CHECK_GROUND_RESISTANCE_PRESSURE_SHERMAN Then

                            Select Case nB
                                Case _DesktopCommands.CHECK_GROUND_RESISTANCE_PRESSURE
                                    DS.Staging(j).S(i).Resist_PressureMethod = _ResistanceMethod.Semin

                                Case _DesktopCommands.CHECK_GROUND_RESISTANCE_PRESSURE_VERTICAL
                                    DS.Staging(j).S(i).Resist_PressureMethod = _ResistanceMethod.VerticalSoilStress

                                Case _DesktopCommands.CHECK_GROUND_RESISTANCE_PRESSURE_CATBIRD
                                    DS.Staging(j).S(i).Resist_PressureMethod = _ResistanceMethod.CATBIRD

                                Case _DesktopCommands.CHECK_GROUND_RESISTANCE_PRESSURE_SHERMAN
                                    DS.Staging(j).S(i).Resist_PressureMethod = _ResistanceMethod.Sherman

                            End Select
                        End If

                        If nB = _DesktopCommands.CHECK_GROUND_RESISTANCE_PRESSURE_BOWLES Then
                            DS.Staging(j).S(i).Resist_PressureMethod = _ResistanceMethod.Bowles
                        End If
                        If nB = _DesktopCommands.CHECK_GROUND_RESISTANCE_PRESSURE_TERZAGHI_PECK Then
                            DS.Staging(j).S(i).Resist_PressureMethod = _ResistanceMethod.TerzaghiPeck
                        End If

                        If nB = _DesktopCommands.CHECK_ARCHING_ACTIVE_SIDE Then
                            DS.Staging(j).S(i).ArchingSettingsNL.ConsiderArching = VALID
                        End If
                        If nB = _DesktopCommands.CHECK_APPLY_ROWES_REDUCTION_PER_WW4S_GUIDELINE_WESPINESKI_1125 Then
                            DS.Staging(j).S(i).UseRowesMomentReduction = VALID
                        End If
                        If nB = _DesktopCommands.Drive_Include3Dpressure Then
                            DS.Staging(j).S(i).Drive_Use3D = VALID
                        End If
                        If nB = _DesktopCommands.Res_Include3Dpressure Then
                            DS.Staging(j).S(i).RES_Use3D = VALID
                        End If


                        If nB = _DesktopCommands.CHECK_PASSIVE_VERTICAL_PRESSURE Then
                            DS.Staging(j).S(i).UseWallFRP = VALID
                        End If


                        ' The groundwater mode is written to wall 0 and then copied to walls 1
                        ' through the wall count for stage i. Every wall in a stage therefore ends
                        ' with the same mode, whatever j is.
                        If nB >= _DesktopCommands.CHECK_GROUNDWATER_BERM_DROP_ZERO And nB <= _DesktopCommands.CHECK_GROUNDWATER_FREQUENCY_DROP Or nB = _DesktopCommands.CHECK_GROUNDWATER_DROP_NAVAL_FC_11_01 Or nB = _DesktopCommands.ConsiderDifferentReductions Then

                            Select Case nB
                                Case _DesktopCommands.CHECK_GROUNDWATER_BERM_DROP_ZERO
                                    DS.Staging(0).S(i).Water.Mode = _GroundWaterMode.BermDropZero

                                Case _DesktopCommands.CHECK_GROUNDWATER_NO_DROP
                                    DS.Staging(0).S(i).Water.Mode = _GroundWaterMode.NoDrop

                                Case _DesktopCommands.CHECK_GROUNDWATER_STRIP_DROP_ZERO
                                    DS.Staging(0).S(i).Water.Mode = _GroundWaterMode.StripDropToZero

                                Case _DesktopCommands.CHECK_GROUNDWATER_FREQUENCY_DROP
                                    DS.Staging(0).S(i).Water.Mode = _GroundWaterMode.FrequencyDrop

                                Case _DesktopCommands.CHECK_GROUNDWATER_DROP_NAVAL_FC_11_01
                                    DS.Staging(0).S(i).Water.Mode = _GroundWaterMode.NavalFacingCriteria1101

                                Case _DesktopCommands.ConsiderDifferentReductions
                                    DS.Staging(0).S(i).Water.Mode = _GroundWaterMode.ConsiderDifferentReductions

                            End Select


                            If DS.GetNumberOfWalls > 0 Then
                                For k = 1 To DS.GetNumberOfWalls
                                    DS.Staging(k).S(i).Water.Mode = DS.Staging(0).S(i).Water.Mode
                                Next
                            End If

                        End If
                        ' Unlike the mode commands above, the net water force flag is set per wall
                        ' at [j, i].
                        If nB = _DesktopCommands.CHECK_GROUNDWATER_DROP_NET_FORCE Then
                            DS.Staging(j).S(i).UseNetWaterForceMethod = VALID

                        End If
                        If nB = _DesktopCommands.CHECK_ACTIVE_SIDE_PRESSURE_DFR_APPENDIX_B Then
                            DS.Staging(j).S(i).RESIST_KP_EQUATION_DFR = 2
                        End If
                        ' The EBA command makes two writes: this one to RESIST_KP_EQUATION_DFR and
                        ' a later one to DriveType_PressuresBelowGrade.
                        If nB = _DesktopCommands.CHECK_GROUND_RESISTANCE_PRESSURE_EBA Then
                            DS.Staging(j).S(i).RESIST_KP_EQUATION_DFR = _DFR_Mode.EBA_Rankine
                        End If


                        If nB = _DesktopCommands.CHECK_GROUND_RESISTANCE_PRESSURE_EBA_USER_DEFINED_FR_KR Then
                            DS.Staging(j).S(i).RESIST_KP_EQUATION_DFR = _DFR_Mode.USERDEFINED_FR_KR
                        End If


                        ' Earthquake loading is written at [j, i] and then to walls 0 through the
                        ' wall count. Even a single-wall request changes every wall for stage i.
                        If nB = _DesktopCommands.EQ_Loading Then
                            DS.Staging(j).S(i).EQ_Use = VALID
                            If DS.GetNumberOfWalls > 0 Then
                                For kk = 0 To DS.GetNumberOfWalls
                                    DS.Staging(kk).S(i).EQ_Use = VALID
                                Next
                            End If

                        End If

                        If nB = _DesktopCommands.Stab_Use_HTD_Piers Then
                            DS.Staging(j).S(i).AnalyzeSlopeStability = VALID
                        End If

                        ' Auto_Redesign_Supports is a section-level flag. Repeating it for each
                        ' wall and stage just rewrites the same value.
                        If nB = _DesktopCommands.DS_Redesign_Tie_Rod_Supports Then
                            DS.Auto_Redesign_Supports = VALID
                        End If

                        ' myDsParent is reused here to hold a base command code. The base code and
                        ' the next two codes select the three below-grade pressure types.
                        myDsParent = _DesktopCommands.Drive_UseUtaPmin

                        If nB >= myDsParent And nB <= myDsParent + 2 Then

                            Select Case nB
                                Case myDsParent
                                    DS.Staging(j).S(i).DriveType_PressuresBelowGrade = _DriveBelowExcavated.Active

                                Case myDsParent + 1
                                    DS.Staging(j).S(i).DriveType_PressuresBelowGrade = _DriveBelowExcavated.Phorizontal_Uta

                                Case myDsParent + 2
                                    DS.Staging(j).S(i).DriveType_PressuresBelowGrade = _DriveBelowExcavated.Phorizontal_Usoil
                            End Select
                        End If


                        If nB = _DesktopCommands.CHECK_GROUND_RESISTANCE_PRESSURE_EBA Then
                            DS.Staging(j).S(i).DriveType_PressuresBelowGrade = 4
                        End If

                        If nB = _DesktopCommands.Drive_UseKahM3FRAdiabatic Then
                            DS.Staging(j).S(i).DriveType_PressuresBelowGrade = _DriveBelowExcavated.ActiveWithAdiabaticIncrement
                        End If


                        ' Both Res_USE_APP_B and Res_UseRankinePassive toggle
                        ' RESIST_KP_EQUATION_DFR. A False VALID resets it to Unknown, which also
                        ' clears a mode set by the other command.
                        If nB = _DesktopCommands.Res_USE_APP_B Then
                            If VALID = True Then
                                DS.Staging(j).S(i).RESIST_KP_EQUATION_DFR = _DFR_Mode.Appendix_B
                            Else
                                DS.Staging(j).S(i).RESIST_KP_EQUATION_DFR = _DFR_Mode.Unknown
                            End If
                        End If

                        If nB = _DesktopCommands.Res_UseRankinePassive Then
                            If VALID Then
                                DS.Staging(j).S(i).RESIST_KP_EQUATION_DFR = 3
                            Else
                                DS.Staging(j).S(i).RESIST_KP_EQUATION_DFR = _DFR_Mode.Unknown
                            End If
                        End If


                        If nB = _DesktopCommands.CHECK_ALLOW_TIEBACK_FORCE_DREDUCTION Then
                            DS.Staging(j).S(i).Use_UserTiebackGEOFS = VALID
                        End If

                        ' This command and EnterSlopeCharacterization take their value from
                        ' ValueParameterInteger, not from VALID.
                        If nB = _DesktopCommands.CHECK_TIEBACK_STIFFNESS_DIRECTRODUCTION Then
                            DS.Staging(j).S(i).TiebackSTRmode = ValueParameterInteger
                        End If


                        ' Each of the five flexural display commands maps in order to
                        ' WallBeamAnalysisType 0 through 4.
                        Select Case nB
                            Case _DesktopCommands.Display_flexuralDeformation_MomentLoadsByStage
                                DS.Staging(j).S(i).WallBeamAnalysisType = 0
                            Case _DesktopCommands.Display_flexuralDeformation_MomentLoadsByStageAndWall
                                DS.Staging(j).S(i).WallBeamAnalysisType = 1
                            Case _DesktopCommands.Display_flexuralDeformation_totalMomentLoads
                                DS.Staging(j).S(i).WallBeamAnalysisType = 2
                            Case _DesktopCommands.Display_flexuralDeformation_MomentLoadsByConsolidatedStage
                                DS.Staging(j).S(i).WallBeamAnalysisType = 3
                            Case _DesktopCommands.Display_flexuralDeformation_ComputeForEntireExcavationPlan
                                DS.Staging(j).S(i).WallBeamAnalysisType = 4
                        End Select

                    End If

                    ' Use_Toe_FS is stored once on the section's DEEP_RED, so the wall and stage
                    ' loops only repeat the same write.
                    If nB = _DesktopCommands.Stab_UseToe Then
                        DS.DEEP_RED.Use_Toe_FS = VALID

                    End If

                    ' This command ignores i and sets UseCost on every stage for wall 0, copying
                    ' it to walls 1 through the wall count. myDsParent now holds the last stage
                    ' index.
                    If nB = _DesktopCommands.Cost_Apply2AllInstallationStages Then
                        myDsParent = DS.GetNumberOfStages

                        For iST = 0 To myDsParent
                            DS.Staging(0).S(iST).UseCost = VALID

                            If DS.GetNumberOfWalls > 0 Then

                                For kk = 1 To DS.GetNumberOfWalls
                                    DS.Staging(kk).S(iST).UseCost = DS.Staging(0).S(iST).UseCost
                                Next
                            End If
                        Next

                    End If

                    ' Auto-scheduling is set for the current stage i on every wall, 0 through the
                    ' wall count, regardless of j.
                    If nB = _DesktopCommands.Cost_Apply2EachStage Then
                        iST = i


                        For kk = 0 To (DS.GetNumberOfWalls)
                            DS.Staging(kk).S(iST).UseAutoSchedule = VALID

                        Next

                    End If

                    ' Three consecutive codes starting at UndrainedDesignCalculation select the
                    ' undrained mode. The mode is stored on wall 0 for stage i and copied to the
                    ' other walls.
                    If nB >= _DesktopCommands.UndrainedDesignCalculation And nB <= _DesktopCommands.UndrainedDesignCalculation + 2 Then


                        iST = i


                        Select Case nB

                            Case _DesktopCommands.UndrainedDesignCalculation
                                DS.Staging(0).S(iST).UndrainedAnalysis = _UndrainedMode.CheckByStageOnConsolough

                            Case _DesktopCommands.UndrainedDesignCalculationAnalysisVerification
                                DS.Staging(0).S(iST).UndrainedAnalysis = _UndrainedMode.AnalysisVerification

                            Case _DesktopCommands.UndrainedDesignCalculationSensitivityAnalysis

                                DS.Staging(0).S(iST).UndrainedAnalysis = _UndrainedMode.SensAnalysis
                        End Select


                        If DS.GetNumberOfWalls > 0 Then

                            For kk = 1 To DS.GetNumberOfWalls
                                DS.Staging(kk).S(iST).UndrainedAnalysis = DS.Staging(0).S(iST).UndrainedAnalysis
                            Next
                        End If

                        ' When results are marked as calculated, ResetCalculated runs on wall 0's
                        ' stage entries starting at index 0, so stale results are cleared after
                        ' the mode change.
                        If IsCalculated = True Then
                            ResetCalculated(DS.Staging(0).S, 0, True)
                        End If
                    End If

                    If nB = _DesktopCommands.Stab_OptimizeFOSbyChangingWedge Then
                        DS.Staging(j).S(i).WedgeSettings.UseWedgeOptimization = VALID

                    End If

                    ' Turning on the liner raises both water levels to the higher of the two, so
                    ' they match. For example, Zexc 10 and Z 12 both become 12. The water type is
                    ' also set to WMmlined, even when VALID is False.
                    If nB = _DesktopCommands.Water_Useliner Then
                        DS.Staging(j).S(i).Water.UseLining = VALID
                        MyVAL = Math.Max(DS.Staging(j).S(i).Water.Zexc, DS.Staging(j).S(i).Water.Z)
                        DS.Staging(j).S(i).Water.Zexc = MyVAL
                        DS.Staging(j).S(i).Water.Z = MyVAL

                        DS.Staging(j).S(i).Water.Type = WMmlined
                    End If
                    If nB = _DesktopCommands.IncludeWallFrictionForClays Then

                        DS.Staging(j).S(i).IncludeWallFrictionForClays = VALID
                    End If
                    If nB = _DesktopCommands.EnterSlopeCharacterization Then

                        DS.Staging(j).S(i).SlopeCharacterize = ValueParameterInteger
                    End If

                Next i

            Next j

            ' Runs once per stage after every wall in the range has been updated. The lining flags
            ' are passed on through Pass_LiningBooleansOnModel for the liner command only.
            For i = mi1 To mi2

                Select Case nB
                    Case _DesktopCommands.Water_Useliner
                        Pass_LiningBooleansOnModel(DS, i)
                End Select
            Next i
        End Sub
        ''' <summary>
        ''' Applies a wall condition to the parent of DSIndex and then to every other section linked
        ''' to that parent. Calculated results are reset on each section changed.
        ''' </summary>
        Public Sub ApplyWallConditionDS(ByRef DS() As DesignSection, ByRef DSIndex As Integer, ByRef Windex As Integer, ByRef iST As Integer, ByRef MyCondition As Integer, OptAskApplyToAllStages As Boolean, OptApplyToAllStages As Boolean, OptApplyToAllWalls As Boolean, OptAskApplyToAllWalls As Boolean)


            Dim MyDsParent As Integer
            ' The parent call may prompt the user and, through ByRef, switch the local flags
            ' OptApplyToAllStages and OptApplyToAllWalls to True. Linked sections then get the
            ' same ranges without asking again, because their asking flags are passed as False.
            MyDsParent = GetMyDSparent(DS, DSIndex)

            'apply to my design section
            ApplyWallCondition(DS(MyDsParent), Windex, iST, MyCondition, OptAskApplyToAllStages, OptApplyToAllStages, OptApplyToAllWalls, OptAskApplyToAllWalls)
            ' apply to link

            MOD_DesignSections.ResetCalculatedDesignSection(DS(MyDsParent), False)


            ' Links are only searched when the array holds more than one section. A section is
            ' updated only when LinkToDesignSection is set and its LinkIndex equals the parent.
            If DS.GetUpperBound(0) > 0 Then
                For i = 0 To DS.GetUpperBound(0)
                    If i <> MyDsParent Then
                        If DS(i).LinkToDesignSection = True And DS(i).LinkIndex = MyDsParent Then
                            ApplyWallCondition(DS(i), Windex, iST, MyCondition, False, OptApplyToAllStages, OptApplyToAllWalls, False)

                            MOD_DesignSections.ResetCalculatedDesignSection(DS(i), False)
                        End If
                    End If
                Next
            End If

        End Sub
        ''' <summary>
        ''' Writes MyCondition into every [wall, stage] pair of the chosen ranges. The wall range
        ''' comes from the flags or a prompt, and the stage range from AskApplyToAllStages.
        ''' </summary>
        Public Sub ApplyWallCondition(ByRef DS As DesignSection, ByRef Windex As Integer, ByRef iST As Integer, ByRef MyCondition As Integer, ByRef OptAskApplyToAllStages As Boolean, ByRef OptApplyToAllStages As Boolean, ByRef OptApplyToAllWalls As Boolean, ByRef OptAskAllWalls As Boolean)

            Dim W1 As Integer
            Dim W2 As Integer

            Dim A1 As Integer
            Dim A2 As Integer

            W1 = Windex
            W2 = Windex

            If OptApplyToAllWalls = True Then
                W1 = 0
                W2 = DS.GetNumberOfWalls
            Else
                ' The wall prompt appears only when asking is enabled and the wall count is above
                ' zero. A Yes answer sets OptApplyToAllWalls True for the caller through ByRef. A
                ' No keeps only Windex.
                If OptAskAllWalls = True Then

                    Dim WC As Integer

                    WC = DS.GetNumberOfWalls
                    If WC > 0 Then
                        Dim mymsg As String = "Would you like to apply the same wall conditions for all walls?"
                        If MsgBox(mymsg, MsgBoxStyle.YesNo, Title:=MyProgName & ":  Warning?") = MsgBoxResult.Yes Then
                            W1 = 0
                            W2 = DS.GetNumberOfWalls
                            OptApplyToAllWalls = True
                        End If
                    End If
                End If

            End If

            A1 = iST
            A2 = iST
            ' A1 and A2 start at iST and are widened to 0 through the stage count only when all
            ' stages are chosen.
            AskApplyToAllStages(OptAskApplyToAllStages, OptApplyToAllStages, iST, A1, A2, DS.GetNumberOfStages)

            For i1 = W1 To W2

                For i2 = A1 To A2
                    DS.Staging(i1).S(i2).WallConditions = MyCondition

                Next

            Next


        End Sub

        ''' <summary>
        ''' Sets the inclusive stage range iST1 to iST2. A Yes to the prompt, or a preset
        ''' OptApplyToAllStages, widens it to 0 through nST1. A No answer writes False back to
        ''' OptApplyToAllStages. When nST1 is 0 no prompt appears and the range and flag stay as
        ''' passed.
        ''' </summary>
        Public Sub AskApplyToAllStages(ByRef OptAskApplyToAllStages As Boolean, ByRef OptApplyToAllStages As Boolean, ByRef iST As Integer, ByRef iST1 As Integer, ByRef iST2 As Integer, ByRef nST1 As Integer)


            If OptAskApplyToAllStages = True Then
                If nST1 > 0 Then
                    Dim mymsg As String = "Would you like to apply the same wall conditions for all stages?"
                    If MsgBox(mymsg, MsgBoxStyle.YesNo, Title:=MyProgName & ":  Warning?") = MsgBoxResult.Yes Then
                        iST1 = 0
                        iST2 = nST1
                        OptApplyToAllStages = True
                    Else
                        OptApplyToAllStages = False
                    End If
                End If
            Else
                If OptApplyToAllStages = True Then
                    iST1 = 0
                    iST2 = nST1

                End If

            End If

        End Sub

        ''' <summary>
        ''' The stage range is settled once, from the parent's stage count. The same A1 to A2 range
        ''' is then used for the parent and for every linked section.
        ''' </summary>
        Public Sub ApplyPerformConsolidationDS(ByRef DS() As DesignSection, ByRef DSIndex As Integer, ByRef iST1 As Integer, ByRef iST2 As Integer, ByRef MyVAL As Boolean, OptAskApplyToAllStages As Boolean, OptApplyToAllStages As Boolean)


            Dim MyDsParent As Integer
            MyDsParent = GetMyDSparent(DS, DSIndex)



            Dim A1, A2 As Integer

            A1 = iST1
            A2 = iST2
            AskApplyToAllStages(OptAskApplyToAllStages, OptApplyToAllStages, iST1, A1, A2, DS(MyDsParent).GetNumberOfStages)

            'apply to my design section
            ApplyPerformConsolidation(DS(MyDsParent), A1, A2, MyVAL)
            ' apply to link


            MOD_DesignSections.ResetCalculatedDesignSection(DS(MyDsParent), False)


            If DS.GetUpperBound(0) > 0 Then
                For i = 0 To DS.GetUpperBound(0)
                    If i <> MyDsParent Then
                        If DS(i).LinkToDesignSection = True And DS(i).LinkIndex = MyDsParent Then
                            ApplyPerformConsolidation(DS(i), A1, A2, MyVAL)
                            MOD_DesignSections.ResetCalculatedDesignSection(DS(i), False)
                        End If
                    End If
                Next
            End If


        End Sub
        ''' <summary>
        ''' Sets PerformConsolidation on every wall for each stage from iST1 to iST2. Enabling it
        ''' also forces BeamOnElasticAnalysis and turns off strength reduction. Disabling it leaves
        ''' those two settings as they were.
        ''' </summary>
        Public Sub ApplyPerformConsolidation(ByRef DS As DesignSection, ByRef iST1 As Integer, ByRef iST2 As Integer, ByRef val As Boolean)

            For iST = iST1 To iST2
                For iW = 0 To DS.GetNumberOfWalls
                    DS.Staging(iW).S(iST).PerformConsolidation = val
                    If val = True Then
                        DS.Staging(iW).S(iST).AnalysisType = BeamOnElasticAnalysis
                        DS.Staging(iW).S(iST).PerformStrengthReductionAnalysis = False
                    End If
                Next
            Next

        End Sub

        ''' <summary>
        ''' Builds the inputs for a tiered wall from the last wall's final right surface. Excavation
        ''' levels step down by TBvSpace from InitialDepth below that surface. Each tieback sits
        ''' Dstep below its level, with fixed and free lengths of 18 and 21, or 6 and 7 when
        ''' UnitSystem exceeds 1.
        ''' </summary>
        Public Sub AddTiebackWallTierOnRight(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef nDES As Integer, ByRef ELexcFinal As Double, ByRef Lwall As Double, ByRef InitialDepth As Double, ByRef TBvSpace As Double, ByRef Dstep As Double, ByRef Xoff As Double, Optional ByRef MyExcSide As Integer = sectorRight)

            Dim myStage As Integer
            Dim myWall As Integer

            myStage = DS.GetNumberOfStages

            myWall = DS.GetNumberOfWalls

            Dim myExc As Double

            ' Takes the elevation of the last point of the right surface of the last wall at the
            ' last stage.
            myExc = DS.Staging(myWall).S(myStage).SurfaceR(DS.Staging(myWall).S(myStage).SurfaceR.GetUpperBound(0)).Y
            myExc = myExc - InitialDepth

            Dim ELexc As New List(Of Double)
            Dim ElTB As New List(Of Double)
            Dim Ltb As New List(Of Double)
            Dim TBfixL As Double = 18
            Dim TBfreeL As Double = 21

            Dim LtbFix As New List(Of Double)
            Dim LtbFREE As New List(Of Double)
            Dim TBsecIndex As New List(Of Integer)


            If DS.ProjectInfo.UnitSystem > 1 Then
                TBfixL = 6
                TBfreeL = 7

            End If

            Dim j As Integer
            ' Stepping stops once a level comes within 1.5 Dstep of ELexcFinal. For example, start
            ' 100, final 80, spacing 5 and Dstep 2 give levels 100, 95, 90 and 85, and values 98,
            ' 93, 88 and 83, because 80 is at or below 83. A spacing of zero or less never steps
            ' down.
            For y1 = myExc To ELexcFinal Step -TBvSpace

                If y1 <= ELexcFinal + Dstep * 1.5 Then
                    Exit For
                End If

                Ltb.Add(y1 - Dstep)
                ELexc.Add(y1)
                LtbFix.Add(TBfixL)
                LtbFREE.Add(TBfreeL)
                TBsecIndex.Add(0)
            Next


            ' ELexcFinal is appended, so Ltb holds one more entry than ELexc. In the example
            ' above, that is 98, 93, 88, 83 and 80.
            Ltb.Add(ELexcFinal)

            ' Ltb fills the callee's ELexc parameter and ELexc fills its ELtb parameter, with the
            ' angle fixed at 20. In the example, five excavation stages are added and tiebacks go
            ' in after the first four.
            AddTiebackWallTierOnRight(P3, DS, nDES, Lwall, 20, Ltb, ELexc, LtbFix, LtbFREE, TBsecIndex, Xoff, MyExcSide)


        End Sub

        ''' <summary>
        ''' Adds a new wall to the right of the current last wall. Its top, length, surfaces and
        ''' water are aligned with the ground it stands on. Excavation and tieback stages are then
        ''' appended, and water tables are clamped across all walls.
        ''' </summary>
        Public Sub AddTiebackWallTierOnRight(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef nDES As Integer, ByRef Lwall As Double, ByRef angle As Double, ByRef ELexc As List(Of Double), ByRef ELtb As List(Of Double), ByRef LtbFix As List(Of Double), ByRef LtbFree As List(Of Double), ByRef TBsecIndex As List(Of Integer), ByRef Xoff As Double, Optional ByRef MyExcSide As Integer = sectorRight)


            Dim a As Integer
            Dim myWall As Integer
            Dim myStage As Integer
            Dim z1 As Integer

            myWall = DS.GetNumberOfWalls
            ' Before the wall is added, the last right-surface point of the current last wall is
            ' moved to that wall's X plus Xoff in every stage. This fixes where the ground meets
            ' the new wall.
            For z1 = 0 To DS.GetNumberOfStages

                a = DS.Staging(myWall).S(z1).SurfaceR.GetUpperBound(0)
                DS.Staging(myWall).S(z1).SurfaceR(a).X = DS.Staging(myWall).MyWall.X + Xoff
            Next

            DeepCommandCenter.ADD_WALL_TO_RIGHT(DS, P3)

            myStage = DS.GetNumberOfStages


            ' After ADD_WALL_TO_RIGHT the wall count points at the new wall. Its top is its left
            ' ground level at the last stage.
            myWall = DS.GetNumberOfWalls
            DS.Staging(myWall).MyWall.Top = DS.Staging(myWall).S(myStage).GetSurfaceELleft

            DS.Staging(myWall).MyWall.L = Lwall

            Dim ELs As Double


            For z1 = 0 To myStage
                ELs = DS.Staging(myWall).S(z1).GetSurfaceELleft
                SetSurfaceLevelRight(DS, ELs, z1, myWall, P3, True)
            Next


            ' set water table
            For z1 = 0 To myStage
                ' The new wall's retained and excavated water levels both start at the previous
                ' wall's excavated-side level, stage by stage.
                DS.Staging(myWall).S(z1).Water.Z = DS.Staging(myWall - 1).S(z1).Water.Zexc
                DS.Staging(myWall).S(z1).Water.Zexc = DS.Staging(myWall - 1).S(z1).Water.Zexc
            Next
            AddTiebacksAndStagesToWall(P3, DS, nDES, myWall, angle, myStage, ELexc, ELtb, LtbFix, LtbFree, TBsecIndex, MyExcSide)

            ' myStage still holds the stage count from before AddTiebacksAndStagesToWall, so only
            ' the stages that existed then get BaseWallIsActive False.
            For z1 = 0 To myStage
                DS.Staging(myWall).S(z1).BaseWallIsActive = False
            Next


            ' Clamps all tiered walls to the water elevation of wall 0 at stage 0.
            SetWaterTablesTieredWalls(DS, DS.Staging(0).S(0).Water.Z)

        End Sub

        ''' <summary>
        ''' For each entry of ELexc, this adds an excavation stage on wall iW. After each of the
        ''' first ELtb.Count excavations it adds a second stage and installs a tieback there. An
        ''' empty ELtb makes no changes, even when ELexc has entries.
        ''' </summary>
        Public Sub AddTiebacksAndStagesToWall(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef nDES As Integer, ByRef iW As Integer, ByRef angle As Double, ByRef MyN1 As Integer, ByRef ELexc As List(Of Double), ByRef ELtb As List(Of Double), ByRef LtbFix As List(Of Double), ByRef LtbFree As List(Of Double), ByRef TBsecIndex As List(Of Integer), Optional ByRef MyExcSide As Integer = sectorRight)

            Dim MyStage As Integer
            MyStage = DS.GetNumberOfStages

            If ELtb.Count = 0 Then Exit Sub

            Dim myTBindex As Integer = -1

            Dim MAXTB_COUNT As Integer
            MAXTB_COUNT = ELtb.Count - 1

            ' The water level is read once, from the previous wall's excavated side at the last
            ' stage before any new stages. Every new stage reuses it.
            Dim wsel As Double = DS.Staging(iW - 1).S(MyStage).Water.Zexc
            Dim Xstr As Double

            For i = 0 To ELexc.Count - 1
                DS.AddStage(P3)

                MyStage = DS.GetNumberOfStages
                ' Surface and water levels are set only for the right side. Other sides still get
                ' the new stages and tiebacks.
                If MyExcSide = sectorRight Then
                    SetSurfaceLevelRight(DS, ELexc(i), MyStage, iW, P3, True)
                    SetWaterLevelMultWalls(DS, -1, MyStage, wsel, False, iW)
                    DS.Staging(iW).S(MyStage).Water.Z = wsel
                    DS.Staging(iW - 1).S(MyStage).Water.Zexc = wsel
                End If

                myTBindex += 1
                If myTBindex <= MAXTB_COUNT Then


                    DS.AddStage(P3)


                    ' The tieback head is placed where wall iW reaches elevation ELtb at the
                    ' current tieback index, using the wall section named by MyWallIndex.
                    MyStage = DS.GetNumberOfStages
                    'get X intercept

                    Xstr = DS.Staging(iW).MyWall.xAtElev(ELtb(myTBindex), 1, P3.WallSections(DS.Staging(iW).MyWall.MyWallIndex))


                    Dim Xb As Double
                    Dim ELb As Double

                    ' The far end of the tieback lies the full fixed plus free length away, back
                    ' from the head in X and down in elevation, along the cosine and sine of the
                    ' angle. A larger angle puts the end deeper.
                    Xb = Xstr - (LtbFix(myTBindex) + LtbFree(myTBindex)) * Math.Cos(RAD(angle))
                    ELb = ELtb(myTBindex) - (LtbFix(myTBindex) + LtbFree(myTBindex)) * Math.Sin(RAD(angle))

                    AddNewTieback(DS.Supports, Xstr, ELtb(myTBindex), Xb, ELb, LtbFix(myTBindex), nDES, iW, -1, MyStage, -1, DS, P3)
                End If

            Next

        End Sub
        ''' <summary>
        ''' For walls 1 through the wall count, in every stage, caps the retained water level at the
        ''' left ground level and the excavated water level at the right ground level. For example,
        ''' left 50, right 45 and ELwater 48 give Z 48 and Zexc 45. Wall 0 is not changed.
        ''' </summary>
        Public Sub SetWaterTablesTieredWalls(ByRef DS As DesignSection, ByRef ELwater As Double)

            Dim myStage As Integer
            Dim ELw As Double
            Dim ELs As Double

            myStage = DS.GetNumberOfStages


            ' set water table

            For z1 = 0 To myStage
                For iW = 1 To DS.GetNumberOfWalls
                    ELs = DS.Staging(iW).S(z1).GetSurfaceELleft
                    ELw = DS.Staging(iW).S(z1).GetSurfaceELright
                    DS.Staging(iW).S(z1).Water.Z = Math.Min(ELs, ELwater)
                    DS.Staging(iW).S(z1).Water.Zexc = Math.Min(ELw, ELwater)

                Next
            Next
        End Sub

        ''' <summary>
        ''' Copies every point of the surface line except the last into a new simple project area,
        ''' then shows the form. The area is returned only when getVals is True. Otherwise the
        ''' function returns Nothing. A surface line without points gives an empty perimeter.
        ''' </summary>
        Public Shared Function AddProjectAreaPerimeter(ByRef s As SurfaceLine) As ProjectArea

            Dim myP As sNodeCl

            Dim myProjectArea As New ProjectArea
            myProjectArea.Name = "Project area"

            myProjectArea.Type = ProjectAreaSimple


            Dim myFrmProjectArea As FRM_ProjectArea
            If IsNothing(s.PT) = False Then

                Dim c1 As Integer
                Dim c2 As Integer

                c1 = s.PT.GetUpperBound(0)
                c2 = c1 - 1


                For i = 0 To c2
                    myP = New sNodeCl
                    myP.X = s.PT(i).X
                    myP.Y = s.PT(i).Y
                    myProjectArea.Perimeter.PT.Add(myP)
                Next


            End If


            myFrmProjectArea = New FRM_ProjectArea(myProjectArea)

            If myFrmProjectArea.getVals = True Then
                AddProjectAreaPerimeter = myProjectArea
            End If

            myFrmProjectArea = Nothing


        End Function
        ''' <summary>
        ''' Fills the global perimeter from map points, with longitude as X and latitude as Y, and
        ''' the local perimeter from s2, then shows the form. The area is returned only when getVals
        ''' is True, otherwise Nothing.
        ''' </summary>
        Public Shared Function AddProjectAreaPerimeter(ByRef s As List(Of GMap.NET.PointLatLng), ByRef s2 As SurfaceLine) As ProjectArea

            Dim myP As sNodeCl

            Dim myProjectArea As New ProjectArea
            myProjectArea.Name = "Project area"

            myProjectArea.Type = ProjectAreaFromGoogleMap


            Dim myFrmProjectArea As FRM_ProjectArea
            Dim tol As Integer = 0

            If s.Count > 0 Then


                Dim c1 As Integer
                Dim c2 As Integer

                c1 = s.Count - 1
                Dim nd As Integer = 10
                ' A closed map ring repeats its first point at the end. When both coordinates
                ' match at 10 decimals, tol becomes 1 and the last point is dropped. For example,
                ' five points with the first equal to the last copy points 0 to 3.
                If Math.Round(s(0).Lat, nd) = Math.Round(s(c1).Lat, nd) Then

                    If Math.Round(s(0).Lng, nd) = Math.Round(s(c1).Lng, nd) Then
                        tol = 1
                    End If

                End If
                c2 = c1 - tol


                For i = 0 To c2
                    myP = New sNodeCl
                    myP.X = s(i).Lng
                    myP.Y = s(i).Lat
                    myProjectArea.Perimeter.PT_GLOBAL.Add(myP)

                Next


            End If

            If IsNothing(s2.PT) = False Then

                Dim c1 As Integer
                Dim c2 As Integer

                c1 = s2.PT.GetUpperBound(0)
                ' The last surface point is always dropped, plus one more when the map ring was
                ' closed. With upper bound 5 and tol 1, points 0 to 3 are copied.
                c2 = c1 - 1 - tol


                For i = 0 To c2
                    myP = New sNodeCl
                    myP.X = s2.PT(i).X
                    myP.Y = s2.PT(i).Y
                    myProjectArea.Perimeter.PT.Add(myP)

                Next


            End If

            myFrmProjectArea = New FRM_ProjectArea(myProjectArea)

            If myFrmProjectArea.getVals = True Then
                AddProjectAreaPerimeter = myProjectArea
            End If

            myFrmProjectArea = Nothing
        End Function


    End Class

End Module
