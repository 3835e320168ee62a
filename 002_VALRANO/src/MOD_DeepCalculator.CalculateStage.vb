' Runs one construction stage of the limit-equilibrium wall analysis. It first picks the load and
' resistance factors and writes them into tempUserCode.S(0), which then serves as the factor set
' for every later calculation. Next it finds the driving side, can recompute water pressures and
' vertical stresses, resets surcharges and rebuilds them from line, strip, wall, footing,
' building, area, point, vehicle, train and extruded-structure loads, and sets up hydraulic and
' spring pressures. After the optional conventional solution, it places total horizontal soil
' pressure, evaluates basal, circular and toe-wedge safety factors, marks the stage calculated and
' advances the progress bar. Most steps sit in their own Try block, so an exception in one is
' logged to MyScratch (when present) and the stage carries on.
Imports VALRANO.MOD_DeepCalculator
Imports VALRANO.MOD_DesignSections
Imports VALRANO.MODextensions
Partial Module MOD_DeepCalculator
    Partial Class DeepCalculator
        ''' <summary>
        ''' MyN indexes the stage in DS.Staging(...).S(MyN) and DS.Water(Windex, MyN). Windex
        ''' selects the wall: 0 is the left wall and 1 the right wall when DS.UseRightWall is set.
        ''' Results go back into MyST (DR_Side, FS_BasalStability, ToeFS_Circular, TipWedgeFS.FS,
        ''' IsCalculated) and into DS.Staging(Windex).Wres.
        ''' </summary>
        Public Shared Sub CalculateStage(ByVal MyN As Integer, _
                                         ByRef MyW As WallResults, _
                                         ByRef MyST As Stage, _
                                         ByRef MySP As List(Of Support), _
                                         ByRef MyGWT As GroundWaterStageData, _
                                         ByRef MyB As Boring, _
                                         ByRef MyI As ProjectInformation, _
                                         ByVal Windex As Integer, _
                                         ByRef MySoils() As Soil, _
                                         ByVal tempUserCode As General_SoilCode, _
                                         ByRef DS As DesignSection, _
                                         ByRef TXT_Up As TextBox, _
                                         ByRef ImpactFromWallIndex As Integer, _
                                         ByRef DS_Index As Integer, _
                                         ByRef TXT_MSG As TextBox, _
                                         ByRef PBAR As ProgressBar, _
                                         ByRef PBARbase As Integer, _
                                         ByRef UseCustomLineMode As Boolean, _
                                         ByRef MyFRM As FormMainNew, _
                                         ByRef OptRecalcWaterAndSoilStressesB As Boolean, _
                                         ByRef OptUseDistribitionAngle As Integer, _
                                         ByRef MyWinst As WallInstance, _
                                         ByRef Wsec As Wall, _
                                         ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            ' This two-tab string is passed unchanged to the basal and circular stability routines
            ' further down.
            Dim MyUpDatum As String = vbTab + vbTab
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("***********************************************************************************")
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("***********************************************************************************")

            Dim MessageText As String
            Try
                ' Without a right wall the message carries no wall label. With one, Windex 0 and 1
                ' are labelled Left and Right and any other index is printed as a number. An
                ' exception anywhere in this reporting block is swallowed, so logging can never
                ' stop the analysis.
                If Not DS.UseRightWall Then
                    MessageText = "Start limit-equilibrium analysis, Stage No. " & MyN & ", name: " & MyST.Name
                ElseIf Windex = 0 Then
                    MessageText = "Start limit-equilibrium analysis, Left wall, Stage No. " & MyN & ", name: " & MyST.Name
                ElseIf Windex = 1 Then
                    MessageText = "Start limit-equilibrium analysis, Right wall, Stage No. " & MyN & ", name: " & MyST.Name
                Else
                    MessageText = "Start limit-equilibrium analysis, wall " & Windex & "  Stage No. " & MyN & ", name: " & MyST.Name
                End If
                MyST.MyXML.Add_SimpleText(MessageText)
                ' The newline is appended only after the XML entry is written, so only the scratch
                ' file and the text box get the line break.
                MessageText = MessageText & vbNewLine
                If Not MyScratch Is Nothing Then MyScratch.WriteMSG("        " + MessageText)
                Update_TXTbox(TXT_MSG, MessageText)
            Catch ex As Exception
                'DO nothing
            End Try

            '================================================================================
            '================================================================================
            ' Collect proper safety factors 
            '================================================================================
            '================================================================================
            Dim F_DriveEarth As Double = 1
            ' All seven factors start at 1. When neither branch below selects a code, the
            ' write-back fills tempUserCode.S(0) with neutral multipliers of 1.
            Dim Res As Double = 1
            Dim FS_Stab As Double = 1
            Dim FS_DStab As Double = 1
            Dim FS_Eq As Double = 1
            Dim LP_favor As Double = 1
            Dim LV_favor As Double = 1
            ' Without multiple codes, the hydraulic destabilising factor is reset to 1 before any
            ' code is read, so an earlier run cannot leave its value here.
            If Not MyST.UseMultipleCodes Then tempUserCode.S(0).F_HYDgDST = 1.0#

            ' CodeIsPresent later decides whether the global-multiplier adjustment runs and
            ' whether the code table is exported to XML.
            Dim CodeIsPresent As Boolean = False
            Dim CaseIndex As Integer

            ' The stage's own single code case, read from the shared SoilCodes table, takes
            ' precedence. With multiple codes, case 0 of tempUserCode supplies the factors
            ' instead.
            If MyST.SoilCode_Use And Not MyST.UseMultipleCodes Then
                F_DriveEarth = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_DriveEarth
                FS_Stab = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_gSTAB
                Res = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_RES
                FS_DStab = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_gDSTAB
                FS_Eq = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_EQ
                LP_favor = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_LPfavor
                LV_favor = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_LVfavor
                CodeIsPresent = True
            ElseIf MyST.UseMultipleCodes Then
                F_DriveEarth = tempUserCode.S(0).F_DriveEarth
                FS_Stab = tempUserCode.S(0).F_gSTAB
                FS_DStab = tempUserCode.S(0).F_gDSTAB
                Res = tempUserCode.S(0).F_RES
                FS_Eq = tempUserCode.S(0).F_EQ
                LP_favor = tempUserCode.S(0).F_LPfavor
                LV_favor = tempUserCode.S(0).F_LVfavor
                ' CaseIndex is 0 on every path, because an Integer that is never assigned is also
                ' 0. It is the case index passed to the footing, building and load-placement
                ' routines.
                CaseIndex = 0
                CodeIsPresent = True
            End If
            ' The write-back makes case 0 carry whichever factors were chosen. For example, if the
            ' stage's selected case has F_RES = 1.4, tempUserCode.S(0).F_RES becomes 1.4; with no
            ' code, all seven fields become 1.
            tempUserCode.S(0).F_gDSTAB = FS_DStab
            tempUserCode.S(0).F_gSTAB = FS_Stab
            tempUserCode.S(0).F_RES = Res
            tempUserCode.S(0).F_DriveEarth = F_DriveEarth
            tempUserCode.S(0).F_EQ = FS_Eq
            tempUserCode.S(0).F_LPfavor = LP_favor
            tempUserCode.S(0).F_LVfavor = LV_favor

            Dim SoilCode_Index As Integer
            Dim SoilCode_Case As Integer
            ' This check reads the left-wall entry DS.Staging(0).S(MyN), not MyST, so for the
            ' right wall the left wall's code choice decides it. When it applies, tempUserCode is
            ' handed to DS.Return_TempUserCode for stage MyN and case 0, and the code and case
            ' names are recorded in the stage XML.
            If DS.Staging(0).S(MyN).SoilCode_Use And Not DS.Staging(0).S(MyN).UseMultipleCodes Then
                SoilCode_Index = DS.Staging(0).S(MyN).SoilCode_Index
                SoilCode_Case = DS.Staging(0).S(MyN).SoilCode_Case
                CodeIsPresent = True

                DS.Return_TempUserCode(MyN, 0, tempUserCode)
                MyST.MyXML.Add_SimpleText("Design approach (or LRFD combination) is used:")
                MyST.MyXML.Add_SimpleText(SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).Name & ", case " & SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).Name)
            End If

            Dim LoadFactor_GlobalMult As Double = 1.0#


            ' The adjustment replaces case 0 only when a code was found and that case asks for the
            ' global multiplier. It runs before DrivingSide, so the driving side and all later
            ' steps receive the adjusted case.
            If CodeIsPresent Then
                If tempUserCode.S(0).UseGlobalMultiplierInLEM Then
                    tempUserCode.S(0) = AdjustSoilCaseForEffectOfActions(tempUserCode.S(0))
                End If
            End If

            Dim i As Integer
            Dim DriveSide As Integer
            Try

                ' i is still 0 here. The returned side is stored in MyST.DR_Side and passed to
                ' every surcharge routine. If DrivingSide throws, DriveSide keeps its default of
                ' 0.
                DriveSide = DrivingSide(i, MyW, MyST, DS.Staging(0).S(MyN), DS.Water(Windex, MyN), MyB, MyI.UnitSystem, MySoils, tempUserCode, DS, Windex, UseCustomLineMode, MyWinst, P3)
            Catch ex As Exception
            End Try




            MyST.DR_Side = DriveSide
            If Not MyScratch Is Nothing Then MyScratch.WriteSoilCodeCaseTable(tempUserCode, 0)
            If CodeIsPresent Then GenerateSoilCode_toXML(tempUserCode, 0, MyST.MyXML)


            ' The recalculation uses the water data of the current wall, DS.Staging(Windex).Water.
            ' It runs before the surcharge and hydraulic steps.
            If OptRecalcWaterAndSoilStressesB Then
                CalculateLEM_WaterPressuresAndVerticalStresses(MyN, MyW, DS, MyST, DS.Staging(Windex).Water, MyB, MySoils, tempUserCode, UseCustomLineMode, Windex, MyI, MyWinst, MyScratch, P3)
            End If

            Dim TempIsCalculated As Boolean = MyST.FlowNetIsCalculated


            ' Called once, before any surcharge routine, so the loads added below for stage MyN
            ' start from the reset state.
            Reset_Surcharges(MyN, MyW)


            Dim UseGlobalMultiplierInLEM As Boolean
            Dim SurchargeLoad_Save_Fact As Double
            Dim UpMessage As String
            Dim ErrorString As String
            Dim FS_Circular As Double


            ' Each load type below has its own Try block. An exception in one type writes its "No
            ' ..." message to the scratch file and the remaining types still run, so those
            ' messages can report a failure as well as an absence.
            If MyST.AnyWallIsActive Then
                Try
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbNewLine & vbTab & "3.2.A. Line Surcharges Calculations")
                    ' The two variables are set again before each of the three calls, so every
                    ' routine receives False and 1 whatever an earlier call left in them.
                    UseGlobalMultiplierInLEM = False
                    SurchargeLoad_Save_Fact = 1
                    Calculate_LineSurcharges(MyN, MyW, MyST, Windex, DS, tempUserCode, 0, UpMessage, DriveSide, UseGlobalMultiplierInLEM, SurchargeLoad_Save_Fact, MyST.UseElasticityRigidityEquations, MyST.MyXML, OptUseDistribitionAngle, MyB, MySoils, MyWinst, Wsec, MyScratch, P3)
                Catch ex As Exception
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbTab + "No Line Loads")
                End Try

                Try
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbNewLine & vbTab & "3.2.B. Strip Surcharges Calculations")
                    UseGlobalMultiplierInLEM = False
                    SurchargeLoad_Save_Fact = 1
                    Calculate_StripSurcharges(MyN, MyW, MyST, Windex, DS, tempUserCode, 0, UpMessage, DriveSide, UseGlobalMultiplierInLEM, SurchargeLoad_Save_Fact, True, False, MyST.UseElasticityRigidityEquations, True, MyST.MyXML, OptUseDistribitionAngle, MyB, MySoils, MyWinst, MyScratch, P3)
                Catch ex As Exception
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbTab + "No Strip Loads")
                End Try

                Try
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbNewLine & vbTab & "3.2.C. Wall Surcharges Calculations")
                    UseGlobalMultiplierInLEM = False
                    SurchargeLoad_Save_Fact = 1
                    Calculate_WallSurcharges(MyN, MyW, MyST, Windex, DS, tempUserCode, 0, UpMessage, DriveSide, UseGlobalMultiplierInLEM, SurchargeLoad_Save_Fact, True, MyST.MyXML, MyScratch)
                Catch ex As Exception
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbTab + "No Wall Surcharges")
                End Try

                Try

                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbNewLine & vbTab & "3.2.D. Footing Stresses Calculations")
                    ' Footings take the same CaseIndex and the literal False and 1 arguments as
                    ' the later placement routines.
                    Calculate_FootingStressesOnWall(P3.Footings, MyW, MyST, MyN, DS, tempUserCode, CaseIndex, UpMessage, DriveSide, False, 1, Windex, MySoils, MyWinst, True, MyScratch, P3)
                Catch ex As Exception
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbTab + "No Footings are present")
                End Try


                Dim LoadFactor_Building As Double = 1.0#
                Try
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbNewLine & vbTab & "3.2.D. Building Stresses Calculations")
                    ' Only buildings active in stage MyN are processed, and each gets its own
                    ' factor from MOD_LoadCombinations.LoadFactor_Building before its surcharge is
                    ' placed. The relief step has an inner Try, but an exception in
                    ' Calculate_BuildingSurchargeOnWall leaves the loop, so the remaining
                    ' buildings are skipped.
                    For i = 0 To P3.Buildings.Count - 1
                        If P3.Buildings(i).IsActive(MyN) Then
                            LoadFactor_Building = 1.0#

                            LoadFactor_Building = MOD_LoadCombinations.LoadFactor_Building(MyN, P3.Buildings(i), i, DS, MyST, tempUserCode, CaseIndex, UpMessage, DriveSide, False, 1)

                            MyST.MyXML.Add_SimpleText("Examine surcharges on wall from 3D building " & i & ": " & P3.Buildings(i).Name)
                            If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbNewLine & vbTab & "3.2.D." & i & ". Building " & i & " Stresses")
                            Calculate_BuildingSurchargeOnWall(MyN, P3.Buildings(i), P3.Buildings(i).Foot, MyW, MyB, MyST, DS, LoadFactor_Building, MyWinst, MyScratch, P3)
                            Try
                                ' The relief load from the basement volume is computed only for
                                ' buildings flagged IncludeReliefLoad, using the groundwater data
                                ' MyGWT and the soils.
                                If (P3.Buildings(i).IncludeReliefLoad) Then
                                    MyST.MyXML.Add_SimpleText("Consider basement volume to remove stresses from building " & i)
                                    P3.Buildings(i).CALC_BuildingReliefLoad(MyN, MyWinst, MyST, MyB, MyGWT, MyI.UnitSystem, MySoils, DS, MyW, MyScratch, P3)

                                End If

                            Catch ex As Exception
                                If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbNewLine & vbTab & "The building does not include Relief Load")
                            End Try

                        End If
                    Next
                Catch ex As Exception
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbTab + "No building stresses")
                End Try

                If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbNewLine & vbTab & "3.2.E. Uniform Area Surcharges Calculations")
                Try
                    ' When there are no area surcharges, the GoTo jumps past the Catch to
                    ' ExitPoint1, so no "No Uniform" message is written and point loads follow
                    ' directly.
                    If P3.UniformAreaSurcharges Is Nothing Then GoTo ExitPoint1
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbNewLine & vbTab & "3.2.E.1 Uniform area surcharges on wall Calculations")

                    If Windex = 1 Then i = i
                    ' The arrays are walked with GetUpperBound(0), and the loop counter i is also
                    ' passed as the surcharge's index.
                    For i = 0 To P3.UniformAreaSurcharges.GetUpperBound(0)

                        UniformSurcharge_PlaceToWall(MyN, P3.UniformAreaSurcharges(i), MyST, MyW, Windex, MyI.UnitSystem, tempUserCode, CaseIndex, i, DS, DriveSide, UpMessage, False, 1, P3)

                    Next
                Catch ex As Exception
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbTab + "No Uniform area surcharges on wall")
                End Try

ExitPoint1:

                Try
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbNewLine & vbTab & "3.2.E.2 Point loads on wall Calculations")
                    ' Point loads follow the same pattern: a Nothing array jumps to ExitPoint2,
                    ' otherwise each element is placed with its index.
                    If P3.PointLoads Is Nothing Then GoTo ExitPoint2
                    For i = 0 To P3.PointLoads.GetUpperBound(0)
                        PointLoad_PlaceToWall(MyN, P3.PointLoads(i), MyST, MyW, Windex, MyI.UnitSystem, tempUserCode, CaseIndex, DS, DriveSide, UpMessage, i, False, 1, P3)
                    Next

                Catch ex As Exception
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbTab + "No point loads on wall")
                End Try
ExitPoint2:
                Try
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbNewLine & vbTab & "3.2.E.3 Vehicle surcharges Calculations")
                    ' Vehicles follow the same pattern, with ExitPoint3 as the skip target.
                    If P3.Vehicles Is Nothing Then GoTo ExitPoint3
                    For i = 0 To P3.Vehicles.GetUpperBound(0)
                        Vehicle_PlaceQxToWall(MyN, P3.Vehicles(i), MyST, MyW, Windex, MyI.UnitSystem, tempUserCode, CaseIndex, DS, DriveSide, UpMessage, i, False, 1, P3)
                    Next
                Catch ex As Exception
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbTab + "No Vehicle surcharges")
                End Try


ExitPoint3:

                Try
                    ' Train loads come from DS.Trains rather than P3. Any exception here is
                    ' swallowed with no scratch message.
                    Call TrainLoadCalculator.CalculateTrainTrackLoads(DS.Trains, MyN, MyW, MyST, Windex, DS, tempUserCode, CaseIndex, ErrorString, DriveSide, False, 1, True, MyST.MyXML, MyB, MySoils, MyWinst, Wsec, MyScratch, P3)

                Catch ex As Exception

                End Try

                Try

                    ' Both an absent and an empty collection skip to ExitPoint5. Otherwise all
                    ' extruded structures are passed in a single call rather than looped here.
                    If P3.ExtrudedStructures Is Nothing Then GoTo ExitPoint5
                    If P3.ExtrudedStructures.Count = 0 Then GoTo ExitPoint5
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbNewLine & vbTab & "3.2.E.4 Extruded Structure Surcharge Calculations")

                    ExtrudedStructure.CalculateLoadsOnSection(MyN, P3.ExtrudedStructures, MyST, MyW, Windex, tempUserCode, CaseIndex, DS, DriveSide, ErrorString, False, 1, MySoils, MyScratch, P3)

                Catch ex As Exception
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbTab + "No Uniform area surcharges on wall")
                End Try

ExitPoint5:


            End If
            ' Hydraulic safety and spring pressures are computed for every stage, whether or not a
            ' wall is active, using the case 0 factors.
            Calculate_FShyd_SimpleFlow(MyN, MyST, MyW, MyGWT, tempUserCode.S(0), MyI, True, MyST.MyXML, DS.Staging(Windex).Water)
            SetUp_SPRpressures(MyN, MyW, MyST, True, MyST.MyXML, MyWinst, P3.Soils, MyI)

            ' The conventional solution runs only when DS.UseConventional is set. The method of
            ' the first wall element then distributes base-wall moments across the whole element
            ' list, and any exception there is ignored.
            If DS.UseConventional Then
                Conventional_Method(MyN, MyW, MyST, MySP, DS.Water(Windex, MyN), MyB, MyI, Windex, MySoils, tempUserCode, DS, TXT_Up, ImpactFromWallIndex, DS_Index, CaseIndex, UpMessage, UseCustomLineMode, MyST.MyXML, MyFRM, MyWinst, DS.GetWallSection(Windex, P3), MyScratch, P3)

                Try

                    If (DS.WallElements.Count > 0) Then
                        Call (DS.WallElements(0)).DistributeBaseWallMomentsToElements(DS.Staging(Windex).Wres, Windex, DS.WallElements, P3.WallSections, MyN, DS.ProjectInfo, True, True, DS, P3)
                    End If
                Catch ex As Exception

                End Try


            End If

            ' Total horizontal soil pressure is placed into the wall results regardless of which
            ' method ran above.
            Call Place_TotalSoilHorPress(DS.Staging(Windex).Wres, MyST, MyN)


            Try

                ' ErrorString is cleared so that only messages from the basal routines are logged
                ' after this block.
                ErrorString = ""
                If MyST.Calculate_BasalFS Then


                    ' For the left wall, MyST is passed as both stage arguments. For a right wall,
                    ' the left wall's staging entry for the same stage is passed as the second
                    ' stage. FS_BasalIsCalculated becomes True whenever Calculate_BasalFS is on
                    ' and no exception occurs.
                    If Windex = 0 Then
                        MyST.FS_BasalStability = Calculate_BasalFSIndex(MyN, MyW, MyB, MyST, MyST, MyGWT, MyI, MySoils, tempUserCode, DS, FS_Circular, UseCustomLineMode, ErrorString, MyUpDatum, True, MyST.MyXML, Windex, MyWinst, P3)
                    End If
                    If DS.UseRightWall And Windex >= 1 Then
                        MyST.FS_BasalStability = Calculate_BasalFSIndex(MyN, MyW, MyB, MyST, DS.Staging(0).S(MyN), MyGWT, MyI, MySoils, tempUserCode, DS, FS_Circular, UseCustomLineMode, ErrorString, MyUpDatum, True, MyST.MyXML, Windex, MyWinst, P3)
                    End If
                    MyST.FS_BasalIsCalculated = True
                Else
                    MyST.FS_BasalIsCalculated = False
                End If
            Catch ex As Exception
                MyST.FS_BasalIsCalculated = False
            End Try

            If ErrorString <> "" Then
                If Not MyScratch Is Nothing Then MyScratch.WriteMSG(ErrorString)
            End If

            '***********************************Circular 
            Dim FS_CircularMethod As Double
            ' -1 marks that no circular factor is available. If a basal method already includes a
            ' circular equation, its value is reused, but only when the basal calculation
            ' finished.
            MyST.ToeFS_Circular = -1
            If MyST.Use_FS_Circular Then
                If MyST.BasalFS_Methods(0).HasBASALFS_Equation_Circular(MyST.BasalFS_Methods, FS_CircularMethod) Then
                    If MyST.FS_BasalIsCalculated Then
                        MyST.ToeFS_Circular = FS_CircularMethod

                    End If
                Else

                    ' Without such an equation, a separate circular-slope check about the lowest
                    ' support runs on cc, which comes from CopySoilCode. Only cc.S(0) may be
                    ' replaced by the slope's own code case.
                    MyST.MyXML.Add_SimpleText("Calculate safety factor for circular failure about lowest support level:")
                    Dim cc As General_SoilCode
                    CopySoilCode(tempUserCode, cc)

                    ' Checks stage MyN of the left wall.
                    If Not DS.Staging(0).S(MyN).UseMultipleCodes Then
                        ' The slope's custom code case is used only when the left-wall stage uses
                        ' a single code and SlopeSR(0) requests a custom code.
                        If DS.SlopeSR(0).UseCustomSoilCode Then

                            cc.S(0) = SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case)
                        End If
                    End If

                    MyST.ToeFS_Circular = Calculate_BasalFSIndex_CircularSlope(P3, MyN, MyW, MyB, MyST, DS.Staging(0).S(MyN), MyGWT, MyI, MySoils, cc, DS, FS_Circular, UseCustomLineMode, ErrorString, MyUpDatum, True, MyST.MyXML, Windex, True)

                End If

            End If

            ' -1 stays when springs are used or the toe-wedge check is off. The wedge is evaluated
            ' on the side opposite the driving side, hence -MyST.DR_Side.
            MyST.TipWedgeFS.FS = -1
            If Not DS.UseSprings Then
                If (MyST.Use_FS_TipWedge) Then

                    MyST.TipWedgeFS.FS = MyST.TipWedgeFS.ToeBaseWedgeFS(MyN, MyW, MyST, DS, -MyST.DR_Side, tempUserCode, MySoils, MyB, Windex, P3)

                End If
            End If


            Try
                If Not DS.UseRightWall Then
                    ' The completion message uses the same wall labelling as the start message.
                    MessageText = "Completed Conventional analysis, Stage No. " & MyN & ", name: " & MyST.Name & vbNewLine
                Else
                    If Windex = 0 Then
                        MessageText = "Completed Conventional analysis, Left wall, Stage No. " & MyN & ", name: " & MyST.Name & vbNewLine
                    ElseIf Windex = 1 Then
                        MessageText = "Completed Conventional analysis, Right wall, Stage No. " & MyN & ", name: " & MyST.Name & vbNewLine
                    End If
                End If
                If Not MyScratch Is Nothing Then MyScratch.WriteMSG(vbNewLine & vbTab & MessageText)
                If Not MyScratch Is Nothing Then MyScratch.WriteMSG("**********************************************************************" & vbNewLine)
                Update_TXTbox(TXT_MSG, MessageText)
            Catch ex2 As Exception
                'DO NOTHING
            End Try
            ' The bar advances to PBARbase + MyN + 1; for example, base 10 and stage 2 give 13.
            ' The stage is then marked calculated even when steps above failed inside their Try
            ' blocks.
            Call UpdateProgressBar(PBAR, PBARbase + MyN + 1)

            MyST.IsCalculated = True
        End Sub
    End Class

End Module
