' Estimates soil parameters from SPT blow counts, averages them per soil layer, and starts the
' design-section and wall toe-embedment optimizations. EstimateSoilFromSPT does the core work: it
' wraps one blow count in a three-point SPT record at a depth, computes vertical effective stress
' there, and sets friction, undrained strength, OCR and stiffness according to the Soil_Equations
' switches. The layer routines call it for every SPT point whose depth lies inside a layer's
' elevation range. SetAverageSoilFromList then combines those point soils into one soil shifted by
' their spread. Depth is always surface elevation minus elevation, so layer tops map to smaller
' depths than layer bottoms.
Partial Module MOD_DeepCommandCenter

    Partial Public Class DeepCommandCenters

        ''' <summary>
        ''' Works on the section returned by GetMyDSparent, not on DSindex directly. After a Yes
        ''' answer, the redesign appends to MyResultsText, which is then written to a per-section
        ''' text file and opened in Notepad.
        ''' </summary>
        Public Sub OptimizeDesignSections(ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef P3 As Project3D_Deep)

            Dim myDsParent As Integer = GetMyDSparent(DS, DSindex)

            Dim MsgTitle As String = lstr(5221)
            Dim MsgString As String = lstr(5000)

            Dim MyResultsText As String = lstr(5222) & myDsParent & lstr(5223) & P3.DesignSections(myDsParent).Name & vbCrLf
            If MsgBox(MsgTitle, MsgBoxStyle.YesNo, MsgString) = MsgBoxResult.Yes Then
                Redesign_DesignSection_All(DS(myDsParent), DS(myDsParent).DEEP_RED, myDsParent, MyResultsText, P3)
                ' FileOpen raises an error if file number 195 is still open, so the number is
                ' closed first. OpenMode.Output then truncates any earlier results file for the
                ' same section.
                FileClose(195)
                Dim resultsFolder As String = GetDeepEXDocumentsFolder()
                ' The section index is part of the file name, so each parent section has its own
                ' results file in the temporary folder, and each run overwrites it.
                resultsFolder = resultsFolder & "\" & TemporaryFilesDirectory & "OptimizationResults_" & myDsParent & ".TXT"
                FileOpen(195, resultsFolder, OpenMode.Output)
                PrintLine(195, MyResultsText)
                FileClose(195)
                Dim p As New Process
                p.StartInfo = New ProcessStartInfo("notepad.exe", resultsFolder)
                p.Start()
            End If

        End Sub
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Public Sub HandleOptimizeWallEmbedment(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef P3 As Project3D_Deep)

            ' Reason act 7 selects wall 0 and act 8 selects wall 1. If both are present, 8 wins
            ' because it is tested last. If neither is present, the value stays at -1 and Math.Max
            ' turns it into 0, so wall 0 is the default.
            Dim WallIndex As Integer = -1
            If MyVC.MyReasonActs.Contains(7) Then WallIndex = 0
            If MyVC.MyReasonActs.Contains(8) Then WallIndex = 1
            WallIndex = Math.Max(WallIndex, 0)

            Dim MyScratch As New ScratchWriter
            ' The scratch file is started with DSindex before the optimizer runs and closed after
            ' it returns, so everything the optimizer writes through MyScratch goes into that one
            ' file.
            MyScratch.StartFile(DSindex)

            OptimizeWallEmbedment(DS(DSindex), WallIndex, DSindex, MyScratch, P3)

            MyScratch.CloseFile()

        End Sub
        '''''''''''''''''''''''''''''''''
        Public Sub OptimizeWallEmbedment(ByRef DS As DesignSection, ByRef wINDEX As Integer, ByRef DSindex As Integer, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            ' Only sections using the conventional method are optimized; any other section returns
            ' with nothing changed.
            If Not DS.UseConventional Then Exit Sub
            Dim DCals As New DeepCalculationManager

            Dim MyInd As Integer = 0

            Dim n As Integer = DS.GetNumberOfWalls()

            Dim tWallIndex As Integer = -1

            ' In VB, Dim a(N) creates N+1 slots (0..N), so there is one entry per stage plus one;
            ' every entry starts at -1 before being handed to the optimizer.
            Dim tStageIndex(DS.GetNumberOfStages()) As Integer
            For i As Integer = 0 To tStageIndex.GetUpperBound(0) Step 1
                tStageIndex(i) = -1
            Next

            ' Each project soil goes through CopyTo into a fresh Soil, and this array, not
            ' P3.Soils, is what the optimizer receives in both of its soil parameters.
            Dim Soils_Initial(P3.Soils.GetUpperBound(0)) As Soil
            For iSL As Integer = 0 To P3.Soils.GetUpperBound(0) Step 1
                Soils_Initial(iSL) = New Soil
                P3.Soils(iSL).CopyTo(Soils_Initial(iSL))
            Next

            Dim SoilIndex As Integer = 0
            Dim mySC As New General_SoilCode
            Reset_SoilCode(mySC)
            ' These two text boxes and the progress bar are created here and are not added to any
            ' form in this method; they exist only as arguments for Optimize_ToeEmbedment.
            Dim DSboxSl As New TextBox
            Dim DSboxMESG As New TextBox
            Dim ProgDS As New ProgressBar
            With DCals
                .Optimize_ToeEmbedment(P3.Borings(DS.BoringIndex), DS.DEEP_RED, wINDEX, Soils_Initial, mySC, DS, DSboxSl, tWallIndex, DSindex, DSboxMESG, ProgDS, MyInd, DS.UseCustomLineMode, Nothing, tStageIndex, Soils_Initial, MyScratch, P3)
            End With


        End Sub
        '''''''''''''''''
        Public Function EstimateSoilFromSPT(ByRef DS As DesignSection, ByRef B As Boring, ByRef SoilType As Integer, ByRef SL_EQ As Soil_Equations, ByRef SPTval As Double, ByRef MyEL As Double, ByRef SOILinit As Soil, ByRef MySoils() As Soil, ByRef Slabs() As ConcreteSection, ByRef P3 As Project3D_Deep) As Soil

            Dim mySL As New Soil
            mySL.SoilType = SoilType

            ' Depth is measured from the top of the boring's first layer (MyLayers(1).EL).
            ' EstimateSoilFrictionFromSPT instead measures it from the general ground surface at
            ' MyX.
            Dim myZ As Double = B.MyLayers(1).EL - MyEL
            SOILinit.CopyTo(mySL)
            mySL.Model = 1

            Dim mySC As New General_SoilCode
            Reset_SoilCode(mySC)

            Dim mySPT As New SPT_Record

            ' ReDim DP(2) gives three points at myZ−0.5, myZ and myZ+0.5, all with the same blow
            ' count. For myZ = 4 they are 3.5, 4 and 4.5, so any reading of the record around the
            ' target depth sees a constant SPT value.
            ReDim mySPT.DP(2)
            mySPT.DP(0).Z = myZ - 0.5
            mySPT.DP(1).Z = myZ
            mySPT.DP(2).Z = myZ + 0.5
            mySPT.DP(0).SPT = SPTval
            mySPT.DP(1).SPT = SPTval
            mySPT.DP(2).SPT = SPTval
            Dim yS_waterTable, dh1, sigVert_EFF As Double
            yS_waterTable = Water_EL(0, B.X, DS)
            ' dh1 is the water head above MyEL times the stage-0 water unit weight and ConvG. It
            ' is zero when MyEL is at or above the water table; for example, water at 10 and MyEL
            ' at 7 gives 3·g·ConvG.
            dh1 = Math.Max(yS_waterTable - MyEL, 0) * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG

            ' Effective vertical stress at MyEL and the boring's X for stage 0. It feeds every SPT
            ' correlation below, so the friction, Su and OCR estimates all depend on it.
            sigVert_EFF = SVE(Slabs, 0, B.X, MyEL, yS_waterTable, dh1, B, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, mySC, , P3)

            ' Friction is recomputed only when an equation selector above zero is set; otherwise
            ' FR keeps the value copied from SOILinit.
            If (SL_EQ.SoilFrictionSPT_Equation > 0) Then
                Dim myXML As New MyXML_Result
                mySL.FR = mySPT.SetFrictionAtElevation(myZ, mySL, sigVert_EFF, mySC, SL_EQ.SoilFrictionSPT_Equation, False, DS.ProjectInfo, myXML)
            End If
            If (SL_EQ.EstimateSu_FromSPT) Then
                If ((SoilType = 1)) Then
                    Dim myXML As New MyXML_Result
                    mySL.SoilType = 1
                    ' Su is only estimated for soil type 1, and the returned value is divided by
                    ' ConvC before being stored.
                    mySL.Su = mySPT.SetUndrainedStrengthAtElevation(myZ, mySL, sigVert_EFF, mySC, myXML, DS.ProjectInfo) / DS.ProjectInfo.ConvC
                    Dim IcSPT As Double = mySPT.PlasticityIndexClaySPT(SPTval)
                    mySL.FRcv = Math.Round(MODsoils.Soil_EST_FRcvClays(IcSPT), 1)
                    ' FRpeak = atan(tan(FRcv)/1.5), in degrees, rounded to 0.1. For example, FRcv
                    ' 30 gives tan 0.5774, divided by 1.5 is 0.3849, and atan gives 21.1.
                    mySL.FRpeak = Math.Round(Math.Atan(Math.Tan(mySL.FRcv * Math.PI / 180) / 1.5) * 180 / Math.PI, 1)
                End If

            End If

            If (SL_EQ.EstimateKoOCR_FromSPT) Then
                ' OCR is estimated only for soil types 0, 2 and 3, using the effective stress
                ' computed above.
                If ((SoilType = 0 Or SoilType = 3 Or SoilType = 2)) Then
                    Dim myXML As New MyXML_Result
                    Dim tSVEp As Double
                    mySL.OCR = mySPT.SetOCRatElevation(myZ, mySL, sigVert_EFF, tSVEp, sigVert_EFF, P3.GeneralInfo)
                    Dim Ko As Double = MODsoils.Ko_MayneKullhawy_1982_Sands(mySL.OCR, mySL.FR)
                End If
            End If

            If (SL_EQ.EstimateE_FromSPT) Then
                ' EstimateSoilE_GTfromSPT always resets OCR to 1. The OCR estimated above is
                ' therefore saved here and restored afterwards, but only when that estimate was
                ' actually made for types 0, 2 or 3.
                Dim tOCR As Double = mySL.OCR
                EstimateSoilE_GTfromSPT(mySL, SPTval, DS.ProjectInfo.UnitSystem)
                If (SL_EQ.EstimateKoOCR_FromSPT And (SoilType = 0 Or SoilType = 3 Or SoilType = 2)) Then mySL.OCR = tOCR
            End If

            Return mySL

        End Function
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Public Function EstimateSoilFrictionFromSPT(ByRef DS As DesignSection, ByRef B As Boring, ByRef SoilType As Integer, ByRef SL_EQ As Soil_Equations, ByRef SPTval As Double, ByRef MyEL As Double, ByRef SOILinit As Soil, ByRef MySoils() As Soil, ByRef MyX As Double, ByRef IsRad As Boolean, ByRef Slabs() As ConcreteSection, ByRef P3 As Project3D_Deep) As Double

            Dim mySL As New Soil
            mySL.SoilType = SoilType

            Dim myZ As Double = Y_SurfaceGeneral(0, MyX, DS, P3) - MyEL

            SOILinit.CopyTo(mySL)

            ' At or above the ground surface the depth is zero or negative, so the friction copied
            ' from SOILinit is returned without any SPT correlation.
            If (myZ <= 0) Then
                Return mySL.FR
            End If

            mySL.Model = 1

            Dim mySC As New General_SoilCode
            Reset_SoilCode(mySC)

            Dim mySPT As New SPT_Record
            ReDim mySPT.DP(2)
            mySPT.DP(0).Z = myZ - 0.5
            mySPT.DP(1).Z = myZ
            mySPT.DP(2).Z = myZ + 0.5
            mySPT.DP(0).SPT = SPTval
            mySPT.DP(1).SPT = SPTval
            mySPT.DP(2).SPT = SPTval
            Dim yS_waterTable, dh1, sigVert_EFF As Double
            yS_waterTable = Water_EL(0, MyX, DS)
            dh1 = Math.Max(yS_waterTable - MyEL, 0) * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG

            sigVert_EFF = SVE(Slabs, 0, MyX, MyEL, yS_waterTable, dh1, B, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, mySC, , P3)

            If (SL_EQ.SoilFrictionSPT_Equation > 0) Then
                Dim myXML As New MyXML_Result
                ' IsRad is passed through from the caller here, whereas EstimateSoilFromSPT always
                ' passes False.
                mySL.FR = mySPT.SetFrictionAtElevation(myZ, mySL, sigVert_EFF, mySC, SL_EQ.SoilFrictionSPT_Equation, IsRad, DS.ProjectInfo, myXML)
            End If

            Return mySL.FR

        End Function
        Public Sub EstimateSoilE_GTfromSPT(ByRef SL As Soil, ByRef nSPT As Double, UnitSystem As Integer)

            Dim myUnitSystem As Integer = UnitSystem
            ' Each soil type passes its own second argument to the Randolph E estimate (0.4, 0.35,
            ' 0.45, 0.5) and its own type code to the unit-weight estimate (0, 0, 1, 2). Only type
            ' 2 also gets cohesion, set to one tenth of its SPT Su estimate. In every case gd is
            ' set equal to gt.
            Select Case (SL.SoilType)
                Case 0 'Sand
                    SL.E = Soil_EST_E_RandolphNSPT(nSPT, 0.4, myUnitSystem)
                    SL.gt = Soil_EST_GT_Nspt(nSPT, 0, myUnitSystem)
                    SL.gd = SL.gt
                Case 3 'Gravels
                    SL.E = Soil_EST_E_RandolphNSPT(nSPT, 0.35, myUnitSystem)
                    SL.gt = Soil_EST_GT_Nspt(nSPT, 0, myUnitSystem)
                    SL.gd = SL.gt
                Case 2 'Intermediate
                    SL.c = Soil_EST_Su_Nspt(nSPT, myUnitSystem) * 0.1
                    SL.E = Soil_EST_E_RandolphNSPT(nSPT, 0.45, myUnitSystem)
                    SL.gt = Soil_EST_GT_Nspt(nSPT, 1, myUnitSystem)
                    SL.gd = SL.gt
                Case 1 'Clay
                    SL.E = Soil_EST_E_RandolphNSPT(nSPT, 0.5, myUnitSystem)
                    SL.gt = Soil_EST_GT_Nspt(nSPT, 2, myUnitSystem)
                    SL.gd = SL.gt
            End Select
            ' These two resets apply to every soil type, including types the Select does not
            ' match. EstimateSoilFromSPT calls this after its OCR estimate and keeps that OCR
            ' when both options are on.
            SL.rEur = 3.0
            SL.OCR = 1.0

        End Sub
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Public Function EstimateSoilLayerFromSPT(ByRef MySLinitial As Soil, ByRef EL1 As Double, ByRef EL2 As Double, ByRef SPT_REC As SPT_Record, ByRef DS As DesignSection, ByRef B As Boring, ByRef SoilType As Integer, ByRef SL_EQ As Soil_Equations, ByRef MySoils() As Soil, ByRef Slabs() As ConcreteSection, ByRef P3 As Project3D_Deep) As Soil

            ' The layer spans elevations EL1 (top) down to EL2, which become depths yS−EL1 ≤ Z <
            ' yS−EL2. With yS 100, EL1 95 and EL2 90, only points with 5 ≤ Z < 10 are used, and Z
            ' = 10 belongs to the next layer. With no matching points, the result is an unchanged
            ' copy of MySLinitial.
            Dim mySL As New Soil
            MySLinitial.CopyTo(mySL)
            Dim myList As New List(Of Soil)
            Dim yS As Double = Y_SurfaceGeneral(0, B.X, DS, P3)

            For iSPT As Integer = 0 To SPT_REC.DP.GetUpperBound(0) Step 1
                If ((SPT_REC.DP(iSPT).Z >= yS - EL1) And (SPT_REC.DP(iSPT).Z < (yS - EL2))) Then
                    Dim aSL As New Soil
                    ' The point's depth is turned back into an elevation (yS − Z) because
                    ' EstimateSoilFromSPT expects an elevation.
                    aSL = EstimateSoilFromSPT(DS, B, SoilType, SL_EQ, SPT_REC.DP(iSPT).SPT, yS - SPT_REC.DP(iSPT).Z, MySLinitial, MySoils, Slabs, P3)
                    myList.Add(aSL)
                End If
            Next

            If (myList.Count > 0) Then
                mySL = SetAverageSoilFromList(myList, SL_EQ, SoilType, MySLinitial)
            End If

            Return mySL

        End Function
        Public Function SetAverageSoilFromList(ByRef SL As List(Of Soil), ByRef SL_EQ As Soil_Equations, ByRef SOILTYPE As Integer, ByRef SOILINIT As Soil) As Soil

            ' With an empty list, a copy of SOILINIT is returned. Otherwise every property starts
            ' from the mean of the list, and FR, c, E (and Su for clay) are then moved by
            ' xAtCumulativeDensityFunction using that mean, their standard deviation and zp; gd
            ' and gt stay at the mean.
            Dim mySL As New Soil
            SOILINIT.CopyTo(mySL)

            If (SL.Count > 0) Then
                Dim n As Integer = SL.Count - 1
                Dim tEarr(n) As Double
                Dim tFRarr(n) As Double
                Dim tSuarr(n) As Double
                Dim tcarr(n) As Double
                Dim tgarr(n) As Double
                Dim TgTarr(n) As Double
                For i As Integer = 0 To SL.Count - 1 Step 1
                    tEarr(i) = SL(i).E
                    tFRarr(i) = SL(i).FR
                    tcarr(i) = SL(i).c
                    tSuarr(i) = SL(i).Su
                    tgarr(i) = SL(i).gd
                    TgTarr(i) = SL(i).gt
                Next
                mySL.FR = MOD_Statistics.GetAverage(tFRarr)
                mySL.c = MOD_Statistics.GetAverage(tcarr)
                mySL.Su = MOD_Statistics.GetAverage(tSuarr)
                mySL.E = MOD_Statistics.GetAverage(tEarr)
                mySL.gd = MOD_Statistics.GetAverage(tgarr)
                mySL.gt = MOD_Statistics.GetAverage(TgTarr)

                Dim devE As Double = MOD_Statistics.GetStandardDeviation(tEarr)
                Dim devFR As Double = MOD_Statistics.GetStandardDeviation(tFRarr)
                Dim devc As Double = MOD_Statistics.GetStandardDeviation(tcarr)
                Dim devSu As Double = MOD_Statistics.GetStandardDeviation(tSuarr)
                Dim devG As Double = MOD_Statistics.GetStandardDeviation(tgarr)
                Dim devGT As Double = MOD_Statistics.GetStandardDeviation(TgTarr)

                ' RANGE_PERCENT is a percentage, so 20 becomes zp = 0.2 for the cumulative-density
                ' lookup.
                Dim zp As Double = SL_EQ.RANGE_PERCENT / 100.0
                mySL.FR = MOD_Statistics.xAtCumulativeDensityFunction(mySL.FR, devFR, zp)
                ' Negative friction, cohesion and stiffness are floored at zero after the shift.
                mySL.FR = Math.Max(mySL.FR, 0)
                mySL.c = MOD_Statistics.xAtCumulativeDensityFunction(mySL.c, devc, zp)
                mySL.c = Math.Max(mySL.c, 0)
                If (SOILTYPE = 1) Then
                    Dim avgSu As Double = mySL.Su
                    mySL.Su = MOD_Statistics.xAtCumulativeDensityFunction(mySL.Su, devSu, zp)
                    ' Su is floored at a third of its mean. For a mean of 60, a shifted value of
                    ' 15 is raised to 20. Non-clay soils keep the plain mean Su.
                    mySL.Su = Math.Max(mySL.Su, avgSu / 3)
                End If
                mySL.E = MOD_Statistics.xAtCumulativeDensityFunction(mySL.E, devE, zp)
                mySL.E = Math.Max(mySL.E, 0)
            End If
            Return mySL
        End Function
        Public Sub SetBoringAndAverageSoilsSPT(ByRef DS As DesignSection, ByRef B_in As Boring, ByRef B_out As Boring, ByRef SPT_REC As SPT_Record, ByRef MySoilsIn() As Soil, ByRef MySoilsOut() As Soil, ByRef Slabs() As ConcreteSection, ByRef P3 As Project3D_Deep)
            Dim BottomElevation As Double = DS.ProjectInfo.Bottom
            ' B_out is built from B_in so that each of its layers can get its own soil in
            ' MySoilsOut. The stress inputs still use B_in and MySoilsIn.
            B_out = B_in.SetBoringWithIndependentLayers(MySoilsIn, MySoilsOut)
            Dim tDc As New DeepCommandCenters
            Dim MaxNLayers As Integer = B_out.Nlayers()
            ' Layers are numbered from 1. Each layer runs from its own elevation to the next
            ' layer's elevation, and the last one runs down to the project bottom elevation.
            For i As Integer = 1 To MaxNLayers Step 1
                Dim EL1 As Double = B_out.MyLayers(i).EL
                Dim EL2 As Double
                If (i < MaxNLayers) Then
                    EL2 = B_out.MyLayers(i + 1).EL
                Else
                    EL2 = BottomElevation
                End If
                ' The estimate replaces the MySoilsOut entry at the layer's LayerIndx, so a later
                ' layer sharing that index would start from, and overwrite, the earlier result.
                MySoilsOut(B_out.MyLayers(i).LayerIndx) = tDc.EstimateSoilLayerFromSPT(MySoilsOut(B_out.MyLayers(i).LayerIndx), EL1, EL2, SPT_REC, DS, B_in, MySoilsOut(B_out.MyLayers(i).LayerIndx).SoilType, DS.Soil_Equation, MySoilsIn, Slabs, P3)
            Next
        End Sub
        Public Sub EstimateSoilsForLayersFromSPT(ByRef B As Boring, ByRef DS As DesignSection, ByRef MySoils() As Soil, ByRef SPT_REC As SPT_Record, ByRef SL_EQ As Soil_Equations, ByRef Slabs() As ConcreteSection, ByRef p3 As Project3D_Deep)

            ' Unlike SetBoringAndAverageSoilsSPT, this pools points from every layer of B that
            ' uses the same soil index and averages them into one soil for that index.
            Dim mySLtypes As New List(Of Integer)
            Dim BottomElevation As Double = DS.ProjectInfo.Bottom

            B.AddSoilTypesToSoilList(mySLtypes)
            Dim yS As Double = Y_SurfaceGeneral(0, B.X, DS, p3)

            For i As Integer = 0 To mySLtypes.Count - 1 Step 1
                Dim SL As New List(Of Soil)
                For iLayer As Integer = 1 To B.Nlayers() Step 1
                    If (B.MyLayers(iLayer).LayerIndx = mySLtypes(i)) Then
                        ' Each matching layer appends its own points to SL, so the average covers
                        ' all of that soil's layers in the boring.
                        AddSPTsoilsToList(SL, B, DS, yS, iLayer, MySoils, mySLtypes(i), SL_EQ, BottomElevation, SPT_REC, Slabs, p3)
                    End If
                Next
                If (SL.Count > 0) Then
                    MySoils(mySLtypes(i)) = SetAverageSoilFromList(SL, SL_EQ, MySoils(mySLtypes(i)).SoilType, MySoils(mySLtypes(i)))
                End If
            Next

        End Sub
        Public Sub AddSPTsoilsToList(ByRef SL As List(Of Soil), ByRef B As Boring, ByRef DS As DesignSection, ByRef yS1 As Double, ByRef iL As Integer, ByRef MySoils() As Soil, ByRef MySLindx As Integer, ByRef SL_EQ As Soil_Equations, ByRef BOTel As Double, ByRef SPT_REC As SPT_Record, ByRef Slabs() As ConcreteSection, ByRef P3 As Project3D_Deep)

            ' The layer's depth window matches EstimateSoilLayerFromSPT: from this layer's
            ' elevation to the next layer's, or to BOTel for the last layer.
            Dim EL1 As Double = B.MyLayers(iL).EL
            Dim EL2 As Double

            If (iL < B.Nlayers()) Then
                EL2 = B.MyLayers(iL + 1).EL
            Else
                EL2 = BOTel
            End If

            ' Points are only appended, never cleared, so callers can collect points across
            ' several layers and SPT records before averaging.
            For iSPT As Integer = 0 To SPT_REC.DP.GetUpperBound(0) Step 1
                If ((SPT_REC.DP(iSPT).Z >= yS1 - EL1) And (SPT_REC.DP(iSPT).Z < (yS1 - EL2))) Then
                    Dim aSL As New Soil
                    aSL = EstimateSoilFromSPT(DS, B, MySoils(MySLindx).SoilType, SL_EQ, SPT_REC.DP(iSPT).SPT, yS1 - SPT_REC.DP(iSPT).Z, MySoils(MySLindx), MySoils, Slabs, P3)
                    SL.Add(aSL)
                End If
            Next

        End Sub
        Public Sub EstimateSoilLayersFromSPT_AllDS(ByRef DS() As DesignSection, ByRef B As List(Of Boring), ByRef SPT_REC As List(Of SPT_Record), ByRef SL_EQ As Soil_Equations, ByRef MySoils() As Soil, ByRef P3 As Project3D_Deep)

            ' Without SPT records there is nothing to estimate, so the soils are left untouched.
            If (SPT_REC Is Nothing) Then Exit Sub
            If (SPT_REC.Count = 0) Then Exit Sub

            Dim mySLtypes As New List(Of Integer)
            ' Soil indexes are gathered only from the borings of sections that are not linked and
            ' have an SPT record assigned.
            For iR As Integer = 0 To DS.GetUpperBound(0) Step 1
                If (Not DS(iR).LinkToDesignSection) Then
                    If (DS(iR).SPTindex >= 0) Then
                        P3.Borings(DS(iR).BoringIndex).AddSoilTypesToSoilList(mySLtypes)
                    End If
                End If
            Next
            If mySLtypes.Count = 0 Then Exit Sub
            For i As Integer = 0 To mySLtypes.Count - 1 Step 1
                Dim SL As New List(Of Soil)
                ' For each record, the first unlinked section whose SPTindex equals the record's
                ' position supplies the boring, surface and bottom elevation. A record with no
                ' such section contributes no points.
                For iSPT As Integer = 0 To SPT_REC.Count - 1 Step 1
                    Dim dsINDX As Integer = -1
                    For iDS As Integer = 0 To DS.GetUpperBound(0) Step 1
                        If ((DS(iDS).SPTindex = iSPT) And (Not DS(iDS).LinkToDesignSection)) Then
                            dsINDX = iDS
                            Exit For
                        End If
                    Next iDS
                    If (dsINDX >= 0) Then
                        Dim bIndx As Integer = DS(dsINDX).BoringIndex
                        Dim yS1 As Double = Y_SurfaceGeneral(0, B(bIndx).X, DS(dsINDX), P3)
                        Dim BottomElevation As Double = DS(dsINDX).ProjectInfo.Bottom
                        For iLayer As Integer = 1 To B(bIndx).Nlayers() Step 1
                            If (B(bIndx).MyLayers(iLayer).LayerIndx = mySLtypes(i)) Then
                                ' Slabs come from P3.Slabs here, whereas the per-section routines
                                ' receive slabs from their caller.
                                AddSPTsoilsToList(SL, B(bIndx), DS(dsINDX), yS1, iLayer, MySoils, mySLtypes(i), SL_EQ, BottomElevation, SPT_REC(iSPT), P3.Slabs, P3)
                            End If
                        Next
                    End If
                Next iSPT
                If (SL.Count > 0) Then
                    ' Points pooled from all sections and records replace the project soil at this
                    ' index with their shifted average.
                    MySoils(mySLtypes(i)) = SetAverageSoilFromList(SL, SL_EQ, MySoils(mySLtypes(i)).SoilType, MySoils(mySLtypes(i)))
                End If
            Next

        End Sub
        Public Shared Function ListOfCheckedItemsFromCheckListBox(ByRef C As CheckedListBox) As List(Of Integer)
            Dim MyList As New List(Of Integer)
            For i As Integer = 0 To (C.Items.Count - 1) Step 1
                ' The CheckState is converted to Boolean, and Unchecked is 0, so both Checked and
                ' Indeterminate items are included.
                If (C.GetItemCheckState(i)) Then MyList.Add(i)
            Next
            Return MyList
        End Function
    End Class

End Module
