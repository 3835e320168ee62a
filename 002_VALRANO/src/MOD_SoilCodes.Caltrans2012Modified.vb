' Fills a General_SoilCode with five fixed load-and-resistance cases in S1.S: one service case
' (index 0), three strength cases (1 to 3) and one extreme earthquake case (4). The single routine
' first resizes the case array, sets the code-level flags and rebuilds the pile resistance table.
' It then writes each case's factors in turn through the shared code_case index. Every case block
' assigns the same group of fields, so those fields are fully overwritten, while any other fields
' of entries kept by ReDim Preserve hold their earlier values. Only the temporary and permanent
' slope minimums are computed; everything else is a literal.
Option Strict Off
Option Explicit On

' Defines soil and load factors based on different design codes
Partial Module MOD_SoilCodes

    ''' <summary>
    ''' S1 is passed ByRef so the resized S and PileR arrays reach the caller's variable, which
    ''' matters even if General_SoilCode is a structure. Afterwards S1.S has upper bound 4 and
    ''' S1.PileR has upper bound 2.
    ''' </summary>
    Public Sub Set_Default_CALTRANS_2012_MODIFIED(ByRef S1 As General_SoilCode)
        Dim i As Integer
        Dim code_case As Integer
        ' This object is created only to call SetDefaultServiceUSA below; it is not stored in S1.
        Dim PResist As New PileResistanceFactors(0)
        ' ReDim Preserve keeps entries 0 to 4 already in S1.S and drops anything above index 4. A
        ' shorter old array grows and a longer one is cut, leaving exactly five cases for the
        ' blocks below.
        ReDim Preserve S1.S(4)
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = 4
        S1.Name = "CALTRANS LRFD (2012) x Approach "


        'Service
        ReDim S1.PileR(2)
        ' PileR was just recreated without Preserve, so earlier pile factors are gone. Each of the
        ' three slots gets a new PileResistanceFactors(2), so the call below receives objects
        ' rather than empty slots.
        For i = 0 To S1.PileR.GetUpperBound(0)
            S1.PileR(i) = New PileResistanceFactors(2)
        Next
        ' This runs after the loop so the default service pile values are written onto the freshly
        ' created objects in S1.PileR.
        PResist.SetDefaultServiceUSA(S1.PileR)

        ' This is set once for the whole code object, not per case.
        S1.HasAASHTOdefs = True
        ' Case 0 is the only service case. Its load and material factors are neutral 1.0, and it
        ' is the only case that carries minimum slope safety-factor requirements.
        code_case = 0
        S1.S(code_case).Name = "Service I"
        S1.S(code_case).Description = "Normal operational use with winds up to 55 mph. Combination to be used with slope stability. For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"
        ' A multiplier of 1.0 leaves strengths and loads unchanged, so service results use
        ' unfactored values.
        S1.S(code_case).F_C = 1.0
        S1.S(code_case).F_Fr = 1.0
        S1.S(code_case).F_Su = 1.0
        S1.S(code_case).F_EQ = 1.0
        S1.S(code_case).F_LP = 1.0
        S1.S(code_case).F_LV = 1.0
        S1.S(code_case).F_ANCH_P = 1.0
        S1.S(code_case).F_ANCH_T = 1.0
        S1.S(code_case).F_Wall = 1.0
        S1.S(code_case).F_gDSTAB = 1.0
        S1.S(code_case).F_gSTAB = 1.0
        S1.S(code_case).F_RES = 1.0

        S1.S(code_case).F_WaterDR = 1.0
        S1.S(code_case).F_WaterRES = 1.0
        S1.S(code_case).F_HYDgDST = 1.0
        S1.S(code_case).F_HYDgSTAB = 1.0

        S1.S(code_case).F_DriveEarth = 1.0
        ' Service is the only case that leaves this global multiplier off; cases 1 to 4 switch it
        ' on alongside F_DriveEarth 1.35.
        S1.S(code_case).UseGlobalMultiplierInParatie = False
        S1.S(code_case).F_LPfavor = 1.0
        S1.S(code_case).F_LVfavor = 1.0
        S1.S(code_case).UseWallFS = False
        S1.S(code_case).AllowFSgeoUSER = True
        S1.S(code_case).IsService = True


        'Piles/soil nails
        S1.S(code_case).F_Qskin = 1.0
        ' The service nail skin factors, 2.0 and 1.8 with tests, are higher than the 1.54 and 1.39
        ' that all four other cases use.
        S1.S(code_case).F_QskinNails = 2.0
        S1.S(code_case).F_QskinNailsTests = 1.8
        S1.S(code_case).F_CnailM = 1.0
        S1.S(code_case).F_FrNailM = 1.0
        S1.S(code_case).F_SuNailM = 1.0
        S1.S(code_case).F_PL = 1.0
        S1.S(code_case).F_EksB = 1.0

        S1.S(code_case).RcombPiles = 0 'sum
        S1.S(code_case).RcombHelical = 2 'min

        S1.S(code_case).F_Slope = 1.0
        S1.S(code_case).F_Bearing = 1.0
        S1.S(code_case).F_Sliding = 1.0

        S1.S(code_case).UseOnlyInSlope = False
        ' Only case 0 is offered to slope analysis. Cases 1 to 4 set UseInSlope False, in line
        ' with their descriptions.
        S1.S(code_case).UseInSlope = True


        ' The nail structural factor 2.0 is switched on only here; cases 1 to 4 turn the flag off
        ' and store 1.0.
        S1.S(code_case).UseFS_STR_Nails = True
        S1.S(code_case).FS_STR_NAILS = 2.0

        ' The custom driving factors are off in the service case, and 1.0 is stored in both
        ' values.
        S1.S(code_case).UseCustomFS_DriveActive = False
        S1.S(code_case).FS_DriveActive = 1.0
        S1.S(code_case).UseCustomFS_DriveAtRest = False
        S1.S(code_case).FS_DriveAtRest = 1.0

        S1.S(code_case).LinkCaseToSpecificSlopeCase = False
        S1.S(code_case).SlopeLinkCase = 0
        ' These minimums are the only slope requirements in the set. General 1.0, excavation 1.2,
        ' and 1.1 for both extreme water and earthquake.
        S1.S(code_case).HasFSslopeRequirements = True
        S1.S(code_case).FS_SlopeMinRequired_0General = 1.0
        S1.S(code_case).FS_SlopeMinRequired_1Excavate = 1.2
        ' Rounded to three decimals: 1.3 / 0.975 = 1.3333… gives 1.333. On the next line, 1.5 /
        ' 0.975 = 1.53846… gives 1.538.
        S1.S(code_case).FS_SlopeMinRequired_2Temporary = Math.Round((1.3 / 0.975), 3)
        S1.S(code_case).FS_SlopeMinRequired_3Permanent = Math.Round((1.5 / 0.975), 3)
        S1.S(code_case).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(code_case).FS_SlopeMinRequired_4ExtremeEQK = 1.1
        S1.S(code_case).DivideRatEnd = False

        ' The facing factors 1.35 and the permanent 1.5 are identical in all five cases.
        S1.S(code_case).FS_STR_SoilNailFacing = 1.35
        S1.S(code_case).UseFS_STR_SoinNailFacing = True
        S1.S(code_case).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(code_case).DoNotUseNetWaterMethod = False

        'Reinforced Soil Slopes Factors of Safety Based on Tiered Approach:
        S1.S(code_case).UseSoilReinf_FS = True
        ' The flag is set True just above, so only the first branch runs. The Else branch, with
        ' neutral 1.0 factors, applies only if that assignment is changed to False.
        If S1.S(code_case).UseSoilReinf_FS = True Then
            ' These reinforcement values (strip 0.75/1.0, grid 0.65/0.85, geosynthetics 0.9/1.2)
            ' repeat unchanged in every case.
            S1.S(code_case).FS_SteelStrip_Static = 0.75
            S1.S(code_case).FS_SteelStrip_Eq = 1.0
            S1.S(code_case).FS_SteelGrid_Static = 0.65
            S1.S(code_case).FS_SteelGrid_Eq = 0.85
            S1.S(code_case).FS_Geosynthetics_Static = 0.9
            S1.S(code_case).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(code_case).FS_SteelStrip_Static = 1.0
            S1.S(code_case).FS_SteelStrip_Eq = 1.0
            S1.S(code_case).FS_SteelGrid_Static = 1.0
            S1.S(code_case).FS_SteelGrid_Eq = 1.0
            S1.S(code_case).FS_Geosynthetics_Static = 1.0
            S1.S(code_case).FS_Geosynthetics_Eq = 1.0
        End If

        ' Gravity wall factors are off in service and all 1.0. Cases 1 to 4 switch them on with
        ' non-neutral values.
        S1.S(code_case).UseCustomGravityWallFactors = False
        S1.S(code_case).F_gWall_Bearing = 1.0
        S1.S(code_case).F_gWall_Sliding = 1.0
        S1.S(code_case).F_gBackFill_Bearing = 1.0
        S1.S(code_case).F_gBackFill_Sliding = 1.0

        ' Case 1 uses the minimum factors for permanent favourable loads. F_EQ is 0, so earthquake
        ' action is excluded, and the variable load factor is 1.75.
        code_case = 1
        S1.S(code_case).Name = "Strength Ia"
        S1.S(code_case).Description = "Basic load combination relating to normal use without wind (with min factors for permanent favorable loads). Combination is not applicable to slope stability analysis."
        S1.S(code_case).F_C = 1.0
        S1.S(code_case).F_Fr = 1.0
        S1.S(code_case).F_Su = 1.0
        S1.S(code_case).F_EQ = 0.0
        S1.S(code_case).F_LP = 1.0
        S1.S(code_case).F_LV = 1.75
        S1.S(code_case).F_ANCH_P = 1.11 'FS=1.8
        S1.S(code_case).F_ANCH_T = 1.0
        S1.S(code_case).F_Wall = 1.0
        S1.S(code_case).F_gDSTAB = 1.0
        S1.S(code_case).F_gSTAB = 1.0
        S1.S(code_case).F_RES = 1.0

        S1.S(code_case).F_WaterDR = 1.0
        S1.S(code_case).F_WaterRES = 1.0
        S1.S(code_case).F_HYDgDST = 1.0
        S1.S(code_case).F_HYDgSTAB = 1.0

        ' From here on, every strength and extreme case uses F_DriveEarth 1.35 with the global
        ' multiplier switched on.
        S1.S(code_case).F_DriveEarth = 1.35
        S1.S(code_case).UseGlobalMultiplierInParatie = True
        ' Besides name and description, Strength Ia and Ib differ only in this value and F_LP. Ia
        ' uses F_LP 1.0 with favourable 0.9; Ib uses 1.35 with 1.0.
        S1.S(code_case).F_LPfavor = 0.9
        ' Cases 1 to 4 give favourable variable load a factor of 0.0, against 1.0 in the service
        ' case.
        S1.S(code_case).F_LVfavor = 0.0

        S1.S(code_case).UseWallFS = False
        S1.S(code_case).AllowFSgeoUSER = True

        S1.S(code_case).IsService = False


        'Piles/soil nails
        S1.S(code_case).F_Qskin = 1.0
        S1.S(code_case).F_QskinNails = 1.54
        S1.S(code_case).F_QskinNailsTests = 1.39
        S1.S(code_case).F_CnailM = 1.0
        S1.S(code_case).F_FrNailM = 1.0
        S1.S(code_case).F_SuNailM = 1.0
        S1.S(code_case).F_PL = 1.0
        S1.S(code_case).F_EksB = 1.0

        S1.S(code_case).RcombPiles = 0 'sum
        S1.S(code_case).RcombHelical = 2 'min
        S1.S(code_case).F_Slope = 1.0
        ' Bearing 1.818 is shared by cases 1 to 4, while service uses 1.0.
        S1.S(code_case).F_Bearing = 1.818
        S1.S(code_case).F_Sliding = 1.0

        S1.S(code_case).UseOnlyInSlope = False
        S1.S(code_case).UseInSlope = False


        S1.S(code_case).UseFS_STR_Nails = False
        S1.S(code_case).FS_STR_NAILS = 1.0

        ' The custom driving flags are True here, unlike in case 0, with 1.5 for active and 1.35
        ' for at-rest. All of cases 1 to 4 repeat these values.
        S1.S(code_case).UseCustomFS_DriveActive = True
        S1.S(code_case).FS_DriveActive = 1.5
        S1.S(code_case).UseCustomFS_DriveAtRest = True
        S1.S(code_case).FS_DriveAtRest = 1.35

        S1.S(code_case).LinkCaseToSpecificSlopeCase = False
        S1.S(code_case).SlopeLinkCase = 0
        ' Slope requirements are off for this case. The general minimum stays 1.0 and every
        ' category minimum is stored as -1.0.
        S1.S(code_case).HasFSslopeRequirements = False
        S1.S(code_case).FS_SlopeMinRequired_0General = 1.0
        S1.S(code_case).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(code_case).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(code_case).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(code_case).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(code_case).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(code_case).DivideRatEnd = False

        S1.S(code_case).FS_STR_SoilNailFacing = 1.35
        S1.S(code_case).UseFS_STR_SoinNailFacing = True
        S1.S(code_case).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(code_case).DoNotUseNetWaterMethod = False

        'Reinforced Soil Slopes Factors of Safety Based on Tiered Approach:
        S1.S(code_case).UseSoilReinf_FS = True
        If S1.S(code_case).UseSoilReinf_FS = True Then
            S1.S(code_case).FS_SteelStrip_Static = 0.75
            S1.S(code_case).FS_SteelStrip_Eq = 1.0
            S1.S(code_case).FS_SteelGrid_Static = 0.65
            S1.S(code_case).FS_SteelGrid_Eq = 0.85
            S1.S(code_case).FS_Geosynthetics_Static = 0.9
            S1.S(code_case).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(code_case).FS_SteelStrip_Static = 1.0
            S1.S(code_case).FS_SteelStrip_Eq = 1.0
            S1.S(code_case).FS_SteelGrid_Static = 1.0
            S1.S(code_case).FS_SteelGrid_Eq = 1.0
            S1.S(code_case).FS_Geosynthetics_Static = 1.0
            S1.S(code_case).FS_Geosynthetics_Eq = 1.0
        End If
        ' Gravity wall factors for cases 1 to 4 are all the same. Wall bearing 1.25, wall sliding
        ' 0.9, backfill bearing 1.35 and backfill sliding 1.0.
        S1.S(code_case).UseCustomGravityWallFactors = True
        S1.S(code_case).F_gWall_Bearing = 1.25
        S1.S(code_case).F_gWall_Sliding = 0.9
        S1.S(code_case).F_gBackFill_Bearing = 1.35
        S1.S(code_case).F_gBackFill_Sliding = 1.0


        ' Case 2 repeats case 1 except for the permanent load factors, which take their maximum
        ' values.
        code_case = 2
        S1.S(code_case).Name = "Strength Ib"
        S1.S(code_case).Description = "Basic load combination relating to normal use without wind (with max factors for permanent favorable loads). Combination is not applicable to slope stability analysis."
        S1.S(code_case).F_C = 1.0
        S1.S(code_case).F_Fr = 1.0
        S1.S(code_case).F_Su = 1.0
        S1.S(code_case).F_EQ = 0.0
        ' Raising F_LP from 1.0 to 1.35 is the main change from Strength Ia.
        S1.S(code_case).F_LP = 1.35
        S1.S(code_case).F_LV = 1.75
        S1.S(code_case).F_ANCH_P = 1.11 '1.8
        S1.S(code_case).F_ANCH_T = 1.0
        S1.S(code_case).F_Wall = 1.0
        S1.S(code_case).F_gDSTAB = 1.0
        S1.S(code_case).F_gSTAB = 1.0
        S1.S(code_case).F_RES = 1.0

        S1.S(code_case).F_WaterDR = 1.0
        S1.S(code_case).F_WaterRES = 1.0
        S1.S(code_case).F_HYDgDST = 1.0
        S1.S(code_case).F_HYDgSTAB = 1.0

        S1.S(code_case).F_DriveEarth = 1.35
        S1.S(code_case).UseGlobalMultiplierInParatie = True
        ' The favourable permanent factor is 1.0 here, against 0.9 in Strength Ia.
        S1.S(code_case).F_LPfavor = 1.0
        S1.S(code_case).F_LVfavor = 0.0
        S1.S(code_case).UseWallFS = False
        S1.S(code_case).AllowFSgeoUSER = True

        S1.S(code_case).IsService = False


        'Piles/soil nails
        S1.S(code_case).F_Qskin = 1.0
        S1.S(code_case).F_QskinNails = 1.54
        S1.S(code_case).F_QskinNailsTests = 1.39
        S1.S(code_case).F_CnailM = 1.0
        S1.S(code_case).F_FrNailM = 1.0
        S1.S(code_case).F_SuNailM = 1.0
        S1.S(code_case).F_PL = 1.0
        S1.S(code_case).F_EksB = 1.0

        S1.S(code_case).RcombPiles = 0 'sum
        S1.S(code_case).RcombHelical = 2 'min
        S1.S(code_case).F_Slope = 1.0
        S1.S(code_case).F_Bearing = 1.818
        S1.S(code_case).F_Sliding = 1.0

        S1.S(code_case).UseOnlyInSlope = False
        S1.S(code_case).UseInSlope = False

        S1.S(code_case).UseFS_STR_Nails = False
        S1.S(code_case).FS_STR_NAILS = 1.0

        S1.S(code_case).UseCustomFS_DriveActive = True
        S1.S(code_case).FS_DriveActive = 1.5
        S1.S(code_case).UseCustomFS_DriveAtRest = True
        S1.S(code_case).FS_DriveAtRest = 1.35

        S1.S(code_case).LinkCaseToSpecificSlopeCase = False
        S1.S(code_case).SlopeLinkCase = 0
        S1.S(code_case).HasFSslopeRequirements = False
        S1.S(code_case).FS_SlopeMinRequired_0General = 1.0
        S1.S(code_case).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(code_case).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(code_case).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(code_case).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(code_case).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(code_case).DivideRatEnd = False

        S1.S(code_case).FS_STR_SoilNailFacing = 1.35
        S1.S(code_case).UseFS_STR_SoinNailFacing = True
        S1.S(code_case).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(code_case).DoNotUseNetWaterMethod = False

        'Reinforced Soil Slopes Factors of Safety Based on Tiered Approach:
        S1.S(code_case).UseSoilReinf_FS = True
        If S1.S(code_case).UseSoilReinf_FS = True Then
            S1.S(code_case).FS_SteelStrip_Static = 0.75
            S1.S(code_case).FS_SteelStrip_Eq = 1.0
            S1.S(code_case).FS_SteelGrid_Static = 0.65
            S1.S(code_case).FS_SteelGrid_Eq = 0.85
            S1.S(code_case).FS_Geosynthetics_Static = 0.9
            S1.S(code_case).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(code_case).FS_SteelStrip_Static = 1.0
            S1.S(code_case).FS_SteelStrip_Eq = 1.0
            S1.S(code_case).FS_SteelGrid_Static = 1.0
            S1.S(code_case).FS_SteelGrid_Eq = 1.0
            S1.S(code_case).FS_Geosynthetics_Static = 1.0
            S1.S(code_case).FS_Geosynthetics_Eq = 1.0
        End If
        S1.S(code_case).UseCustomGravityWallFactors = True
        S1.S(code_case).F_gWall_Bearing = 1.25
        S1.S(code_case).F_gWall_Sliding = 0.9
        S1.S(code_case).F_gBackFill_Bearing = 1.35
        S1.S(code_case).F_gBackFill_Sliding = 1.0


        ' Strength II matches Strength Ib except that the variable load factor drops from 1.75 to
        ' 1.35.
        code_case = 3
        S1.S(code_case).Name = "Strength II"
        S1.S(code_case).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles"
        S1.S(code_case).F_C = 1.0
        S1.S(code_case).F_Fr = 1.0
        S1.S(code_case).F_Su = 1.0
        S1.S(code_case).F_EQ = 0.0
        S1.S(code_case).F_LP = 1.35
        ' F_LP and F_LV both equal 1.35 in this case only.
        S1.S(code_case).F_LV = 1.35
        S1.S(code_case).F_ANCH_P = 1.11 '1.8
        S1.S(code_case).F_ANCH_T = 1.0
        S1.S(code_case).F_Wall = 1.0
        S1.S(code_case).F_gDSTAB = 1.0
        S1.S(code_case).F_gSTAB = 1.0
        S1.S(code_case).F_RES = 1.0

        S1.S(code_case).F_WaterDR = 1.0
        S1.S(code_case).F_WaterRES = 1.0
        S1.S(code_case).F_HYDgDST = 1.0
        S1.S(code_case).F_HYDgSTAB = 1.0

        S1.S(code_case).F_DriveEarth = 1.35
        S1.S(code_case).UseGlobalMultiplierInParatie = True
        S1.S(code_case).F_LPfavor = 1.0
        S1.S(code_case).F_LVfavor = 0.0
        S1.S(code_case).UseWallFS = False
        S1.S(code_case).AllowFSgeoUSER = True

        S1.S(code_case).IsService = False


        'Piles/soil nails
        S1.S(code_case).F_Qskin = 1.0
        S1.S(code_case).F_QskinNails = 1.54
        S1.S(code_case).F_QskinNailsTests = 1.39
        S1.S(code_case).F_CnailM = 1.0
        S1.S(code_case).F_FrNailM = 1.0
        S1.S(code_case).F_SuNailM = 1.0
        S1.S(code_case).F_PL = 1.0
        S1.S(code_case).F_EksB = 1.0

        ' This value is assigned again, with the same 1.35, after the slope settings. The later
        ' assignment is the one that holds, so both lines must change together.
        S1.S(code_case).FS_STR_SoilNailFacing = 1.35
        S1.S(code_case).DoNotUseNetWaterMethod = False

        S1.S(code_case).RcombPiles = 0 'sum
        S1.S(code_case).RcombHelical = 2 'min
        S1.S(code_case).F_Slope = 1.0
        S1.S(code_case).F_Bearing = 1.818
        S1.S(code_case).F_Sliding = 1.0

        S1.S(code_case).UseOnlyInSlope = False
        S1.S(code_case).UseInSlope = False


        S1.S(code_case).UseFS_STR_Nails = False
        S1.S(code_case).FS_STR_NAILS = 1.0

        S1.S(code_case).UseCustomFS_DriveActive = True
        S1.S(code_case).FS_DriveActive = 1.5
        S1.S(code_case).UseCustomFS_DriveAtRest = True
        S1.S(code_case).FS_DriveAtRest = 1.35

        S1.S(code_case).LinkCaseToSpecificSlopeCase = False
        S1.S(code_case).SlopeLinkCase = 0
        S1.S(code_case).HasFSslopeRequirements = False
        S1.S(code_case).FS_SlopeMinRequired_0General = 1.0
        S1.S(code_case).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(code_case).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(code_case).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(code_case).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(code_case).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(code_case).DivideRatEnd = False

        ' This is the second assignment of the facing factor in this case and the one that remains
        ' in effect.
        S1.S(code_case).FS_STR_SoilNailFacing = 1.35
        S1.S(code_case).UseFS_STR_SoinNailFacing = True
        S1.S(code_case).FS_STR_SoilNailFacingPermanent = 1.5

        'Reinforced Soil Slopes Factors of Safety Based on Tiered Approach:
        S1.S(code_case).UseSoilReinf_FS = True
        If S1.S(code_case).UseSoilReinf_FS = True Then
            S1.S(code_case).FS_SteelStrip_Static = 0.75
            S1.S(code_case).FS_SteelStrip_Eq = 1.0
            S1.S(code_case).FS_SteelGrid_Static = 0.65
            S1.S(code_case).FS_SteelGrid_Eq = 0.85
            S1.S(code_case).FS_Geosynthetics_Static = 0.9
            S1.S(code_case).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(code_case).FS_SteelStrip_Static = 1.0
            S1.S(code_case).FS_SteelStrip_Eq = 1.0
            S1.S(code_case).FS_SteelGrid_Static = 1.0
            S1.S(code_case).FS_SteelGrid_Eq = 1.0
            S1.S(code_case).FS_Geosynthetics_Static = 1.0
            S1.S(code_case).FS_Geosynthetics_Eq = 1.0
        End If

        S1.S(code_case).UseCustomGravityWallFactors = True
        S1.S(code_case).F_gWall_Bearing = 1.25
        S1.S(code_case).F_gWall_Sliding = 0.9
        S1.S(code_case).F_gBackFill_Bearing = 1.35
        S1.S(code_case).F_gBackFill_Sliding = 1.0

        ' Case 4 is the only extreme case. It matches Strength II except that F_EQ is 1.0 and F_LV
        ' drops to 0.5.
        code_case = 4
        S1.S(code_case).Name = "Extreme I"
        S1.S(code_case).Description = "EQK: Load combination including earthquake, load factor gammaEQ might have to be determined for each project."
        S1.S(code_case).F_C = 1.0
        S1.S(code_case).F_Fr = 1.0
        S1.S(code_case).F_Su = 1.0
        ' Only this case and the service case set F_EQ to 1.0; the three strength cases store 0.0.
        S1.S(code_case).F_EQ = 1.0
        S1.S(code_case).F_LP = 1.35
        S1.S(code_case).F_LV = 0.5
        S1.S(code_case).F_ANCH_P = 1.11 'FS=1.8
        S1.S(code_case).F_ANCH_T = 1.0
        S1.S(code_case).F_Wall = 1.0
        S1.S(code_case).F_gDSTAB = 1.0
        S1.S(code_case).F_gSTAB = 1.0
        S1.S(code_case).F_RES = 1.0

        S1.S(code_case).F_WaterDR = 1.0
        S1.S(code_case).F_WaterRES = 1.0
        S1.S(code_case).F_HYDgDST = 1.0
        S1.S(code_case).F_HYDgSTAB = 1.0

        S1.S(code_case).F_DriveEarth = 1.35
        S1.S(code_case).UseGlobalMultiplierInParatie = True
        S1.S(code_case).F_LPfavor = 1.0
        S1.S(code_case).F_LVfavor = 0.0
        S1.S(code_case).UseWallFS = False
        S1.S(code_case).AllowFSgeoUSER = True
        S1.S(code_case).IsService = False

        'Piles/soil nails
        S1.S(code_case).F_Qskin = 1.0
        S1.S(code_case).F_QskinNails = 1.54
        S1.S(code_case).F_QskinNailsTests = 1.39
        S1.S(code_case).F_CnailM = 1.0
        S1.S(code_case).F_FrNailM = 1.0
        S1.S(code_case).F_SuNailM = 1.0
        S1.S(code_case).F_PL = 1.0
        S1.S(code_case).F_EksB = 1.0

        S1.S(code_case).RcombPiles = 0 'sum
        S1.S(code_case).RcombHelical = 2 'min
        S1.S(code_case).F_Slope = 1.0
        S1.S(code_case).F_Bearing = 1.818
        S1.S(code_case).F_Sliding = 1.0

        S1.S(code_case).UseOnlyInSlope = False
        S1.S(code_case).UseInSlope = False

        S1.S(code_case).UseFS_STR_Nails = False
        S1.S(code_case).FS_STR_NAILS = 1.0

        S1.S(code_case).UseCustomFS_DriveActive = True
        S1.S(code_case).FS_DriveActive = 1.5
        S1.S(code_case).UseCustomFS_DriveAtRest = True
        S1.S(code_case).FS_DriveAtRest = 1.35

        S1.S(code_case).LinkCaseToSpecificSlopeCase = False
        S1.S(code_case).SlopeLinkCase = 0
        ' Slope requirements stay off even here, so the extreme earthquake minimum below is -1.0.
        ' The 1.1 earthquake minimum exists only in case 0.
        S1.S(code_case).HasFSslopeRequirements = False
        S1.S(code_case).FS_SlopeMinRequired_0General = 1.0
        S1.S(code_case).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(code_case).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(code_case).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(code_case).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(code_case).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(code_case).DivideRatEnd = False

        S1.S(code_case).FS_STR_SoilNailFacing = 1.35
        S1.S(code_case).UseFS_STR_SoinNailFacing = True
        S1.S(code_case).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(code_case).DoNotUseNetWaterMethod = False

        'Reinforced Soil Slopes Factors of Safety Based on Tiered Approach:
        S1.S(code_case).UseSoilReinf_FS = True
        If S1.S(code_case).UseSoilReinf_FS = True Then
            S1.S(code_case).FS_SteelStrip_Static = 0.75
            S1.S(code_case).FS_SteelStrip_Eq = 1.0
            S1.S(code_case).FS_SteelGrid_Static = 0.65
            S1.S(code_case).FS_SteelGrid_Eq = 0.85
            S1.S(code_case).FS_Geosynthetics_Static = 0.9
            S1.S(code_case).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(code_case).FS_SteelStrip_Static = 1.0
            S1.S(code_case).FS_SteelStrip_Eq = 1.0
            S1.S(code_case).FS_SteelGrid_Static = 1.0
            S1.S(code_case).FS_SteelGrid_Eq = 1.0
            S1.S(code_case).FS_Geosynthetics_Static = 1.0
            S1.S(code_case).FS_Geosynthetics_Eq = 1.0
        End If

        ' This is the last case written. Adding another one would need a larger upper bound in the
        ' ReDim Preserve at the top, since S1.S ends at index 4.
        S1.S(code_case).UseCustomGravityWallFactors = True
        S1.S(code_case).F_gWall_Bearing = 1.25
        S1.S(code_case).F_gWall_Sliding = 0.9
        S1.S(code_case).F_gBackFill_Bearing = 1.35
        S1.S(code_case).F_gBackFill_Sliding = 1.0
    End Sub

End Module
