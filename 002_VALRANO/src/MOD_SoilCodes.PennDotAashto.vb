Partial Module MOD_SoilCodes

    ''' <summary>
    ''' Fills S1 with the PennDOT AASHTO 2019 preset: index 0 is the service case and indices 1 to 5
    ''' are strength and extreme cases. Every field is written explicitly in each case, so no value
    ''' carries over from one case to the next.
    ''' </summary>
    Public Sub Set_Default_PENDOT_AASHTO(ByRef S1 As General_SoilCode)
        ' C is a local object that exists only while this Sub runs, so the preset lives entirely
        ' in S1. Because S1 is passed ByRef, every assignment below reaches the caller's variable,
        ' whether General_SoilCode is a structure or a class.
        Dim C As New PileResistanceFactors(0)
        Dim I As Integer
        Dim Cs As Integer
        ' The upper bound of 5 gives six entries, one for each Cs value used below. Lowering it
        ' would make the later indexes fail. Preserve keeps any existing entries, and entries
        ' above index 5 are dropped.
        ReDim Preserve S1.S(5)
        ' The mode flag and the mode value are written together. Within this Sub, the Name on the
        ' following line is a display string only and selects none of the factors.
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = eGeneralCodeMode.AASHTO_2019_PENDOT
        S1.Name = "PEN DOT AASHTO (2019)"
        ' Unlike S1.S, PileR is resized without Preserve, so any earlier pile resistance factors
        ' are discarded. Index 0 to 2 gives three entries.
        ReDim S1.PileR(2)
        ' Each entry must exist before SetDefaultServiceUSA runs, so the loop has to stay ahead of
        ' that call.
        For I = 0 To S1.PileR.GetUpperBound(0)
            ' Each index receives its own New instance, so the three pile resistance entries never
            ' share one object.
            S1.PileR(I) = New PileResistanceFactors(2)
        Next
        ' C is built only to make this call, which receives the three entries just created.
        C.SetDefaultServiceUSA(S1.PileR)
        '************************************
        'LIST OF SERVICE LIMIT STATES
        '************************************
        S1.HasAASHTOdefs = True
        'SERVICE LOADING CODE
        Cs = 0
        ' The service case is the only one with IsService, UseInSlope, UseFS_STR_Nails and
        ' HasFSslopeRequirements all set to True, and it keeps every load and resistance factor at
        ' 1.
        S1.S(Cs).Name = "SERV I"
        ' Name and Description carry no factor values. Everything that separates the six cases is
        ' in the numeric and Boolean fields that follow.
        S1.S(Cs).Description = "Normal operational use with winds up to 55 mph. Combination to be used with slope stability. For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"
        ' F_C, F_Fr and F_Su are 1 in all six cases, so these three fields never distinguish one
        ' case from another.
        S1.S(Cs).F_C = 1
        S1.S(Cs).F_Fr = 1
        S1.S(Cs).F_Su = 1
        S1.S(Cs).F_EQ = 1
        S1.S(Cs).F_LP = 1.0
        S1.S(Cs).F_LV = 1.0
        ' F_ANCH_T, F_Wall, both gravity factors, both water factors and both hydraulic factors
        ' are 1.0 in every case of this preset.
        S1.S(Cs).F_ANCH_P = 1.0
        S1.S(Cs).F_ANCH_T = 1.0
        S1.S(Cs).F_Wall = 1.0
        S1.S(Cs).F_gDSTAB = 1.0
        S1.S(Cs).F_gSTAB = 1.0
        ' F_RES is 1.33 only in STR I, STR IP and STR II. The service case and both extreme cases
        ' leave it at 1.0.
        S1.S(Cs).F_RES = 1.0
        S1.S(Cs).F_WaterDR = 1.0
        S1.S(Cs).F_WaterRES = 1.0
        S1.S(Cs).F_HYDgDST = 1.0
        S1.S(Cs).F_HYDgSTAB = 1.0
        ' F_DriveEarth is 1.0 here and 1.35 in the other five cases. That 1.35 matches
        ' FS_DriveAtRest and F_gBackFill_Bearing in those cases.
        S1.S(Cs).F_DriveEarth = 1.0
        ' UseGlobalMultiplierInParatie, UseWallFS and AllowFSgeoUSER take the same values, False,
        ' False and True, in all six cases.
        S1.S(Cs).UseGlobalMultiplierInParatie = False
        ' In the service case, favorable loads keep the full factor of 1.0. The five other cases
        ' lower these two fields to 0.9 and 0.
        S1.S(Cs).F_LPfavor = 1.0
        S1.S(Cs).F_LVfavor = 1.0
        S1.S(Cs).UseWallFS = False
        S1.S(Cs).AllowFSgeoUSER = True
        S1.S(Cs).IsService = True
        ' F_Qskin is 1 in every case. Only the two nail skin factors below change between the
        ' service case and the others.
        S1.S(Cs).F_Qskin = 1
        ' The nail skin factors are lower when tests are available: 2.0 against 1.8 here, and 1.54
        ' against 1.39 in the strength and extreme cases.
        S1.S(Cs).F_QskinNails = 2.0
        S1.S(Cs).F_QskinNailsTests = 1.8
        ' The three nail material factors, F_PL and F_EksB are 1 in all six cases.
        S1.S(Cs).F_CnailM = 1
        S1.S(Cs).F_FrNailM = 1
        S1.S(Cs).F_SuNailM = 1
        S1.S(Cs).F_PL = 1
        S1.S(Cs).F_EksB = 1
        ' Every case chooses the same two combination rules for piles and helical elements, so
        ' these fields never tell service apart from strength.
        S1.S(Cs).RcombPiles = LoadCombinationR.Rcombine_MAX_PL_LT
        S1.S(Cs).RcombHelical = LoadCombinationR.Rcombine_SERV_II
        S1.S(Cs).F_Slope = 1
        ' F_Bearing is 1 only in the service case, and the other five use 1.818. F_Slope and
        ' F_Sliding stay at 1 throughout.
        S1.S(Cs).F_Bearing = 1
        S1.S(Cs).F_Sliding = 1
        ' UseOnlyInSlope is False in every case, so none of the six is restricted to slope
        ' analysis. The service case reaches slope analysis through UseInSlope instead.
        S1.S(Cs).UseOnlyInSlope = False
        S1.S(Cs).UseInSlope = True
        S1.S(Cs).UseFS_STR_Nails = True
        ' With UseFS_STR_Nails True, the service case carries a structural nail factor of 2.0. The
        ' other cases turn the flag off and write 1.0.
        S1.S(Cs).FS_STR_NAILS = 2.0
        S1.S(Cs).UseCustomFS_DriveActive = False
        S1.S(Cs).FS_DriveActive = 1.0
        S1.S(Cs).UseCustomFS_DriveAtRest = False
        S1.S(Cs).FS_DriveAtRest = 1.0
        ' No case links to a specific slope case: SlopeLinkCase is 0 beside a False link flag in
        ' all six.
        S1.S(Cs).LinkCaseToSpecificSlopeCase = False
        S1.S(Cs).SlopeLinkCase = 0
        S1.S(Cs).HasFSslopeRequirements = True
        ' The service case sets these minima: 1.0 general, 1.2 excavation, 1.333 temporary, 1.538
        ' permanent, and 1.1 for each of the two extreme minima.
        S1.S(Cs).FS_SlopeMinRequired_0General = 1.0
        ' The excavation minimum is a plain literal, unlike the temporary and permanent minima,
        ' which are computed from fractions.
        S1.S(Cs).FS_SlopeMinRequired_1Excavate = 1.2
        ' The minimum slope factors are written as the inverse of a fraction, rounded to three
        ' places. For example, 1 / 0.75 = 1.3333, stored as 1.333.
        S1.S(Cs).FS_SlopeMinRequired_2Temporary = Math.Round(1 / 0.75, 3)
        ' 1 / 0.65 = 1.53846, which rounds to 1.538.
        S1.S(Cs).FS_SlopeMinRequired_3Permanent = Math.Round(1 / 0.65, 3)
        ' The extreme water minimum (suffix 5) is written before the earthquake minimum (suffix
        ' 4). These are separate fields, so the order has no effect, and both hold 1.1.
        S1.S(Cs).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(Cs).FS_SlopeMinRequired_4ExtremeEQK = 1.1
        ' DivideRatEnd is False in all six cases.
        S1.S(Cs).DivideRatEnd = False
        ' The facing values 1.35 and 1.5, with UseFS_STR_SoinNailFacing True, are identical in
        ' every case. Soil nail facing therefore gets the same factors in service, strength and
        ' extreme cases.
        S1.S(Cs).FS_STR_SoilNailFacing = 1.35
        S1.S(Cs).UseFS_STR_SoinNailFacing = True
        S1.S(Cs).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(Cs).UseSoilReinf_FS = True
        ' UseSoilReinf_FS was set True on the line above, so only this branch runs. The Else
        ' values of 1.0 take effect only if that assignment changes. The same holds in every case
        ' below.
        If S1.S(Cs).UseSoilReinf_FS Then
            ' These six reinforcement values are the same in all cases. The static values for
            ' steel strip, steel grid and geosynthetics are all below 1 (0.75, 0.65, 0.9), and the
            ' earthquake values are 1.0, 0.85 and 1.2.
            S1.S(Cs).FS_SteelStrip_Static = 0.75
            S1.S(Cs).FS_SteelStrip_Eq = 1.0
            S1.S(Cs).FS_SteelGrid_Static = 0.65
            S1.S(Cs).FS_SteelGrid_Eq = 0.85
            S1.S(Cs).FS_Geosynthetics_Static = 0.9
            S1.S(Cs).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(Cs).FS_SteelStrip_Static = 1.0
            S1.S(Cs).FS_SteelStrip_Eq = 1.0
            S1.S(Cs).FS_SteelGrid_Static = 1.0
            S1.S(Cs).FS_SteelGrid_Eq = 1.0
            S1.S(Cs).FS_Geosynthetics_Static = 1.0
            S1.S(Cs).FS_Geosynthetics_Eq = 1.0
        End If
        ' The service case leaves the gravity wall factors off and at 1. All other cases switch
        ' them on with 1.25, 0.9, 1.35 and 1.
        S1.S(Cs).UseCustomGravityWallFactors = False
        S1.S(Cs).F_gWall_Bearing = 1.0
        S1.S(Cs).F_gWall_Sliding = 1.0
        S1.S(Cs).F_gBackFill_Bearing = 1
        S1.S(Cs).F_gBackFill_Sliding = 1
        Cs = 1
        S1.S(Cs).Name = "STR I"
        S1.S(Cs).Description = "Basic load combination relating to normal use without wind (with min factors for permanent favorable loads). Combination is not applicable to slope stability analysis."
        S1.S(Cs).F_C = 1
        S1.S(Cs).F_Fr = 1
        S1.S(Cs).F_Su = 1
        S1.S(Cs).F_EQ = 0.0
        S1.S(Cs).F_LP = 1.25
        S1.S(Cs).F_LV = 1.75
        S1.S(Cs).F_ANCH_P = 1.11
        S1.S(Cs).F_ANCH_T = 1.0
        S1.S(Cs).F_Wall = 1.0
        S1.S(Cs).F_gDSTAB = 1.0
        S1.S(Cs).F_gSTAB = 1.0
        S1.S(Cs).F_RES = 1.33
        S1.S(Cs).F_WaterDR = 1.0
        S1.S(Cs).F_WaterRES = 1.0
        S1.S(Cs).F_HYDgDST = 1.0
        S1.S(Cs).F_HYDgSTAB = 1.0
        S1.S(Cs).F_DriveEarth = 1.35
        S1.S(Cs).UseGlobalMultiplierInParatie = False
        S1.S(Cs).F_LPfavor = 0.9
        ' In every non-service case, favorable permanent load keeps a factor of 0.9 while
        ' favorable live load is given 0.
        S1.S(Cs).F_LVfavor = 0
        S1.S(Cs).UseWallFS = False
        S1.S(Cs).AllowFSgeoUSER = True
        S1.S(Cs).IsService = False
        S1.S(Cs).F_Qskin = 1
        S1.S(Cs).F_QskinNails = 1.54
        S1.S(Cs).F_QskinNailsTests = 1.39
        S1.S(Cs).F_CnailM = 1
        S1.S(Cs).F_FrNailM = 1
        S1.S(Cs).F_SuNailM = 1
        S1.S(Cs).F_PL = 1
        S1.S(Cs).F_EksB = 1
        S1.S(Cs).RcombPiles = LoadCombinationR.Rcombine_MAX_PL_LT
        S1.S(Cs).RcombHelical = LoadCombinationR.Rcombine_SERV_II
        S1.S(Cs).F_Slope = 1
        ' 1 / 0.55 = 1.81818..., so the literal 1.818 equals Math.Round(1 / 0.55, 3), the same
        ' three-place rounding the service case uses for its slope minima. The literal appears in
        ' all five non-service cases, so changing the fraction means editing each one.
        S1.S(Cs).F_Bearing = 1.818  ' 1 / 0.55
        ' Sliding stays at 1.0 while bearing takes 1.818, so only bearing receives the 1 / 0.55
        ' factor in this case.
        S1.S(Cs).F_Sliding = 1.0
        S1.S(Cs).UseOnlyInSlope = False
        ' Strength and extreme cases are kept out of slope analysis. This matches their
        ' descriptions and the HasFSslopeRequirements = False setting below.
        S1.S(Cs).UseInSlope = False
        S1.S(Cs).UseFS_STR_Nails = False
        S1.S(Cs).FS_STR_NAILS = 1.0
        ' When the custom flag is False, as in the service case, the driving factors stay at 1.0.
        S1.S(Cs).UseCustomFS_DriveActive = True
        ' FS_DriveActive 1.5 and FS_DriveAtRest 1.35 are the same in all five non-service cases,
        ' and the active value is always the larger of the two.
        S1.S(Cs).FS_DriveActive = 1.5
        S1.S(Cs).UseCustomFS_DriveAtRest = True
        S1.S(Cs).FS_DriveAtRest = 1.35
        S1.S(Cs).LinkCaseToSpecificSlopeCase = False
        S1.S(Cs).SlopeLinkCase = 0
        S1.S(Cs).HasFSslopeRequirements = False
        ' The general minimum stays at 1.0 rather than -1 even though HasFSslopeRequirements is
        ' False. It holds 1.0 in every case of the preset.
        S1.S(Cs).FS_SlopeMinRequired_0General = 1.0
        ' The -1 minima appear only together with HasFSslopeRequirements = False. The service case
        ' is the only one that sets positive slope minima.
        S1.S(Cs).FS_SlopeMinRequired_1Excavate = -1
        S1.S(Cs).FS_SlopeMinRequired_2Temporary = -1
        S1.S(Cs).FS_SlopeMinRequired_3Permanent = -1
        S1.S(Cs).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(Cs).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1.S(Cs).DivideRatEnd = False
        S1.S(Cs).FS_STR_SoilNailFacing = 1.35
        S1.S(Cs).UseFS_STR_SoinNailFacing = True
        S1.S(Cs).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(Cs).UseSoilReinf_FS = True
        If S1.S(Cs).UseSoilReinf_FS Then
            S1.S(Cs).FS_SteelStrip_Static = 0.75
            S1.S(Cs).FS_SteelStrip_Eq = 1.0
            S1.S(Cs).FS_SteelGrid_Static = 0.65
            S1.S(Cs).FS_SteelGrid_Eq = 0.85
            S1.S(Cs).FS_Geosynthetics_Static = 0.9
            S1.S(Cs).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(Cs).FS_SteelStrip_Static = 1.0
            S1.S(Cs).FS_SteelStrip_Eq = 1.0
            S1.S(Cs).FS_SteelGrid_Static = 1.0
            S1.S(Cs).FS_SteelGrid_Eq = 1.0
            S1.S(Cs).FS_Geosynthetics_Static = 1.0
            S1.S(Cs).FS_Geosynthetics_Eq = 1.0
        End If
        S1.S(Cs).UseCustomGravityWallFactors = True
        S1.S(Cs).F_gWall_Bearing = 1.25
        S1.S(Cs).F_gWall_Sliding = 0.9
        S1.S(Cs).F_gBackFill_Bearing = 1.35
        S1.S(Cs).F_gBackFill_Sliding = 1
        Cs = 2
        S1.S(Cs).Name = "STR IP"
        S1.S(Cs).Description = "Basic load combination relating to normal use without wind (with max factors for permanent favorable loads). Combination is not applicable to slope stability analysis. All live loads factor to 1.35 whereas for pedestrian code uses 1.75. If pedestrian traffic then STR I will control."
        S1.S(Cs).F_C = 1
        S1.S(Cs).F_Fr = 1
        S1.S(Cs).F_Su = 1
        S1.S(Cs).F_EQ = 0.0
        S1.S(Cs).F_LP = 1.25
        S1.S(Cs).F_LV = 1.35
        S1.S(Cs).F_ANCH_P = 1.11
        S1.S(Cs).F_ANCH_T = 1.0
        S1.S(Cs).F_Wall = 1.0
        S1.S(Cs).F_gDSTAB = 1.0
        S1.S(Cs).F_gSTAB = 1.0
        S1.S(Cs).F_RES = 1.33
        S1.S(Cs).F_WaterDR = 1.0
        S1.S(Cs).F_WaterRES = 1.0
        S1.S(Cs).F_HYDgDST = 1.0
        S1.S(Cs).F_HYDgSTAB = 1.0
        S1.S(Cs).F_DriveEarth = 1.35
        S1.S(Cs).UseGlobalMultiplierInParatie = False
        S1.S(Cs).F_LPfavor = 0.9
        S1.S(Cs).F_LVfavor = 0
        S1.S(Cs).UseWallFS = False
        S1.S(Cs).AllowFSgeoUSER = True
        S1.S(Cs).IsService = False
        S1.S(Cs).F_Qskin = 1
        S1.S(Cs).F_QskinNails = 1.54
        S1.S(Cs).F_QskinNailsTests = 1.39
        S1.S(Cs).F_CnailM = 1
        S1.S(Cs).F_FrNailM = 1
        S1.S(Cs).F_SuNailM = 1
        S1.S(Cs).F_PL = 1
        S1.S(Cs).F_EksB = 1
        S1.S(Cs).RcombPiles = LoadCombinationR.Rcombine_MAX_PL_LT
        S1.S(Cs).RcombHelical = LoadCombinationR.Rcombine_SERV_II
        S1.S(Cs).F_Slope = 1
        S1.S(Cs).F_Bearing = 1.818  ' 1 / 0.55
        S1.S(Cs).F_Sliding = 1.0
        S1.S(Cs).UseOnlyInSlope = False
        S1.S(Cs).UseInSlope = False
        S1.S(Cs).UseFS_STR_Nails = False
        S1.S(Cs).FS_STR_NAILS = 1.0
        S1.S(Cs).UseCustomFS_DriveActive = True
        S1.S(Cs).FS_DriveActive = 1.5
        S1.S(Cs).UseCustomFS_DriveAtRest = True
        S1.S(Cs).FS_DriveAtRest = 1.35
        S1.S(Cs).LinkCaseToSpecificSlopeCase = False
        S1.S(Cs).SlopeLinkCase = 0
        S1.S(Cs).HasFSslopeRequirements = False
        S1.S(Cs).FS_SlopeMinRequired_0General = 1.0
        S1.S(Cs).FS_SlopeMinRequired_1Excavate = -1
        S1.S(Cs).FS_SlopeMinRequired_2Temporary = -1
        S1.S(Cs).FS_SlopeMinRequired_3Permanent = -1
        S1.S(Cs).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(Cs).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1.S(Cs).DivideRatEnd = False
        S1.S(Cs).FS_STR_SoilNailFacing = 1.35
        S1.S(Cs).UseFS_STR_SoinNailFacing = True
        S1.S(Cs).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(Cs).UseSoilReinf_FS = True
        If S1.S(Cs).UseSoilReinf_FS Then
            S1.S(Cs).FS_SteelStrip_Static = 0.75
            S1.S(Cs).FS_SteelStrip_Eq = 1.0
            S1.S(Cs).FS_SteelGrid_Static = 0.65
            S1.S(Cs).FS_SteelGrid_Eq = 0.85
            S1.S(Cs).FS_Geosynthetics_Static = 0.9
            S1.S(Cs).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(Cs).FS_SteelStrip_Static = 1.0
            S1.S(Cs).FS_SteelStrip_Eq = 1.0
            S1.S(Cs).FS_SteelGrid_Static = 1.0
            S1.S(Cs).FS_SteelGrid_Eq = 1.0
            S1.S(Cs).FS_Geosynthetics_Static = 1.0
            S1.S(Cs).FS_Geosynthetics_Eq = 1.0
        End If
        ' In this case the wall bearing factor of 1.25 equals F_LP, and the backfill bearing
        ' factor of 1.35 equals F_DriveEarth.
        S1.S(Cs).UseCustomGravityWallFactors = True
        S1.S(Cs).F_gWall_Bearing = 1.25
        S1.S(Cs).F_gWall_Sliding = 0.9
        S1.S(Cs).F_gBackFill_Bearing = 1.35
        S1.S(Cs).F_gBackFill_Sliding = 1
        ' This case uses the same factor values as STR IP. Only the name and description differ.
        Cs = 3
        ' One entry stands for STR II, STR III and STR V together, so S1.S still holds exactly six
        ' cases even though the names cover eight combinations.
        S1.S(Cs).Name = "STR II (STR III, STR V)"
        S1.S(Cs).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles. For excavations STR III and STR V produce non critical results as STR II controls."
        S1.S(Cs).F_C = 1
        S1.S(Cs).F_Fr = 1
        S1.S(Cs).F_Su = 1
        S1.S(Cs).F_EQ = 0.0
        S1.S(Cs).F_LP = 1.25
        S1.S(Cs).F_LV = 1.35
        S1.S(Cs).F_ANCH_P = 1.11
        S1.S(Cs).F_ANCH_T = 1.0
        S1.S(Cs).F_Wall = 1.0
        S1.S(Cs).F_gDSTAB = 1.0
        S1.S(Cs).F_gSTAB = 1.0
        S1.S(Cs).F_RES = 1.33
        S1.S(Cs).F_WaterDR = 1.0
        S1.S(Cs).F_WaterRES = 1.0
        S1.S(Cs).F_HYDgDST = 1.0
        S1.S(Cs).F_HYDgSTAB = 1.0
        S1.S(Cs).F_DriveEarth = 1.35
        S1.S(Cs).UseGlobalMultiplierInParatie = False
        S1.S(Cs).F_LPfavor = 0.9
        S1.S(Cs).F_LVfavor = 0
        S1.S(Cs).UseWallFS = False
        S1.S(Cs).AllowFSgeoUSER = True
        S1.S(Cs).IsService = False
        S1.S(Cs).F_Qskin = 1
        S1.S(Cs).F_QskinNails = 1.54
        S1.S(Cs).F_QskinNailsTests = 1.39
        S1.S(Cs).F_CnailM = 1
        S1.S(Cs).F_FrNailM = 1
        S1.S(Cs).F_SuNailM = 1
        S1.S(Cs).F_PL = 1
        S1.S(Cs).F_EksB = 1
        ' This value is assigned again further down in this case, with the same 1.35.
        S1.S(Cs).FS_STR_SoilNailFacing = 1.35
        S1.S(Cs).RcombPiles = LoadCombinationR.Rcombine_MAX_PL_LT
        S1.S(Cs).RcombHelical = LoadCombinationR.Rcombine_SERV_II
        S1.S(Cs).F_Slope = 1
        S1.S(Cs).F_Bearing = 1.818  ' 1 / 0.55
        S1.S(Cs).F_Sliding = 1.0
        S1.S(Cs).UseOnlyInSlope = False
        S1.S(Cs).UseInSlope = False
        S1.S(Cs).UseFS_STR_Nails = False
        S1.S(Cs).FS_STR_NAILS = 1.0
        S1.S(Cs).UseCustomFS_DriveActive = True
        S1.S(Cs).FS_DriveActive = 1.5
        S1.S(Cs).UseCustomFS_DriveAtRest = True
        S1.S(Cs).FS_DriveAtRest = 1.35
        S1.S(Cs).LinkCaseToSpecificSlopeCase = False
        S1.S(Cs).SlopeLinkCase = 0
        S1.S(Cs).HasFSslopeRequirements = False
        S1.S(Cs).FS_SlopeMinRequired_0General = 1.0
        S1.S(Cs).FS_SlopeMinRequired_1Excavate = -1
        S1.S(Cs).FS_SlopeMinRequired_2Temporary = -1
        S1.S(Cs).FS_SlopeMinRequired_3Permanent = -1
        S1.S(Cs).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(Cs).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1.S(Cs).DivideRatEnd = False
        S1.S(Cs).FS_STR_SoilNailFacing = 1.35
        S1.S(Cs).UseFS_STR_SoinNailFacing = True
        S1.S(Cs).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(Cs).UseSoilReinf_FS = True
        If S1.S(Cs).UseSoilReinf_FS Then
            S1.S(Cs).FS_SteelStrip_Static = 0.75
            S1.S(Cs).FS_SteelStrip_Eq = 1.0
            S1.S(Cs).FS_SteelGrid_Static = 0.65
            S1.S(Cs).FS_SteelGrid_Eq = 0.85
            S1.S(Cs).FS_Geosynthetics_Static = 0.9
            S1.S(Cs).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(Cs).FS_SteelStrip_Static = 1.0
            S1.S(Cs).FS_SteelStrip_Eq = 1.0
            S1.S(Cs).FS_SteelGrid_Static = 1.0
            S1.S(Cs).FS_SteelGrid_Eq = 1.0
            S1.S(Cs).FS_Geosynthetics_Static = 1.0
            S1.S(Cs).FS_Geosynthetics_Eq = 1.0
        End If
        S1.S(Cs).UseCustomGravityWallFactors = True
        S1.S(Cs).F_gWall_Bearing = 1.25
        S1.S(Cs).F_gWall_Sliding = 0.9
        S1.S(Cs).F_gBackFill_Bearing = 1.35
        S1.S(Cs).F_gBackFill_Sliding = 1
        Cs = 4
        S1.S(Cs).Name = "Extreme I"
        S1.S(Cs).Description = "EQK: Load combination including earthquake, load factor gammaEQ might have to be determined for each project."
        S1.S(Cs).F_C = 1
        S1.S(Cs).F_Fr = 1
        S1.S(Cs).F_Su = 1
        ' This is the only strength or extreme case with a nonzero earthquake factor.
        S1.S(Cs).F_EQ = 1.0
        S1.S(Cs).F_LP = 1.25
        S1.S(Cs).F_LV = 1.0
        S1.S(Cs).F_ANCH_P = 1.11
        S1.S(Cs).F_ANCH_T = 1.0
        S1.S(Cs).F_Wall = 1.0
        S1.S(Cs).F_gDSTAB = 1.0
        S1.S(Cs).F_gSTAB = 1.0
        S1.S(Cs).F_RES = 1.0
        S1.S(Cs).F_WaterDR = 1.0
        S1.S(Cs).F_WaterRES = 1.0
        S1.S(Cs).F_HYDgDST = 1.0
        S1.S(Cs).F_HYDgSTAB = 1.0
        ' F_DriveEarth stays at 1.35 in the earthquake case as well, so the earth driving factor
        ' is the same across all five non-service cases.
        S1.S(Cs).F_DriveEarth = 1.35
        S1.S(Cs).UseGlobalMultiplierInParatie = False
        S1.S(Cs).F_LPfavor = 0.9
        S1.S(Cs).F_LVfavor = 0
        S1.S(Cs).UseWallFS = False
        S1.S(Cs).AllowFSgeoUSER = True
        S1.S(Cs).IsService = False
        S1.S(Cs).F_Qskin = 1
        S1.S(Cs).F_QskinNails = 1.54
        S1.S(Cs).F_QskinNailsTests = 1.39
        S1.S(Cs).F_CnailM = 1
        S1.S(Cs).F_FrNailM = 1
        S1.S(Cs).F_SuNailM = 1
        S1.S(Cs).F_PL = 1
        S1.S(Cs).F_EksB = 1
        S1.S(Cs).RcombPiles = LoadCombinationR.Rcombine_MAX_PL_LT
        S1.S(Cs).RcombHelical = LoadCombinationR.Rcombine_SERV_II
        S1.S(Cs).F_Slope = 1
        S1.S(Cs).F_Bearing = 1.818  ' 1 / 0.55
        S1.S(Cs).F_Sliding = 1.0
        S1.S(Cs).UseOnlyInSlope = False
        S1.S(Cs).UseInSlope = False
        S1.S(Cs).UseFS_STR_Nails = False
        S1.S(Cs).FS_STR_NAILS = 1.0
        S1.S(Cs).UseCustomFS_DriveActive = True
        S1.S(Cs).FS_DriveActive = 1.5
        S1.S(Cs).UseCustomFS_DriveAtRest = True
        S1.S(Cs).FS_DriveAtRest = 1.35
        S1.S(Cs).LinkCaseToSpecificSlopeCase = False
        S1.S(Cs).SlopeLinkCase = 0
        ' Even this earthquake case has no slope requirements. The 1.1 earthquake minimum exists
        ' only in the service case, and here it is -1.
        S1.S(Cs).HasFSslopeRequirements = False
        S1.S(Cs).FS_SlopeMinRequired_0General = 1.0
        S1.S(Cs).FS_SlopeMinRequired_1Excavate = -1
        S1.S(Cs).FS_SlopeMinRequired_2Temporary = -1
        S1.S(Cs).FS_SlopeMinRequired_3Permanent = -1
        S1.S(Cs).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(Cs).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1.S(Cs).DivideRatEnd = False
        S1.S(Cs).FS_STR_SoilNailFacing = 1.35
        S1.S(Cs).UseFS_STR_SoinNailFacing = True
        S1.S(Cs).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(Cs).UseSoilReinf_FS = True
        If S1.S(Cs).UseSoilReinf_FS Then
            S1.S(Cs).FS_SteelStrip_Static = 0.75
            S1.S(Cs).FS_SteelStrip_Eq = 1.0
            S1.S(Cs).FS_SteelGrid_Static = 0.65
            S1.S(Cs).FS_SteelGrid_Eq = 0.85
            S1.S(Cs).FS_Geosynthetics_Static = 0.9
            S1.S(Cs).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(Cs).FS_SteelStrip_Static = 1.0
            S1.S(Cs).FS_SteelStrip_Eq = 1.0
            S1.S(Cs).FS_SteelGrid_Static = 1.0
            S1.S(Cs).FS_SteelGrid_Eq = 1.0
            S1.S(Cs).FS_Geosynthetics_Static = 1.0
            S1.S(Cs).FS_Geosynthetics_Eq = 1.0
        End If
        S1.S(Cs).UseCustomGravityWallFactors = True
        S1.S(Cs).F_gWall_Bearing = 1.25
        S1.S(Cs).F_gWall_Sliding = 0.9
        S1.S(Cs).F_gBackFill_Bearing = 1.35
        S1.S(Cs).F_gBackFill_Sliding = 1
        ' Extreme II turns the earthquake factor back off, halves the live load factor to 0.5, and
        ' keeps F_RES at 1.0.
        Cs = 5
        S1.S(Cs).Name = "Extreme II"
        S1.S(Cs).Description = "Other very rare extreme event, non earthquake"
        S1.S(Cs).F_C = 1
        S1.S(Cs).F_Fr = 1
        S1.S(Cs).F_Su = 1
        S1.S(Cs).F_EQ = 0
        S1.S(Cs).F_LP = 1.25
        S1.S(Cs).F_LV = 0.5
        ' F_ANCH_P is 1.11 and F_LP is 1.25 in all five strength and extreme cases. Only the
        ' service case uses 1.0 for both.
        S1.S(Cs).F_ANCH_P = 1.11
        S1.S(Cs).F_ANCH_T = 1.0
        S1.S(Cs).F_Wall = 1.0
        S1.S(Cs).F_gDSTAB = 1.0
        S1.S(Cs).F_gSTAB = 1.0
        S1.S(Cs).F_RES = 1.0
        S1.S(Cs).F_WaterDR = 1.0
        S1.S(Cs).F_WaterRES = 1.0
        S1.S(Cs).F_HYDgDST = 1.0
        S1.S(Cs).F_HYDgSTAB = 1.0
        S1.S(Cs).F_DriveEarth = 1.35
        S1.S(Cs).UseGlobalMultiplierInParatie = False
        S1.S(Cs).F_LPfavor = 0.9
        S1.S(Cs).F_LVfavor = 0
        S1.S(Cs).UseWallFS = False
        S1.S(Cs).AllowFSgeoUSER = True
        S1.S(Cs).IsService = False
        S1.S(Cs).F_Qskin = 1
        S1.S(Cs).F_QskinNails = 1.54
        S1.S(Cs).F_QskinNailsTests = 1.39
        S1.S(Cs).F_CnailM = 1
        S1.S(Cs).F_FrNailM = 1
        S1.S(Cs).F_SuNailM = 1
        S1.S(Cs).F_PL = 1
        S1.S(Cs).F_EksB = 1
        S1.S(Cs).RcombPiles = LoadCombinationR.Rcombine_MAX_PL_LT
        S1.S(Cs).RcombHelical = LoadCombinationR.Rcombine_SERV_II
        S1.S(Cs).F_Slope = 1
        S1.S(Cs).F_Bearing = 1.818  ' 1 / 0.55
        S1.S(Cs).F_Sliding = 1.0
        S1.S(Cs).UseOnlyInSlope = False
        S1.S(Cs).UseInSlope = False
        S1.S(Cs).UseFS_STR_Nails = False
        S1.S(Cs).FS_STR_NAILS = 1.0
        S1.S(Cs).UseCustomFS_DriveActive = True
        S1.S(Cs).FS_DriveActive = 1.5
        S1.S(Cs).UseCustomFS_DriveAtRest = True
        S1.S(Cs).FS_DriveAtRest = 1.35
        S1.S(Cs).LinkCaseToSpecificSlopeCase = False
        S1.S(Cs).SlopeLinkCase = 0
        ' Extreme II also leaves its slope minima at -1, so the service case remains the only one
        ' that reports slope requirements.
        S1.S(Cs).HasFSslopeRequirements = False
        S1.S(Cs).FS_SlopeMinRequired_0General = 1.0
        S1.S(Cs).FS_SlopeMinRequired_1Excavate = -1
        S1.S(Cs).FS_SlopeMinRequired_2Temporary = -1
        S1.S(Cs).FS_SlopeMinRequired_3Permanent = -1
        S1.S(Cs).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(Cs).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1.S(Cs).DivideRatEnd = False
        S1.S(Cs).FS_STR_SoilNailFacing = 1.35
        S1.S(Cs).UseFS_STR_SoinNailFacing = True
        S1.S(Cs).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(Cs).UseSoilReinf_FS = True
        If S1.S(Cs).UseSoilReinf_FS Then
            S1.S(Cs).FS_SteelStrip_Static = 0.75
            S1.S(Cs).FS_SteelStrip_Eq = 1.0
            S1.S(Cs).FS_SteelGrid_Static = 0.65
            S1.S(Cs).FS_SteelGrid_Eq = 0.85
            S1.S(Cs).FS_Geosynthetics_Static = 0.9
            S1.S(Cs).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(Cs).FS_SteelStrip_Static = 1.0
            S1.S(Cs).FS_SteelStrip_Eq = 1.0
            S1.S(Cs).FS_SteelGrid_Static = 1.0
            S1.S(Cs).FS_SteelGrid_Eq = 1.0
            S1.S(Cs).FS_Geosynthetics_Static = 1.0
            S1.S(Cs).FS_Geosynthetics_Eq = 1.0
        End If
        ' Extreme II ends with the same gravity wall factors as the other four non-service cases.
        S1.S(Cs).UseCustomGravityWallFactors = True
        S1.S(Cs).F_gWall_Bearing = 1.25
        S1.S(Cs).F_gWall_Sliding = 0.9
        S1.S(Cs).F_gBackFill_Bearing = 1.35
        ' This is the last write. Index 5 is the upper bound set by the ReDim, so all six entries
        ' are filled, and every field listed for a case replaces whatever that entry held before.
        S1.S(Cs).F_gBackFill_Sliding = 1
    End Sub

End Module
