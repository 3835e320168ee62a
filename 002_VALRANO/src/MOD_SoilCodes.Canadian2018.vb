' Fills one General_SoilCode, passed by reference, with a six-case factor set named "Canadian
' NR24-28-2018", together with its pile resistance tables. It first sizes the case array and
' rebuilds the pile factor arrays. It then writes a service case at index 0, four ultimate cases
' at indices 1 to 4 and a seismic case at index 5. A closing loop sets the extended AASHTO flags
' on every case. Call order matters within each case: the service case calls SetAASHTOcaseFactors
' before its explicit assignments, so the explicit values stay, while cases 1 to 5 call
' SetCanadianCaseFactors after theirs, so any field that routine writes takes precedence.
Imports System.Math

Partial Module MOD_SoilCodes

#Region "WALL ALGORITHM SOIL CODES"


    ''' <summary>
    ''' S1 is changed in place and nothing is returned. OverWriteName only renames the set; every
    ''' factor written below is the same whatever name is passed.
    ''' </summary>
    Public Sub Set_Canadian_2018_WithoutCranes(ByRef S1 As General_SoilCode, Optional OverWriteName As String = "")
        Dim j As Int32
        Dim i As Int32
        ' ReDim Preserve keeps whatever entries S1.S already held and resizes the array to indices
        ' 0 to 5; if S1.S is Nothing, a new six-element array is made. Any field that a case below
        ' does not assign keeps its earlier value.
        ReDim Preserve S1.S(5)
        S1.HasGeneralCodeMode = True
        ' GeneralCodeMode gets the same constant that index 4 later passes to
        ' SetCanadianCaseFactors.
        S1.GeneralCodeMode = CANADIAN_CASE_4
        S1.Name = "Canadian NR24-28-2018"
        S1.HasAASHTOdefs = True


        ' Name already holds the default from above, so leaving the optional argument at its
        ' default keeps that name and any other string replaces it.
        If OverWriteName <> "" Then S1.Name = OverWriteName

        'for AASHTO PILE DEFINITIONS
        ReDim S1.PileR(2)
        ' PileR was just re-created without Preserve as three slots, 0 to 2. This loop puts a new
        ' PileResistanceFactors(2) in each slot before the array is passed on below.
        For j = 0 To S1.PileR.GetUpperBound(0)
            S1.PileR(j) = New PileResistanceFactors(2)
        Next

        ' P1 is only a helper instance used to call SetDefaultServiceUSA on the freshly filled
        ' PileR array; P1 itself is not stored in S1.
        Dim P1 As New PileResistanceFactors(0)
        P1.SetDefaultServiceUSA(S1.PileR)

        ' The pile resistance factors set up by this routine go into the separate PileR_AASHTO
        ' field, not into PileR.
        SetUpCanadian_NBCC_PileResistanceFactors_2005(S1.PileR_AASHTO)
        S1.HasAASHTOdefs = True


        '!!!Service!!!

        i = 0
        ' Index 0 is the only entry with IsService True, and the only one with UseInSlope and
        ' HasFSslopeRequirements set True.
        S1.S(i).Name = "Service"
        S1.S(i).Description = "Service case"
        ' SetAASHTOcaseFactors runs before the explicit assignments that follow, so for any field
        ' both touch, the value written below is the one that stays.
        SetAASHTOcaseFactors(S1.S(i), 8)

        S1.S(i).F_C = 1.0
        S1.S(i).F_Fr = 1.0
        S1.S(i).F_Su = 1.0


        S1.S(i).F_EQ = 1.0

        ' Service keeps the load factors F_EQ, F_LP and F_LV at 1.0; the ultimate cases raise or
        ' zero them.
        S1.S(i).F_LP = 1.0
        S1.S(i).F_LV = 1.0

        S1.S(i).F_ANCH_P = 1.0
        S1.S(i).F_ANCH_T = 1.0

        S1.S(i).F_Wall = 1.0
        S1.S(i).F_gDSTAB = 1.0
        S1.S(i).F_gSTAB = 1.0


        S1.S(i).F_RES = 1.0

        S1.S(i).F_WaterDR = 1.0

        S1.S(i).F_WaterRES = 1.0


        S1.S(i).F_HYDgDST = 1.0
        S1.S(i).F_HYDgSTAB = 1.0

        S1.S(i).F_DriveEarth = 1.0


        ' UseGlobalMultiplierInParatie is False in all six cases.
        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 1.0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = True


        S1.S(i).F_Qskin = 1.0
        ' Nail skin factors are higher in service (2.0, and 1.8 with tests) than in cases 1 to 5
        ' (1.54 and 1.39).
        S1.S(i).F_QskinNails = 2.0
        S1.S(i).F_QskinNailsTests = 1.8
        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        ' All six cases choose the static compression estimations for both piles and helical
        ' piles.
        S1.S(i).RcombPiles = PileResistanceEstimations.PileCompRes_STATIC
        S1.S(i).RcombHelical = PileResistanceEstimations.HelicalCompRes_STATIC

        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.0
        S1.S(i).F_Sliding = 1.0
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = True

        S1.S(i).UseFS_STR_Nails = True
        ' Service is the only case with UseFS_STR_Nails True, here at 2.0; cases 1 to 5 set it
        ' False with FS_STR_NAILS at 1.0.
        S1.S(i).FS_STR_NAILS = 2.0

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1.0
        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1.0
        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        ' These per-category minimum slope factors go with the flag set True; cases 1 to 5 set the
        ' flag False and most of the entries to -1.0.
        S1.S(i).HasFSslopeRequirements = True

        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = 1.2
        S1.S(i).FS_SlopeMinRequired_2Temporary = Round(1 / 0.75, 3)
        S1.S(i).FS_SlopeMinRequired_3Permanent = Round(1 / 0.65, 3)
        ' The 5 and 4 suffixes are assigned out of numeric order; each is a separate field, so the
        ' order has no effect.
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = 1.1
        S1.S(i).DivideRatEnd = False

        ' The nail facing factors, 1.35 and 1.5 for permanent, are the same in all six cases.
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5


        ' UseSoilReinf_FS is set True on the line just above the test, so the first branch runs
        ' and the all-1.0 Else values are reached only if that assignment changes. The same
        ' pattern repeats in every case.
        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0

            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85

            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 1.0
            S1.S(i).FS_SteelGrid_Eq = 1.0
            S1.S(i).FS_Geosynthetics_Static = 1.0
            S1.S(i).FS_Geosynthetics_Eq = 1.0
        End If
        ' Service leaves custom gravity-wall factors off and all four at 1.0; cases 1 to 5 turn
        ' them on with 1.25, 0.9, 1.35 and 1.0.
        S1.S(i).UseCustomGravityWallFactors = False
        S1.S(i).F_gWall_Bearing = 1.0
        S1.S(i).F_gWall_Sliding = 1.0
        S1.S(i).F_gBackFill_Bearing = 1.0
        S1.S(i).F_gBackFill_Sliding = 1.0

        '!!!CASE 1!!!
        i = 1
        ' Cases 1 to 4 use fixed indices, while Case 5 reaches index 5 through i += 1. The closing
        ' loop depends on i holding that last index.
        S1.S(i).Name = "Case 1"
        S1.S(i).Description = "Without cranes"
        ' Case 1 never assigns F_EQ, F_LP or F_LV. Because of ReDim Preserve, these keep what S(1)
        ' held before the call, unless SetCanadianCaseFactors writes them.
        S1.S(i).F_C = 1.0
        S1.S(i).F_Fr = 1.0
        S1.S(i).F_Su = 1.0

        ' F_ANCH_P is 1.0 in this case but 1.11 in cases 2 to 5.
        S1.S(i).F_ANCH_P = 1.0
        S1.S(i).F_ANCH_T = 1.0
        S1.S(i).F_Wall = 1.0
        S1.S(i).F_gDSTAB = 1.0
        S1.S(i).F_gSTAB = 1.0


        ' Cases 1 to 3 use F_RES 1.33; cases 4 and 5 set it to 1.0.
        S1.S(i).F_RES = 1.33

        S1.S(i).F_WaterDR = 1.0

        S1.S(i).F_WaterRES = 1.0


        S1.S(i).F_HYDgDST = 1.0
        S1.S(i).F_HYDgSTAB = 1.0

        ' F_DriveEarth is 1.35 in every non-service case, the same value as FS_DriveAtRest below.
        S1.S(i).F_DriveEarth = 1.35


        S1.S(i).UseGlobalMultiplierInParatie = False

        ' F_LPfavor is 0.9 only here; cases 2 to 5 use 1.0. Every non-service case sets F_LVfavor
        ' to 0.
        S1.S(i).F_LPfavor = 0.9
        S1.S(i).F_LVfavor = 0.0


        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False

        S1.S(i).F_Qskin = 1.0
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39
        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).RcombPiles = PileResistanceEstimations.PileCompRes_STATIC
        S1.S(i).RcombHelical = PileResistanceEstimations.HelicalCompRes_STATIC

        S1.S(i).F_Slope = 1.0
        ' The bearing factor 1.818 is shared by cases 1 to 5, against 1.0 in service.
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1.0
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0

        ' With both custom flags True, this case carries FS_DriveActive 1.5 and FS_DriveAtRest
        ' 1.35; service leaves both flags False, with values of 1.0.
        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5
        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35
        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        ' Slope requirements are off here, and only the general entry below keeps 1.0; the other
        ' categories are set to -1.0.
        S1.S(i).HasFSslopeRequirements = False

        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(i).DivideRatEnd = False

        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5


        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 1.0
            S1.S(i).FS_SteelGrid_Eq = 1.0
            S1.S(i).FS_Geosynthetics_Static = 1.0
            S1.S(i).FS_Geosynthetics_Eq = 1.0
        End If

        ' The trailing comments label the four gravity-wall factors. The same 1.25, 0.9, 1.35 and
        ' 1.0 recur in cases 2 to 5.
        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25 'Wall_Sm
        S1.S(i).F_gWall_Sliding = 0.90 'wall(favor)
        S1.S(i).F_gBackFill_Bearing = 1.35 'Backfill_Gm_Government
        S1.S(i).F_gBackFill_Sliding = 1.0 'backfill(favor)
        ' Called after every explicit field, so any field it writes overrides the value assigned
        ' above. Each case passes its own constant, from CANADIAN_CASE_1 to CANADIAN_CASE_5.
        SetCanadianCaseFactors(S1.S(i), CANADIAN_CASE_1)

        '!!!CASE 2!!!
        i = 2
        S1.S(i).Name = "Case 2"
        S1.S(i).Description = "Without cranes"
        S1.S(i).F_C = 1.0
        S1.S(i).F_Fr = 1.0
        S1.S(i).F_Su = 1.0
        ' F_EQ is 0 in cases 2 and 3 and 1.0 in cases 4 and 5.
        S1.S(i).F_EQ = 0


        ' F_LP stays 1.35 from here on, while F_LV steps down: 1.75 here, 1.35 in Case 3 and 0.5
        ' in cases 4 and 5.
        S1.S(i).F_LP = 1.35
        S1.S(i).F_LV = 1.75

        ' From this case on, F_ANCH_P is 1.11 instead of Case 1's 1.0.
        S1.S(i).F_ANCH_P = 1.11
        S1.S(i).F_ANCH_T = 1.0

        S1.S(i).F_Wall = 1.0
        S1.S(i).F_gDSTAB = 1.0
        S1.S(i).F_gSTAB = 1.0
        S1.S(i).F_RES = 1.33

        S1.S(i).F_WaterDR = 1.0

        S1.S(i).F_WaterRES = 1.0


        S1.S(i).F_HYDgDST = 1.0
        S1.S(i).F_HYDgSTAB = 1.0

        S1.S(i).F_DriveEarth = 1.35


        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False


        S1.S(i).F_Qskin = 1.0
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39
        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).RcombPiles = PileResistanceEstimations.PileCompRes_STATIC
        S1.S(i).RcombHelical = PileResistanceEstimations.HelicalCompRes_STATIC

        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1.0
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False

        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0

        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5
        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35
        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False

        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(i).DivideRatEnd = False

        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 1.0
            S1.S(i).FS_SteelGrid_Eq = 1.0
            S1.S(i).FS_Geosynthetics_Static = 1.0
            S1.S(i).FS_Geosynthetics_Eq = 1.0
        End If


        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25 'Wall_Sm
        S1.S(i).F_gWall_Sliding = 0.9 ' wall(favor)
        S1.S(i).F_gBackFill_Bearing = 1.35 ' Backfill_Gm_Government
        S1.S(i).F_gBackFill_Sliding = 1.0 ' backfill(favor)
        SetCanadianCaseFactors(S1.S(i), CANADIAN_CASE_2)


        '!!!CASE 3!!!
        i = 3
        S1.S(i).Name = "Case 3"
        S1.S(i).Description = "Without cranes"
        S1.S(i).F_C = 1.0
        S1.S(i).F_Fr = 1.0
        S1.S(i).F_Su = 1.0
        S1.S(i).F_EQ = 0

        S1.S(i).F_LP = 1.35
        ' Among the explicit values, Case 3 differs from Case 2 only in F_LV: 1.35 instead of
        ' 1.75.
        S1.S(i).F_LV = 1.35

        S1.S(i).F_ANCH_P = 1.11
        S1.S(i).F_ANCH_T = 1.0

        S1.S(i).F_Wall = 1.0
        S1.S(i).F_gDSTAB = 1.0
        S1.S(i).F_gSTAB = 1.0
        S1.S(i).F_RES = 1.33

        S1.S(i).F_WaterDR = 1.0

        S1.S(i).F_WaterRES = 1.0


        S1.S(i).F_HYDgDST = 1.0
        S1.S(i).F_HYDgSTAB = 1.0

        S1.S(i).F_DriveEarth = 1.35

        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False


        S1.S(i).F_Qskin = 1.0
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39
        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).RcombPiles = PileResistanceEstimations.PileCompRes_STATIC
        S1.S(i).RcombHelical = PileResistanceEstimations.HelicalCompRes_STATIC

        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1.0
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0

        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5
        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35
        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False

        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(i).DivideRatEnd = False

        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 1.0
            S1.S(i).FS_SteelGrid_Eq = 1.0
            S1.S(i).FS_Geosynthetics_Static = 1.0
            S1.S(i).FS_Geosynthetics_Eq = 1.0
        End If


        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25 '' Wall_Sm
        S1.S(i).F_gWall_Sliding = 0.9 ' wall(favor)
        S1.S(i).F_gBackFill_Bearing = 1.35 ' Backfill_Gm_Government
        S1.S(i).F_gBackFill_Sliding = 1.0 '' backfill(favor)
        SetCanadianCaseFactors(S1.S(i), CANADIAN_CASE_3)

        '!!!CASE 4!!!
        i = 4
        S1.S(i).Name = "Case 4"
        S1.S(i).Description = "Without cranes"
        S1.S(i).F_C = 1.0
        S1.S(i).F_Fr = 1.0
        S1.S(i).F_Su = 1.0
        ' Case 4 sets F_EQ to 1.0, F_LV to 0.5 and F_RES to 1.0, unlike cases 2 and 3.
        S1.S(i).F_EQ = 1.0

        S1.S(i).F_LP = 1.35
        S1.S(i).F_LV = 0.5

        S1.S(i).F_ANCH_P = 1.11
        S1.S(i).F_ANCH_T = 1.0

        S1.S(i).F_Wall = 1.0
        S1.S(i).F_gDSTAB = 1.0
        S1.S(i).F_gSTAB = 1.0
        S1.S(i).F_RES = 1.0

        S1.S(i).F_WaterDR = 1.0

        S1.S(i).F_WaterRES = 1.0

        S1.S(i).F_HYDgDST = 1.0
        S1.S(i).F_HYDgSTAB = 1.0

        S1.S(i).F_DriveEarth = 1.35

        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False


        S1.S(i).F_Qskin = 1.0
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39
        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).RcombPiles = PileResistanceEstimations.PileCompRes_STATIC
        S1.S(i).RcombHelical = PileResistanceEstimations.HelicalCompRes_STATIC

        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1.0
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0

        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5
        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35
        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False

        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(i).DivideRatEnd = False

        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1


            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85

            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 1.0
            S1.S(i).FS_SteelGrid_Eq = 1.0
            S1.S(i).FS_Geosynthetics_Static = 1.0
            S1.S(i).FS_Geosynthetics_Eq = 1.0
        End If


        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25 '' Wall_Sm
        S1.S(i).F_gWall_Sliding = 0.9 '' wall(favor)
        S1.S(i).F_gBackFill_Bearing = 1.35 '' Backfill_Gm_Government
        S1.S(i).F_gBackFill_Sliding = 1.0 '' backfill(favor)
        SetCanadianCaseFactors(S1.S(i), CANADIAN_CASE_4)


        ' i goes from 4 to 5 here rather than being set directly, so the loop at the end still
        ' covers this entry.
        i += 1
        '!!!CASE 5!!!
        S1.S(i).Name = "Case 5 (EQ)"
        ' Case 5 repeats every explicit value of Case 4. Only its name, description and the
        ' constant passed to SetCanadianCaseFactors differ.
        S1.S(i).Description = "Without cranes Seismic"
        S1.S(i).F_C = 1.0
        S1.S(i).F_Fr = 1.0
        S1.S(i).F_Su = 1.0
        S1.S(i).F_EQ = 1.0

        S1.S(i).F_LP = 1.35
        S1.S(i).F_LV = 0.5

        S1.S(i).F_ANCH_P = 1.11
        S1.S(i).F_ANCH_T = 1.0

        S1.S(i).F_Wall = 1.0
        S1.S(i).F_gDSTAB = 1.0
        S1.S(i).F_gSTAB = 1.0
        S1.S(i).F_RES = 1.0

        S1.S(i).F_WaterDR = 1.0

        S1.S(i).F_WaterRES = 1.0

        S1.S(i).F_HYDgDST = 1.0
        S1.S(i).F_HYDgSTAB = 1.0

        S1.S(i).F_DriveEarth = 1.35

        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False


        S1.S(i).F_Qskin = 1.0
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39
        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).RcombPiles = PileResistanceEstimations.PileCompRes_STATIC
        S1.S(i).RcombHelical = PileResistanceEstimations.HelicalCompRes_STATIC

        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1.0
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0

        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5
        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35
        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False

        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(i).DivideRatEnd = False

        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 1.0
            S1.S(i).FS_SteelGrid_Eq = 1.0
            S1.S(i).FS_Geosynthetics_Static = 1.0
            S1.S(i).FS_Geosynthetics_Eq = 1.0
        End If


        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25 '' Wall_Sm
        S1.S(i).F_gWall_Sliding = 0.9 '' wall(favor)
        S1.S(i).F_gBackFill_Bearing = 1.35 '' Backfill_Gm_Government
        S1.S(i).F_gBackFill_Sliding = 1.0 '' backfill(favor)
        SetCanadianCaseFactors(S1.S(i), CANADIAN_CASE_5)

        ' Runs over indices 0 to i, that is 0 to 5, so every case, service included, gets
        ' UseExtendedAASHTOdefinitions True, no additional non-redundant pile PHI, and
        ' PHI_NON_REDUNDANT_PILES at 1.0.
        For j = 0 To i
            S1.S(j).UseExtendedAASHTOdefinitions = True
            S1.S(j).HasAdditionalPHIforNonRedundantPiles = False
            S1.S(j).PHI_NON_REDUNDANT_PILES = 1.0
        Next j
    End Sub

#End Region

End Module
