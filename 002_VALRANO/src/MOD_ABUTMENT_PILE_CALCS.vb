' Works out how the piles under a retaining-wall base share its lateral and axial load, stage by
' stage. ReturnPYresponseAbutmentPushOverAllStages runs a pushover analysis on each pile and sums
' the curves into one P-y curve for the whole base. AnalyzeAbutmentPilesRT then reads that curve
' at the wall's net driving force to get a base displacement. It splits that displacement into
' lateral pile forces, adds axial loads from a rigid-cap distribution, and reanalyses each pile.
' AnalyzeAbutmentPilesComplete instead runs a group P-y analysis, optionally with embankment
' trapezoid loads, followed by structural checks. Per-pile results travel in HelicalPileResults
' arrays indexed by pile and then by stage, and the base displacement found is added to
' MyS.Wres.dx.
Imports VALRANO.MOD_DeepCalculator
Imports VALRANO.MOD_FootingCalculator
Imports VALRANO.MOD_Footings
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_Walls
Imports VALRANO.MOD_Helical
Imports VALRANO.MOD_HelicalPileResults
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_HelicalPileAnalysisSettings
Imports VALRANO.MOD_LoadGroup
Imports VALRANO.MOD_PILE_DEEPFND
Imports VALRANO.MOD_PIleAnalysisProfile
Imports VALRANO.MOD_PileSettlementAnalysis
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_StageHolders
Imports VALRANO.MOD_StripSurcharges
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_TrapLoadGroup
Imports VALRANO.MOD_RT_WALL


Module MOD_ABUTMENT_PILE_CALCS

    ''' <summary>
    ''' Holds no fields of its own. Every method works on the wall, design section, stage holder and
    ''' results passed in by reference, so callers see each change made to them.
    ''' </summary>
    Public Class AbutmentPileCalculator


        ''' <summary>
        ''' Returns one combined P-y curve per stage index 0..nStages and leaves RES holding one
        ''' pushover result per pile. AnalyzeAbutmentPilesRT relies on both: the curves through
        ''' PYresp and each pile's LateralPY. Returns Nothing when the wall has no piles.
        ''' </summary>
        Function ReturnPYresponseAbutmentPushOverAllStages(ByRef P3 As Project3D_Deep, ByRef F As RT_Wall, ByRef nStages As Integer, ByRef RES() As HelicalPileResults,
                                                           ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef MySoils() As Soil, ByRef MyS As StageHolder, Optional ConsiderEffectOfSOEonPiles As Boolean = False) As PYresponse()

            Dim nStagesForSec As Integer
            Dim Mnet() As Double

            Dim Nbase() As Double

            ' RES is cleared before the empty-pile check, so a wall with no piles leaves the
            ' caller with Nothing rather than an earlier array.
            RES = Nothing

            nStagesForSec = DS.GetNumberOfStages()


            Dim NumPiles As Integer
            ' NumPiles is the upper index, not the count: three piles give 2, and no piles give
            ' -1.
            NumPiles = F.Piles.Count - 1

            If NumPiles < 0 Then Return Nothing

            ' Fills the section moment and axial envelopes Mnet and Nbase for this design section
            ' and project.
            Call PileAnalysisCalculator.CalculateNHsectionMNenvelopes(DS, Mnet, Nbase, P3)

            ReDim RES(NumPiles)

            ' These four interaction inputs are repeated with the same values in
            ' AnalyzeAbutmentPilesRT and AnalyzeAbutmentPilesComplete. The reduction factors would
            ' then differ between the pushover and later runs unless all three copies change
            ' together.
            Dim RED_SIDE As Double = 100 / 1000 'N_factor
            Dim RED_FRONT As Double = 250 / 1000 'N_factor
            Dim RED_BACK As Double = 0.67 'N_factor
            Dim RATIO_D As Double = 6
            Dim PYredResponseList() As PYred
            ReDim PYredResponseList(NumPiles)

            ' Each pile gets a list of nStages+1 reduction factors, indexed by stage, which the
            ' pile analysis receives through Pred.
            For i = 0 To F.Piles.Count - 1
                PYredResponseList(i) = New PYred
                PYredResponseList(i).Pred = GenerateLateralInteractionListForPilesAllStages(F, nStages, i, RATIO_D, RED_SIDE, RED_FRONT, RED_BACK, DS.ProjectInfo, MyS, P3.HelicalAnchors, P3.NonHelicalSections)
            Next

            ' Declared with upper bound nStages, so it has one slot for every stage index
            ' including the last.
            Dim PYresponseList(nStages) As PYresponse
            For i = 0 To F.Piles.Count - 1
                Dim loadsGroupPiles As New LoadGroup
                ' AddLoad creates MyLoads(0) with per-stage arrays; only its FX is edited below,
                ' by scaling whatever value AddLoad put there.
                loadsGroupPiles.AddLoad(nStages)

                RES(i) = New HelicalPileResults
                RES(i).Redim_ResultsNstages(nStages, False)

                F.Piles(i).Pile.Redim_InputDataNstages(nStages, True)


                Dim AxialCapacityFactors As Double
                Dim LoadShare As Double
                ' Active stages switch the pile and its results on. Inactive stages leave FX
                ' untouched and the pile marked inactive.
                For sCT = 0 To nStages
                    F.Piles(i).Pile.IsActive(sCT) = MyS.S(sCT).BaseWallIsActive
                    If (MyS.S(sCT).BaseWallIsActive) Then

                        RES(i).IsActive(sCT) = True
                        AxialCapacityFactors = 1
                        LoadShare = PYred.GetShareOfLoad(PYredResponseList, sCT, i)
                        ' Scales the lateral load by pile count times this pile's share from the
                        ' interaction factors. Example: 4 piles with a share of 0.3 multiply FX by
                        ' 1.2, while equal shares of 0.25 leave it unchanged. AxialCapacityFactors
                        ' is fixed at 1 and does not change the product.
                        loadsGroupPiles.MyLoads(0).FX(sCT) *= ((NumPiles + 1) * LoadShare * AxialCapacityFactors)
                    End If
                Next
                ' Runs after the FX scaling so the combined per-stage loads include it.
                loadsGroupPiles.CalculateAllLoadsAllStages(DS)

                loadsGroupPiles.Z = F.Piles(i).Pile.Z
                ' Resized a second time after the load work. IsActive and Fx are then written
                ' again so they hold the values set here, whatever the resize does to them.
                RES(i).Redim_ResultsNstages(nStages, False)


                For sCT = 0 To nStages
                    RES(i).IsActive(sCT) = MyS.S(sCT).BaseWallIsActive
                    ' Every stage starts the pushover with an axial value of 1.
                    RES(i).Fx(sCT) = 1

                Next

                ' The profile follows the pile's installation method. Its H settings are then
                ' switched to a pushover run, with head fixity taken from the wall and default
                ' displacement steps and settlement analysis turned on.
                Dim PierAnalProfile As PileAnalysisProfile = PileAnalysisProfile.ReturnApplicableAnalysisProfile(F.Piles(i).Pile.PileInstallMethod, PileAnalysisProfiles, DS.ProjectInfo)
                PierAnalProfile.H.LateralAssume.AnalysisType = Helical_PushOverPILE
                PierAnalProfile.H.LateralAssume.HeadIsFixedForRotation = F.PilesAreFixed
                PierAnalProfile.H.LateralAssume.SetDefaultDX(DS.ProjectInfo)
                PierAnalProfile.H.PerformSettlementAnalysis = True
                Dim PierCAPanal As New PileAnalysisCalculator
                Dim nWB_RT As Integer = 0
                ' The boring used is the one at the pile's own X, so piles in different soil
                ' columns are analysed with different soil.
                Dim MYboring As Boring = DS.BoringAtX(F.Piles(i).Pile.X, nWB_RT, MySoils, P3.Borings, P3)
                ' trapload is never assigned, so the analysis receives Nothing and no trapezoidal
                ' loads are applied in the pushover.
                Dim trapload As MOD_TrapLoadGroup.TrapLoadGroup
                Try
                    ' The last argument feeds this pile's per-stage reduction factors into its
                    ' lateral springs.
                    PierCAPanal.Analyze(P3, MySoils, DS, F.Piles(i).Pile, PierAnalProfile.H, RES(i), MYboring, loadsGroupPiles, trapload, True, False, PYredResponseList(i).Pred)
                Catch ex As Exception
                    ' Errors are shown in a message box and the loop goes on to the next pile, so
                    ' RES(i) may hold only part of its results when the curves are combined.
                    MsgBox(ex.ToString)
                End Try
            Next


            Dim sCT2 As Integer
            For sCT2 = 0 To nStages
                ' Runs only after every pile has been analysed, because each stage's curve sums
                ' over all entries of RES.
                PYresponseList(sCT2) = CombinePileStiffnessToAbutmentPY(sCT2, RES, F.Piles)
            Next
            Return PYresponseList
        End Function

        ''' <summary>
        ''' Builds one interaction factor per stage index 0..nStages, in stage order, so list index
        ''' equals stage number.
        ''' </summary>
        Function GenerateLateralInteractionListForPilesAllStages(ByRef F As RT_Wall, ByRef nStages As Integer, ByRef iPile As Integer, ByRef RATIO_D As Double, ByRef RED_SIDE As Double, ByRef RED_FRONT As Double, ByRef RED_BACK As Double,
                                                           ByRef MyI As ProjectInformation, ByRef MyS As StageHolder, ByRef HelicalAnchors() As Helical_Anchor, ByRef NonHelicalSections As List(Of Object)) As List(Of Double)
            Dim List As New List(Of Double)
            For i = 0 To nStages
                Dim LateralInteractionFactor As Double = GenerateLateralInteractionFactorForPilesAtStage(F, i, iPile, RATIO_D, RED_SIDE, RED_FRONT, RED_BACK, MyI, MyS, HelicalAnchors, NonHelicalSections)
                List.Add(LateralInteractionFactor)
            Next
            Return List
        End Function

        ''' <summary>
        ''' Returns 1 for an inactive stage. For active stages no other argument depends on MyN1, so
        ''' every active stage gets the same factor for a given pile.
        ''' </summary>
        Function GenerateLateralInteractionFactorForPilesAtStage(ByRef F As RT_Wall, ByRef MyN1 As Integer, ByRef iPile As Integer, ByRef RATIO_D As Double, ByRef RED_SIDE As Double, ByRef RED_FRONT As Double, ByRef RED_BACK As Double,
                                                           ByRef MyI As ProjectInformation, ByRef MyS As StageHolder, ByRef HelicalAnchors() As Helical_Anchor,
                                                           ByRef NonHelicalSections As List(Of Object)) As Double
            If MyS.S(MyN1).BaseWallIsActive = False Then Return 1

            Dim MyDistance As Double = 1
            ' The direction passed to the interaction calculation comes from fixed arguments, so
            ' it is the same for every pile and stage.
            Dim myAngle As Double = FindAnglefromX(MyDistance, 0, 0, 0)

            Dim MytTopFooting As New FootingCalculator
            Dim LateralIntRatio As Double = MytTopFooting.CalculateInteractionEffectBetweenPileAndPileList(F.Piles(iPile).Pile, F.Piles, iPile, myAngle, RATIO_D, RED_SIDE, RED_FRONT, RED_BACK,
                                                                                                 MyI, HelicalAnchors, NonHelicalSections)
            Return LateralIntRatio
        End Function

        ''' <summary>
        ''' Builds the base curve for stage MyN. Displacements come from pile 0's lateral curve.
        ''' Each pile adds its lateral force times sin(angle), and battered piles also add the axial
        ''' resistance they develop at that displacement. Every pile's lateral curve must have at
        ''' least as many points as pile 0's, because all piles are read over the same index range.
        ''' </summary>
        Function CombinePileStiffnessToAbutmentPY(ByRef MyN As Integer, ByRef RES() As HelicalPileResults, ByRef PIL As List(Of FootingPile)) As PYresponse

            If RES Is Nothing Then Return Nothing

            Dim sCT As Integer
            ' MaxY fixes the number of points in the combined curve, taken from pile 0 at this
            ' stage.
            Dim MaxY As Integer = RES(0).LateralPY(MyN).PY.GetUpperBound(0)
            Dim myPY As New PYresponse
            ReDim myPY.P(MaxY)
            ReDim myPY.y(MaxY)

            For sCT = 0 To MaxY
                ' The combined curve shares pile 0's displacement points; other piles' forces are
                ' added index by index, so their lateral curves are assumed to use the same
                ' displacement steps.
                myPY.y(sCT) = RES(0).LateralPY(MyN).PY(sCT).DX

            Next

            For pCT = 0 To RES.GetUpperBound(0)
                For sCT = 0 To MaxY
                    ' Lateral share of each pile: a vertical pile (90°) adds its full force, a
                    ' pile at 60° adds 0.866 of it.
                    myPY.P(sCT) += RES(pCT).LateralPY(MyN).PY(sCT).Fx * Math.Sin(RAD(PIL(pCT).Pile.Angle))
                Next
            Next

            'added axial load
            For pCT = 0 To PIL.Count - 1
                ' Only battered piles take part here; a vertical pile has cos = 0 and would add
                ' nothing.
                If PIL(pCT).Pile.Angle <> 90 Then
                    Dim DXavg, FxAx As Double
                    Dim PileCT As Integer = RES(pCT).PYresponse(MyN).y.GetUpperBound(0)
                    Dim AxialPileCapacity As Double = RES(pCT).PYresponse(MyN).y(PileCT)
                    Dim AxialPilePeakP As Double = RES(pCT).PYresponse(MyN).P(PileCT)

                    ' Starts at point 1, so the first point of the combined curve gets no axial
                    ' term.
                    For sCT = 1 To MaxY
                        ' Converts base displacement to movement along the pile. At 60° a base
                        ' displacement of 0.5 gives 0.5 / 0.5 = 1.0 along the axis, the force is
                        ' read from the axial curve at 1.0, and half of it is added.
                        DXavg = myPY.y(sCT) / Math.Abs(Math.Cos(RAD(PIL(pCT).Pile.Angle)))
                        FxAx = RES(pCT).ReturnPatY(RES(pCT).PYresponse(MyN), DXavg)
                        myPY.P(sCT) += FxAx * Math.Abs(Math.Cos(RAD(PIL(pCT).Pile.Angle)))
                    Next

                End If
            Next
            Return myPY

        End Function

        ''' <summary>
        ''' Needs the stage curves in PYresp and, in RES, the per-pile pushover results from
        ''' ReturnPYresponseAbutmentPushOverAllStages. For each active stage it finds the base
        ''' displacement that balances the net force and adds that displacement to the wall results.
        ''' It then reads each pile's lateral force at that displacement, distributes axial loads
        ''' with a rigid cap, and reruns every pile with those loads.
        ''' </summary>
        Sub AnalyzeAbutmentPilesRT(ByRef F As RT_Wall, ByRef RES() As HelicalPileResults, ByRef PYresp() As PYresponse,
                               ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef MySoils() As Soil, ByRef MyS As StageHolder, ByRef P3 As Project3D_Deep)

            Dim nStagesForSec As Integer = DS.GetNumberOfStages()
            Dim nStagesPY As Integer = DS.GetNumberOfStages()

            Dim NumPiles As Integer
            NumPiles = F.Piles.Count - 1

            If NumPiles < 0 Then Return


            ' Same interaction inputs as the pushover run, so the same per-stage reduction factors
            ' apply in this reanalysis.
            Dim RED_SIDE As Double = 100 / 1000 'N_factor
            Dim RED_FRONT As Double = 250 / 1000 'N_factor
            Dim RED_BACK As Double = 0.67 'N_factor
            Dim RATIO_D As Double = 6
            Dim PYredResponseList() As PYred
            ReDim PYredResponseList(NumPiles)

            For i = 0 To F.Piles.Count - 1
                PYredResponseList(i) = New PYred
                PYredResponseList(i).Pred = GenerateLateralInteractionListForPilesAllStages(F, nStagesForSec, i, RATIO_D, RED_SIDE, RED_FRONT, RED_BACK, DS.ProjectInfo, MyS, P3.HelicalAnchors, P3.NonHelicalSections)
            Next


            Dim PYpointYfound(nStagesForSec), BearStress(nStagesForSec) As Double
            Dim BearStressXcheckIsOK(nStagesForSec) As Boolean

            ' Both arrays are indexed (pile, stage); stages that are inactive or not balanced keep
            ' 0.
            Dim ForceAtPYVals(NumPiles, nStagesForSec), AxialPileLoad(NumPiles, nStagesForSec) As Double

            For iSTa = 0 To nStagesForSec
                If MyS.S(iSTa).BaseWallIsActive Then
                    ' Net horizontal force on the base is driving minus resisting force for this
                    ' stage.
                    BearStress(iSTa) = F.FXdr(iSTa) - F.FXres(iSTa)
                    ' Looks up the displacement on the stage's combined curve where P equals the
                    ' net force. When the lookup fails, the stage adds no displacement and its
                    ' pile forces stay 0.
                    BearStressXcheckIsOK(iSTa) = Find_VALatX(PYresp(iSTa).P, PYresp(iSTa).y, BearStress(iSTa), PYpointYfound(iSTa), 0)

                    If BearStressXcheckIsOK(iSTa) Then
                        Try

                            ' Adds the same displacement at every result elevation, moving the
                            ' whole wall sideways. Any error here is ignored so the pile loads are
                            ' still worked out.
                            For i = 0 To MyS.Wres.EL.GetUpperBound(0)
                                MyS.Wres.dx(i, iSTa) += PYpointYfound(iSTa)
                            Next
                        Catch ex As Exception

                        End Try

                        For iP = 0 To NumPiles
                            Dim Pangle As Object = RAD(F.Piles(iP).Pile.Angle)
                            Dim ArefAxialLoad As Double
                            If F.Piles(iP).Pile.Angle <> 90 Then
                                ' cos(angle − π/2) equals sin(angle), so a pile at 70° is read at
                                ' 0.94 of the base displacement. At 90° this matches the vertical
                                ' branch.
                                ArefAxialLoad = FindLateralForceAtDX(RES(iP).LateralPY(iSTa).PY, PYpointYfound(iSTa) * Math.Cos(Pangle - (Math.PI / 2)))
                            Else
                                ArefAxialLoad = FindLateralForceAtDX(RES(iP).LateralPY(iSTa).PY, PYpointYfound(iSTa))
                            End If
                            ' These reads use the pushover entries still in RES. The loop below
                            ' replaces each RES entry, so the lateral forces must be taken first.
                            ForceAtPYVals(iP, iSTa) = ArefAxialLoad
                        Next
                    End If
                End If
            Next

            ' Axial loads come from the rigid-cap distribution, which reads the pile curves and
            ' envelopes already stored on F.MyResults, not the local RES.
            AxialPileLoad = CalculateAxialLoadsOnPilesArray(F, nStagesForSec, MyS.MyWall, DS.ProjectInfo, MyS)

            For PCT = 0 To F.Piles.Count - 1
                Dim loadsGroupPiles As New LoadGroup
                loadsGroupPiles.AddLoad(nStagesForSec)
                RES(PCT) = New HelicalPileResults
                RES(PCT).Redim_ResultsNstages(nStagesForSec, False)
                F.Piles(PCT).Pile.Redim_InputDataNstages(nStagesForSec, True)

                For sCT = 0 To nStagesForSec
                    F.Piles(PCT).Pile.IsActive(sCT) = MyS.S(sCT).BaseWallIsActive
                    If (MyS.S(sCT).BaseWallIsActive) Then
                        RES(PCT).IsActive(sCT) = True
                        ' Each pile is loaded with its own lateral force from the curve lookup
                        ' (FX) and its cap-distributed axial load (FY).
                        loadsGroupPiles.MyLoads(0).FX(sCT) = ForceAtPYVals(PCT, sCT)
                        loadsGroupPiles.MyLoads(0).FY(sCT) = AxialPileLoad(PCT, sCT)

                    End If
                Next

                loadsGroupPiles.CalculateAllLoadsAllStages(DS)
                loadsGroupPiles.Z = F.Piles(PCT).Pile.Z
                RES(PCT).Redim_ResultsNstages(nStagesForSec, False)

                For sCT = 0 To nStagesForSec
                    RES(PCT).IsActive(sCT) = MyS.S(sCT).BaseWallIsActive
                    RES(PCT).Fx(sCT) = AxialPileLoad(PCT, sCT)
                    ' Tension is the negative part of the axial load: −12 is stored as −12 and 30
                    ' as 0. Fx keeps the signed value either way.
                    RES(PCT).FxTension(sCT) = Math.Min(AxialPileLoad(PCT, sCT), 0)
                    RES(PCT).LoadVx(sCT) = ForceAtPYVals(PCT, sCT)

                Next

                Dim PierAnalProfile As PileAnalysisProfile = PileAnalysisProfile.ReturnApplicableAnalysisProfile(F.Piles(PCT).Pile.PileInstallMethod, PileAnalysisProfiles, DS.ProjectInfo)
                ' Unlike the pushover, this run uses the null-force spring analysis type with the
                ' loads set above.
                PierAnalProfile.H.LateralAssume.AnalysisType = Helical_NULLForceSpring
                PierAnalProfile.H.LateralAssume.HeadIsFixedForRotation = F.PilesAreFixed
                PierAnalProfile.H.LateralAssume.SetDefaultDX(DS.ProjectInfo)
                PierAnalProfile.H.PerformSettlementAnalysis = True
                Dim PierCAPanal As New PileAnalysisCalculator
                Dim nWB_RT As Integer = 0
                Dim MYboring As Boring = DS.BoringAtX(F.Piles(PCT).Pile.X, nWB_RT, MySoils, P3.Borings, P3)
                Dim trapload As MOD_TrapLoadGroup.TrapLoadGroup
                Try
                    PierCAPanal.Analyze(P3, MySoils, DS, F.Piles(PCT).Pile, PierAnalProfile.H, RES(PCT), MYboring, loadsGroupPiles, trapload, True, False, PYredResponseList(PCT).Pred)
                Catch ex As Exception
                    ' As in the pushover, a failing pile is reported in a message box and the
                    ' remaining piles are still analysed.
                    MsgBox(ex.ToString)
                End Try
            Next


            Return
        End Sub

        ''' <summary>
        ''' Runs the full group analysis. It prepares one profile, load group, trapezoid load list,
        ''' pile copy and result per pile, runs the single-pile analyses with the lateral analysis
        ''' switch off, and optionally adds embankment pressures. It then solves the group P-y
        ''' analysis for each active stage and finishes with structural checks and wall
        ''' displacement.
        ''' </summary>
        Sub AnalyzeAbutmentPilesComplete(ByRef F As RT_Wall, ByRef RES() As HelicalPileResults, ByRef PYresp() As PYresponse,
                               ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef MySoils() As Soil, ByRef MyS As StageHolder, ByRef P3 As Project3D_Deep)

            Dim nStagesForSec As Integer

            Dim Mnet() As Double
            Dim Nbase() As Double
            nStagesForSec = DS.GetNumberOfStages()
            ' Mnet and Nbase are filled here and later passed to
            ' CalculatePileCapsAndChecksAllStages.
            PileAnalysisCalculator.CalculateNHsectionMNenvelopes(DS, Mnet, Nbase, P3)

            RES = Nothing

            Dim nStages As Integer = DS.GetNumberOfStages()
            Dim NumPiles As Integer
            NumPiles = F.Piles.Count - 1


            If NumPiles < 0 Then Return

            ReDim RES(NumPiles)
            Dim RED_SIDE As Double = 100 / 1000 'N_factor
            Dim RED_FRONT As Double = 250 / 1000 'N_factor
            Dim RED_BACK As Double = 0.67 'N_factor
            Dim RATIO_D As Double = 6
            Dim PYredResponseList() As PYred
            ReDim PYredResponseList(F.Piles.Count - 1)

            For i = 0 To F.Piles.Count - 1
                PYredResponseList(i) = New PYred
                PYredResponseList(i).Pred = GenerateLateralInteractionListForPilesAllStages(F, nStagesForSec, i, RATIO_D, RED_SIDE, RED_FRONT, RED_BACK, DS.ProjectInfo, MyS, P3.HelicalAnchors, P3.NonHelicalSections)

            Next

            Dim AnalSetList As New List(Of MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)
            Dim TrapLoadList As New List(Of MOD_TrapLoadGroup.TrapLoadGroup)
            Dim LoadsGroupList As New List(Of LoadGroup)
            Dim PilesList As New List(Of Helical_Pile)

            For PCT = 0 To F.Piles.Count - 1
                ' A pile with no installation method is given the helical pier method permanently
                ' on the wall's pile, not only for this run.
                If F.Piles(PCT).Pile.PileInstallMethod = MOD_PIleAnalysisProfile.PileInstallationMethods.NULL Then F.Piles(PCT).Pile.PileInstallMethod = MOD_PIleAnalysisProfile.PileInstallationMethods.VDOT_HELICAL_PIERS
                Dim PierAnalProfile As PileAnalysisProfile = PileAnalysisProfile.ReturnApplicableAnalysisProfile(F.Piles(PCT).Pile.PileInstallMethod, PileAnalysisProfiles, DS.ProjectInfo)

                PierAnalProfile.H.LateralAssume.AnalysisType = Helical_NULLForceSpring
                PierAnalProfile.H.LateralAssume.HeadIsFixedForRotation = F.PilesAreFixed
                PierAnalProfile.H.LateralAssume.SetDefaultDX(DS.ProjectInfo)
                PierAnalProfile.H.PerformSettlementAnalysis = True

                ' The load group gets only its AddLoad stage arrays before the loads are combined;
                ' its position in LoadsGroupList matches the pile index.
                LoadsGroupList.Add(New LoadGroup)
                LoadsGroupList(PCT).AddLoad(nStagesForSec)
                LoadsGroupList(PCT).CalculateAllLoadsAllStages(DS)

                TrapLoadList.Add(New MOD_TrapLoadGroup.TrapLoadGroup)


                'pile settings
                Dim newPIle As New Helical_Pile
                ' The copy is what the group analysis uses. Its Z is set to −F.H, and the loop
                ' repeats that same assignment once per Li entry, so a copy with an empty Li keeps
                ' the copied Z.
                F.Piles(PCT).Pile.CopySupport(F.Piles(PCT).Pile, newPIle, True, True)
                For i = 0 To newPIle.Li.Count - 1
                    newPIle.Z = -F.H
                Next

                ' PilesList, AnalSetList, LoadsGroupList, TrapLoadList and RES are all indexed by
                ' pile position and must stay aligned for the group analysis.
                PilesList.Add(newPIle)
                AnalSetList.Add(PierAnalProfile.H)

                'done pile settings
                RES(PCT) = New HelicalPileResults
                RES(PCT).Redim_ResultsNstages(nStagesForSec, False)
                For sCT = 0 To nStagesForSec
                    RES(PCT).IsActive(sCT) = MyS.S(sCT).BaseWallIsActive
                Next

                F.Piles(PCT).Pile.Redim_InputDataNstages(nStagesForSec, True)
            Next

            Dim PierCAPanal As New PileAnalysisCalculator

            ' The global switch stays off while the single-pile analyses run. Finally turns it
            ' back on even when an analysis throws, and the exception then leaves this method,
            ' unlike the message-box handling in the other two analyses.
            EnableLateralPileAnalysis = False
            Try
            For PCT = 0 To F.Piles.Count - 1
                Dim nWB_RT As Integer = 0
                Dim MYboring As Boring = DS.BoringAtX(F.Piles(PCT).Pile.X, nWB_RT, MySoils, P3.Borings, P3)

                PierCAPanal.Analyze(P3, MySoils, DS, F.Piles(PCT).Pile, AnalSetList(PCT), RES(PCT), MYboring, LoadsGroupList(PCT), TrapLoadList(PCT), True, False, PYredResponseList(PCT).Pred)
                'complete pile analysis
                If F.Piles(PCT).Pile.isHelical Then
                    ' Helical piles also get plate springs for tension at every stage, added after
                    ' the main analysis has set up their results.
                    PierCAPanal.SetPlatePYspringsHelicalTensionAllStages(MySoils, F.Piles(PCT).Pile, DS, AnalSetList(PCT), RES(PCT), P3.Borings, P3.HelicalAnchors)
                End If

                For iSTa = 0 To nStagesForSec
                    ' Each stage's lateral result storage is resized to the pile's analysis
                    ' settings before the group run fills it.
                    RES(PCT).Redim_LateralStageResults(RES(PCT).LateralPY(iSTa), AnalSetList(PCT))
                Next
            Next
            Finally
                EnableLateralPileAnalysis = True
            End Try


            ' nWINDEX selects which staging the embankment loads read. The added loads go into
            ' TrapLoadList, which the group analysis below receives.
            If DS.EmbankmentEffectOnPiles >= 0 Then
                'start embankment
                LateralPressuresDueToEmbankmentOnPiles(F, DS, nWINDEX, MySoils, TrapLoadList, RES, P3)
                'end embankment
            End If

            For iSTa = 0 To nStagesForSec
                If MyS.S(iSTa).BaseWallIsActive Then
                    Dim MytPI_GEO As PileAnalysisCalculator = PierCAPanal
                    ' A non-zero return marks the stage as not calculated and zero marks it
                    ' calculated. SetMainWallDisplacement later adds displacement only for stages
                    ' flagged calculated on DS.Staging(0).
                    Dim myCheck As Integer = MytPI_GEO.PerformPYAnalysisPilegroup(MyS, F, iSTa, 0, False, DS, PilesList, AnalSetList, RES, LoadsGroupList, TrapLoadList, PYredResponseList, P3)
                    If myCheck Then
                        MyS.S(iSTa).IsCalculated = False
                    Else
                        MyS.S(iSTa).IsCalculated = True
                    End If
                End If
            Next

            ' Mnet and Nbase are passed in as the moment and axial envelope arguments of the
            ' structural checks.
            Call CalculatePileCapsAndChecksAllStages(F, DS, AnalSetList, MyS, Mnet, Nbase, P3)


            Return
        End Sub

        ''' <summary>
        ''' The X centroid is sum(force x |sin| x localX) / sum(force x |sin|). It returns 0 when the first
        ''' sum is 0, which includes a centroid truly at 0.
        ''' </summary>
        Function AbutmentFindPileLocalCentroidXX(ByRef F As RT_Wall, ByRef MyN As Integer, ReportedSettlY As Double) As Double

            Dim SUMasd As Double
            Dim SUMzC As Double
            Dim ForceAt As Double
            With F

                For iP = 0 To F.Piles.Count - 1
                    ' Settlement is converted to movement along the pile by dividing by
                    ' |sin(angle)|: unchanged at 90°, divided by 0.866 at 60°.
                    ForceAt = HelicalPileResults.FindForceAtY(.MyResults.PileRES(iP).PYresponse(MyN), ReportedSettlY / Math.Abs(Math.Sin(RAD(.Piles(iP).Pile.Angle))))
                    SUMasd += ForceAt * Math.Abs(Math.Sin(RAD(.Piles(iP).Pile.Angle)))
                    SUMzC += (ForceAt * Math.Abs(Math.Sin(RAD(.Piles(iP).Pile.Angle))) * F.Piles(iP).localX)
                Next
            End With
            If Not SUMzC = 0 Then
                Return SUMzC / SUMasd
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Weighted Y centroid of the piles: sum(force × localY) / sum(force). Forces are read at
        ''' the settlement itself, with no angle factor. Two piles carrying 10 and 30 at localY 0
        ''' and 2 give 60 / 40 = 1.5. The result is 0 when the numerator is 0.
        ''' </summary>
        Function AbutmentFindPileLocalCentroidYY(ByRef F As RT_Wall, ByRef MyN As Integer, ReportedSettlY As Double) As Double

            Dim SUMasd As Double
            Dim SUMzC As Double
            Dim ForceAt As Double
            With F

                For iP = 0 To F.Piles.Count - 1
                    ForceAt = HelicalPileResults.FindForceAtY(.MyResults.PileRES(iP).PYresponse(MyN), ReportedSettlY)
                    SUMasd += ForceAt
                    SUMzC += (ForceAt * F.Piles(iP).localY)
                Next
            End With
            If Not SUMzC = 0 Then
                Return SUMzC / SUMasd
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Returns axial loads as an array indexed (pile, stage). Inactive stages stay 0. Each
        ''' active stage's list comes in pile order from the single-stage overload.
        ''' </summary>
        Function CalculateAxialLoadsOnPilesArray(ByRef F As RT_Wall, ByRef nStages As Integer, ByRef MyW As WallInstance,
                                                 ByRef MyI As ProjectInformation, ByRef MyS As StageHolder) As Double(,)
            Dim NumP As Integer = F.Piles.Count - 1
            Dim MainAxials(NumP, nStages) As Double
            For i = 0 To nStages
                If MyS.S(i).BaseWallIsActive Then
                    Dim MainWallAxial As List(Of Double) = CalculateAxialLoadsOnPiles(F, MyS.MyWall, MyI, i)
                    For ii = 0 To F.Piles.Count - 1
                        MainAxials(ii, i) = (MainWallAxial(ii))
                    Next
                End If
            Next
            Return MainAxials
        End Function

        ''' <summary>
        ''' Turns the section's net moment and base axial force for stage MyN into a moment about
        ''' the centre of the wall base. It then distributes it with a reference settlement that
        ''' fixes the pile weights.
        ''' </summary>
        Function CalculateAxialLoadsOnPiles(ByRef F As RT_Wall, ByRef MyW As WallInstance,
                                            ByRef MyI As ProjectInformation, ByRef MyN As Integer) As List(Of Double)

            ' MyCFM is passed on as the reference settlement at which each pile's axial force is
            ' read. It is 0.375 in US units, or 1 times a unit conversion factor in other systems.
            Dim MyCFM As Double = 0.375
            If MyI.UnitSystem > eUNIT_SYSTEM.US Then
                MyCFM = 1
                If Not MyI.UnitSystem = eUNIT_SYSTEM.US Then
                    Dim Dx = MOD_UnitConversions.DetermineUnitConvertor(MOD_UnitConversions.UnitConvert(eUNIT_SYSTEM.US), MOD_UnitConversions.UnitConvert(MyI.UnitSystem - 1))
                    MyCFM *= Dx.Dx
                End If
            End If

            Dim MainWallAxial As New List(Of Double)

            Dim MXXnet As Double = F.MyResults.Mnet(MyN)
            Dim PxxNetBase As Double = F.MyResults.Nbase(MyN)
            Dim ICnet As Double = 0
            Dim WallBase As Double = F.ReturnWallBase(0)
            ' TWXbase is the X of the far end of the base in the same frame as WallX; the base
            ' centre is TWXbase − WallBase/2.
            Dim TWXbase As Double = MyW.X - F.Xs + WallBase
            If Not PxxNetBase = 0 Then
                ' TEmp is where the resultant acts, and the new moment is the axial force times
                ' its offset from the base centre. Example: base 4 with TWXbase 10 puts the centre
                ' at 8. Mnet 30 and Nbase 10 put TEmp at 7, so the moment is 10 × (7 − 8) = −10.
                Dim TEmp As Double = TWXbase - MXXnet / PxxNetBase
                MXXnet = PxxNetBase * (TEmp - (TWXbase - WallBase / 2))
            Else
                Dim TEmp As Double = MyW.X - F.Xs + WallBase / 2
                ' With no axial force there is no resultant to place, so the moment about the base
                ' centre is taken as 0.
                MXXnet = 0
            End If
            MainWallAxial = CalculateAxialLoadsOnPiles(F, MyN, MyW.X, MyCFM, MXXnet, PxxNetBase)
            Return MainWallAxial
        End Function

        ''' <summary>
        ''' Rigid-cap distribution. Each pile's weight is its axial force at the reference
        ''' settlement times sin(angle). Pnet is split in proportion to the weights. The X and Y
        ''' moments are added in proportion to each pile's weighted distance from the centroid over
        ''' the second moment. Each vertical share is then turned into an axial load along the pile.
        ''' </summary>
        Function CalculateAxialLoadsOnPiles(ByRef F As RT_Wall, ByRef MyN As Integer,
                                            ByRef WallX As Double, ByRef ReportedSettlY As Double, ByRef MxxNETbase As Double, ByRef Pnet As Double) As List(Of Double)

            Dim AxialLoadPiles As New List(Of Double)
            Dim PileAxialLoads As New List(Of Double)
            Dim SUMasd As Double = 0
            Dim SUMzC As Double = 0
            Dim SUMzC2 As Double = 0
            Dim ForceAt As Double
            Dim PilelocalX As Double

            Dim centroidY As Double
            ' Base centre X, in the same frame as PilelocalX, which adds WallX to the local
            ' centroid.
            Dim WallBase As Double = WallX - F.Xs + F.ReturnWallBase(0) / 2

            With F

                For iP = 0 To F.Piles.Count - 1
                    ' Settlement is converted to displacement along the pile before the pile's
                    ' axial curve is read.
                    ForceAt = HelicalPileResults.FindForceAtY(F.MyResults.PileRES(iP).PYresponse(MyN), ReportedSettlY / Math.Sin(RAD(.Piles(iP).Pile.Angle)))
                    If .Piles(iP).Pile.Angle <> 90 Then
                        Dim DXangle As Double = ReportedSettlY * Math.Abs(Math.Cos(RAD(.Piles(iP).Pile.Angle)))
                        Dim ForceAt2 As Double = HelicalPileResults.FindLateralForceAtDX(F.MyResults.PileRES(iP).LateralPY(MyN).PY, DXangle)
                    End If
                    AxialLoadPiles.Add(ForceAt)
                    SUMasd += ForceAt * Math.Sin(RAD(.Piles(iP).Pile.Angle))
                Next
                ' Both centroids read the same pile curves at the same settlement, so they share
                ' the weights used in this loop.
                PilelocalX = AbutmentFindPileLocalCentroidXX(F, MyN, ReportedSettlY) + WallX
                centroidY = AbutmentFindPileLocalCentroidYY(F, MyN, ReportedSettlY)

                ' These are the second moments of the weights about the weighted centroid, in X
                ' and in Y. A row of piles (or one pile) has none about the line it lies on and
                ' takes no moment about that line below.
                For iP2 = 0 To F.Piles.Count - 1
                    SUMzC += Math.Abs(F.Piles(iP2).localX + WallX - PilelocalX) ^ 2 * Math.Abs(AxialLoadPiles(iP2) * Math.Sin(RAD(.Piles(iP2).Pile.Angle)))
                    SUMzC2 += Math.Abs(F.Piles(iP2).localY - centroidY) ^ 2 * Math.Abs(AxialLoadPiles(iP2) * Math.Sin(RAD(.Piles(iP2).Pile.Angle)))
                Next
            End With

            ' Moment about the X line from Pnet acting at localY 0 against the weighted Y
            ' centroid.
            Dim VmyIC As Double = Pnet * centroidY
            ' Moment about the Y line is Pnet times the offset of the pile centroid from the base
            ' centre, plus the moment carried in.
            Dim MmyIC As Double = Pnet * (PilelocalX - WallBase) + MxxNETbase

            For i = 0 To F.Piles.Count - 1
                ' Two vertical piles of equal weight at ±1 from the centroid, with Pnet 100 and
                ' MmyIC 20, get 50 − 10 = 40 and 50 + 10 = 60. Each second-moment term is skipped
                ' when it is 0.
                Dim V As Double = Pnet * AxialLoadPiles(i) * Math.Sin(RAD(F.Piles(i).Pile.Angle)) / SUMasd
                If SUMzC > 0 Then V += MmyIC * (F.Piles(i).localX + WallX - PilelocalX) * Math.Abs(AxialLoadPiles(i) * Math.Sin(RAD(F.Piles(i).Pile.Angle))) / SUMzC
                If SUMzC2 > 0 Then V += VmyIC * (F.Piles(i).localY - centroidY) * Math.Abs(AxialLoadPiles(i) * Math.Sin(RAD(F.Piles(i).Pile.Angle)) / SUMzC2)

                ' Turns the vertical share into force along the pile: 86.6 on a pile at 60°
                ' becomes 100.
                V /= Math.Abs(Math.Sin(RAD(F.Piles(i).Pile.Angle)))

                PileAxialLoads.Add(V)
            Next
            Return PileAxialLoads

        End Function

        ''' <summary>
        ''' Once piles carry the base, each stage's bearing safety factor comes from the pile
        ''' checks. Toe rotation and passive factors are set to 100, the required toe to 0, and base
        ''' contact stresses (sy, st, sve) are zeroed.
        ''' </summary>
        Sub ResetRTWallBearingPressuresAndSafetyFactors(ByRef F As RT_Wall, ByRef S As StageHolder)
            For i = 0 To F.MyResults.FSbear.GetUpperBound(0)
                F.MyResults.FSbear(i) = ResetRTWallBearingPressuresAndSafetyFactors(F, i)
                S.S(i).ToeFSrot = 100
                S.S(i).ToeFSpas = 100
                S.S(i).ToeFS = F.MyResults.FSbear(i)
                F.MyResults.FSbear_BC(i) = F.MyResults.FSbear(i)
                S.S(i).FS_Bearing = F.MyResults.FSbear(i)
                S.S(i).ReqToe = 0
                ' A factor below 1 fails the stage: a worst pile ratio of 1.25 gives 0.8, so
                ' HasFailed is set.
                If F.MyResults.FSbear(i) < 1.0 Then S.S(i).HasFailed = True Else S.S(i).HasFailed = False

                For u = 0 To F.RL.GetUpperBound(0)
                    If F.RL(u).IsAtBot Is Nothing Then Continue For ' a line not on the base, as the base length reads it
                    For i2 = 0 To F.RL(u).IsAtBot.GetUpperBound(0)
                        If F.RL(u).IsAtBot(i2) Then
                            F.RL(u).sy(i2, i) = 0
                            F.RL(u).st(i2, i) = 0
                            F.RL(u).sve(i2, i) = 0
                        End If
                    Next
                Next

            Next
        End Sub

        ''' <summary>
        ''' Takes the largest of the four geotechnical and structural check ratios over all piles
        ''' for stage MyN and returns its inverse. Ratios of 0.4 and 0.8 give 1.25. When no ratio is
        ''' positive it returns 100.
        ''' </summary>
        Function ResetRTWallBearingPressuresAndSafetyFactors(ByRef F As RT_Wall, ByRef MyN As Integer) As Double
            Dim CHETTOP As Double = 100
            ' Starts at 0, so negative ratios never become the maximum.
            Dim PierHeadFS As Double
            For i = 0 To F.Piles.Count - 1
                PierHeadFS = Math.Max(PierHeadFS, F.MyResults.PileRES(i).StressCheckGEOcomp(MyN))
                PierHeadFS = Math.Max(PierHeadFS, F.MyResults.PileRES(i).StressCheckGEOtension(MyN))
                PierHeadFS = Math.Max(PierHeadFS, F.MyResults.PileRES(i).StressCheckSTRcomp(MyN))
                PierHeadFS = Math.Max(PierHeadFS, F.MyResults.PileRES(i).StressCheckSTRtension(MyN))
            Next
            If PierHeadFS > 0 Then CHETTOP = 1 / PierHeadFS
            Return CHETTOP
        End Function

        ''' <summary>
        ''' For each pile, takes the axial force at the first stress point (the pile head) for each
        ''' active stage. Positive values are stored as compression and others as tension. It then
        ''' runs the structural checks per stage and sets ratios and the critical loads and stage.
        ''' Finally it adds pile 0's head displacement to the wall results.
        ''' </summary>
        Sub CalculatePileCapsAndChecksAllStages(ByRef F As RT_Wall, ByRef DS As DesignSection, ByRef HA As List(Of MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings), ByRef MyS As StageHolder, ByRef MPls() As Double, ByRef MPl() As Double, ByRef P3 As Project3D_Deep)
            Dim ANAL As New PileAnalysisCalculator
            ' MyN is the highest stage index; loops run 0..MyN inclusive.
            Dim MyN As Integer = DS.GetNumberOfStages()
            Dim NumP As Integer = F.Piles.Count - 1
            For i8 = 0 To NumP
                Dim PiercapResults As New LoadGroup
                PiercapResults.AddLoad(MyN)

                PiercapResults.ResizeResults(DS)
                For i = 0 To MyN
                    If MyS.S(i).BaseWallIsActive Then
                        PiercapResults.MyLoads(0).FY(i) = F.MyResults.PileRES(i8).StressPoints(i).PYpileRES(0).Paxial
                        If PiercapResults.MyLoads(0).FY(i) > 0 Then
                            F.MyResults.PileRES(i8).Fx(i) = PiercapResults.MyLoads(0).FY(i)
                        Else
                            F.MyResults.PileRES(i8).Fx(i) = 0
                            F.MyResults.PileRES(i8).FxTension(i) = PiercapResults.MyLoads(0).FY(i)
                        End If
                    End If
                Next

                ' Loads are combined after every stage's FY is set, and before the capacity checks
                ' that read them.
                PiercapResults.CalculateAllLoadsAllStages(DS)


                For i = 0 To MyN
                    If MyS.S(i).BaseWallIsActive Then
                        Call ANAL.CalculateStructuralCapacityWithCodesStressPoints(i, F.Piles(i8).Pile, DS, P3.HelicalAnchors, F.MyResults.PileRES(i8).StressPoints(i),
                                                                                   HA(i8), F.MyResults.PileRES(i8), PiercapResults, False, MPls, MPl, P3)
                        ' The critical structural check is picked per stage, straight after that
                        ' stage's capacity calculation.
                        F.MyResults.PileRES(i8).DetermineCriticalStructuralCheck(i)
                    End If
                Next


                ANAL.CalculateRatiosAndPassLoads(PiercapResults, F.MyResults.PileRES(i8).MyXML, DS, True, F.Piles(i8).Pile,
                                                 F.MyResults.PileRES(i8), HA(i8))
                ' Stress ratios are set on the pile's P-y responses after ratios and pass loads
                ' have been worked out.
                ANAL.SetStressRatios_PYresponseList(DS, F.MyResults.PileRES(i8), PiercapResults)

                F.MyResults.PileRES(i8).DetermineCriticalLoadsAndStages()

            Next

            SetMainWallDisplacement(MyS, DS, F)
            Return
        End Sub

        ''' <summary>
        ''' Adds the head displacement of pile 0 at each active, calculated stage to every wall
        ''' result elevation. The sum accumulates, so each call adds the displacement again, and
        ''' errors while adding are ignored.
        ''' </summary>
        Sub SetMainWallDisplacement(ByRef MyS As StageHolder, ByRef DS As DesignSection, ByRef F As RT_Wall)

            Dim MyN As Integer = DS.GetNumberOfStages()
            For i = 0 To MyN
                If MyS.S(i).BaseWallIsActive Then
                    Dim DX As Double = F.MyResults.PileRES(0).StressPoints(i).PYpileRES(0).DX
                    ' The calculated flag is read from the first staging of the design section,
                    ' not from MyS.
                    If DS.Staging(0).S(i).IsCalculated Then
                        Try

                            For ii = 0 To MyS.Wres.EL.GetUpperBound(0)
                                MyS.Wres.dx(ii, i) += DX
                            Next
                        Catch ex As Exception

                        End Try
                    End If
                End If
            Next
            Return


        End Sub

        ''' <summary>
        ''' Adds embankment pressure to the trapezoid loads of the front piles. It picks the piles
        ''' not shadowed by another pile, splits each into load segments, and adds the strip-load
        ''' pressure of each embankment surcharge at the segment's top and bottom stress points for
        ''' every active stage. It then recombines the loads.
        ''' </summary>
        Sub LateralPressuresDueToEmbankmentOnPiles(ByRef F As RT_Wall, ByRef DS As DesignSection, ByRef iW As Integer, ByRef MySoils() As Soil,
                                                   ByRef LTRAP As List(Of MOD_TrapLoadGroup.TrapLoadGroup), ByRef HRES() As HelicalPileResults, ByRef P3 As Project3D_Deep)
            'make list of piles that need the additional embankment load
            Dim PileList As New List(Of Integer)
            Dim InfluenceFactor As Double = 2
            ' Keeps the DR_Side of the last active stage where it is non-zero. With none found it
            ' stays −1 and follows the retained-on-the-right branches.
            Dim DR_Side As Integer = -1
            For i = 0 To DS.GetNumberOfStages()
                If DS.Staging(iW).S(i).BaseWallIsActive Then
                    If DS.Staging(iW).S(i).DR_Side Then
                        DR_Side = DS.Staging(iW).S(i).DR_Side
                    End If
                End If
            Next
            PileList = GeneratePileListForEmbankmentEffects(F, DR_Side, DS.ProjectInfo, P3.HelicalAnchors, P3.NonHelicalSections, InfluenceFactor)

            For i = 0 To PileList.Count - 1
                Dim tLload As New List(Of BasicLoadTrap)
                Dim iPile As Integer = PileList(i)
                ' Segments are built from the pile's stress points and appended to that pile's
                ' existing trapezoid loads, so the loads already there keep their positions in the
                ' list.
                tLload = GenerateTrapLoadsForPile(F.Piles(iPile), iW, DS, HRES(iPile))
                LTRAP(iPile).myLoads.AddRange(tLload)
            Next

            'added extra load for the embankments
            Dim InfluenceFactor1 As Double = 2
            Dim nWB_RT As Integer = 0
            ' Surcharges for all piles use a copy of the boring found at the first pile's X.
            Dim B As Boring = DS.BoringAtX(F.Piles(0).Pile.X, nWB_RT, MySoils, P3.Borings, P3)
            Dim MYboring As New Boring(False)
            B.CopyTo(MYboring, False, False)

            For MyN = 0 To DS.GetNumberOfStages()
                If DS.Staging(iW).S(MyN).BaseWallIsActive Then
                    Dim SurchargeList As New List(Of Surcharge)
                    Dim retainMultiplier As Double = 1
                    SurchargeList = GenerateListOfEmbankmentSurcharges(MyN, F, DR_Side, DS.Staging(iW).S(MyN), DS.Staging(iW).MyWall, DS, MYboring, MySoils, retainMultiplier, P3)
                    If SurchargeList.Count >= 0 Then
                        'add surcharge soil point

                        Dim SoilX As Double = F.x(0)
                        Dim iPile As Integer

                        Dim PileCTR As Double
                        ' added for embankment soil load , go through all possible stress points
                        With DS.Staging(iW).S(MyN)
                            For i = 0 To PileList.Count - 1
                                iPile = PileList(i)
                                ' The pile's full length is passed to the strip-load routine as
                                ' PileCTR.
                                PileCTR = F.Piles(iPile).Pile.GetLength
                                Dim stripLoadIncrement As Double = 0
                                Dim aBovPilCTR As Integer = 0

                                Dim PtotEmbank As Double = 0 'best estimate of the pressure on the stress point
                                Dim PmoveBelowPileCTR As Double = 0 'best estimate of the pressure on the stress point
                                Dim EL_Above As Double 'T2 point Above the stress point
                                For u = 0 To LTRAP(iPile).myLoads.Count - 1 ' all possible loads
                                    Dim MyStressPointAlongPileLoadTopOfPierSide As Double
                                    Dim TrapLoadELevTopPera As Double

                                    MyStressPointAlongPileLoadTopOfPierSide = LTRAP(iPile).myLoads(u).Li(MyN)
                                    ' Elevation of the segment top below the pile head: Z − Li ×
                                    ' sin(angle). With Z 0 and Li 3 this is −3 at 90° and −2.6 at
                                    ' 60°.
                                    TrapLoadELevTopPera = F.Piles(iPile).Pile.Z - LTRAP(iPile).myLoads(u).Li(MyN) * Math.Sin(RAD(F.Piles(iPile).Pile.Angle))
                                    aBovPilCTR = Find_iAtEL(HRES(iPile).StressPoints(MyN).Z, TrapLoadELevTopPera)

                                    ' An index of 0 or below is not used, so a segment starting at
                                    ' the first stress point gets no top increment.
                                    If aBovPilCTR > 0 Then
                                        'needs to be world x and world y
                                        Dim Vertical_Spacing As Double = HRES(iPile).StressPoints(MyN).SL(aBovPilCTR).v
                                        Dim Ptot1 As Dpoint
                                        Ptot1.X = HRES(iPile).StressPoints(MyN).X(aBovPilCTR)
                                        Ptot1.Y = HRES(iPile).StressPoints(MyN).Z(aBovPilCTR)
                                        For Each item As Surcharge In SurchargeList
                                            ' Each surcharge adds its strip-load pressure times
                                            ' the shaft diameter at that point, ConvDX and the
                                            ' factor 2. The increments for all surcharges are
                                            ' summed into this stage's top value Qxs.
                                            stripLoadIncrement = SH_StripLoad_ForceTreatAsSurfaceLoad(item, MyN, Ptot1, Vertical_Spacing, DS, PileCTR, EL_Above) *
                                                HRES(iPile).StressPoints(MyN).D_Shaft(aBovPilCTR) * DS.ProjectInfo.ConvDX * InfluenceFactor1
                                            LTRAP(iPile).myLoads(u).Qxs(MyN) += stripLoadIncrement

                                        Next
                                    End If

                                    ' The segment bottom is found the same way from Lf, and its
                                    ' increments go into Qxf.
                                    Dim TrapLoadELevBotPera As Double = F.Piles(iPile).Pile.Z - LTRAP(iPile).myLoads(u).Lf(MyN) * Math.Sin(RAD(F.Piles(iPile).Pile.Angle))
                                    Dim aBelowPilCTR As Integer = Find_iAtEL(HRES(iPile).StressPoints(MyN).Z, TrapLoadELevBotPera)
                                    If aBelowPilCTR > 0 Then
                                        'needs to be world x and world y
                                        Dim Vertical_Spacing As Double = HRES(iPile).StressPoints(MyN).SL(aBelowPilCTR).v
                                        Dim Ptot1 As Dpoint
                                        Ptot1.X = HRES(iPile).StressPoints(MyN).X(aBelowPilCTR)
                                        Ptot1.Y = HRES(iPile).StressPoints(MyN).Z(aBelowPilCTR)

                                        For Each item As Surcharge In SurchargeList
                                            stripLoadIncrement = SH_StripLoad_ForceTreatAsSurfaceLoad(item, MyN, Ptot1, Vertical_Spacing, DS, PileCTR, EL_Above) *
                                                HRES(iPile).StressPoints(MyN).D_Shaft(aBelowPilCTR) * DS.ProjectInfo.ConvDX * InfluenceFactor1
                                            LTRAP(iPile).myLoads(u).Qxf(MyN) += stripLoadIncrement

                                        Next
                                    End If

                                Next
                            Next
                        End With
                    End If
                End If
            Next

            For i = 0 To PileList.Count - 1
                Dim iPile As Integer = PileList(i)
                ' Run once after all stages, so each selected pile's combined loads include every
                ' increment added above.
                LTRAP(iPile).CalculateAllLoadsAllStages(DS, Nothing)
            Next


        End Sub

        ''' <summary>
        ''' Returns the indices of piles nearest the retained side, in X-sorted order rather than
        ''' input order. A pile is dropped when a pile closer in X has a Y within ± diameter ×
        ''' InfluenceFactor / 2 of it. Example: diameter 0.3 and factor 2 give a band of ±0.3. A
        ''' pile at Y 0.2 behind one at Y 0 is dropped, while one at Y 0.5 is kept.
        ''' </summary>
        Function GeneratePileListForEmbankmentEffects(ByRef F As RT_Wall, ByRef DR_SIDE As Integer,
                                                      ByRef MyI As ProjectInformation, ByRef HelicalAnchors() As Helical_Anchor,
                                                      ByRef NonHelicalSections As List(Of Object), Optional InfluenceFactor As Double = 2) As List(Of Integer)
            Dim topPilesForAnalysis As New List(Of Integer)
            Dim TopPilesWallX As New List(Of Double)
            Dim TopPilesWallY As New List(Of Double)
            Dim TopPilesDrilledHoleDiam As New List(Of Double)
            ' Starts at −1 so the first pile gets index 0.
            Dim PileCount As Integer = -1
            For Each iPile In F.Piles
                PileCount += 1
                topPilesForAnalysis.Add(PileCount)
                TopPilesWallX.Add(iPile.Pile.X)
                TopPilesWallY.Add(iPile.Pile.Y)
                TopPilesDrilledHoleDiam.Add(iPile.Pile.GetDiameterBasic(0, MyI, HelicalAnchors, NonHelicalSections))
            Next

            If DR_SIDE <= 0 Then 'retain side on the right
                'sort Lists
                For i05CT = 0 To TopPilesWallX.Count - 2
                    For CT = i05CT + 1 To TopPilesWallX.Count - 1
                        If TopPilesWallX(i05CT) > TopPilesWallX(CT) Then
                            SwapValues(TopPilesWallX(i05CT), TopPilesWallX(CT))
                            SwapValues(topPilesForAnalysis(i05CT), topPilesForAnalysis(CT))
                            SwapValues(TopPilesDrilledHoleDiam(i05CT), TopPilesDrilledHoleDiam(CT))
                            SwapValues(TopPilesWallY(i05CT), TopPilesWallY(CT))
                        End If
                    Next
                Next
                Dim maxDIndex As Integer = topPilesForAnalysis.Count - 1
                For I = 0 To topPilesForAnalysis.Count - 2
                    ' The For bound was fixed when the loop started, so this stops it once
                    ' removals have shortened the lists.
                    If I > maxDIndex Then Exit For
                    Dim UP_EL As Double = TopPilesWallY(I) - TopPilesDrilledHoleDiam(I) * InfluenceFactor / 2
                    Dim BOT_EL As Double = TopPilesWallY(I) + TopPilesDrilledHoleDiam(I) * InfluenceFactor / 2
                    ' Scans from the end so RemoveAt does not shift entries not yet visited. Piles
                    ' with equal X are never removed, since X must be strictly greater.
                    For II = maxDIndex To I + 1 Step -1
                        If TopPilesWallX(II) > TopPilesWallX(I) Then
                            If TopPilesWallY(II) <= BOT_EL And TopPilesWallY(II) >= UP_EL Then
                                TopPilesWallX.RemoveAt(II)
                                TopPilesDrilledHoleDiam.RemoveAt(II)
                                TopPilesWallY.RemoveAt(II)
                                topPilesForAnalysis.RemoveAt(II)
                                maxDIndex = topPilesForAnalysis.Count - 1
                            End If
                        End If
                    Next
                Next
            Else 'retain on the left
                'sort Lists
                For i05CT = 0 To TopPilesWallX.Count - 2
                    For CT = i05CT + 1 To TopPilesWallX.Count - 1
                        ' Here X runs descending, and below a pile is dropped only when its X is
                        ' strictly smaller.
                        If TopPilesWallX(i05CT) < TopPilesWallX(CT) Then
                            SwapValues(TopPilesWallX(i05CT), TopPilesWallX(CT))
                            SwapValues(topPilesForAnalysis(i05CT), topPilesForAnalysis(CT))
                            SwapValues(TopPilesDrilledHoleDiam(i05CT), TopPilesDrilledHoleDiam(CT))
                            SwapValues(TopPilesWallY(i05CT), TopPilesWallY(CT))
                        End If
                    Next
                Next
                Dim maxDIndex As Integer = topPilesForAnalysis.Count - 1
                For I = 0 To topPilesForAnalysis.Count - 2
                    If I > maxDIndex Then Exit For
                    Dim UP_EL As Double = TopPilesWallY(I) - TopPilesDrilledHoleDiam(I) * InfluenceFactor / 2
                    Dim BOT_EL As Double = TopPilesWallY(I) + TopPilesDrilledHoleDiam(I) * InfluenceFactor / 2
                    For II = maxDIndex To I + 1 Step -1
                        If TopPilesWallX(II) < TopPilesWallX(I) Then
                            If TopPilesWallY(II) <= BOT_EL And TopPilesWallY(II) >= UP_EL Then
                                TopPilesWallX.RemoveAt(II)
                                TopPilesDrilledHoleDiam.RemoveAt(II)
                                TopPilesWallY.RemoveAt(II)
                                topPilesForAnalysis.RemoveAt(II)
                                maxDIndex = topPilesForAnalysis.Count - 1
                            End If
                        End If
                    Next
                Next
            End If


            Return topPilesForAnalysis
        End Function

        ''' <summary>
        ''' For stage MyN, builds one surcharge per ground-surface segment lying beyond the wall on
        ''' the chosen side and rising above topValue. Each end's load is the value SVE returns at
        ''' topValue with that end's water level and pore pressure. Surcharges are active only at
        ''' MyN and are typed as water surcharges named "Embankment".
        ''' </summary>
        Function GenerateListOfEmbankmentSurcharges(ByRef MyN As Integer, ByRef F As RT_Wall, ByRef DR_Side As Integer, ByRef ST As Stage, ByRef MyW As WallInstance,
                                ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef MyLF As Double, ByRef P3 As Project3D_Deep) As List(Of Surcharge)
            'make a surcharge
            Dim MyL As New List(Of Surcharge)
            Dim EL1 As Double
            Dim EL2 As Double
            Dim P1 As Double
            Dim P2 As Double
            Dim waterLineIndex As Integer
            Dim topValue, BotVal As Double
            Dim iSTa As Integer
            Dim iLast As Integer
            Dim rtWallx As Double = F.X(0)
            Dim RETelevHOR, LEFTelevHOR As Double
            ST.GetLeftRightWaterElev(LEFTelevHOR, RETelevHOR, MyW.X)
            Dim DXWaterUp, DXwaterDOWN, SUT1, SUT2 As Double
            ' Left side: topValue is the wall's first Y and the left surface is walked.
            If DR_Side <= 0 Then
                iLast = ST.SurfaceL.GetUpperBound(0)
                topValue = F.Y(0)
                BotVal = LEFTelevHOR
            Else
                iLast = ST.SurfaceL.GetUpperBound(0)
                ' Right side: topValue is raised by the base length for the wall angle times
                ' tan(BetaWall), and the cut-off X moves to the far end of that length.
                topValue = F.Y(0) + (F.ReturnWallBase(RAD(MyW.BetaWall))) * Math.Tan(RAD(MyW.BetaWall))
                iLast = ST.SurfaceR.GetUpperBound(0)
                BotVal = RETelevHOR
                rtWallx = F.X(0) + F.ReturnWallBase(RAD(MyW.BetaWall))
            End If
            Dim SUTwall As Double
            If DR_Side <= 0 Then
                For iSTa = 0 To iLast - 1
                    EL1 = ST.SurfaceL(iSTa).Y
                    EL2 = ST.SurfaceL(iSTa + 1).Y
                    DXwaterDOWN = ST.SurfaceL(iSTa).X
                    DXWaterUp = ST.SurfaceL(iSTa + 1).X
                    ' A segment counts if either end lies left of the wall; its right end is then
                    ' clipped to the wall X.
                    If DXwaterDOWN < rtWallx Or DXWaterUp < rtWallx Then
                        If DXWaterUp > rtWallx Then DXWaterUp = rtWallx
                        ' A flat segment lying exactly at topValue adds nothing and jumps to the
                        ' next segment.
                        If EL1 = EL2 And EL1 = topValue Then GoTo ENSE1
                        ' On the left, one end above topValue is enough to make a surcharge.
                        If EL1 > topValue Or EL2 > topValue Then
                            ' Water level and pore pressure are worked out separately at each end
                            ' of the segment before SVE is evaluated there.
                            BotVal = Water_EL(MyN, DXwaterDOWN, DS, waterLineIndex)
                            P1 = Water_UatXYZ(0, DS, DXwaterDOWN, BotVal, topValue, DS.ProjectInfo)

                            BotVal = Water_EL(MyN, DXWaterUp, DS, waterLineIndex)
                            P2 = Water_UatXYZ(0, DS, DXWaterUp, BotVal, topValue, DS.ProjectInfo)

                            SUT1 = SVE(P3.Slabs, MyN, DXwaterDOWN, topValue, Water_EL(MyN, DXwaterDOWN, DS, waterLineIndex), P1,
                             ST, MyB, MyW, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, SoilCodes(0), False, P3) - SUTwall
                            SUT2 = SVE(P3.Slabs, MyN, DXWaterUp, topValue, BotVal, P2,
                             ST, MyB, MyW, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, SoilCodes(0), False, P3) - SUTwall
                            Dim MyS As New Surcharge
                            MyS.RedimStages(DS.GetNumberOfStages())
                            MyS.IsActive(MyN) = True
                            MyS.X(0) = DXwaterDOWN
                            MyS.X(1) = DXWaterUp

                            MyS.qZ(0, MyN) = SUT1
                            MyS.qZ(1, MyN) = SUT2
                            MyS.Type = WaterSurcharge
                            MyS.Name = "Embankment"
                            MyL.Add(MyS)
                        End If
                    End If
ENSE1:
                Next

            Else
                For iSTa = 0 To iLast - 1
                    EL1 = ST.SurfaceR(iSTa).Y : EL2 = ST.SurfaceR(iSTa + 1).Y
                    DXwaterDOWN = ST.SurfaceR(iSTa).X : DXWaterUp = ST.SurfaceR(iSTa + 1).X
                    ' A segment counts if either end lies right of the wall; its left end is then
                    ' clipped to the wall edge.
                    If DXwaterDOWN > rtWallx Or DXWaterUp > rtWallx Then
                        If DXwaterDOWN < rtWallx Then DXwaterDOWN = rtWallx
                        If EL1 = EL2 And EL1 = topValue Then GoTo ENSE2
                        ' On the right, both ends must be at or above topValue.
                        If EL1 >= topValue And EL2 >= topValue Then
                            BotVal = Water_EL(MyN, DXwaterDOWN, DS, waterLineIndex)
                            P1 = Water_UatXYZ(0, DS, DXwaterDOWN, BotVal, topValue, DS.ProjectInfo)
                            BotVal = Water_EL(MyN, DXWaterUp, DS, waterLineIndex)
                            P2 = Water_UatXYZ(0, DS, DXWaterUp, BotVal, topValue, DS.ProjectInfo)

                            SUT1 = SVE(P3.Slabs, MyN, DXwaterDOWN, topValue, Water_EL(MyN, DXwaterDOWN, DS, waterLineIndex), P1,
                             ST, MyB, MyW, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, SoilCodes(0), False, P3)

                            SUT2 = SVE(P3.Slabs, MyN, DXWaterUp, topValue, BotVal, P2,
                             ST, MyB, MyW, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, SoilCodes(0), False, P3)
                            Dim MyS As New Surcharge
                            MyS.RedimStages(DS.GetNumberOfStages())
                            MyS.IsActive(MyN) = True
                            MyS.X(0) = DXwaterDOWN
                            MyS.X(1) = DXWaterUp

                            MyS.qZ(0, MyN) = SUT1
                            MyS.qZ(1, MyN) = SUT2
                            MyS.Type = WaterSurcharge
                            MyS.Name = "Embankment"
                            MyL.Add(MyS)
                        End If
                    End If
ENSE2:
                Next
            End If
            Return MyL

        End Function
        ''' <summary>
        ''' Uses the first active stage's stress points (stage 0 when none is active) to lay out
        ''' segments 3 long in US units and 1 long otherwise. The resulting loads are sized for
        ''' every stage.
        ''' </summary>
        Function GenerateTrapLoadsForPile(ByRef p As FootingPile, ByRef iW As Integer, ByRef DS As DesignSection, ByRef HRES As HelicalPileResults) As List(Of BasicLoadTrap)
            Dim MyN As Integer = 0
            'gets the first stage
            For i = 0 To DS.GetNumberOfStages()
                If DS.Staging(iW).S(i).BaseWallIsActive Then
                    MyN = i
                    Exit For
                End If
            Next

            Dim SpacingFT As Double = 3
            If DS.ProjectInfo.UnitSystem > eUNIT_SYSTEM.US Then
                SpacingFT = 1
            End If
            Dim PileTotalLoadList As New List(Of BasicLoadTrap)

            'now set the lateral load profile
            Dim nST As Integer = DS.GetNumberOfStages()
            PileTotalLoadList = SetTrapLoadsAlongPile(p, MyN, HRES, SpacingFT, nST)
            Return PileTotalLoadList
        End Function

        Function SetTrapLoadsAlongPile(ByRef p As FootingPile, ByRef MyN As Integer, ByRef h As HelicalPileResults, ByRef DIV As Double, ByRef NST As Integer) As List(Of BasicLoadTrap)
            Dim MyL As Double = p.Pile.GetLength()
            Dim capnLoads As Integer = (MyL / DIV)
            Dim PileLoadList As New List(Of BasicLoadTrap)
            Dim TotLoads_stress_pointsOffset As Integer = h.StressPoints(MyN).X.GetUpperBound(0)
            Dim LoadsStepsize As Integer = TotLoads_stress_pointsOffset / capnLoads
            LoadsStepsize = Math.Max(LoadsStepsize, 1)
            'need depth from ground surface to the load
            Dim DepthTrapBot As Double
            Dim DepthTrapTop As Double
            For I = 0 To TotLoads_stress_pointsOffset - LoadsStepsize Step LoadsStepsize
                Dim MyTrap As New BasicLoadTrap
                MyTrap.ResetStages(NST)
                'top
                DepthTrapBot = Math.Sqrt((h.StressPoints(MyN).X(0) - h.StressPoints(MyN).X(I)) ^ 2 + (h.StressPoints(MyN).Z(0) - h.StressPoints(MyN).Z(I)) ^ 2)
                DepthTrapTop = Math.Sqrt((h.StressPoints(MyN).X(0) - h.StressPoints(MyN).X(I + LoadsStepsize)) ^ 2 + (h.StressPoints(MyN).Z(0) - h.StressPoints(MyN).Z(I + LoadsStepsize)) ^ 2)
                ArraySetVal(MyTrap.Li, DepthTrapBot)
                ArraySetVal(MyTrap.Lf, DepthTrapTop)

                ' −1 is True in Visual Basic, so every segment is active in every stage.
                ArraySetVal(MyTrap.IsActive, -1)
                MyTrap.IsPermanent = True
                MyTrap.Type = MyLoadTypes.FREEfield
                MyTrap.IsSameAllStages = False
                PileLoadList.Add(MyTrap)
            Next
            TotLoads_stress_pointsOffset = PileLoadList.Count - 1
            ' The last segment is stretched to the full pile length so the loads reach the tip
            ' even when the stress points do not divide evenly.
            ArraySetVal(PileLoadList(TotLoads_stress_pointsOffset).Lf, MyL)
            'left them zero everywhere else
            Return PileLoadList
        End Function



    End Class

End Module
