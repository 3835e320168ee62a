''' <summary>
''' Runs pile analyses for support elements and supports in a design section, either over all
''' construction stages or for one stage. Each entry point follows the same steps. It packs the
''' per-stage forces into a LoadGroup with one load and computes that load for every stage. It then
''' picks a lateral analysis profile from the pile's install method and adjusts it, looks up the
''' boring at the pile's X, and runs a PileAnalysisCalculator. The all-stages support-element path
''' writes into the element's MyRes and MySupport arrays, while the other paths return a new
''' HelicalPileResults. Stage loops run from 0 through GetNumberOfStages() inclusive, so per-stage
''' arrays on the inputs must reach that index.
''' </summary>
Module MOD_SupportElementCalculator

    Public Class SupportElementCalculator

        Sub New()

        End Sub


#Region "CALCULATE PILE CAPACITY"


        ''' <summary>
        ''' Results go first into F.MyRes and are then copied to F.MySupport. If the analysis
        ''' throws, the method returns without copying, and MySupport keeps the values it held
        ''' before the call.
        ''' </summary>
        Sub CalculatePileCapacityAllStages(ByRef DS As DesignSection, ByRef F As SupportElement, ByRef DSindex As Integer, ByRef MySoils() As Soil, ByRef LAT_ANALYSIS_TYPE As Integer, ByRef OPTfromfem As Boolean, ByRef P3 As Project3D_Deep)


            Dim NUmStages As Integer = DS.GetNumberOfStages()

            'load the loads 
            Dim loads As LoadGroup = PassLoadsToLoadGroup(F)

            Dim xlefts As Double() = Nothing
            Dim xrights As Double() = Nothing
            PileAnalysisCalculator.CalculateNHsectionMNenvelopes(DS, xlefts, xrights, P3)

            loads.CalculateAllLoadsAllStages(DS)


            'GET THE RESULTS


            F.MyRes.Redim_ResultsNstages(DS.GetNumberOfStages(), False)

            Dim StageN As Integer

            ' The loop includes the index equal to GetNumberOfStages(), so both the redimmed MyRes
            ' arrays and F.IsActive must have at least that upper bound.
            For StageN = 0 To DS.GetNumberOfStages()
                F.MyRes.IsActive(StageN) = F.IsActive(StageN)
            Next


            ' The load group's Z comes from the element's z1, not from the pile's own Z.
            loads.Z = F.z1


            ' An install method of 0 is replaced by 1 on F's pile before the profile lookup, so
            ' the profile chosen is the one for method 1.
            If F.MyPile.Pile.PileInstallMethod = 0 Then F.MyPile.Pile.PileInstallMethod = 1

            Dim LatProf As PileAnalysisProfile = PileAnalysisProfile.ReturnApplicableAnalysisProfile(F.MyPile.Pile.PileInstallMethod, PileAnalysisProfiles, P3.GeneralInfo)

            ' The caller's analysis type and the element's head fixity override whatever the
            ' selected profile carried.
            LatProf.H.LateralAssume.AnalysisType = LAT_ANALYSIS_TYPE


            'lateralAnalysis
            LatProf.H.LateralAssume.HeadIsFixedForRotation = F.MyPile.PileIsFixed


            Dim A As New PileAnalysisCalculator
            A.OptpasfromFEM = OPTfromfem
            A.femresults = F.FEMres
            Dim b As Boring = DS.BoringAtX(F.MyPile.Pile.X, 0, MySoils, P3.Borings, P3)

            Dim trapload As TrapLoadGroup

            Dim PP As New PYred
            PP.Pred.Add(1.0)

            ' If the analysis throws, nothing is copied to the support below.
            Try
                ' One Analyze call covers every stage and fills F.MyRes stage by stage.
                A.Analyze(P3, MySoils, DS, F.MyPile.Pile, LatProf.H, F.MyRes, b, loads, trapload, True, False, Nothing)
            Catch ex As Exception
                Exit Sub
            End Try



            ' Copies the GEO and STR capacity values, the three stress checks and the ResultsExist
            ' flags stage by stage, up to and including index GetNumberOfStages().
            For i As Integer = 0 To DS.GetNumberOfStages()
                F.MySupport.PallGEO(i) = F.MyRes.PallGEO(i)
                F.MySupport.PultGEO(i) = F.MyRes.PultGEO(i)
                F.MySupport.PultSTR(i) = F.MyRes.PultSTR(i)
                F.MySupport.PallSTR(i) = F.MyRes.PallSTR(i)
                F.MySupport.StressCheck(i) = F.MyRes.StressCheck(i)
                F.MySupport.StressCheckGEO(i) = F.MyRes.StressCheckGEO(i)
                F.MySupport.StressCheckSTR(i) = F.MyRes.StressCheckSTR(i)
                F.MySupport.ResultsExist(i) = F.MyRes.ResultsExist(i)
            Next i

        End Sub

        'DETERMINES LOADS FOR ANALYSIS
        Function PassLoadsToLoadGroup(ByRef F As SupportElement) As LoadGroup

            ' Builds one EarthPressure load whose per-stage forces come from the support. The
            ' support's Fx goes into the load's FY, and its Flat goes into FX, together with the
            ' element's active flags.
            Dim myloads As New LoadGroup

            Dim nn As Integer
            ' The stage count comes from StageInput, so 4 stage inputs give nn = 3 and stages 0 to
            ' 3 are filled. An empty StageInput gives nn = -1 and no stage values are written.
            nn = F.StageInput.Count - 1

            myloads.AddLoad(nn)
            myloads.MyLoads(0).Type = MyLoadTypes.EarthPressure


            For i As Integer = 0 To nn
                myloads.MyLoads(0).FY(i) = F.MySupport.Fx(i)
                myloads.MyLoads(0).FX(i) = F.MySupport.Flat(i)
                myloads.MyLoads(0).IsActive(i) = F.IsActive(i)

            Next


            Return myloads
        End Function

        'DETERMINES LOADS FOR ANALYSIS
        Shared Function PassLoadsToLoadGroup(ByRef F As Support) As LoadGroup

            ' Same mapping as the SupportElement overload: Fx to FY, Flat to FX.
            Dim myloads As New LoadGroup

            Dim nn As Integer
            ' The upper bound is taken from IsActive, so Fx and Flat must have at least that
            ' bound.
            nn = F.IsActive.GetUpperBound(0)

            myloads.AddLoad(nn)
            myloads.MyLoads(0).Type = MyLoadTypes.EarthPressure


            For i As Integer = 0 To nn
                myloads.MyLoads(0).FY(i) = F.Fx(i)
                myloads.MyLoads(0).FX(i) = F.Flat(i)
                myloads.MyLoads(0).IsActive(i) = F.IsActive(i)

            Next


            Return myloads
        End Function

        ''' <summary>
        ''' Runs only stage MyN, with soil springs zeroed above a point along the pile derived from
        ''' elevation EL and left at full value below it. The results are returned rather than
        ''' stored on F, and analysis errors reach the caller.
        ''' </summary>
        Function PerformePilePushOverAllStagesAtLengthFromTop(ByRef DS As DesignSection, ByRef F As SupportElement, ByRef MySoils() As Soil, ByRef EL As Double, ByRef MyN As Integer, ByRef P3 As Project3D_Deep) As HelicalPileResults

            Dim results As New HelicalPileResults
            Dim NUmStages As Integer = DS.GetNumberOfStages()

            'load the loads 
            Dim loads As LoadGroup = PassLoadsToLoadGroup(F)

            loads.CalculateAllLoadsAllStages(DS)


            'GET THE RESULTS


            F.MyRes.Redim_ResultsNstages(DS.GetNumberOfStages(), False)

            Dim StageN As Integer

            For StageN = 0 To DS.GetNumberOfStages()
                F.MyRes.IsActive(StageN) = F.IsActive(StageN)
            Next


            loads.Z = F.z1


            If F.MyPile.Pile.PileInstallMethod = 0 Then F.MyPile.Pile.PileInstallMethod = 1

            Dim LatProf As PileAnalysisProfile = PileAnalysisProfile.ReturnApplicableAnalysisProfile(F.MyPile.Pile.PileInstallMethod, PileAnalysisProfiles, P3.GeneralInfo)

            ' This type is replaced by uniform_soil_spring further down, or by WinklerModel when
            ' LenN is 0, before the analysis runs.
            LatProf.H.LateralAssume.AnalysisType = HelicalPileResults.LateralAnalysisTypes.p_y_springs_vertical


            'lateralAnalysis
            LatProf.H.LateralAssume.HeadIsFixedForRotation = F.MyPile.PileIsFixed


            Dim A As New PileAnalysisCalculator
            ' FEM input is off, and femresults is not assigned in this method.
            A.OptpasfromFEM = False ' no FEM

            Dim b As Boring = DS.BoringAtX(F.MyPile.Pile.X, 0, MySoils, P3.Borings, P3)

            Dim trapload As TrapLoadGroup

            Dim PP As New PYred

            ' The pile diameter at index 0 sets how far above LenN the zero-multiplier zone ends.
            Dim DiamAbove As Double = F.MyPile.Pile.GetDiameterBasic(0, DS.ProjectInfo, P3.HelicalAnchors, P3.NonHelicalSections)

            PP.Pred.Add(1.0)

            ' LenN is the distance along the pile from Z down to EL. For Z = 10 and EL = 4, a sine
            ' of 1 gives LenN = 6 and a sine of 0.5 gives 12. EL equal to Z gives 0, which is
            ' handled below.
            Dim LenN As Double = (F.MyPile.Pile.Z - EL) / Math.Sin(RAD(F.MyPile.Pile.Angle))

            Dim PushL As Double = 1#

            ' Four rows, indexed 0 to 3. For LenN = 6 and a diameter of 0.5, P is 0 at row 0 and
            ' at depth 5.5, then PushL = 1 at depth 6 and at the pile length. The 0.01 floor keeps
            ' depths positive: LenN = 0.3 with a diameter of 0.5 puts row 1 at 0.01 and row 2 at
            ' 0.3.
            ReDim LatProf.H.LateralAssume.PYmult(3)

            LatProf.H.LateralAssume.PYmult(0).P = 0.0R
            LatProf.H.LateralAssume.PYmult(0).y = 1.0R


            'NOW ADD STARTING AT EL
            LatProf.H.LateralAssume.PYmult(1).D = Math.Max(LenN - DiamAbove, 0.01)
            LatProf.H.LateralAssume.PYmult(1).P = 0
            LatProf.H.LateralAssume.PYmult(1).y = 1.0R

            'now add from the plate
            LatProf.H.LateralAssume.PYmult(2).D = Math.Max(LenN, 0.01)
            LatProf.H.LateralAssume.PYmult(2).P = PushL
            LatProf.H.LateralAssume.PYmult(2).y = 1.0R

            LatProf.H.LateralAssume.PYmult(3).D = F.MyPile.Pile.GetLength()
            LatProf.H.LateralAssume.PYmult(3).P = PushL
            LatProf.H.LateralAssume.PYmult(3).y = 1.0R


            LatProf.H.LateralAssume.UsePYmultipliers = True

            LatProf.H.LateralAssume.SetDefaultDX(DS.ProjectInfo)
            ' Overrides the first entry provided by SetDefaultDX with 0.001.
            LatProf.H.LateralAssume.DX(0) = 0.001


            LatProf.H.LateralAssume.AnalysisType = HelicalPileResults.LateralAnalysisTypes.uniform_soil_spring


            ' Sized to GetNumberOfStages() + 1 so that every stage index used in the loops has a
            ' slot.
            results.IsActive = New Boolean(DS.GetNumberOfStages()) {}
            For i As Integer = 0 To DS.GetNumberOfStages()
                results.IsActive(i) = F.IsActive(i)
            Next


            ' The calculator receives the same along-pile depth that places the multiplier step.
            A.PushOverCustomDepth = LenN

            ' When EL equals Z there is no length above the cut, and the type switches to
            ' WinklerModel from the PileAnalysisSingleLayer enum.
            If LenN = 0.0 Then LatProf.H.LateralAssume.AnalysisType = PileAnalysisSingleLayer.AnalysisTypes.WinklerModel

            ' Exceptions are rethrown unchanged, unlike CalculatePileCapacityAllStages, which
            ' returns quietly.
            Try
                A.AnalyzeOneStage(P3, MyN, MySoils, DS, F.MyPile.Pile, LatProf.H, results, b, loads, trapload, True, False, Nothing)
            Catch ex As Exception
                Throw
            End Try

            Return results

        End Function


        ''' <summary>
        ''' CALCULATES PILE GEOTECHNIC STRENGTH FOR ONE STAGE
        ''' </summary>
        ''' <param name="DS"></param>
        ''' <param name="F"></param>
        ''' <param name="MySoils"></param>
        ''' <param name="MyN"></param>
        ''' <param name="parsefromfem"></param>
        ''' <param name="P3"></param>
        ''' <returns></returns>
        Shared Function PerformSupportPileAnalysisOneStage(ByRef DS As DesignSection, ByRef F As Support, ByRef MySoils() As Soil, ByRef MyN As Integer, ByRef parsefromfem As Boolean, ByRef P3 As Project3D_Deep) As HelicalPileResults

            ' The flow matches the pushover method, but it works from a Support: loads come from
            ' F.Fx and F.Flat, the boring comes from F.X, and results are returned rather than
            ' copied onto F.
            Dim results As New HelicalPileResults
            Dim NUmStages As Integer = DS.GetNumberOfStages()

            'load the loads 
            Dim loads As LoadGroup = PassLoadsToLoadGroup(F)

            Dim b As Boring = DS.BoringAtX(F.X, 0, MySoils, P3.Borings, P3)


            loads.CalculateAllLoadsAllStages(DS)


            'GET THE RESULTS


            F.MyPileRes.Redim_ResultsNstages(DS.GetNumberOfStages(), False)

            Dim StageN As Integer

            For StageN = 0 To DS.GetNumberOfStages()
                F.MyPileRes.IsActive(StageN) = F.IsActive(StageN)
            Next


            ' The load depth comes from the support's Z.
            loads.Z = F.Z


            If F.MyPile.Pile.PileInstallMethod = 0 Then F.MyPile.Pile.PileInstallMethod = 1

            Dim LatProf As PileAnalysisProfile = PileAnalysisProfile.ReturnApplicableAnalysisProfile(F.MyPile.Pile.PileInstallMethod, PileAnalysisProfiles, P3.GeneralInfo)

            LatProf.H.LateralAssume.AnalysisType = HelicalPileResults.LateralAnalysisTypes.WinklerModel  'anchors always wincler model


            'lateralAnalysis
            LatProf.H.LateralAssume.HeadIsFixedForRotation = False


            Dim A As New PileAnalysisCalculator
            A.OptpasfromFEM = parsefromfem
            A.femresults = F.FEMres

            Dim DiamAbove As Double = F.MyPile.Pile.GetDiameterBasic(0, DS.ProjectInfo, P3.HelicalAnchors, P3.NonHelicalSections)


            Dim trapload As TrapLoadGroup

            Dim PP As New PYred
            PP.Pred.Add(1.0)

            Dim PushL As Double = 1.0

            ' A flat two-row table of 1.0 from depth 0 to Lfix + Lfree is set, and multipliers are
            ' then disabled below.
            ReDim LatProf.H.LateralAssume.PYmult(1)
            LatProf.H.LateralAssume.PYmult(0).P = 1.0R
            LatProf.H.LateralAssume.PYmult(0).y = 1.0R

            LatProf.H.LateralAssume.PYmult(1).D = F.Lfix + F.Lfree
            LatProf.H.LateralAssume.PYmult(1).P = 1.0R
            LatProf.H.LateralAssume.PYmult(1).y = 1.0R

            LatProf.H.LateralAssume.UsePYmultipliers = False

            LatProf.H.LateralAssume.SetDefaultDX(DS.ProjectInfo)
            LatProf.H.LateralAssume.DX(0) = 0.001


            ' FxTension keeps only the negative part of each stage force: Fx = -50 gives -50, and
            ' Fx = 30 gives 0.
            results.IsActive = New Boolean(DS.GetNumberOfStages()) {}
            results.Fx = New Double(DS.GetNumberOfStages()) {}
            results.FxTension = New Double(DS.GetNumberOfStages()) {}
            For i As Integer = 0 To DS.GetNumberOfStages()
                results.IsActive(i) = F.IsActive(i)
                results.Fx(i) = F.Fx(i)
                results.FxTension(i) = Math.Min(F.Fx(i), 0.0)
            Next

            Try
                ' The first segment of the pile takes the support's Index before the analysis, and
                ' that value stays on the pile after the call.
                F.MyPile.Pile.Li(0).NonHelicalIndex = F.Index
                A.AnalyzeOneStage(P3, MyN, MySoils, DS, F.MyPile.Pile, LatProf.H, results, b, loads, trapload, True, False, Nothing)
            Catch ex As Exception
                Throw
            End Try

            Return results

        End Function

        ''' <summary>
        ''' Analyzes every active stage of a Support in turn, with the controlling lateral type,
        ''' depth analysis off and a free head. All stages write into one returned
        ''' HelicalPileResults.
        ''' </summary>
        Shared Function PerformSupportPileAnalysisAllStages(ByRef DS As DesignSection, ByRef F As Support, ByRef MySoils() As Soil, ByRef UseFem As Boolean, ByRef P3 As Project3D_Deep) As HelicalPileResults

            Dim results As New HelicalPileResults
            Dim NUmStages As Integer = DS.GetNumberOfStages()

            'load the loads 
            Dim loads As LoadGroup = PassLoadsToLoadGroup(F)

            Dim b As Boring = DS.BoringAtX(F.X, 0, MySoils, P3.Borings, P3)


            loads.CalculateAllLoadsAllStages(DS)


            'GET THE RESULTS


            F.MyPileRes.Redim_ResultsNstages(DS.GetNumberOfStages(), False)

            Dim StageN As Integer

            For StageN = 0 To DS.GetNumberOfStages()
                F.MyPileRes.IsActive(StageN) = F.IsActive(StageN)
            Next


            loads.Z = F.Z


            If F.MyPile.Pile.PileInstallMethod = 0 Then F.MyPile.Pile.PileInstallMethod = 1

            Dim LatProf As PileAnalysisProfile = PileAnalysisProfile.ReturnApplicableAnalysisProfile(F.MyPile.Pile.PileInstallMethod, PileAnalysisProfiles, P3.GeneralInfo)

            ' UseControling comes from the PileAnalysisSingleLayer enum. PerformDepthAnalysis is
            ' turned off for this path.
            LatProf.H.LateralAssume.AnalysisType = PileAnalysisSingleLayer.AnalysisTypes.UseControling
            LatProf.H.PerformDepthAnalysis = False

            'lateralAnalysis
            LatProf.H.LateralAssume.HeadIsFixedForRotation = False


            Dim A As New PileAnalysisCalculator
            A.OptpasfromFEM = UseFem
            A.femresults = F.FEMres

            Dim DiamAbove As Double = F.MyPile.Pile.GetDiameterBasic(0, DS.ProjectInfo, P3.HelicalAnchors, P3.NonHelicalSections)


            Dim trapload As TrapLoadGroup

            Dim PP As New PYred
            PP.Pred.Add(1.0)

            Dim PushL As Double = 1.0

            ReDim LatProf.H.LateralAssume.PYmult(1)
            LatProf.H.LateralAssume.PYmult(0).P = 1.0R
            LatProf.H.LateralAssume.PYmult(0).y = 1.0R

            LatProf.H.LateralAssume.PYmult(1).D = F.Lfix + F.Lfree
            LatProf.H.LateralAssume.PYmult(1).P = 1.0R
            LatProf.H.LateralAssume.PYmult(1).y = 1.0R

            LatProf.H.LateralAssume.UsePYmultipliers = False

            LatProf.H.LateralAssume.SetDefaultDX(DS.ProjectInfo)
            LatProf.H.LateralAssume.DX(0) = 0.001


            ' Only IsActive and Fx are sized here; FxTension is not allocated, unlike the
            ' one-stage method.
            results.IsActive = New Boolean(DS.GetNumberOfStages()) {}
            results.Fx = New Double(DS.GetNumberOfStages()) {}
            For i As Integer = 0 To DS.GetNumberOfStages()
                results.IsActive(i) = F.IsActive(i)
                results.Fx(i) = F.Fx(i)
            Next


            ' Stages run in order from 0 to NUmStages, and inactive ones are skipped. An exception
            ' in any stage stops the remaining stages and reaches the caller, so no results are
            ' returned.
            For i As Integer = 0 To NUmStages Step 1
                If F.IsActive(i) Then


                    Try
                        A.AnalyzeOneStage(P3, i, MySoils, DS, F.MyPile.Pile, LatProf.H, results, b, loads, trapload, True, False, Nothing)
                    Catch ex As Exception
                        Throw
                    End Try

                End If
            Next

            Return results

        End Function

#End Region


    End Class

End Module
