' Runs the pile-related steps of a design-section analysis, along with the Boolean checks that
' report when a feature is used while its enable switch is off. Per wall, AnalyzeLEMspecificWall
' sets up soil springs, applies soil changes, runs every stage and ends with the abutment pile
' analysis for that wall. Footing piles take two passes: the first clears and rebuilds the footing
' results by appending one entry per footing, and the SOE pass finds those entries by footing
' index, so it must come after. Abutment pile results are kept on each wall's RT_Wal. Pile results
' are later turned into vertical and lateral point loads that act on the wall.
Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculator

        ''' <summary>
        ''' Only the first support of type ISOLATED_PILES_OLD_WAY triggers the envelope calculation,
        ''' and Exit For stops the loop there. The support itself is not passed: only DS, P3 and the
        ''' two local arrays go to the calculator.
        ''' </summary>
        Public Shared Sub CalculateNonHelicalPileEnvelopes(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            If (DS.Supports.Count > 0) Then
                Dim oSup As Support
                For Each oSup In DS.Supports
                    If (oSup.Type = SupportTypes.ISOLATED_PILES_OLD_WAY) Then
                        Dim EnvMN_DL() As Double
                        Dim EnvMN_SEwL() As Double
                        Call PileAnalysisCalculator.CalculateNHsectionMNenvelopes(DS, EnvMN_DL, EnvMN_SEwL, P3)
                        Exit For
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns True only when finite elements are requested but ModMain.Enable_FEM is off. In
        ''' that case it also switches the section to conventional analysis as a side effect. In
        ''' every other case the result is never assigned, so the Boolean default False is returned.
        ''' </summary>
        Public Shared Function CheckFM(ByRef DS As DesignSection) As Boolean
            If (ModMain.Enable_FEM = False) Then
                If (DS.UseFE = True) Then
                    DS.UseConventional = True
                    DS.UseFE = False
                    CheckFM = True
                End If
            End If
        End Function
        ''' <summary>
        ''' Returns True when at least one wall uses an RT wall that carries piles while
        ''' ModMain.Enable_PILE_ABUTMENTS is off. Otherwise the unassigned result gives False.
        ''' </summary>
        Public Shared Function CheckABT(ByRef DS As DesignSection) As Boolean
            Dim nWalls As Integer = DS.GetNumberOfWalls()
            Dim i As Integer
            Dim MyCheck As Boolean = False
            ' The bound is inclusive, so walls 0 through nWalls are checked. Exit For stops at the
            ' first match, since one match decides the result.
            For i = 0 To nWalls
                If (DS.UseRT_Wall(i)) Then
                    If (DS.Staging(i).RT_Wal.Piles.Count > 0) Then
                        MyCheck = True
                        Exit For
                    End If
                End If
            Next
            If (MyCheck) Then
                If (ModMain.Enable_PILE_ABUTMENTS = False) Then
                    CheckABT = True
                End If
            End If
        End Function
        ''' <summary>
        ''' Same pattern as CheckABT, but it matches an RT wall with zero piles and is gated by
        ''' ModMain.Enable_RT_Wall.
        ''' </summary>
        Public Shared Function CheckGRV(ByRef DS As DesignSection) As Boolean
            Dim nWalls As Integer = DS.GetNumberOfWalls()
            Dim i As Integer
            Dim MyCheck As Boolean = False
            For i = 0 To nWalls
                If (DS.UseRT_Wall(i)) Then
                    If (DS.Staging(i).RT_Wal.Piles.Count = 0) Then
                        MyCheck = True
                        Exit For
                    End If
                End If
            Next
            If (MyCheck) Then
                If (ModMain.Enable_RT_Wall = False) Then
                    CheckGRV = True
                End If
            End If
        End Function
        ''' <summary>
        ''' Returns True when the quay module is needed but MOD_WavePressures.EnableQuayModule is
        ''' off. The need comes from either of two sources: an RT wall of GeneralType QUAY or
        ''' SHEET_PILE_QUAY, or any stage of any wall whose wave DesignMethod is above zero.
        ''' </summary>
        Public Shared Function CheckQuayModule(ByRef DS As DesignSection) As Boolean
            Dim nWalls As Integer = DS.GetNumberOfWalls()
            Dim i As Integer
            Dim MyCheck As Boolean = False
            For i = 0 To nWalls
                If (DS.UseRT_Wall(i)) Then
                    If (DS.Staging(i).RT_Wal.GeneralType = GeneralWalls.QUAY Or DS.Staging(i).RT_Wal.GeneralType = GeneralWalls.SHEET_PILE_QUAY) Then
                        MyCheck = True
                        Exit For
                    End If
                End If
            Next

            'check if new wave pressures are required
            Dim j As Integer
            Dim s As Integer
            ' This second scan runs even when the wall-type scan already set MyCheck. GoTo 158
            ' leaves both nested loops at once, where Exit For would leave only the inner one.
            For j = 0 To DS.GetNumberOfWalls()
                For s = 0 To DS.GetNumberOfStages()
                    ' Example: DesignMethod 0 on every stage leaves MyCheck as the wall-type scan
                    ' set it, while a value of 1 on any stage forces it to True.
                    If (DS.Staging(j).S(s).WaveSettings.DesignMethod > 0) Then
                        MyCheck = True
                        GoTo 158
                    End If
                Next
            Next
158:
            If (MyCheck) Then
                If (MOD_WavePressures.EnableQuayModule = False) Then
                    'can use free trial 
                    CheckQuayModule = True
                End If
            End If
        End Function
        ''' <summary>
        ''' Returns True when the 3D project holds any extruded structure and ModMain.Enable_HOLO is
        ''' off. DS is not read.
        ''' </summary>
        Public Shared Function CheckEXTR(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Boolean
            If (P3.ExtrudedStructures.Count > 0) Then
                If (ModMain.Enable_HOLO = False) Then
                    'can use free trial 
                    CheckEXTR = True
                End If
            End If
        End Function

        ''' <summary>
        ''' Runs the staged analysis of one wall, Windex, of the section. The order is fixed:
        ''' conventional water pressures and stresses, then spring strengths, then RT wall soil
        ''' placement, then user soil changes, then the at-rest setup and reset, then each stage,
        ''' and abutment piles last.
        ''' </summary>
        Public Shared Sub AnalyzeLEMspecificWall(ByRef DS As DesignSection, ByRef Windex As Integer, ByRef tempSoils() As Soil, _
                                      ByRef tempUserCode As General_SoilCode, ByRef nCurrentCode As Integer, ByRef DSindex As Integer, _
                                      ByRef tempInfo As ProjectInformation, ByRef TXT_Up As TextBox, ByRef TXT_Msg As TextBox, _
                                      ByRef PBAR As ProgressBar, ByRef PBARbase As Integer, ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, _
                                      ByRef P3 As Project3D_Deep)

            ' Water pressures and vertical stresses are computed only for the conventional route,
            ' while spring strengths below are set up in every case.
            If (DS.UseConventional = True) Then

                Call CalculateLEM_WaterPressuresAndVerticalStressesAllStages(DS.Staging(Windex).Wres, DS, DS.Staging(Windex).S, DS.Staging(Windex).Water, P3.Borings(DS.BoringIndex), _
                                                                             tempSoils, tempUserCode, DS.UseCustomLineMode, Windex, tempInfo, DS.Staging(Windex).MyWall, MyScratch, P3)

            End If
            Call SetUp_SoilSpringStrengths(P3.Borings(DS.BoringIndex), DS.Staging(Windex).Wres, DS.Staging(Windex).S, DS.Staging(Windex).Water, tempSoils, tempUserCode, DS, True, Windex, DS.UseCustomLineMode, True, DS.Staging(Windex).MyWall, MyScratch, P3.Borings, P3.Soils, P3.SPT_Records, P3.CPTlogs, P3)

            'after imported, apply specified soil property changes 
            'in critical P or YasS graphs 

            If (DS.Staging(Windex).MyWall.UseRT_Wall = True) Then
                ' For an RT wall, soil pressures are placed only for stage index 0, using the
                ' first stage entry S(0).
                Call Place_RT_Wal_SoilP(0, P3.Borings(DS.BoringIndex), DS.Staging(Windex).S(0), DS.Staging(Windex).MyWall, DS.Staging(Windex).RT_Wal, tempSoils, tempUserCode, DS.ProjectInfo.UnitSystem, DS, DS.UseCustomLineMode, P3)
            End If

            'if available check for code changes 
            Try
                ' Count - 1 >= 0 simply means the change list is not empty. The changes are
                ' applied after the springs and RT wall soil are set up, so they act on what those
                ' calls just produced.
                If (DS.Soil_Changes.Count - 1 >= 0) Then

                    Calc_Message = "Updating wall " & Windex & " change soil property commands"
                    If (MyScratch Is Nothing) = False Then
                        Call MyScratch.WriteMSG("    Updating right wall change soil property commands")
                    End If
                    Call Update_TXTbox(TXT_Up, Calc_Message)
                    Call MODIFY_WALLsprings_Change(Windex, DS.Staging(Windex).Wres, DS.Soil_Changes, DS.Staging(Windex).S, DS.ProjectInfo.UnitSystem, tempSoils, DS.ProjectInfo, P3.Soils)
                End If
            Catch ex As Exception
                ' A failure while applying the changes is written to the scratch log and shown in
                ' a message box, but it does not stop the analysis. The run continues with the
                ' springs as they stand.
                Calc_Message = "Wall " & Windex & " change soil property commands were not applied: " & ex.Message
                If (MyScratch Is Nothing) = False Then
                    Call MyScratch.WriteMSG("    " & Calc_Message)
                End If
                Call MsgBox(Calc_Message, MsgBoxStyle.Exclamation)
            End Try
            ' The at-rest setup and reset both take stage index 0 and run after the soil changes,
            ' so they see the changed springs.
            Call SetUp_SoilSprings_AtRest(0, DS.Staging(Windex).Wres)
            Call Reset_SoilSprings(0, DS.Staging(Windex).Wres)

            ' Stage indices run from 0 through GetNumberOfStages inclusive.
            For j As Integer = 0 To DS.GetNumberOfStages()

                If (DS.UseConventional = True) Then
                    If (MyScratch Is Nothing) = False Then
                        Call MyScratch.WriteMSG("    2.1.B." & j & " CONVENTIONAL ANALYSIS FOR WALL " & Windex & " (stage " & j & ") .", j, P3)
                    End If
                    ' The flag is cleared before each conventional stage calculation, so a value
                    ' left from an earlier run is not carried into this one.
                    DS.Staging(Windex).S(j).SpringIsCalculated = False
                    Call CalculateStage(j, DS.Staging(Windex).Wres, DS.Staging(Windex).S(j), DS.Supports, _
                                        DS.Staging(Windex).S(j).Water, P3.Borings(DS.BoringIndex), tempInfo, Windex, tempSoils, _
                                        tempUserCode, DS, TXT_Up, -1, DSindex, TXT_Msg, PBAR, PBARbase, DS.UseCustomLineMode, MyFRM, False, _
                                        DS.OptUseDistributionSurchargeApproachLEM, DS.Staging(Windex).MyWall, DS.GetWallSection(Windex, P3), MyScratch, P3)
                End If


                ' For stages with multiple codes, the entry for nCurrentCode is marked excluded
                ' under springs and included under conventional analysis. UseSprings is tested
                ' first, so it wins when both flags are set. When neither flag is set, the entry
                ' is left unchanged.
                If (DS.Staging(Windex).S(j).UseMultipleCodes = True) Then

                    If (DS.UseSprings = True) Then
                        DS.Staging(Windex).S(j).Mult_CodesIsIncluded(nCurrentCode) = False
                    ElseIf (DS.UseConventional = True) Then
                        DS.Staging(Windex).S(j).Mult_CodesIsIncluded(nCurrentCode) = True
                    End If
                End If

            Next

            ' Abutment piles are analysed once, after all stages of this wall have run.
            Call AnalysisAbutmentPiles(DS, DSindex, tempSoils, Windex, P3)

        End Sub

        ''' <summary>
        ''' Because the list is checked only after clearing, an empty list still wipes the old
        ''' results. Only footings with piles are analysed. The list index i is passed as FTindex,
        ''' which the SOE pass later uses to look up the result.
        ''' </summary>
        Public Shared Sub AnalyzeAllFootingsWithPiles(ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef F As List(Of Footing), _
                                                      ByRef MySoils() As Soil, ByRef P3 As Project3D_Deep)
            ' The results of an earlier run go first: the SOE pass finds a footing's first result.
            DS.Results.ClearFootings()
            If (F.Count = 0) Then Exit Sub
            Dim i As Integer
            For i = 0 To F.Count - 1
                If (F(i).Piles.Count > 0) Then
                    Call DeepCalculator.AnalyzeFootingsWithPiles(DS, DSindex, F(i), i, MySoils, P3)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Appends a footing result entry and analyses the footing's piles into that entry's
        ''' PileRes. FindexPile is the upper index of the pile list: for example, 3 piles give 2.
        ''' </summary>
        Public Shared Sub AnalyzeFootingsWithPiles(ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef F As Footing, ByRef FTindex As Integer, _
                                                   ByRef MySoils() As Soil, ByRef P3 As Project3D_Deep)
            If Not DS.FootingIsApplicableToDS(F) Then Exit Sub 'is not applcable 

            Dim FC As New FootingCalculator
            Dim FindexPile As Integer = F.Piles.Count - 1

            Call DS.Results.AddFooting(FindexPile, FTindex)

            ' The new entry is taken as the last item of FootPileRes, so entries line up with the
            ' order of the calls.
            Dim Findex As Integer = DS.Results.FootPileRes.Count - 1


            ' Findex is -1 only when FootPileRes is still empty after AddFooting. The last
            ' argument here is False, whereas the SOE pass passes
            ' DS.ConsiderSOEeffectOnFootingPiles in that place.
            If (Findex >= 0) Then
                Call FC.AnalyzeAllPiles(P3, F, DS.GetNumberOfStages(), DS.Results.FootPileRes(Findex).PileRes, DS, DSindex, MySoils, False)
            End If

        End Sub
        ''' <summary>
        ''' Second footing pass, run only for spring analysis. It reuses the entries created by
        ''' AnalyzeAllFootingsWithPiles, so it must run after that pass. Footings without piles are
        ''' skipped as before.
        ''' </summary>
        Public Shared Sub AnalyzeAllFootingsWithPilesForSOEimpact(ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef F As List(Of Footing), _
                                                      ByRef MySoils() As Soil, ByRef P3 As Project3D_Deep)
            If (DS.UseSprings = False) Then Exit Sub 'only considered for springs 
            If (F.Count = 0) Then Exit Sub
            Dim i As Integer
            For i = 0 To F.Count - 1
                If (F(i).Piles.Count > 0) Then
                    Call DeepCalculator.AnalyzeSOEimpactOnPiles(DS, DSindex, F(i), i, MySoils, P3)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Looks up the existing result by FTindex instead of appending a new one. If there are no
        ''' results, or none matches, it returns without analysing anything.
        ''' </summary>
        Public Shared Sub AnalyzeSOEimpactOnPiles(ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef F As Footing, ByRef FTindex As Integer, _
                                           ByRef MySoils() As Soil, ByRef P3 As Project3D_Deep)
            If Not DS.FootingIsApplicableToDS(F) Then Exit Sub 'is not applcable 

            Dim FC As New FootingCalculator
            Dim FindexPile As Integer = F.Piles.Count - 1

            If (DS.Results.FootPileRes.Count = 0) Then Exit Sub
            Dim Findex As Integer = DS.Results.GetFootingResultIndex(FTindex)

            If (Findex < 0) Then Exit Sub

            ' Writes into the same PileRes as the first pass, this time with
            ' DS.ConsiderSOEeffectOnFootingPiles as the last argument.
            Call FC.AnalyzeAllPiles(P3, F, DS.GetNumberOfStages(), DS.Results.FootPileRes(Findex).PileRes, DS, DSindex, MySoils, DS.ConsiderSOEeffectOnFootingPiles)

        End Sub

        ''' <summary>
        ''' For every wall, the stored pile results and P-Y response are cleared first, so walls
        ''' without an RT wall or without piles end up with Nothing. For RT walls with piles, a
        ''' push-over P-Y response over all stages is stored in PYresp, and PileRES is passed by
        ''' reference to the same call.
        ''' </summary>
        Public Shared Sub PreanalyzeAbutmentPiles(ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef MySoils() As Soil, ByRef P3 As Project3D_Deep)

            Dim i As Integer
            Dim nWalls As Integer = DS.GetNumberOfWalls
            For i = 0 To nWalls
                DS.Staging(i).RT_Wal.MyResults.PileRES = Nothing
                DS.Staging(i).RT_Wal.MyResults.PYresp = Nothing
                If (DS.Staging(i).MyWall.UseRT_Wall) Then
                    If (DS.Staging(i).RT_Wal.Piles.Count > 0) Then

                        Dim AC As New AbutmentPileCalculator
                        DS.Staging(i).RT_Wal.MyResults.PYresp = AC.ReturnPYresponseAbutmentPushOverAllStages(P3, DS.Staging(i).RT_Wal, DS.GetNumberOfStages, DS.Staging(i).RT_Wal.MyResults.PileRES, _
                                                                 DS, DSindex, MySoils, DS.Staging(i), False)

                    End If
                End If
            Next

        End Sub
        ''' <summary>
        ''' Uses the same guards as AnalysisAbutmentPiles, but runs AnalyzeAbutmentPilesRT for the
        ''' single wall Windex, using the PileRES and PYresp held on the RT wall. After that, the RT
        ''' wall's bearing pressures and safety factors are reset.
        ''' </summary>
        Public Shared Sub FinalAnalysisAbutmentPiles(ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef MySoils() As Soil, ByRef Windex As Integer, ByRef P3 As Project3D_Deep)
            Dim i As Integer = Windex
            If (DS.Staging(i).MyWall.UseRT_Wall) Then
                If (DS.Staging(i).RT_Wal.Piles.Count > 0) Then
                    Dim AC As New AbutmentPileCalculator
                    Call AC.AnalyzeAbutmentPilesRT(DS.Staging(i).RT_Wal, DS.Staging(i).RT_Wal.MyResults.PileRES, DS.Staging(i).RT_Wal.MyResults.PYresp, _
                                                   DS, DSindex, MySoils, DS.Staging(i), P3)

                    Call AC.ResetRTWallBearingPressuresAndSafetyFactors(DS.Staging(i).RT_Wal, DS.Staging(i))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Called at the end of AnalyzeLEMspecificWall. It runs the complete abutment pile analysis
        ''' for wall Windex and then resets the RT wall's bearing pressures and safety factors, in
        ''' that order.
        ''' </summary>
        Public Shared Sub AnalysisAbutmentPiles(ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef MySoils() As Soil, ByRef Windex As Integer, ByRef P3 As Project3D_Deep)
            Dim i As Integer = Windex
            If (DS.Staging(i).MyWall.UseRT_Wall) Then
                If (DS.Staging(i).RT_Wal.Piles.Count > 0) Then
                    Dim AC As New AbutmentPileCalculator
                    Call AC.AnalyzeAbutmentPilesComplete(DS.Staging(i).RT_Wal, DS.Staging(i).RT_Wal.MyResults.PileRES, DS.Staging(i).RT_Wal.MyResults.PYresp, _
                                                         DS, DSindex, MySoils, DS.Staging(i), P3)

                    Call AC.ResetRTWallBearingPressuresAndSafetyFactors(DS.Staging(i).RT_Wal, DS.Staging(i))
                End If
            End If
        End Sub


        ''' <summary>
        ''' Applies each abutment pile's results to the wall for stage MyN, first as vertical load
        ''' transfer and then as lateral shear transfer. PileRES(i) must exist for every pile index,
        ''' so the abutment results have to be computed beforehand.
        ''' </summary>
        Public Shared Sub CalculateAbutmentPileEffectsOnWall(ByRef R As RT_Wall, ByRef ST As Stage, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, _
                                                             ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, _
                                                             ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef MyFTindex As Integer, _
                                                             ByRef Windex As Integer, ByRef MySoils() As Soil, ByRef MyWres As WallResults, _
                                                             ByRef MyWi As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            If (R.Piles.Count = 0) Then Exit Sub
            Dim i As Integer
            For i = 0 To R.Piles.Count - 1
                Call CalculatePileEffectOnWall(MyWres, ST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, _
                                               Windex, MySoils, MyWi, _
                                               R.MyResults.PileRES(i), MyN, R.Piles(i).Pile, MyScratch, P3)

                Call CalculateLateralPileEffectOnWall(MyWres, ST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, _
                               Windex, MySoils, MyWi, _
                               R.MyResults.PileRES(i), MyN, R.Piles(i).Pile, P3)
            Next

        End Sub


        ''' <summary>
        ''' Turns the axial load shed along one pile into point loads on the wall. Each load becomes
        ''' a temporary surface footing that is active only in stage MyN, with a square width equal
        ''' to the square root of the shaft or tip area. Its stresses on the wall come from
        ''' Calculate_FootingStressesOnWallNoPiles.
        ''' </summary>
        Public Shared Sub CalculatePileEffectOnWall(ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, _
                                                    ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef Windex As Integer, ByRef MySoils() As Soil, ByRef MyWi As WallInstance, ByRef RES As HelicalPileResults, _
                                                    ByRef MyNpile As Integer, ByRef MyPile As Helical_Pile, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)

            ' Inactive piles contribute nothing.
            If (RES.IsActive(MyNpile) = False) Then Exit Sub 'not to be considered 
            Dim SPEFFECT As Double       'horizontal/Vertical stress internal effect 'if single pile exists vs WALL 
            Dim POINTLOAD As Double      'internal point load vs PILE (or surface load) 
            Dim MysoilIndex As Integer   'general soil index to cut for Base and Polygon 
            Dim tempfooting As Footing
            Dim myDZ As Double
            Dim Dperiphery As Double
            Dim ShaftArea As Double
            Dim equivalentWidth As Double
            Dim NumP As Integer 'number of loading points to output vertical stress 
            Dim StressAtPoint As Double

            Dim MyVect As Double() = RES.StressPoints(MyNpile).Z
            ' The loop starts at 1 because each step compares a stress point with the previous
            ' one.
            Dim iLast As Double = MyVect.GetUpperBound(0)
            Dim i As Integer
            For i = 1 To iLast
                POINTLOAD = 0
                ' Example: Paxial of 100 at i-1 and 80 at i gives a point load of 20. If Paxial
                ' instead rose to 120, the drop of -20 is skipped unless i is the last point.
                POINTLOAD = RES.StressPoints(MyNpile).PYpileRES(i - 1).Paxial - RES.StressPoints(MyNpile).PYpileRES(i).Paxial
                If (POINTLOAD >= 0 Or i = iLast) Then
                    'calculate only downward response 

                    tempfooting = New Footing(False)
                    Call tempfooting.RedimStages(MyN, False)
                    tempfooting.IsActive(MyN) = True 'activate the footing only for the specified stage 
                    tempfooting.x = RES.StressPoints(MyNpile).X(i)
                    tempfooting.z(MyN) = RES.StressPoints(MyNpile).Z(i)
                    tempfooting.IsSurface = True
                    tempfooting.Dx = 0.5 'does not really matter for point load
                    tempfooting.Dy = 0.5 'does not really matter for point load
                    tempfooting.ElasticityEquation = 0 'point load solution 
                    ' The shaft diameter comes from the periphery: PER 0.942 gives D = 0.3 and an
                    ' area of about 0.0707, so the equivalent width is about 0.266.
                    Dperiphery = RES.StressPoints(MyNpile).PER(i)
                    Dim Dshaft As Double = Dperiphery / Math.PI
                    ShaftArea = (Math.PI / 4) * Dshaft ^ 2
                    ' At the last point, the tip plate area Ah and the whole axial force at the
                    ' previous point replace the shaft drop and shaft area.
                    If (i = iLast) Then
                        ShaftArea = RES.MyTipPlate.Ah
                        POINTLOAD = RES.StressPoints(MyNpile).PYpileRES(i - 1).Paxial
                    End If
                    equivalentWidth = Math.Sqrt(ShaftArea)
                    tempfooting.Bx = equivalentWidth
                    tempfooting.By = equivalentWidth
                    tempfooting.y = MyPile.Y
                    tempfooting.P(MyN) = POINTLOAD
                    tempfooting.Name = "At EL." & Math.Round(tempfooting.z(MyN), 4) & " with load " & Math.Round(POINTLOAD, 5) & " and Bx=" & Math.Round(equivalentWidth, 4) & ", pile " & MyNpile


                    ' i is passed as the point index, and False as a fixed flag.
                    Call Calculate_FootingStressesOnWallNoPiles(tempfooting, MyW, ST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_Side, _
                                                                UseStandardFactorB, StandardFactor, i, Windex, MySoils, MyWi, False, MyScratch, P3)

                End If
            Next
        End Sub
        ''' <summary>
        ''' Turns the change in lateral shear along one pile into horizontal point loads on the wall
        ''' for stage MyN. The reference level zLev is the pile's surface point from FindIsurPile.
        ''' When that index is negative, the general ground surface at the pile's X is used instead.
        ''' </summary>
        Public Shared Sub CalculateLateralPileEffectOnWall(ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, _
                                                      ByRef EchoString As String, ByRef DR_Side As Integer, _
                                                      ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, _
                                                      ByRef Windex As Integer, ByRef MySoils() As Soil, ByRef MyWi As WallInstance, _
                                                      ByRef RES As HelicalPileResults, ByRef MyNpile As Integer, ByRef MyPile As Helical_Pile, ByRef P3 As Project3D_Deep)


            If (RES.IsActive(MyNpile) = False) Then Exit Sub 'not to be considered 
            Dim MyVect As Double() = RES.StressPoints(MyNpile).Z
            Dim iLast As Double = MyVect.GetUpperBound(0)
            Dim i As Integer
            Dim FindexSur As Integer = FootingCalculator.FindIsurPile(RES, MyNpile)
            Dim zLev As Double
            If (FindexSur >= 0) Then
                zLev = RES.StressPoints(MyNpile).Z(FindexSur)
            Else
                zLev = Y_SurfaceGeneral(MyN, MyPile.X, DS, P3)
            End If
            ' Vtop starts at the shear at point 0 and moves down only at points with positive
            ' effective stress. The change at a point therefore spans back to the last point that
            ' was counted.
            Dim Vtop As Double = RES.StressPoints(MyNpile).PYpileRES(0).VBOT
            Dim Vbot As Double
            Dim Vperp As Double
            Dim Alpha As Double = 0
            Dim LoadX As Double
            Dim LoadY As Double
            Dim DX As Double = 1

            For i = 1 To iLast
                ' Points with SVeff of 0 or below are skipped entirely, so their shear change is
                ' folded into the next counted point.
                If (RES.StressPoints(MyNpile).SVeff(i) > 0) Then 'no point for negative water pressures 
                    Vbot = RES.StressPoints(MyNpile).PYpileRES(i).VBOT
                    ' Example: Vtop of 10 and Vbot of 4 give Vperp = -6. Equal shears give 0, and
                    ' no load is applied.
                    Vperp = -(Vtop - Vbot)
                    If (Vperp <> 0) Then
                        ' The load is placed at the shaft face, offset by half the shaft diameter
                        ' times ConvDX. For example, X of 2.0 with D_Shaft 0.3 and ConvDX 1 gives
                        ' 2.15.
                        Dim X As Double = RES.StressPoints(MyNpile).X(i) + RES.StressPoints(MyNpile).D_Shaft(i) * DS.ProjectInfo.ConvDX / 2
                        Dim Y As Double = MyPile.Y
                        Dim Z As Double = RES.StressPoints(MyNpile).Z(i)
                        ' Alpha stays 0, so LoadX equals Vperp and LoadY is zero.
                        LoadX = Vperp * Math.Cos(Alpha)
                        LoadY = Vperp * Math.Sin(Alpha)

                        ' DX is fixed at 1, and False is passed as a fixed flag.
                        Calculate_HorPointLoad_Sx_Wall(LoadX, LoadY, zLev, X, Y, Z, MyN, ST, MyW, False, DS, DX)
                    End If
                    ' Vtop advances after every counted point, whether or not a load was applied
                    ' there.
                    Vtop = Vbot
                End If
            Next

        End Sub


    End Class

End Module
