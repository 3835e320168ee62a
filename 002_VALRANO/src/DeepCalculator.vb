' Turns the ground surface beside a wall into strip surcharges on that wall, resets and sizes
' support elements per stage, and recomputes finite-element flow-net water pressures per stage.
' CalculateVerticalImpactStressesWithLogic decides whether the surface-impact step runs, then
' calls CalculateVerticalImpactStresses. That method builds the surcharge list and passes each
' surcharge to Calculate_StripSurcharge. The all-stages CalculateSupportElementCapacities overload
' calls the single-stage overload once per stage, and piles are solved for every stage on the
' stage-0 pass. Stage loops run from 0 to GetNumberOfStages inclusive, so that value acts as the
' last stage index.
Imports VALRANO.ModMain
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MODwater
Imports VALRANO.MOD_Supports
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MOD_StripSurcharges
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_ScratchWriter
Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculator

        ''' <summary>
        ''' Builds one surcharge per pair of consecutive surface points from the walls on the chosen
        ''' side of wall Windex at stage MyN, and applies it to MyW. Each surcharge is loaded with
        ''' the vertical stress from DS.SVE_DS. DR_Side &lt;= 0 uses the walls to the left and their
        ''' SurfaceL; DR_Side &gt; 0 uses the walls to the right and their SurfaceR. When
        ''' OptionAddToSoilPressures is True, the added pressure is moved out of QpresI/QpresJ into
        ''' the spring result arrays, split by sign.
        ''' </summary>
        Public Shared Sub CalculateVerticalImpactStresses(ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef Windex As Integer, ByRef MySoils() As Soil, ByRef MyWi As WallInstance, ByRef MyB As Boring, ByRef OptUseDistributionApproach As Integer, OptionAddToSoilPressures As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)

            ' A negative approach option turns the whole calculation off.
            If OptUseDistributionApproach < 0 Then Exit Sub
            ' The first wall has no walls to its left, and the last index (GetNumberOfWalls) has
            ' none to its right, so there is nothing to collect. DR_Side = 0 counts as left here,
            ' and it also exits on the last wall.
            If Windex = 0 And DR_side <= 0 Then Exit Sub
            If Windex = DS.GetNumberOfWalls And DR_side >= 0 Then Exit Sub

            ' TopElev is the elevation passed to SVE_DS: the first left-surface point, or the last
            ' right-surface point when looking right.
            Dim TopElev As Double = ST.SurfaceL(0).Y
            Dim BotElev As Double = TopElev
            If DR_side > 0 Then TopElev = ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).Y

            Dim passiveBottomElev As Double


            Dim i As Integer
            Dim counter As Integer
            Dim TempListPoints As New List(Of DPoint)
            Dim PassiveStartIndex As Integer
            Dim PassiveEndIndex As Integer
            Dim Step1 As Integer = 1

            ' BotElev is the active bottom of the neighbour wall adjacent to Windex: wall Windex-1
            ' on the left, wall Windex+1 on the right.
            If DR_side <= 0 Then
                PassiveStartIndex = 0
                PassiveEndIndex = Windex - 1
                passiveBottomElev = DS.ReturnActiveWallBottom(PassiveEndIndex)
                BotElev = passiveBottomElev
            Else
                PassiveStartIndex = Windex + 1
                PassiveEndIndex = DS.GetNumberOfWalls
                passiveBottomElev = DS.ReturnActiveWallBottom(PassiveStartIndex)
                BotElev = passiveBottomElev
            End If


            ' Points from all walls on that side are appended into one list in wall order. The
            ' last point of one wall and the first point of the next therefore also form a
            ' segment.
            If DR_side <= 0 Then

                For i = PassiveStartIndex To PassiveEndIndex Step Step1
                    For counter = 0 To DS.Staging(i).S(MyN).SurfaceL.GetUpperBound(0)
                        Dim newp As DPoint
                        newp.X = DS.Staging(i).S(MyN).SurfaceL(counter).X
                        newp.y = DS.Staging(i).S(MyN).SurfaceL(counter).Y
                        TempListPoints.Add(newp)
                    Next counter
                Next
            Else
                For i = PassiveStartIndex To PassiveEndIndex Step Step1
                    For counter = 0 To DS.Staging(i).S(MyN).SurfaceR.GetUpperBound(0)
                        Dim newp As DPoint
                        newp.X = DS.Staging(i).S(MyN).SurfaceR(counter).X
                        newp.y = DS.Staging(i).S(MyN).SurfaceR(counter).Y
                        TempListPoints.Add(newp)
                    Next counter
                Next

            End If

            'Here we creat a simplified list of strip surcharges to represent surface points 

            Dim MySurcList As New List(Of Surcharge)

            ' N points give N-1 segments. With fewer than two points the list stays empty and
            ' nothing is applied.
            For counter = 0 To (TempListPoints.Count - 2) Step 1

                Dim SSReal As New Surcharge
                ReDim SSReal.X(1)
                ReDim SSReal.Z(1, MyN)
                Redim_SurchargeNstages(SSReal, MyN)

                SSReal.IsActive(MyN) = True

                SSReal.IsSurface = True
                SSReal.X(0) = TempListPoints(counter).X
                SSReal.X(1) = TempListPoints(counter + 1).X
                ' Both ends of every segment sit at the same elevation, BotElev.
                SSReal.Z(0, MyN) = BotElev
                SSReal.Z(1, MyN) = BotElev

                ' Each end gets its own stress, so a segment can carry a linearly varying load
                ' between qz(0) and qz(1).
                SSReal.qz(0, MyN) = DS.SVE_DS(MyN, SSReal.X(0), TopElev, MyB, True, MySoils, DS, True, tempUserCode, False, P3.Slabs, P3)
                SSReal.qz(1, MyN) = DS.SVE_DS(MyN, SSReal.X(1), TopElev, MyB, True, MySoils, DS, True, tempUserCode, False, P3.Slabs, P3)

                SSReal.Type = 0
                SSReal.WallIndexList = New List(Of Integer)
                SSReal.WallIndexList.Add(Windex)

                MySurcList.Add(SSReal)
            Next

            Dim tempResult As New MyXML_Result

            ' Pressures are copied before the surcharges run, so the surcharge contribution can be
            ' isolated afterwards. Calculate_StripSurcharge gets a freshly reset soil code and
            ' soil case 0 instead of the caller's.
            If OptionAddToSoilPressures = True Then

                Dim resetUserCode As General_SoilCode
                Call Reset_SoilCode(resetUserCode)

                Dim tempresultsI(0 To MyW.Nd) As Double
                Dim tempresultsJ(0 To MyW.Nd) As Double

                For counter = 0 To MyW.Nd
                    tempresultsI(counter) = MyW.QpresI(counter, MyN)
                    tempresultsJ(counter) = MyW.QpresJ(counter, MyN)
                Next


                ' On any failure the original QpresI/QpresJ are put back before rethrowing. The
                ' spring arrays have not been touched at that point.
                Try
                    For counter = 0 To MySurcList.Count - 1
                        ' Segments with zero stress at both ends are skipped.
                        If MySurcList(counter).qZ(0, MyN) <> 0 Or MySurcList(counter).qZ(1, MyN) <> 0 Then
                            Calculate_StripSurcharge(MyN, MyW, ST, Windex, DS, resetUserCode, 0, EchoString, DR_side, UseStandardFactorB, StandardFactor, False, False, False, False, tempResult, OptUseDistributionApproach, MyB, MySoils, DS.Staging(Windex).MYWALL, MySurcList(counter), counter, 1.0#, MyScratch, P3)
                        End If
                    Next
                Catch
                    For counter = 0 To MyW.Nd
                        MyW.QpresI(counter, MyN) = tempresultsI(counter)
                        MyW.QpresJ(counter, MyN) = tempresultsJ(counter)
                    Next
                    Throw
                End Try


                ' The difference is the surcharge effect alone, and QpresI/QpresJ are then
                ' restored to their values from before the surcharges. Example: 5 before and 8
                ' after gives +3; QpresI goes back to 5 and SpLI gains 3.
                Dim tempresultsI_new(0 To MyW.Nd) As Double
                Dim tempresultsJ_new(0 To MyW.Nd) As Double

                For counter = 0 To MyW.Nd
                    tempresultsI_new(counter) = MyW.QpresI(counter, MyN) - tempresultsI(counter)
                    tempresultsJ_new(counter) = MyW.QpresJ(counter, MyN) - tempresultsJ(counter)

                    MyW.QpresI(counter, MyN) = tempresultsI(counter)
                    MyW.QpresJ(counter, MyN) = tempresultsJ(counter)
                Next

                ' Positive differences go to the left arrays (SpLI/SpLJ) and negative ones, as
                ' magnitudes, to the right arrays. A difference of -2 adds 2 to SpRI.
                For counter = 0 To MyW.Nd
                    If tempresultsI_new(counter) > 0 Then MyW.SpLI(counter).r(MyN) += tempresultsI_new(counter)
                    If tempresultsI_new(counter) < 0 Then MyW.SpRI(counter).r(MyN) += -tempresultsI_new(counter)

                    If tempresultsJ_new(counter) > 0 Then MyW.SpLJ(counter).r(MyN) += tempresultsJ_new(counter)
                    If tempresultsJ_new(counter) < 0 Then MyW.SpRJ(counter).r(MyN) += -tempresultsJ_new(counter)
                Next

                ' The J-end value at the last node, Nd, is cleared on both sides after
                ' accumulation.
                MyW.SpLJ(MyW.Nd).r(MyN) = 0.0#
                MyW.SpRJ(MyW.Nd).r(MyN) = 0.0#


            Else

                ' Without the add option, the caller's soil code and soil case are used, and
                ' whatever Calculate_StripSurcharge writes stays in MyW as is.
                For counter = 0 To MySurcList.Count - 1

                    If MySurcList(counter).qZ(0, MyN) <> 0 Or MySurcList(counter).qZ(1, MyN) <> 0 Then
                        Calculate_StripSurcharge(MyN, MyW, ST, Windex, DS, tempUserCode, SoilCase1, EchoString, DR_side, UseStandardFactorB, StandardFactor, False, False, False, False, tempResult, OptUseDistributionApproach, MyB, MySoils, DS.Staging(Windex).MyWall, MySurcList(counter), counter, 1.0#, MyScratch, P3)
                    End If
                Next


            End If


        End Sub

        ''' <summary>
        ''' Wraps CalculateVerticalImpactStresses with fixed settings: the echo text is discarded,
        ''' the standard factor is off at 1.0, the approach comes from
        ''' DS.OptUseDistributionSVEImpactApproachLEM, and results are always moved into the spring
        ''' arrays. Any exception is swallowed.
        ''' </summary>
        Public Shared Sub CalculateVerticalImpactStressesWithLogic(ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef Windex As Integer, ByRef MySoils() As Soil, ByRef MyWi As WallInstance, ByRef MyB As Boring, ByRef OptUseDistributionApproach As Integer, OptionAddToSoilPressures As Boolean, ByRef WedgeSolutionUsedB As Boolean, ByRef MyWinst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)

            Dim DoCalc As Boolean = True
            ' The step is skipped only when a wedge solution was used, the active distribution
            ' angle is off, and the wedge analysis type is the one tested below.
            If WedgeSolutionUsedB = True And ST.WedgeSettings.UseDistributionAngleActive = False Then
                If ST.WedgeSettings.WedgeAnalysisType = WedgeAnalysisTypes.DeepEX_Method Then
                    DoCalc = False
                End If
            End If

            If DoCalc = True Then
                Try
                    ' should do this calculation for both APPROACH 1 and 2
                    If DS.GetNumberOfWalls() > 0 Then
                        Dim tempEchoString As String
                        CalculateVerticalImpactStresses(MyW, ST, MyN, DS, tempUserCode, SoilCase1, tempEchoString, DR_Side, False, 1.0#, Windex, MySoils, MyWinst, MyB, DS.OptUseDistributionSVEImpactApproachLEM, True,
                                                        MyScratch, P3)
                    End If

                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Clears the stored results of every support element in the section, sized for the
        ''' section's stage count. OptPreserve is forwarded to each element unchanged.
        ''' </summary>
        Public Shared Sub ResetSupportElementResults(ByRef DS As DesignSection, ByRef OptPreserve As Boolean, ByRef P3 As Project3D_Deep)


            Dim numStages As Integer = DS.GetNumberOfStages

            For Each SupportElement As SupportElement In DS.SupportElements
                SupportElement.ResetResults(numStages, OptPreserve, P3)
            Next

        End Sub


        ''' <summary>
        ''' Runs the single-stage overload for stages 0 through GetNumberOfStages. The tempECHO and
        ''' MySpaceS text is shared across all calls.
        ''' </summary>
        Public Shared Sub CalculateSupportElementCapacities(ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils() As Soil, DSindex As Integer, UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OPTfromFEM As Boolean, ByRef P3 As Project3D_Deep)
            Dim numStages As Integer = DS.GetNumberOfStages
            For i = 0 To numStages
                CalculateSupportElementCapacities(DS, tempUserCode, MyB, MySoils, DSindex, UseCustomLineMode, UseSlopeCodeB, tempECHO, MySpaceS, i, OPTfromFEM, P3)
            Next i
        End Sub

        ''' <summary>
        ''' Resolves each support element's wall from the support tagged as its start item, then
        ''' either solves piles (all stages at once, on the MyN = 0 call only) or updates the
        ''' support design for stage MyN.
        ''' </summary>
        Public Shared Sub CalculateSupportElementCapacities(ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils() As Soil, DSindex As Integer, UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef MyN As Integer, ByRef OPTfromFEM As Boolean, ByRef P3 As Project3D_Deep)
            For Each supportElement As SupportElement In DS.SupportElements
                Dim currentWall As WallInstance

                Dim currentSupport As Support = DS.TagManager.ReturnSupportFromTag(DS, supportElement.ConnectStartItemTag)
                ' The end wall is reset on every pass, so an element is always tied to a single
                ' wall here.
                supportElement.MySupport.WallIndexEnd = -1 ' single support element can only be on one wall 
                ' note the current dev version does not allow for dual support elements that connect to two different walls
                If Not currentSupport Is Nothing Then
                    currentWall = DS.Staging(currentSupport.WallIndex).MyWall
                    supportElement.MySupport.WallIndex = currentSupport.WallIndex
                Else
                    ' If no support matches the tag, the element falls back to wall 0.
                    currentWall = DS.Staging(0).MyWall
                    supportElement.MySupport.WallIndex = 0
                End If

                ' this is where we assign the current support index to it's first DS wall --- the end wall is to be determined from other properties such as load direction
                If supportElement.Type = MOD_SupportElement.SupportElement.Type_Pile Then
                    Dim supportElementCalculator As New SupportElementCalculator()
                    Dim currentCalcIndex As Integer = 0
                    ' Calls with MyN > 0 do nothing for piles, because the stage-0 call already
                    ' covered every stage.
                    If MyN = 0 Then
                        ' here we automatically solve all peak cases 
                        supportElementCalculator.CalculatePileCapacityAllStages(DS, supportElement, DSindex, MySoils, currentCalcIndex, OPTfromFEM, P3)
                    End If
                Else
                    ' Non-pile elements are redesigned one stage at a time against their resolved
                    ' wall.
                    UpdateSingleSupportDesign(supportElement.MySupport, MyN, currentWall, MyB, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode, DS, DSindex, UseCustomLineMode, UseSlopeCodeB, tempECHO, MySpaceS, P3)
                End If


            Next
        End Sub


        ''' <summary>
        ''' Recalculates flow-net water pressures for each stage when the section uses finite
        ''' elements only, not conventional or spring analysis. Each stage is driven from wall 0's
        ''' stage data, and the right wall joins in when it is enabled.
        ''' </summary>
        Public Shared Sub CalcWaterFlowNetFE(ByRef DS As DesignSection, ByRef SoilCodeIndex1 As Integer, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)

            ' NOTE -- FOR NOW ONLY DO THIS CALCULATION FROM THE WALL 1 SPTIME OBECTS
            If DS.UseConventional = False And DS.UseSprings = False And DS.UseFE = True Then
                Dim tempPROJinfo = DS.ProjectInfo
                Dim tempUseCustomLineMode As Boolean = DS.UseCustomLineMode


                Dim tempUserCode As General_SoilCode
                Reset_SoilCode(tempUserCode)

                ' Stages whose wall-0 water mode is not Flownet are left untouched.
                For i = 0 To DS.GetNumberOfStages
                    If DS.Staging(0).S(i).Water.Mode = enumWaterMode.Flownet Then

                        DS.Return_TempUserCode(i, SoilCodeIndex1, tempUserCode)
                        Try

                            ' The calculated flag is cleared first, so a stage that fails inside
                            ' the Try is not left marked as calculated from an earlier run. Errors
                            ' are swallowed and the loop moves on to the next stage.
                            DS.Staging(0).S(i).FlowNetIsCalculated = False
                            If DS.UseRightWall = True Then
                                DS.Staging(1).S(i).FlowNetIsCalculated = False
                                Calculate_WaterPressures_2WALLS(i, DS.Staging(0).Wres, DS.Staging(0).S(i), DS.Staging(1).S(i), DS.Staging(0).S(i).Water, DS.Staging(1).S(i).Water, MyB, 0, tempPROJinfo, MySoils, tempUserCode, DS, tempUseCustomLineMode, False,
                                                                     MyScratch, P3)
                                ' The two-wall solve reports through wall 0's flag, which is then
                                ' copied to wall 1 so both stay in step.
                                DS.Staging(1).S(i).FlowNetIsCalculated = DS.Staging(0).S(i).FlowNetIsCalculated
                            Else
                                Calculate_WaterPressures(i, DS.Staging(0).Wres, DS.Staging(0).S(i), DS.Staging(0).S(i).Water, MyB, tempPROJinfo, MySoils, tempUserCode, DS, tempUseCustomLineMode, DS.Staging(0).MyWall, False,
                                                         MyScratch, P3)
                            End If

                        Catch ex As Exception

                        End Try

                    End If
                Next i
            End If

        End Sub

    End Class


End Module
