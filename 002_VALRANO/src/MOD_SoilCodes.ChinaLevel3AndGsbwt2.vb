' Fills a General_SoilCode, passed ByRef, with default load and resistance factor combinations.
' The first procedure builds two combinations (strength and stability) for a level-3 code. The
' second builds three: one service combination and two factored ones. Each procedure first sets
' code-wide fields on S1 (name, mode, combination count, pile resistance array), then writes each
' combination's factors into S1.S(N) by index. S1.PileR is rebuilt as three fresh
' PileResistanceFactors(2) entries and then filled by a default routine called on a separate
' PileResistanceFactors(0) helper instance. Because S is resized with ReDim Preserve, any field a
' procedure leaves unassigned keeps the value that entry already held.
Partial Module MOD_SoilCodes



    '< May 6th, 2021, new default, use lev.3 Canadian case 2

    Public Sub Set_Default_CHINA_Combs_Level3(ByRef S1 As General_SoilCode)
        ' Index of the combination being written; it is set to 0 and then 1 before each With
        ' block.
        Dim N As Integer

        Dim I As Integer
        ' Helper instance used only to call SetDefaultEC7; the factors it writes go into S1.PileR,
        ' not into PR itself.
        Dim PR As New PileResistanceFactors(0)

        S1.Name = "CN-Level 3"
        S1.HasGeneralCodeMode = True
        ' The China level-3 code reuses the CANADIAN_CASE_2 mode constant rather than having a
        ' mode of its own.
        S1.GeneralCodeMode = CANADIAN_CASE_2
        ' Upper bound 1 gives exactly two entries. Preserve keeps existing entries 0 and 1 with
        ' their old field values and drops any entries above index 1.
        ReDim Preserve S1.S(1) ' two combinations

        N = 0

        '<-----> NEW STR
        With S1.S(N)
            .Name = "STR-Lev. 3"
            .Description = "Strength"
            .F_C = 1
            .F_Fr = 1
            .F_Su = 1
            .F_EQ = 0
            ' STR scales live loads by 1.125, while the STAB combination below keeps them at 1.
            .F_LP = 1.125
            .F_LV = 1.125
            .F_ANCH_P = 1
            .F_ANCH_T = 1

            .F_Wall = 1
            .F_gDSTAB = 1.05
            .F_gSTAB = 1
            .F_RES = 1
            .F_WaterDR = 1.125
            .F_WaterRES = 1
            .F_HYDgDST = 1
            .F_HYDgSTAB = 1
            .F_DriveEarth = 1.125
            .UseGlobalMultiplierInParatie = True
            ' UseGlobalMultiplierInLEM is set only in this combination; the STAB block and the
            ' AASHTO procedure leave it at its prior value.
            .UseGlobalMultiplierInLEM = True
            ' The value is copied once, so it becomes 1.125. A later change to F_DriveEarth is not
            ' carried over to FS_EffectActionsLEM.
            .FS_EffectActionsLEM = .F_DriveEarth
            .F_LPfavor = 1
            ' Unfavourable live loads get 1.125, but favourable ones get 0, so favourable live
            ' loads contribute nothing in this combination.
            .F_LVfavor = 0
            .UseWallFS = False
            .AllowFSgeoUSER = True
            .IsService = False
            ' Skin resistance follows the undrained strength factor, giving 1 here. Nail skin
            ' resistance then copies that result.
            .F_Qskin = .F_Su
            .F_QskinNails = .F_Qskin


            ' PileR belongs to S1, not to the combination. The same rebuild runs again in the STAB
            ' block and replaces this array with identical defaults.
            ReDim S1.PileR(2)
            For I = 0 To S1.PileR.GetUpperBound(0)
                ' Each slot gets a new object, so SetDefaultEC7 writes into fresh entries and
                ' nothing from a previous code's pile factors survives.
                S1.PileR(I) = New PileResistanceFactors(2)
            Next

            PR.SetDefaultEC7(S1.PileR) 'default is ok

            .RcombPiles = 0

            .RcombHelical = 0

            .F_Slope = 1
            .F_Bearing = 1
            .F_Sliding = 1
            .UseOnlyInSlope = False
            .UseInSlope = True

            .F_FrNailM = 1
            .F_CnailM = 1
            .F_SuNailM = 1
            .F_PL = 1
            .F_EksB = 1


            .F_QskinNails = .F_Qskin

            .UseFS_STR_Nails = False
            .FS_STR_NAILS = 1
            .UseCustomFS_DriveActive = False
            .FS_DriveActive = 1
            .UseCustomFS_DriveAtRest = False
            .FS_DriveAtRest = 1
            .LinkCaseToSpecificSlopeCase = True
            .SlopeLinkCase = 1

            .HasFSslopeRequirements = False
            .FS_SlopeMinRequired_0General = 1
            ' With HasFSslopeRequirements False, only the general minimum holds a positive value;
            ' each category-specific minimum is -1.
            .FS_SlopeMinRequired_1Excavate = -1
            .FS_SlopeMinRequired_2Temporary = -1
            .FS_SlopeMinRequired_3Permanent = -1
            .FS_SlopeMinRequired_5ExtremeWater = -1
            .FS_SlopeMinRequired_4ExtremeEQK = -1
            .DivideRatEnd = False
            ' STR asks for facing factors of 1.35 and 1.5 (permanent), while STAB sets both to 1.
            .FS_STR_SoilNailFacing = 1.35
            .UseFS_STR_SoinNailFacing = True
            .FS_STR_SoilNailFacingPermanent = 1.5


            ' Set to True in both China combinations. The AASHTO procedure never assigns it, so
            ' those entries keep their prior value.
            .DoNotUseNetWaterMethod = True

            .UseSoilReinf_FS = False
            ' The flag was just set False, so the Else branch runs and all six reinforcement
            ' factors become 1. Flipping the flag to True selects the reduced static and seismic
            ' values instead.
            If .UseSoilReinf_FS Then
                .FS_SteelStrip_Static = 0.75
                .FS_SteelStrip_Eq = 1
                .FS_SteelGrid_Static = 0.65
                .FS_SteelGrid_Eq = 0.85
                .FS_Geosynthetics_Static = 0.9
                .FS_Geosynthetics_Eq = 1.2
            Else
                .FS_SteelStrip_Static = 1
                .FS_SteelStrip_Eq = 1
                .FS_SteelGrid_Static = 1
                .FS_SteelGrid_Eq = 1
                .FS_Geosynthetics_Static = 1
                .FS_Geosynthetics_Eq = 1
            End If


            .LinkCaseToSpecificSlopeCase = True
            .SlopeLinkCase = 1

            .HasFSrecommendations = True
            ' Stores whatever SetCN_minFSrequirements returns for argument 3; HasFSrecommendations
            ' is set only for this combination.
            .FSrecommend = SetCN_minFSrequirements(3) 'added FSrequirements, May 28, 2021.. 

        End With

        '<----> NEW STAB
        N = 1
        With S1.S(N)
            .Name = "STAB.Lev. 3"
            .Description = "Stability"
            .F_C = 1
            .F_Fr = 1
            .F_Su = 1
            .F_EQ = 0
            .F_LP = 1
            .F_LV = 1

            .F_ANCH_P = 1
            .F_ANCH_T = 1

            .F_Wall = 1
            .F_gDSTAB = 1.05
            .F_gSTAB = 1
            .F_RES = 1
            .F_WaterDR = 1
            .F_WaterRES = 1
            .F_HYDgDST = 1
            .F_HYDgSTAB = 1
            ' Stability uses 1.1 on driving earth pressure against 1.125 in STR, and it leaves
            ' live loads and driving water at 1.
            .F_DriveEarth = 1.1
            .UseGlobalMultiplierInParatie = True
            .F_LPfavor = 1
            .F_LVfavor = 0
            .UseWallFS = False
            .AllowFSgeoUSER = True
            .IsService = False
            .F_Qskin = .F_Su
            .F_QskinNails = .F_Qskin


            ReDim S1.PileR(2)
            For I = 0 To S1.PileR.GetUpperBound(0)
                S1.PileR(I) = New PileResistanceFactors(2)
            Next

            PR.SetDefaultEC7(S1.PileR) 'default is ok

            .RcombPiles = 0

            .RcombHelical = 0

            .F_Slope = 1
            .F_Bearing = 1
            .F_Sliding = 1
            ' Marked for slope use only, and not linked to a specific slope case. Its own general
            ' minimum slope factor of 1.25 applies instead.
            .UseOnlyInSlope = True
            .UseInSlope = True

            .F_FrNailM = 1
            .F_CnailM = 1
            .F_SuNailM = 1
            .F_PL = 1
            .F_EksB = 1


            .F_QskinNails = .F_Qskin

            .UseFS_STR_Nails = False
            .FS_STR_NAILS = 1
            .UseCustomFS_DriveActive = False
            .FS_DriveActive = 1
            .UseCustomFS_DriveAtRest = False
            .FS_DriveAtRest = 1
            .LinkCaseToSpecificSlopeCase = False
            .SlopeLinkCase = 0

            .HasFSslopeRequirements = True
            .FS_SlopeMinRequired_0General = 1.25 'Oct 12, 2021 changed from previously 1.3
            .FS_SlopeMinRequired_1Excavate = -1
            .FS_SlopeMinRequired_2Temporary = -1
            .FS_SlopeMinRequired_3Permanent = -1
            .FS_SlopeMinRequired_5ExtremeWater = -1
            .FS_SlopeMinRequired_4ExtremeEQK = -1
            .DivideRatEnd = False
            .FS_STR_SoilNailFacing = 1
            .UseFS_STR_SoinNailFacing = True
            .FS_STR_SoilNailFacingPermanent = 1


            .DoNotUseNetWaterMethod = True

            .UseSoilReinf_FS = False
            If .UseSoilReinf_FS Then
                .FS_SteelStrip_Static = 0.75
                .FS_SteelStrip_Eq = 1
                .FS_SteelGrid_Static = 0.65
                .FS_SteelGrid_Eq = 0.85
                .FS_Geosynthetics_Static = 0.9
                .FS_Geosynthetics_Eq = 1.2
            Else
                .FS_SteelStrip_Static = 1
                .FS_SteelStrip_Eq = 1
                .FS_SteelGrid_Static = 1
                .FS_SteelGrid_Eq = 1
                .FS_Geosynthetics_Static = 1
                .FS_Geosynthetics_Eq = 1
            End If

            ' These tieback fields are assigned only for STAB. S1.S(0) keeps whatever tieback
            ' values it already held.
            .UseSlopeFactorForTiebackShear = True       'NEW AUG. 2, 2019. used for tiebacks
            .SlopeFactorForTiebackShear = 0.5              'NEW AUG. 2, 2019. used for tiebacks
            .IgnoreNormalTiebackAtWall = True               'NEW AUG. 2, 2019.

        End With

    End Sub

    Public Sub Set_Default_AASHTO_GSBWT2_LRFD(ByRef S1 As General_SoilCode)
        Dim I As Integer
        Dim N As Integer
        Dim PR As New PileResistanceFactors(0)

        ' Upper bound 2 gives three combinations. Entries 0 and 1 keep their previous contents
        ' wherever the code below does not overwrite them.
        ReDim Preserve S1.S(2) ' three combinations
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = 4
        S1.Name = "AASHTO-17, GSBTW-2"
        ' Pile resistance factors are rebuilt once at code level, before any combination, and then
        ' filled by SetDefaultServiceUSA instead of SetDefaultEC7.
        ReDim S1.PileR(2)
        For I = 0 To S1.PileR.GetUpperBound(0)
            S1.PileR(I) = New PileResistanceFactors(2)
        Next

        PR.SetDefaultServiceUSA(S1.PileR) 'default is ok

        S1.HasAASHTOdefs = True
        N = 0 '  new comb. GSB-T-2 table 27.4-2
        S1.S(N).Name = "All"
        S1.S(N).Description = "Normal operational use with winds up to 55 mph. Combination to be used with slope stability. For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"
        S1.S(N).F_C = 1
        S1.S(N).F_Fr = 1
        S1.S(N).F_Su = 1
        S1.S(N).F_EQ = 1

        S1.S(N).F_LP = 1
        S1.S(N).F_LV = 1

        S1.S(N).F_ANCH_P = 1
        S1.S(N).F_ANCH_T = 1

        S1.S(N).F_Wall = 1
        S1.S(N).F_gDSTAB = 1
        S1.S(N).F_gSTAB = 1
        S1.S(N).F_RES = 1
        S1.S(N).F_WaterDR = 1
        S1.S(N).F_WaterRES = 1
        S1.S(N).F_HYDgDST = 1
        S1.S(N).F_HYDgSTAB = 1
        S1.S(N).F_DriveEarth = 1
        S1.S(N).UseGlobalMultiplierInParatie = False
        S1.S(N).F_LPfavor = 1
        S1.S(N).F_LVfavor = 1
        S1.S(N).UseWallFS = False
        S1.S(N).AllowFSgeoUSER = True
        ' Only entry 0 is a service combination. Its factors are mostly 1, and its global
        ' multiplier in Paratie is off.
        S1.S(N).IsService = True
        S1.S(N).F_Qskin = 1
        ' Nail skin resistance is doubled while soil skin resistance stays at 1. Tested nails use
        ' the lower 1.8.
        S1.S(N).F_QskinNails = 2 ' 200% resistance for nails
        S1.S(N).F_QskinNailsTests = 1.8
        S1.S(N).F_CnailM = 1
        S1.S(N).F_FrNailM = 1
        S1.S(N).F_SuNailM = 1


        S1.S(N).F_PL = 1
        S1.S(N).F_EksB = 1

        S1.S(N).RcombPiles = 0
        ' Each of the three AASHTO combinations uses helical combination 2 and pile combination 0;
        ' the China combinations set both to 0.
        S1.S(N).RcombHelical = 2

        S1.S(N).F_Slope = 1
        S1.S(N).F_Bearing = 1
        S1.S(N).F_Sliding = 1

        S1.S(N).UseOnlyInSlope = False
        S1.S(N).UseInSlope = True

        ' The nail factor of 2 is enabled only here. The two factored combinations store 1 and
        ' leave the flag off.
        S1.S(N).UseFS_STR_Nails = True
        S1.S(N).FS_STR_NAILS = 2 '  TABLE 5.3, SOIL NAIL FACTOR IS 2

        S1.S(N).UseCustomFS_DriveActive = False
        S1.S(N).FS_DriveActive = 1
        S1.S(N).UseCustomFS_DriveAtRest = False
        S1.S(N).FS_DriveAtRest = 1

        S1.S(N).LinkCaseToSpecificSlopeCase = False
        S1.S(N).SlopeLinkCase = 0 'isn't in use
        S1.S(N).HasFSslopeRequirements = True
        S1.S(N).FS_SlopeMinRequired_0General = 1
        S1.S(N).FS_SlopeMinRequired_1Excavate = 1.2
        ' Rounded to three decimals: 1/0.75 = 1.3333… becomes 1.333.
        S1.S(N).FS_SlopeMinRequired_2Temporary = Math.Round(1 / 0.75, 3)
        ' 1/0.65 = 1.538461… becomes 1.538 after rounding to three decimals.
        S1.S(N).FS_SlopeMinRequired_3Permanent = Math.Round(1 / 0.65, 3)
        S1.S(N).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(N).FS_SlopeMinRequired_4ExtremeEQK = 1.1

        S1.S(N).DivideRatEnd = False
        S1.S(N).FS_STR_SoilNailFacing = 1.35
        S1.S(N).UseFS_STR_SoinNailFacing = True
        S1.S(N).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(N).UseSoilReinf_FS = True
        If S1.S(N).UseSoilReinf_FS Then
            S1.S(N).FS_SteelStrip_Static = 0.75
            S1.S(N).FS_SteelStrip_Eq = 1
            S1.S(N).FS_SteelGrid_Static = 0.65
            S1.S(N).FS_SteelGrid_Eq = 0.85
            S1.S(N).FS_Geosynthetics_Static = 0.9
            S1.S(N).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(N).FS_SteelStrip_Static = 1
            S1.S(N).FS_SteelStrip_Eq = 1
            S1.S(N).FS_SteelGrid_Static = 1
            S1.S(N).FS_SteelGrid_Eq = 1
            S1.S(N).FS_Geosynthetics_Static = 1
            S1.S(N).FS_Geosynthetics_Eq = 1
        End If
        ' Custom gravity wall factors are off for the service combination and all four are 1; both
        ' factored combinations enable them with non-unit values.
        S1.S(N).UseCustomGravityWallFactors = False
        S1.S(N).F_gWall_Bearing = 1
        S1.S(N).F_gWall_Sliding = 1
        S1.S(N).F_gBackFill_Bearing = 1
        S1.S(N).F_gBackFill_Sliding = 1

        N = 1
        S1.S(N).Name = "LRDF-2"
        S1.S(N).Description = ""
        S1.S(N).F_C = 1
        S1.S(N).F_Fr = 1
        S1.S(N).F_Su = 1
        S1.S(N).F_EQ = 0
        ' Dead and live loads get 1.2 and 1.6 here. The EQ combination below keeps 1.2 but drops
        ' live load to 1 and sets F_EQ to 1.
        S1.S(N).F_LP = 1.2
        S1.S(N).F_LV = 1.6

        S1.S(N).F_ANCH_P = 1.11

        S1.S(N).F_ANCH_T = 1

        S1.S(N).F_Wall = 1
        S1.S(N).F_gDSTAB = 1
        S1.S(N).F_gSTAB = 1
        S1.S(N).F_RES = 1.1111111111111112
        S1.S(N).F_WaterDR = 1
        S1.S(N).F_WaterRES = 1
        S1.S(N).F_HYDgDST = 1
        S1.S(N).F_HYDgSTAB = 1
        S1.S(N).F_DriveEarth = 1.6

        S1.S(N).UseGlobalMultiplierInParatie = True
        ' Favourable permanent load is reduced to 0.9, and favourable live load is 0, so
        ' favourable live load is ignored.
        S1.S(N).F_LPfavor = 0.9
        S1.S(N).F_LVfavor = 0
        S1.S(N).UseWallFS = False
        S1.S(N).AllowFSgeoUSER = True
        S1.S(N).IsService = False
        S1.S(N).F_Qskin = 1
        S1.S(N).F_QskinNails = 1.54 ' load factors from Table 5.3. gEQUIP, 528 = (1.2+1.35+1.1+1.5)/4
        S1.S(N).F_QskinNailsTests = 1.39

        S1.S(N).F_CnailM = 1
        S1.S(N).F_FrNailM = 1
        S1.S(N).F_SuNailM = 1


        S1.S(N).F_PL = 1
        S1.S(N).F_EksB = 1




        S1.S(N).RcombPiles = 0
        S1.S(N).RcombHelical = 2

        S1.S(N).F_Slope = 1
        S1.S(N).F_Bearing = 1.818
        S1.S(N).F_Sliding = 1

        S1.S(N).UseOnlyInSlope = False
        ' Both factored combinations are excluded from slope analysis, which leaves entry 0 as the
        ' only AASHTO combination used in slopes.
        S1.S(N).UseInSlope = False


        S1.S(N).UseFS_STR_Nails = False
        S1.S(N).FS_STR_NAILS = 1

        ' The active value 1.6 is stored with its custom flag off, whereas the at-rest value 1.35
        ' has its flag on.
        S1.S(N).UseCustomFS_DriveActive = False
        S1.S(N).FS_DriveActive = 1.6
        S1.S(N).UseCustomFS_DriveAtRest = True
        S1.S(N).FS_DriveAtRest = 1.35
        S1.S(N).LinkCaseToSpecificSlopeCase = False
        S1.S(N).SlopeLinkCase = 0
        S1.S(N).HasFSslopeRequirements = False
        S1.S(N).FS_SlopeMinRequired_0General = 1
        S1.S(N).FS_SlopeMinRequired_1Excavate = -1
        S1.S(N).FS_SlopeMinRequired_2Temporary = -1
        S1.S(N).FS_SlopeMinRequired_3Permanent = -1
        S1.S(N).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(N).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1.S(N).DivideRatEnd = False
        S1.S(N).FS_STR_SoilNailFacing = 1.35
        S1.S(N).UseFS_STR_SoinNailFacing = True
        S1.S(N).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(N).UseSoilReinf_FS = True
        If S1.S(N).UseSoilReinf_FS Then
            S1.S(N).FS_SteelStrip_Static = 0.75
            S1.S(N).FS_SteelStrip_Eq = 1
            S1.S(N).FS_SteelGrid_Static = 0.65
            S1.S(N).FS_SteelGrid_Eq = 0.85
            S1.S(N).FS_Geosynthetics_Static = 0.9
            S1.S(N).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(N).FS_SteelStrip_Static = 1
            S1.S(N).FS_SteelStrip_Eq = 1
            S1.S(N).FS_SteelGrid_Static = 1
            S1.S(N).FS_SteelGrid_Eq = 1
            S1.S(N).FS_Geosynthetics_Static = 1
            S1.S(N).FS_Geosynthetics_Eq = 1
        End If
        S1.S(N).UseCustomGravityWallFactors = True
        S1.S(N).F_gWall_Bearing = 1.25
        S1.S(N).F_gWall_Sliding = 0.9
        S1.S(N).F_gBackFill_Bearing = 1.35
        S1.S(N).F_gBackFill_Sliding = 1

        ' Entry 2 repeats entry 1 field for field except for the name, F_EQ (1 instead of 0) and
        ' F_LV (1 instead of 1.6).
        N = 2
        S1.S(N).Name = "LRFD-12 (EQ)"
        S1.S(N).Description = ""
        S1.S(N).F_C = 1
        S1.S(N).F_Fr = 1
        S1.S(N).F_Su = 1
        S1.S(N).F_EQ = 1
        S1.S(N).F_LP = 1.2
        S1.S(N).F_LV = 1

        S1.S(N).F_ANCH_P = 1.11

        S1.S(N).F_ANCH_T = 1

        S1.S(N).F_Wall = 1
        S1.S(N).F_gDSTAB = 1
        S1.S(N).F_gSTAB = 1
        S1.S(N).F_RES = 1.1111111111111112
        S1.S(N).F_WaterDR = 1
        S1.S(N).F_WaterRES = 1
        S1.S(N).F_HYDgDST = 1
        S1.S(N).F_HYDgSTAB = 1
        S1.S(N).F_DriveEarth = 1.6

        S1.S(N).UseGlobalMultiplierInParatie = True
        S1.S(N).F_LPfavor = 0.9
        S1.S(N).F_LVfavor = 0
        S1.S(N).UseWallFS = False
        S1.S(N).AllowFSgeoUSER = True
        S1.S(N).IsService = False
        S1.S(N).F_Qskin = 1
        S1.S(N).F_QskinNails = 1.54 ' load factors from Table 5.3. gEQUIP, 528 = (1.2+1.35+1.1+1.5)/4
        S1.S(N).F_QskinNailsTests = 1.39
        S1.S(N).F_CnailM = 1
        S1.S(N).F_FrNailM = 1
        S1.S(N).F_SuNailM = 1
        S1.S(N).F_PL = 1
        S1.S(N).F_EksB = 1
        S1.S(N).RcombPiles = 0
        S1.S(N).RcombHelical = 2

        S1.S(N).F_Slope = 1
        S1.S(N).F_Bearing = 1.818
        S1.S(N).F_Sliding = 1

        S1.S(N).UseOnlyInSlope = False 'previously TRUE
        S1.S(N).UseInSlope = False 'previously TRUE
        S1.S(N).UseFS_STR_Nails = False 'previously TRUE
        S1.S(N).FS_STR_NAILS = 1
        S1.S(N).UseCustomFS_DriveActive = False
        S1.S(N).FS_DriveActive = 1.6
        S1.S(N).UseCustomFS_DriveAtRest = True
        S1.S(N).FS_DriveAtRest = 1.35
        S1.S(N).LinkCaseToSpecificSlopeCase = False
        S1.S(N).SlopeLinkCase = 0
        S1.S(N).HasFSslopeRequirements = False
        S1.S(N).FS_SlopeMinRequired_0General = 1
        S1.S(N).FS_SlopeMinRequired_1Excavate = -1
        S1.S(N).FS_SlopeMinRequired_2Temporary = -1
        S1.S(N).FS_SlopeMinRequired_3Permanent = -1
        S1.S(N).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(N).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1.S(N).DivideRatEnd = False
        S1.S(N).FS_STR_SoilNailFacing = 1.35
        S1.S(N).UseFS_STR_SoinNailFacing = True
        S1.S(N).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(N).UseSoilReinf_FS = True
        If S1.S(N).UseSoilReinf_FS Then
            S1.S(N).FS_SteelStrip_Static = 0.75
            S1.S(N).FS_SteelStrip_Eq = 1
            S1.S(N).FS_SteelGrid_Static = 0.65
            S1.S(N).FS_SteelGrid_Eq = 0.85
            S1.S(N).FS_Geosynthetics_Static = 0.9
            S1.S(N).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(N).FS_SteelStrip_Static = 1
            S1.S(N).FS_SteelStrip_Eq = 1
            S1.S(N).FS_SteelGrid_Static = 1
            S1.S(N).FS_SteelGrid_Eq = 1
            S1.S(N).FS_Geosynthetics_Static = 1
            S1.S(N).FS_Geosynthetics_Eq = 1
        End If
        ' Same gravity wall and backfill factors as entry 1: 1.25 and 0.9 for the wall, 1.35 and 1
        ' for the backfill.
        S1.S(N).UseCustomGravityWallFactors = True
        S1.S(N).F_gWall_Bearing = 1.25
        S1.S(N).F_gWall_Sliding = 0.9
        S1.S(N).F_gBackFill_Bearing = 1.35
        S1.S(N).F_gBackFill_Sliding = 1

    End Sub

End Module
