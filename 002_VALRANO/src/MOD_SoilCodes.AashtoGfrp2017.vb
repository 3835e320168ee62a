Partial Module MOD_SoilCodes

    ''' <summary>
    ''' S1 is passed ByRef and changed in place. Nothing is returned, and no existing value of S1 is
    ''' read except through ReDim Preserve.
    ''' </summary>
    Public Sub Set_Default_AASHTO_GFRP_17_2(ByRef S1 As General_SoilCode)

        Dim K As Integer


        ' F is used only as the object that SetDefaultServiceUSA is called on. Its own factors are
        ' never copied into S1.
        Dim F As New PileResistanceFactors(0)
        ' ReDim Preserve gives indices 0 to 4, one per combination written below, and keeps
        ' existing entries. Any combination field this method does not assign keeps its earlier
        ' value.
        ReDim Preserve S1.S(4)
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = VALRANO.EC7_1_GeneralCodeModeEnum.AASHTO_FRP_17_2
        S1.Name = "AASHTO GFRP-2 (2017)"

        ' ReDim without Preserve drops any earlier pile factors, leaving three slots at indices 0
        ' to 2.
        ReDim S1.PileR(2)

        ' Each slot gets a new Service-mode object before SetDefaultServiceUSA fills the array.
        ' The bound comes from GetUpperBound, so the loop follows the ReDim size if that changes.
        For i As Integer = 0 To S1.PileR.GetUpperBound(0)
            S1.PileR(i) = New PileResistanceFactors(VALRANO.SoilStateModeEnum.Service)
        Next

        ' SetDefaultServiceUSA is called only after the loop, so it receives an array whose slots
        ' are all allocated.
        F.SetDefaultServiceUSA(S1.PileR)

        S1.HasAASHTOdefs = True

        ' K selects which element of S1.S the next block writes. Each block sets K once and then
        ' assigns through S1.S(K).
        K = 0

        ' Index 0 is the only combination here with IsService set to True. It is also the only one
        ' with UseInSlope and HasFSslopeRequirements set to True.
        S1.S(K).Name = "Creep state"

        S1.S(K).Description = "Long-term creep state with 20% of live load. Combination to be used with slope stability. " & _
                              "For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"

        S1.S(K).F_C = 1.0#
        S1.S(K).F_Fr = 1.0#
        S1.S(K).F_Su = 1.0#
        S1.S(K).F_EQ = 0#


        S1.S(K).F_LP = 1.0
        ' A live load factor of 0.2 with a permanent load factor of 1.0 matches the 20% of live
        ' load stated in the description.
        S1.S(K).F_LV = 0.2

        S1.S(K).F_ANCH_P = 1.0
        S1.S(K).F_ANCH_T = 1.0
        S1.S(K).F_Wall = 1.0
        S1.S(K).F_gDSTAB = 1.0
        S1.S(K).F_gSTAB = 1.0
        S1.S(K).F_RES = 1.0

        S1.S(K).F_WaterDR = 1.0
        S1.S(K).F_WaterRES = 1.0

        S1.S(K).F_HYDgDST = 1.0
        S1.S(K).F_HYDgSTAB = 1.0
        S1.S(K).F_DriveEarth = 1.0


        S1.S(K).UseGlobalMultiplierInParatie = False
        S1.S(K).F_LPfavor = 1.0
        S1.S(K).F_LVfavor = 1.0

        S1.S(K).UseWallFS = False
        S1.S(K).AllowFSgeoUSER = True
        S1.S(K).IsService = True

        S1.S(K).F_Qskin = 1.0
        ' The service state uses nail skin factors of 2.0, and 1.8 with tests. The four strength
        ' and extreme combinations use 1.54 and 1.39 instead.
        S1.S(K).F_QskinNails = 2.0

        S1.S(K).F_QskinNailsTests = 1.8

        S1.S(K).F_CnailM = 1.0
        S1.S(K).F_FrNailM = 1.0
        S1.S(K).F_SuNailM = 1.0

        S1.S(K).F_PL = 1.0
        S1.S(K).F_EksB = 1.0

        ' Piles use SkinResistanceGoverns and helical anchors use EndBearingGoverns, and the same
        ' pair is set in all five combinations.
        S1.S(K).RcombPiles = VALRANO.PileRcombinationEnum.SkinResistanceGoverns
        S1.S(K).RcombHelical = VALRANO.PileRcombinationEnum.EndBearingGoverns

        S1.S(K).F_Slope = 1.0


        S1.S(K).F_Bearing = 1.0
        S1.S(K).F_Sliding = 1.0

        S1.S(K).UseOnlyInSlope = False
        S1.S(K).UseInSlope = True
        S1.S(K).UseFS_STR_Nails = True
        ' Structural nail checks are switched on only in this combination, with a factor of 2.0.
        ' Combinations 1 to 4 turn them off and leave the factor at 1.0.
        S1.S(K).FS_STR_NAILS = 2.0

        S1.S(K).UseCustomFS_DriveActive = False
        S1.S(K).FS_DriveActive = 1.0
        S1.S(K).UseCustomFS_DriveAtRest = False
        S1.S(K).FS_DriveAtRest = 1.0

        S1.S(K).LinkCaseToSpecificSlopeCase = False
        S1.S(K).SlopeLinkCase = VALRANO.SlopeAnalysisMode_enumeration.Static_GeneralState

        S1.S(K).HasFSslopeRequirements = True

        '''' should be temp, usually 1.3 - 1,4;

        S1.S(K).FS_SlopeMinRequired_0General = 1.0
        ' Of the slope minima, only this service combination carries real required values, because
        ' HasFSslopeRequirements is True just above.
        S1.S(K).FS_SlopeMinRequired_1Excavate = 1.2
        ' Rounding to three decimals stores 1.333 and 1.538. These are 1/0.75 and 1/0.65 written
        ' as floating-point literals.
        S1.S(K).FS_SlopeMinRequired_2Temporary = Math.Round(1.3333333333333333, 3)
        S1.S(K).FS_SlopeMinRequired_3Permanent = Math.Round(1.5384615384615383, 3)
        ' The extreme water and earthquake minima are both 1.1. Property 5 is assigned before
        ' property 4, so the suffix numbers do not follow line order.
        S1.S(K).FS_SlopeMinRequired_5ExtremeWater = 1.1#
        S1.S(K).FS_SlopeMinRequired_4ExtremeEQK = 1.1#

        S1.S(K).DivideRatEnd = False

        S1.S(K).FS_STR_SoilNailFacing = 1.35


        S1.S(K).UseFS_STR_SoinNailFacing = True
        S1.S(K).FS_STR_SoilNailFacingPermanent = 1.5


        ' The If below tests the flag assigned on this line. With True, strips get 0.75 static and
        ' 1.0 seismic, grids 0.65 and 0.85, and geosynthetics 0.9 and 1.2. The other branch puts
        ' 1.0 in all six.
        S1.S(K).UseSoilReinf_FS = True

        If S1.S(K).UseSoilReinf_FS Then
            S1.S(K).FS_SteelStrip_Static = 0.75
            S1.S(K).FS_SteelStrip_Eq = 1.0

            S1.S(K).FS_SteelGrid_Static = 0.65
            S1.S(K).FS_SteelGrid_Eq = 0.85

            S1.S(K).FS_Geosynthetics_Static = 0.9
            S1.S(K).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(K).FS_SteelStrip_Static = 1.0
            S1.S(K).FS_SteelStrip_Eq = 1.0

            S1.S(K).FS_SteelGrid_Static = 1.0
            S1.S(K).FS_SteelGrid_Eq = 1.0

            S1.S(K).FS_Geosynthetics_Static = 1.0
            S1.S(K).FS_Geosynthetics_Eq = 1.0
        End If


        ' The service state keeps custom gravity wall factors off and leaves all four at 1.0.
        ' Combinations 1 to 4 turn them on with 1.25, 0.9, 1.35 and 1.0.
        S1.S(K).UseCustomGravityWallFactors = False
        S1.S(K).F_gWall_Bearing = 1.0
        S1.S(K).F_gWall_Sliding = 1.0
        S1.S(K).F_gBackFill_Bearing = 1.0
        S1.S(K).F_gBackFill_Sliding = 1.0


        ''''' SECOND COMBINATION


        K = 1

        ' Strength Ia and Strength Ib differ only in two permanent load factors: F_LP is 1.0 here
        ' and 1.35 in Ib, and F_LPfavor is 0.9 here and 1.0 in Ib.
        S1.S(K).Name = "Strength Ia"

        S1.S(K).Description = "Basic load combination relating to normal use without wind (with min factors for permanent favorable loads). Combination is not applicable to slope stability analysis."

        S1.S(K).F_C = 1.0#
        S1.S(K).F_Fr = 1.0#
        S1.S(K).F_Su = 1.0#
        S1.S(K).F_EQ = 0#

        S1.S(K).F_LP = 1.0
        S1.S(K).F_LV = 1.75

        ' F_ANCH_P moves from 1.0 in the service state to 1.11 in all four strength and extreme
        ' combinations.
        S1.S(K).F_ANCH_P = 1.11
        S1.S(K).F_ANCH_T = 1.0
        S1.S(K).F_Wall = 1.0
        S1.S(K).F_gDSTAB = 1.0
        S1.S(K).F_gSTAB = 1.0
        S1.S(K).F_RES = 1.0

        S1.S(K).F_WaterDR = 1.0
        S1.S(K).F_WaterRES = 1.0

        S1.S(K).F_HYDgDST = 1.0
        S1.S(K).F_HYDgSTAB = 1.0
        ' The driving earth factor is 1.35 in every non-service combination, against 1.0 at index
        ' 0.
        S1.S(K).F_DriveEarth = 1.35

        S1.S(K).UseGlobalMultiplierInParatie = False
        S1.S(K).F_LPfavor = 0.9
        ' A favourable live load factor of 0 leaves favourable live load out of this combination.
        ' The same value is used through index 4.
        S1.S(K).F_LVfavor = 0.0


        S1.S(K).UseWallFS = False
        S1.S(K).AllowFSgeoUSER = True
        ' IsService False marks indices 1 to 4 as non-service states, in contrast with index 0.
        S1.S(K).IsService = False

        S1.S(K).F_Qskin = 1.0
        S1.S(K).F_QskinNails = 1.54
        S1.S(K).F_QskinNailsTests = 1.39
        S1.S(K).F_CnailM = 1.0
        S1.S(K).F_FrNailM = 1.0
        S1.S(K).F_SuNailM = 1.0


        S1.S(K).F_PL = 1.0
        S1.S(K).F_EksB = 1.0

        S1.S(K).RcombPiles = VALRANO.PileRcombinationEnum.SkinResistanceGoverns
        S1.S(K).RcombHelical = VALRANO.PileRcombinationEnum.EndBearingGoverns

        S1.S(K).F_Slope = 1.0

        ' F_Bearing is 1.818 in combinations 1 to 4, which is about 1/0.55 (0.55 × 1.818 ≈ 1.0).
        ' The service state uses 1.0.
        S1.S(K).F_Bearing = 1.818
        S1.S(K).F_Sliding = 1.0

        S1.S(K).UseOnlyInSlope = False
        ' UseInSlope False matches the description's statement that this combination does not
        ' apply to slope stability.
        S1.S(K).UseInSlope = False
        S1.S(K).UseFS_STR_Nails = False
        S1.S(K).FS_STR_NAILS = 1.0

        ' Custom drive factors of 1.5 for active pressure and 1.35 for at-rest pressure are
        ' switched on for indices 1 to 4. The service state leaves both off at 1.0.
        S1.S(K).UseCustomFS_DriveActive = True
        S1.S(K).FS_DriveActive = 1.5
        S1.S(K).UseCustomFS_DriveAtRest = True
        S1.S(K).FS_DriveAtRest = 1.35

        S1.S(K).LinkCaseToSpecificSlopeCase = False
        S1.S(K).SlopeLinkCase = VALRANO.SlopeAnalysisMode_enumeration.Static_GeneralState

        ' With requirements off, the excavation, temporary, permanent and extreme minima are
        ' written as -1. Only the general minimum keeps 1.0.
        S1.S(K).HasFSslopeRequirements = False

        S1.S(K).FS_SlopeMinRequired_0General = 1.0
        S1.S(K).FS_SlopeMinRequired_1Excavate = -1
        S1.S(K).FS_SlopeMinRequired_2Temporary = -1
        S1.S(K).FS_SlopeMinRequired_3Permanent = -1
        S1.S(K).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(K).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(K).DivideRatEnd = False

        ' The facing factor is 1.35 for temporary use and 1.5 for permanent use, with the same
        ' pair set in every combination.
        S1.S(K).FS_STR_SoilNailFacing = 1.35

        S1.S(K).UseFS_STR_SoinNailFacing = True
        S1.S(K).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(K).UseSoilReinf_FS = True


        ' This branch test repeats the pattern of index 0, so the reinforcement factors of every
        ' combination come out identical.
        If S1.S(K).UseSoilReinf_FS Then
            S1.S(K).FS_SteelStrip_Static = 0.75
            S1.S(K).FS_SteelStrip_Eq = 1.0

            S1.S(K).FS_SteelGrid_Static = 0.65
            S1.S(K).FS_SteelGrid_Eq = 0.85

            S1.S(K).FS_Geosynthetics_Static = 0.9
            S1.S(K).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(K).FS_SteelStrip_Static = 1.0
            S1.S(K).FS_SteelStrip_Eq = 1.0

            S1.S(K).FS_SteelGrid_Static = 1.0
            S1.S(K).FS_SteelGrid_Eq = 1.0

            S1.S(K).FS_Geosynthetics_Static = 1.0
            S1.S(K).FS_Geosynthetics_Eq = 1.0
        End If


        ' Gravity wall and backfill factors are custom here: the wall gets 1.25 for bearing and
        ' 0.9 for sliding, and the backfill gets 1.35 and 1.0.
        S1.S(K).UseCustomGravityWallFactors = True
        S1.S(K).F_gWall_Bearing = 1.25
        S1.S(K).F_gWall_Sliding = 0.9
        S1.S(K).F_gBackFill_Bearing = 1.35
        S1.S(K).F_gBackFill_Sliding = 1.0

'''''''''''''''''''''' NEXT COMBO

        K = 2

        ' Index 2 copies index 1 except for F_LP and F_LPfavor.
        S1.S(K).Name = "Strength Ib"

        S1.S(K).Description = "Basic load combination relating to normal use without wind (with max factors for permanent favorable loads). Combination is not applicable to slope stability analysis."

        S1.S(K).F_C = 1.0#
        S1.S(K).F_Fr = 1.0#
        S1.S(K).F_Su = 1.0#
        S1.S(K).F_EQ = 0#

        ' Permanent loads are factored by 1.35 here, against 1.0 in Strength Ia. The favourable
        ' permanent factor rises from 0.9 to 1.0.
        S1.S(K).F_LP = 1.35
        S1.S(K).F_LV = 1.75

        S1.S(K).F_ANCH_P = 1.11
        S1.S(K).F_ANCH_T = 1.0
        S1.S(K).F_Wall = 1.0
        S1.S(K).F_gDSTAB = 1.0
        S1.S(K).F_gSTAB = 1.0
        S1.S(K).F_RES = 1.0

        S1.S(K).F_WaterDR = 1.0
        S1.S(K).F_WaterRES = 1.0

        S1.S(K).F_HYDgDST = 1.0
        S1.S(K).F_HYDgSTAB = 1.0
        S1.S(K).F_DriveEarth = 1.35

        S1.S(K).UseGlobalMultiplierInParatie = False
        S1.S(K).F_LPfavor = 1.0
        S1.S(K).F_LVfavor = 0.0


        S1.S(K).UseWallFS = False
        S1.S(K).AllowFSgeoUSER = True
        S1.S(K).IsService = False

        S1.S(K).F_Qskin = 1.0
        S1.S(K).F_QskinNails = 1.54
        S1.S(K).F_QskinNailsTests = 1.39
        S1.S(K).F_CnailM = 1.0
        S1.S(K).F_FrNailM = 1.0
        S1.S(K).F_SuNailM = 1.0


        S1.S(K).F_PL = 1.0
        S1.S(K).F_EksB = 1.0

        S1.S(K).RcombPiles = VALRANO.PileRcombinationEnum.SkinResistanceGoverns
        S1.S(K).RcombHelical = VALRANO.PileRcombinationEnum.EndBearingGoverns

        S1.S(K).F_Slope = 1.0

        S1.S(K).F_Bearing = 1.818
        S1.S(K).F_Sliding = 1.0

        S1.S(K).UseOnlyInSlope = False
        S1.S(K).UseInSlope = False
        S1.S(K).UseFS_STR_Nails = False
        S1.S(K).FS_STR_NAILS = 1.0

        S1.S(K).UseCustomFS_DriveActive = True
        S1.S(K).FS_DriveActive = 1.5
        S1.S(K).UseCustomFS_DriveAtRest = True
        S1.S(K).FS_DriveAtRest = 1.35

        S1.S(K).LinkCaseToSpecificSlopeCase = False
        S1.S(K).SlopeLinkCase = VALRANO.SlopeAnalysisMode_enumeration.Static_GeneralState

        S1.S(K).HasFSslopeRequirements = False

        S1.S(K).FS_SlopeMinRequired_0General = 1.0
        S1.S(K).FS_SlopeMinRequired_1Excavate = -1
        S1.S(K).FS_SlopeMinRequired_2Temporary = -1
        S1.S(K).FS_SlopeMinRequired_3Permanent = -1
        S1.S(K).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(K).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(K).DivideRatEnd = False

        S1.S(K).FS_STR_SoilNailFacing = 1.35

        S1.S(K).UseFS_STR_SoinNailFacing = True
        S1.S(K).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(K).UseSoilReinf_FS = True


        ' Same flag-driven reinforcement block as the earlier combinations, so the static and
        ' seismic values match them.
        If S1.S(K).UseSoilReinf_FS Then
            S1.S(K).FS_SteelStrip_Static = 0.75
            S1.S(K).FS_SteelStrip_Eq = 1.0

            S1.S(K).FS_SteelGrid_Static = 0.65
            S1.S(K).FS_SteelGrid_Eq = 0.85

            S1.S(K).FS_Geosynthetics_Static = 0.9
            S1.S(K).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(K).FS_SteelStrip_Static = 1.0
            S1.S(K).FS_SteelStrip_Eq = 1.0

            S1.S(K).FS_SteelGrid_Static = 1.0
            S1.S(K).FS_SteelGrid_Eq = 1.0

            S1.S(K).FS_Geosynthetics_Static = 1.0
            S1.S(K).FS_Geosynthetics_Eq = 1.0
        End If


        S1.S(K).UseCustomGravityWallFactors = True
        S1.S(K).F_gWall_Bearing = 1.25
        S1.S(K).F_gWall_Sliding = 0.9
        S1.S(K).F_gBackFill_Bearing = 1.35
        S1.S(K).F_gBackFill_Sliding = 1.0


        '''''''''''' NEXT COMBO

        K = 3

        ' Strength II keeps the permanent factors of Ib but lowers the live load factor to 1.35.
        S1.S(K).Name = "Strength II"

        S1.S(K).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles"

        S1.S(K).F_C = 1.0#
        S1.S(K).F_Fr = 1.0#
        S1.S(K).F_Su = 1.0#
        S1.S(K).F_EQ = 0#

        S1.S(K).F_LP = 1.35
        S1.S(K).F_LV = 1.35

        S1.S(K).F_ANCH_P = 1.11
        S1.S(K).F_ANCH_T = 1.0
        S1.S(K).F_Wall = 1.0
        S1.S(K).F_gDSTAB = 1.0
        S1.S(K).F_gSTAB = 1.0
        S1.S(K).F_RES = 1.0

        S1.S(K).F_WaterDR = 1.0
        S1.S(K).F_WaterRES = 1.0

        S1.S(K).F_HYDgDST = 1.0
        S1.S(K).F_HYDgSTAB = 1.0
        S1.S(K).F_DriveEarth = 1.35

        S1.S(K).UseGlobalMultiplierInParatie = False
        S1.S(K).F_LPfavor = 1.0
        S1.S(K).F_LVfavor = 0.0


        S1.S(K).UseWallFS = False
        S1.S(K).AllowFSgeoUSER = True
        S1.S(K).IsService = False

        S1.S(K).F_Qskin = 1.0
        S1.S(K).F_QskinNails = 1.54
        S1.S(K).F_QskinNailsTests = 1.39
        S1.S(K).F_CnailM = 1.0
        S1.S(K).F_FrNailM = 1.0
        S1.S(K).F_SuNailM = 1.0


        S1.S(K).F_PL = 1.0
        S1.S(K).F_EksB = 1.0

        ' This field is written again further down in the same block, also with 1.35. The later
        ' assignment is the one that stays, so both lines must change together.
        S1.S(K).FS_STR_SoilNailFacing = 1.35  '' AASHTO 2010

        S1.S(K).RcombPiles = VALRANO.PileRcombinationEnum.SkinResistanceGoverns
        S1.S(K).RcombHelical = VALRANO.PileRcombinationEnum.EndBearingGoverns

        S1.S(K).F_Slope = 1.0


        S1.S(K).F_Bearing = 1.818
        S1.S(K).F_Sliding = 1.0

        S1.S(K).UseOnlyInSlope = False
        S1.S(K).UseInSlope = False
        S1.S(K).UseFS_STR_Nails = False
        S1.S(K).FS_STR_NAILS = 1.0

        S1.S(K).UseCustomFS_DriveActive = True
        S1.S(K).FS_DriveActive = 1.5
        S1.S(K).UseCustomFS_DriveAtRest = True
        S1.S(K).FS_DriveAtRest = 1.35

        S1.S(K).LinkCaseToSpecificSlopeCase = False
        S1.S(K).SlopeLinkCase = VALRANO.SlopeAnalysisMode_enumeration.Static_GeneralState

        ' Slope requirements are off for Strength II, so only the general minimum keeps a positive
        ' value.
        S1.S(K).HasFSslopeRequirements = False
        S1.S(K).FS_SlopeMinRequired_0General = 1.0
        S1.S(K).FS_SlopeMinRequired_1Excavate = -1
        S1.S(K).FS_SlopeMinRequired_2Temporary = -1
        S1.S(K).FS_SlopeMinRequired_3Permanent = -1
        S1.S(K).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(K).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(K).DivideRatEnd = False

        S1.S(K).FS_STR_SoilNailFacing = 1.35

        S1.S(K).UseFS_STR_SoinNailFacing = True
        S1.S(K).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(K).UseSoilReinf_FS = True

        If S1.S(K).UseSoilReinf_FS Then
            S1.S(K).FS_SteelStrip_Static = 0.75
            S1.S(K).FS_SteelStrip_Eq = 1.0

            S1.S(K).FS_SteelGrid_Static = 0.65
            S1.S(K).FS_SteelGrid_Eq = 0.85

            S1.S(K).FS_Geosynthetics_Static = 0.9
            S1.S(K).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(K).FS_SteelStrip_Static = 1.0
            S1.S(K).FS_SteelStrip_Eq = 1.0

            S1.S(K).FS_SteelGrid_Static = 1.0
            S1.S(K).FS_SteelGrid_Eq = 1.0

            S1.S(K).FS_Geosynthetics_Static = 1.0
            S1.S(K).FS_Geosynthetics_Eq = 1.0
        End If


        ' The gravity wall factors repeat the values of indices 1 and 2.
        S1.S(K).UseCustomGravityWallFactors = True
        S1.S(K).F_gWall_Bearing = 1.25
        S1.S(K).F_gWall_Sliding = 0.9
        S1.S(K).F_gBackFill_Bearing = 1.35
        S1.S(K).F_gBackFill_Sliding = 1.0


        ''''''''''''''''''''''''''''''''' fifth combo

        K = 4

        ' Index 4 is the last slot allocated by the ReDim Preserve at the top. A sixth combination
        ' would need a larger bound there.
        S1.S(K).Name = "Extreme I"

        S1.S(K).Description = "EQK: Load combination including earthquake, load factor gammaEQ might have to be determined for each project."


        S1.S(K).F_C = 1.0#
        S1.S(K).F_Fr = 1.0#
        S1.S(K).F_Su = 1.0#
        ' F_EQ is 1.0 only here. All other combinations set it to 0, so this is the only
        ' combination that includes earthquake load.
        S1.S(K).F_EQ = 1.0#

        S1.S(K).F_LP = 1.35
        ' Live load drops to 0.5 in the earthquake combination, while permanent load stays at
        ' 1.35.
        S1.S(K).F_LV = 0.5

        S1.S(K).F_ANCH_P = 1.11
        S1.S(K).F_ANCH_T = 1.0
        S1.S(K).F_Wall = 1.0
        S1.S(K).F_gDSTAB = 1.0
        S1.S(K).F_gSTAB = 1.0
        S1.S(K).F_RES = 1.0

        S1.S(K).F_WaterDR = 1.0
        S1.S(K).F_WaterRES = 1.0

        S1.S(K).F_HYDgDST = 1.0
        S1.S(K).F_HYDgSTAB = 1.0
        S1.S(K).F_DriveEarth = 1.35

        S1.S(K).UseGlobalMultiplierInParatie = False
        S1.S(K).F_LPfavor = 1.0
        S1.S(K).F_LVfavor = 0.0


        S1.S(K).UseWallFS = False
        S1.S(K).AllowFSgeoUSER = True
        S1.S(K).IsService = False

        S1.S(K).F_Qskin = 1.0
        S1.S(K).F_QskinNails = 1.54
        S1.S(K).F_QskinNailsTests = 1.39
        S1.S(K).F_CnailM = 1.0
        S1.S(K).F_FrNailM = 1.0
        S1.S(K).F_SuNailM = 1.0


        S1.S(K).F_PL = 1.0
        S1.S(K).F_EksB = 1.0

        S1.S(K).RcombPiles = VALRANO.PileRcombinationEnum.SkinResistanceGoverns
        S1.S(K).RcombHelical = VALRANO.PileRcombinationEnum.EndBearingGoverns

        S1.S(K).F_Slope = 1.0

        ' Bearing and sliding factors are unchanged from the strength combinations: 1.818 and 1.0.
        S1.S(K).F_Bearing = 1.818
        S1.S(K).F_Sliding = 1.0

        S1.S(K).UseOnlyInSlope = False
        S1.S(K).UseInSlope = False
        S1.S(K).UseFS_STR_Nails = False
        S1.S(K).FS_STR_NAILS = 1.0

        S1.S(K).UseCustomFS_DriveActive = True
        S1.S(K).FS_DriveActive = 1.5
        S1.S(K).UseCustomFS_DriveAtRest = True
        S1.S(K).FS_DriveAtRest = 1.35

        S1.S(K).LinkCaseToSpecificSlopeCase = False
        S1.S(K).SlopeLinkCase = VALRANO.SlopeAnalysisMode_enumeration.Static_GeneralState

        ' As in indices 1 to 3, slope requirements are off and the specific minima are stored as
        ' -1.
        S1.S(K).HasFSslopeRequirements = False

        S1.S(K).FS_SlopeMinRequired_0General = 1.0
        S1.S(K).FS_SlopeMinRequired_1Excavate = -1
        S1.S(K).FS_SlopeMinRequired_2Temporary = -1
        S1.S(K).FS_SlopeMinRequired_3Permanent = -1
        S1.S(K).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(K).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(K).DivideRatEnd = False


        S1.S(K).FS_STR_SoilNailFacing = 1.35

        S1.S(K).UseFS_STR_SoinNailFacing = True
        S1.S(K).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(K).UseSoilReinf_FS = True

        ' The reinforcement factors follow the flag set just above, giving the same six values as
        ' the other four combinations.
        If S1.S(K).UseSoilReinf_FS Then
            S1.S(K).FS_SteelStrip_Static = 0.75
            S1.S(K).FS_SteelStrip_Eq = 1.0

            S1.S(K).FS_SteelGrid_Static = 0.65
            S1.S(K).FS_SteelGrid_Eq = 0.85

            S1.S(K).FS_Geosynthetics_Static = 0.9
            S1.S(K).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(K).FS_SteelStrip_Static = 1.0
            S1.S(K).FS_SteelStrip_Eq = 1.0

            S1.S(K).FS_SteelGrid_Static = 1.0
            S1.S(K).FS_SteelGrid_Eq = 1.0

            S1.S(K).FS_Geosynthetics_Static = 1.0
            S1.S(K).FS_Geosynthetics_Eq = 1.0
        End If

        ' These values close the preset. No other field of S1 is written after this block.
        S1.S(K).UseCustomGravityWallFactors = True
        S1.S(K).F_gWall_Bearing = 1.25
        S1.S(K).F_gWall_Sliding = 0.9
        S1.S(K).F_gBackFill_Bearing = 1.35
        S1.S(K).F_gBackFill_Sliding = 1.0


    End Sub

End Module
