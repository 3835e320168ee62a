' Builds two preset sets of partial factors, "CN-Level 1" and "CN-Level 2", by filling a
' caller-supplied General_SoilCode in place. Each routine names the code, picks a general code
' mode and sizes the combination array to two entries. It then writes a strength combination at
' index 0 and a stability combination at index 1, field by field. Both routines rebuild the code's
' pile resistance table with SetDefaultEC7, and only the strength entry gets a recommendation from
' SetCN_minFSrequirements. The two routines share one layout and differ in load factors, slope
' minimum, code mode, names and one slope flag, so a field changed in one usually needs the
' matching change in the other.
Partial Module MOD_SoilCodes


    ''' <summary>
    ''' Writes the Level 1 preset into S1. S1 is passed ByRef, so the caller's variable sees every
    ''' assignment whether General_SoilCode is a class or a structure. Fields not written here keep
    ''' the values S1 already held.
    ''' </summary>
    Public Sub Set_Default_CHINA_Combs_Level1(ByRef S1 As General_SoilCode)
        Dim i As Integer
        Dim t As Integer
        ' Used only to call SetDefaultEC7 on the code's pile table; its own size 0 content is not
        ' read in this routine.
        Dim P As New PileResistanceFactors(0)
        S1.Name = "CN-Level 1"

        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = AASHTO_2010_ServiceIV


        ' ReDim Preserve keeps any existing entries at indices 0 and 1 and drops any beyond,
        ' leaving exactly two combinations. Because of Preserve, fields that the blocks below
        ' don't set carry over from whatever S1 held before.
        ReDim Preserve S1.S(1)

        i = 0
        S1.S(i).Name = "STR-Lev. 1"
        S1.S(i).Description = "Strength"
        ' F_C, F_Fr and F_Su are 1.0 and F_EQ is 0.0 in both entries of both presets.
        S1.S(i).F_C = 1.0 '1.0 '4°.4b
        S1.S(i).F_Fr = 1.0  '1.0 ' 4°.4b
        S1.S(i).F_Su = 1.0 ' 1.0 '4°.4b
        S1.S(i).F_EQ = 0.0 ' 4°.4b
        ' Strength load factors F_LP and F_LV are 1.375 here, against 1.25 in the Level 2 preset;
        ' F_WaterDR and F_DriveEarth below use the same 1.375.
        S1.S(i).F_LP = 1.375
        S1.S(i).F_LV = 1.375
        'NO SOS
        S1.S(i).F_ANCH_P = 1.0 '4°.4b
        S1.S(i).F_ANCH_T = 1.0 '4°.4b
        'NO osservatores

        S1.S(i).F_Wall = 1.0 '4°.4b OVVIAMENTE NON è 1.1
        S1.S(i).F_gDSTAB = 1.05
        S1.S(i).F_gSTAB = 1.0 '4°.4b

        S1.S(i).F_RES = 1.0 '4°.4b  'Assume passive as favorable

        S1.S(i).F_WaterDR = 1.375 ' 4°.4b IDEM LAST F
        S1.S(i).F_WaterRES = 1.0
        S1.S(i).F_HYDgDST = 1.0 '4°.4b
        S1.S(i).F_HYDgSTAB = 1.0 '4°.4b


        S1.S(i).F_DriveEarth = 1.375 '4°.4b
        S1.S(i).UseGlobalMultiplierInParatie = True '->Lpos -> Lpos / F
        S1.S(i).UseGlobalMultiplierInLEM = True
        ' Reads F_DriveEarth at this point, so this line must stay after the one that sets it;
        ' with the value above, it gets 1.375.
        S1.S(i).FS_EffectActionsLEM = S1.S(i).F_DriveEarth

        ' F_LPfavor stays at 1.0 and F_LVfavor at 0.0 in every entry of both presets.
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False '4°.4b  'PER FARCI CERCARE ESTERNI?

        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False 'STR; EQK


        ' Skin factors are chained off F_Su (1.0 here), so F_Su must be set before these lines.
        ' F_QskinNails is written again further down from the same source.
        S1.S(i).F_Qskin = S1.S(i).F_Su
        S1.S(i).F_QskinNails = S1.S(i).F_Qskin
        ' ReDim without Preserve replaces the code's pile table with three fresh entries, each
        ' built with argument 2, before SetDefaultEC7 fills them. PileR belongs to S1 rather than
        ' to one combination, so the stability block rebuilds it the same way, and the table left
        ' behind is the one from that last pass.
        ReDim S1.PileR(2)
        For t = 0 To S1.PileR.GetUpperBound(0)
            S1.PileR(t) = New PileResistanceFactors(2)
        Next
        P.SetDefaultEC7(S1.PileR)
        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 0
        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.0
        S1.S(i).F_Sliding = 1.0 '4°.4b
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1.0
        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1.0

        ' Ties this strength entry to slope case 1, while UseInSlope and UseOnlyInSlope above keep
        ' it out of slope analysis in Level 1.
        S1.S(i).LinkCaseToSpecificSlopeCase = True
        S1.S(i).SlopeLinkCase = 1


        ' The strength entry has no slope requirement: the general minimum stays at 1.0 and the
        ' other categories at -1.0. The stability entry is the one that switches the check on.
        S1.S(i).HasFSslopeRequirements = False
        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0

        S1.S(i).DivideRatEnd = False
        S1.S(i).FS_STR_SoilNailFacing = 1.35 ' 5/1.35=3.7  -1.2 wall = 1.35 WALL
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(i).DoNotUseNetWaterMethod = True '4°.4b
        ' The flag is set False just before the test, so the Else branch runs and every
        ' reinforcement factor becomes 1.0. Setting it True would load the per-material static and
        ' Eq values instead.
        S1.S(i).UseSoilReinf_FS = False
        If S1.S(i).UseSoilReinf_FS = True Then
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
        S1.S(i).LinkCaseToSpecificSlopeCase = True
        S1.S(i).SlopeLinkCase = 1

        S1.S(i).HasFSrecommendations = True
        ' The recommendation set comes from SetCN_minFSrequirements with level 1, matching the
        ' Level 2 routine's call with 2.
        S1.S(i).FSrecommend = SetCN_minFSrequirements(1)


        ' Stability entry: all load, water and earth factors are 1.0. It is restricted to slope
        ' analysis and carries the required slope safety factor instead of a link to a slope case.
        i = 1
        S1.S(i).Name = "STAB.Lev. 1"
        S1.S(i).Description = "Stability"
        S1.S(i).F_C = 1.0 '1.0 '4°.4b
        S1.S(i).F_Fr = 1.0 '1.0 '4°.4b
        S1.S(i).F_Su = 1.0 '1.0 '4°.4b
        S1.S(i).F_EQ = 0.0 ' 4°.4b
        S1.S(i).F_LP = 1.0
        S1.S(i).F_LV = 1.0
        'NO SOS
        S1.S(i).F_ANCH_P = 1.0 '4°.4b
        S1.S(i).F_ANCH_T = 1.0 '4°.4b
        'NO osservatores

        S1.S(i).F_Wall = 1.0 '4°.4b OVVIAMENTE NON è 1.1
        S1.S(i).F_gDSTAB = 1.05
        S1.S(i).F_gSTAB = 1.0   'per ora a 1

        S1.S(i).F_RES = 1.0 '4°.4b  'Assume passive as favorable

        S1.S(i).F_WaterDR = 1.0 ' 4°.4b IDEM LAST F
        S1.S(i).F_WaterRES = 1.0
        S1.S(i).F_HYDgDST = 1.0 '4°.4b
        S1.S(i).F_HYDgSTAB = 1.0 '4°.4b

        S1.S(i).F_DriveEarth = 1.0 '4°.4b
        ' Unlike the strength entry, UseGlobalMultiplierInLEM, FS_EffectActionsLEM and the FS
        ' recommendation are not written for this entry, so they keep their prior values.
        S1.S(i).UseGlobalMultiplierInParatie = True '->Lpos -> Lpos / F

        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False '4°.4b  'PER FARCI CERCARE ESTERNI?

        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False 'STR; EQK


        S1.S(i).F_Qskin = S1.S(i).F_Su
        S1.S(i).F_QskinNails = S1.S(i).F_Qskin
        ' Second rebuild of PileR in this routine; it replaces the table built in the strength
        ' block with an identical default one.
        ReDim S1.PileR(2)
        For t = 0 To S1.PileR.GetUpperBound(0)
            S1.PileR(t) = New PileResistanceFactors(2)
        Next
        P.SetDefaultEC7(S1.PileR)
        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 0
        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.0
        S1.S(i).F_Sliding = 1.0 '4°.4b
        ' Both flags True make this entry available to slope analysis and only to it.
        S1.S(i).UseOnlyInSlope = True
        S1.S(i).UseInSlope = True
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1.0
        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1.0

        ' Not linked to another slope case; the slope minimum below is checked on this entry
        ' itself.
        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0


        ' The stability check is enabled with a general minimum of 1.35, against 1.3 in the Level
        ' 2 preset; the other categories stay at -1.0.
        S1.S(i).HasFSslopeRequirements = True
        S1.S(i).FS_SlopeMinRequired_0General = 1.35
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0

        S1.S(i).DivideRatEnd = False
        S1.S(i).FS_STR_SoilNailFacing = 1.35 ' 5/1.35=3.7  -1.2 wall = 1.35 WALL
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(i).DoNotUseNetWaterMethod = True '4°.4b
        S1.S(i).UseSoilReinf_FS = False
        If S1.S(i).UseSoilReinf_FS = True Then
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
        ' Tieback settings are written only for the stability entry; the strength entry leaves
        ' them as they were.
        S1.S(i).UseSlopeFactorForTiebackShear = True
        S1.S(i).SlopeFactorForTiebackShear = 0.5
        S1.S(i).IgnoreNormalTiebackAtWall = True

    End Sub
    ''' <summary>
    ''' Writes the Level 2 preset into S1 with the same two-entry layout as Level 1. It differs in
    ''' the code name, the general code mode and load factors of 1.25. The strength entry also joins
    ''' slope analysis, the stability name has no level suffix, the slope minimum is 1.3 and the
    ''' recommendation level is 2.
    ''' </summary>
    Public Sub Set_Default_CHINA_Combs_Level2(ByRef S1 As General_SoilCode)
        Dim i As Integer
        Dim t As Integer
        Dim P As New PileResistanceFactors(0)
        S1.Name = "CN-Level 2"

        S1.HasGeneralCodeMode = True
        ' Level 2 selects CANADIAN_CASE_1 where Level 1 selects AASHTO_2010_ServiceIV.
        S1.GeneralCodeMode = CANADIAN_CASE_1


        ReDim Preserve S1.S(1)

        i = 0
        S1.S(i).Name = "STR-Lev. 2"
        S1.S(i).Description = "Strength"
        S1.S(i).F_C = 1.0 '1.0 '4°.4b
        S1.S(i).F_Fr = 1.0  '1.0 ' 4°.4b
        S1.S(i).F_Su = 1.0 ' 1.0 '4°.4b
        S1.S(i).F_EQ = 0.0 ' 4°.4b
        ' The 1.25 load factor is repeated below for F_WaterDR and F_DriveEarth, and through
        ' F_DriveEarth for FS_EffectActionsLEM, so these values stay aligned only if they are
        ' edited together.
        S1.S(i).F_LP = 1.25 '1.25 = LOAD FACTOR
        S1.S(i).F_LV = 1.25 '1.25 = LOAD FACTOR
        'NO SOS
        S1.S(i).F_ANCH_P = 1.0 '4°.4b
        S1.S(i).F_ANCH_T = 1.0 '4°.4b
        'NO osservatores

        S1.S(i).F_Wall = 1.0 '4°.4b OVVIAMENTE NON è 1.1
        S1.S(i).F_gDSTAB = 1.05
        S1.S(i).F_gSTAB = 1.0 '4°.4b

        S1.S(i).F_RES = 1.0 '4°.4b  'Assume passive as favorable

        S1.S(i).F_WaterDR = 1.25 ' 4°.4b IDEM LAST F
        S1.S(i).F_WaterRES = 1.0
        S1.S(i).F_HYDgDST = 1.0 '4°.4b
        S1.S(i).F_HYDgSTAB = 1.0 '4°.4b


        S1.S(i).F_DriveEarth = 1.25 '4°.4b
        S1.S(i).UseGlobalMultiplierInParatie = True '->Lpos -> Lpos / F
        S1.S(i).UseGlobalMultiplierInLEM = True
        ' Must follow the F_DriveEarth assignment; it picks up 1.25 here.
        S1.S(i).FS_EffectActionsLEM = S1.S(i).F_DriveEarth

        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False '4°.4b  'PER FARCI CERCARE ESTERNI?

        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False 'STR; EQK


        S1.S(i).F_Qskin = S1.S(i).F_Su
        S1.S(i).F_QskinNails = S1.S(i).F_Qskin
        ReDim S1.PileR(2)
        For t = 0 To S1.PileR.GetUpperBound(0)
            S1.PileR(t) = New PileResistanceFactors(2)
        Next
        ' Fills the freshly built three-entry table with the EC7 defaults; the stability block
        ' repeats this.
        P.SetDefaultEC7(S1.PileR)
        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 0
        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.0
        S1.S(i).F_Sliding = 1.0 '4°.4b
        S1.S(i).UseOnlyInSlope = False
        ' Differs from Level 1: the strength entry is also offered to slope analysis but not
        ' restricted to it, and it stays linked to slope case 1.
        S1.S(i).UseInSlope = True
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1.0
        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1.0

        S1.S(i).LinkCaseToSpecificSlopeCase = True
        S1.S(i).SlopeLinkCase = 1

        S1.S(i).HasFSslopeRequirements = False
        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0

        S1.S(i).DivideRatEnd = False
        S1.S(i).FS_STR_SoilNailFacing = 1.35 ' 5/1.35=3.7  -1.2 wall = 1.35 WALL
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(i).DoNotUseNetWaterMethod = True '4°.4b
        ' As in Level 1, the flag is False when tested, so every reinforcement factor ends at 1.0.
        S1.S(i).UseSoilReinf_FS = False
        If S1.S(i).UseSoilReinf_FS = True Then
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
        S1.S(i).LinkCaseToSpecificSlopeCase = True
        S1.S(i).SlopeLinkCase = 1

        S1.S(i).HasFSrecommendations = True
        ' Level 2 recommendations come from SetCN_minFSrequirements(2); the stability entry below
        ' again gets none.
        S1.S(i).FSrecommend = SetCN_minFSrequirements(2)


        ' Stability entry for Level 2, matching the Level 1 one except for its name and the 1.3
        ' slope minimum.
        i = 1
        S1.S(i).Name = "STAB."
        S1.S(i).Description = "Stability"
        S1.S(i).F_C = 1.0 '1.0 '4°.4b
        S1.S(i).F_Fr = 1.0 '1.0 '4°.4b
        S1.S(i).F_Su = 1.0 '1.0 '4°.4b
        S1.S(i).F_EQ = 0.0 ' 4°.4b
        S1.S(i).F_LP = 1.0 ' load factor = 1.0 IN LOAD GOVERNED
        S1.S(i).F_LV = 1.0 ' load factor = 1.0 IN LOAD GOVERNED

        'NO SOS
        S1.S(i).F_ANCH_P = 1.0 '4°.4b
        S1.S(i).F_ANCH_T = 1.0 '4°.4b
        'NO osservatores

        S1.S(i).F_Wall = 1.0 '4°.4b OVVIAMENTE NON è 1.1
        S1.S(i).F_gDSTAB = 1.05
        S1.S(i).F_gSTAB = 1.0  'per ora a 1

        S1.S(i).F_RES = 1.0 '4°.4b  'Assume passive as favorable

        S1.S(i).F_WaterDR = 1.0 ' 4°.4b IDEM LAST F
        S1.S(i).F_WaterRES = 1.0
        S1.S(i).F_HYDgDST = 1.0 '4°.4b
        S1.S(i).F_HYDgSTAB = 1.0 '4°.4b

        S1.S(i).F_DriveEarth = 1.0 '4°.4b
        S1.S(i).UseGlobalMultiplierInParatie = True '->Lpos -> Lpos / F

        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False '4°.4b  'PER FARCI CERCARE ESTERNI?

        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False 'STR; EQK


        S1.S(i).F_Qskin = S1.S(i).F_Su
        S1.S(i).F_QskinNails = S1.S(i).F_Qskin
        ReDim S1.PileR(2)
        For t = 0 To S1.PileR.GetUpperBound(0)
            S1.PileR(t) = New PileResistanceFactors(2)
        Next
        ' Rebuilds PileR a second time; this table is the one S1 keeps.
        P.SetDefaultEC7(S1.PileR)
        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 0
        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.0
        S1.S(i).F_Sliding = 1.0 '4°.4b
        S1.S(i).UseOnlyInSlope = True
        S1.S(i).UseInSlope = True
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1.0
        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1.0

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0


        S1.S(i).HasFSslopeRequirements = True
        ' Level 2 requires 1.3 as the general slope minimum, where Level 1 requires 1.35.
        S1.S(i).FS_SlopeMinRequired_0General = 1.3
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0

        S1.S(i).DivideRatEnd = False
        S1.S(i).FS_STR_SoilNailFacing = 1.35 ' 5/1.35=3.7  -1.2 wall = 1.35 WALL
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(i).DoNotUseNetWaterMethod = True '4°.4b
        S1.S(i).UseSoilReinf_FS = False
        If S1.S(i).UseSoilReinf_FS = True Then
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

        ' As in Level 1, tieback settings apply to the stability entry only.
        S1.S(i).UseSlopeFactorForTiebackShear = True
        S1.S(i).SlopeFactorForTiebackShear = 0.5
        S1.S(i).IgnoreNormalTiebackAtWall = True

    End Sub


End Module
