' Fills a General_SoilCode passed by reference with three preset design combinations and a set of
' pile resistance factors, all under the code name "BS-6349-1-2-2016". The routine resizes the
' combination array to three entries and rebuilds the pile factor array with five fresh entries.
' It then takes those pile factors from the EC7 defaults and writes every partial factor of each
' combination field by field. Entry 0 is EQU (Set A), entry 1 is STR/GEO Set B and entry 2 is
' STR/GEO Set C. The pile factor array must exist before SetDefaultEC7 fills it, and the pile
' combination references come from a separate local PileResistanceFactors object rather than from
' S1.PileR.
Imports GeometryLibNet.CONSTANTS

Partial Module MOD_SoilCodes




#Region "BS 6349"

    ''' <summary>
    ''' Works on S1 in place and returns nothing, so the caller's object holds the new combinations
    ''' afterwards; each entry repeats the same block of assignments and differs only in certain
    ''' values.
    ''' </summary>
    Public Sub Set_Default_BS6349_Combs(ByRef S1 As General_SoilCode)

        Dim i, j As Integer


        ' Local helper that supplies both the EC7 default pile factors and the
        ' RcombPiles/RcombHelical references used below; it is never stored in S1 itself.
        Dim PileDefault As New PileResistanceFactors(0) 'standard against EC7

        ' Gives indices 0 to 2 and keeps existing element data, so any field not assigned below
        ' keeps its earlier value, for example the Description of entry 2 and F_LVfavor of entries
        ' 0 and 1.
        ReDim Preserve S1.S(2)
        S1.Name = "BS-6349-1-2-2016"
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = 0


        ' Rebuilds the pile factor array without Preserve, so it has five new entries (0 to 4) and
        ' no earlier pile factors survive; each entry is constructed before SetDefaultEC7 writes
        ' into the array.
        ReDim S1.PileR(4)
        For j = 0 To S1.PileR.GetUpperBound(0)
            S1.PileR(j) = New PileResistanceFactors(2)
        Next

        'Add standard EC7 pile factors
        PileDefault.SetDefaultEC7(S1.PileR)

        ' Entry 0 uses unit material factors (C, Fr, Su all 1.0) and is the only one with F_EQ =
        ' 1.0.
        j = 0
        S1.S(j).Name = "EQU (Set A)"
        S1.S(j).Description = "EQU (Set A) from BS 6349-1-2-2016"
        S1.S(j).F_C = 1.0
        S1.S(j).F_Fr = 1.0
        S1.S(j).F_Su = 1.0

        S1.S(j).F_EQ = 1.0

        S1.S(j).F_LP = 1.05
        S1.S(j).F_LPfavor = 0.95
        S1.S(j).F_LV = 1.5
        S1.S(j).F_ANCH_P = 1.1
        S1.S(j).F_ANCH_T = 1.1

        S1.S(j).F_Wall = 1.0

        S1.S(j).F_gDSTAB = 1.0

        S1.S(j).F_gSTAB = 0.9

        S1.S(j).F_RES = 1.0

        S1.S(j).F_WaterDR = 1.421
        S1.S(j).F_WaterRES = 1.0

        S1.S(j).F_HYDgDST = 1.35
        S1.S(j).F_HYDgSTAB = 0.9

        S1.S(j).F_DriveEarth = 1.05
        S1.S(j).UseGlobalMultiplierInParatie = True

        S1.S(j).UseWallFS = True
        S1.S(j).AllowFSgeoUSER = True

        S1.S(j).IsService = False

        ' These are copied at assignment time, so F_Qskin and F_QskinNails both end up 1.0 here;
        ' changing F_Su after these lines would not update them.
        S1.S(j).F_Qskin = S1.S(j).F_Su
        S1.S(j).F_QskinNails = S1.S(j).F_Qskin

        S1.S(j).F_CnailM = 1.0
        S1.S(j).F_FrNailM = 1.0
        S1.S(j).F_SuNailM = 1.0

        S1.S(j).F_PL = 1.0
        S1.S(j).F_EksB = 1.0

        ' Both references point into the local PileDefault object, not into the S1.PileR array
        ' filled above.
        S1.S(j).RcombPiles = PileDefault.ECP_CODE.R1
        S1.S(j).RcombHelical = PileDefault.ECP_CODE.R1

        S1.S(j).F_Slope = 1.0
        S1.S(j).F_Bearing = 1.0 'Default for Meyerhof

        S1.S(j).F_Sliding = 1.0 'Default for Sliding

        S1.S(j).UseOnlyInSlope = False
        S1.S(j).UseInSlope = True

        S1.S(j).UseFS_STR_Nails = False
        S1.S(j).FS_STR_NAILS = 1.0

        S1.S(j).UseCustomFS_DriveActive = False
        S1.S(j).FS_DriveActive = 1.0

        S1.S(j).UseCustomFS_DriveAtRest = False
        S1.S(j).FS_DriveAtRest = 1.0

        'Connect with Slope cases
        S1.S(j).LinkCaseToSpecificSlopeCase = False
        S1.S(j).SlopeLinkCase = 0

        ' Only the general slope requirement gets a positive minimum (1.0); the other five
        ' categories get -1.0, and all three entries share this pattern.
        S1.S(j).HasFSslopeRequirements = True
        S1.S(j).FS_SlopeMinRequired_0General = 1.0
        S1.S(j).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(j).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(j).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(j).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(j).FS_SlopeMinRequired_4ExtremeEQK = -1.0

        S1.S(j).DivideRatEnd = False
        S1.S(j).FS_STR_SoilNailFacing = 1.35
        S1.S(j).UseFS_STR_SoinNailFacing = True
        S1.S(j).FS_STR_SoilNailFacingPermanent = 1.5
        ' Because the flag is set False on the line just before the If, the Else branch always
        ' runs and all six reinforcement factors end up 1.0; the Then values take effect only if
        ' this assignment is changed to True.
        S1.S(j).UseSoilReinf_FS = False

        If S1.S(j).UseSoilReinf_FS Then
            S1.S(j).FS_SteelStrip_Static = 0.75
            S1.S(j).FS_SteelStrip_Eq = 1.0
            S1.S(j).FS_SteelGrid_Static = 0.65
            S1.S(j).FS_SteelGrid_Eq = 0.85
            S1.S(j).FS_Geosynthetics_Static = 0.9
            S1.S(j).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(j).FS_SteelStrip_Static = 1.0
            S1.S(j).FS_SteelStrip_Eq = 1.0
            S1.S(j).FS_SteelGrid_Static = 1.0
            S1.S(j).FS_SteelGrid_Eq = 1.0
            S1.S(j).FS_Geosynthetics_Static = 1.0
            S1.S(j).FS_Geosynthetics_Eq = 1.0
        End If

        ' Only ValMax of each extended factor is written here; other members of these FS_ fields
        ' keep their previous values.
        S1.S(j).HasExtendedBS_6349_definitions = True
        With S1.S(j)
            .FS_WV.ValMax = 1.5
            .FS_WT.ValMax = 1.5
            .FS_FA_T.ValMax = 1.35
            .FS_FA_C.ValMax = 1.5
            .FS_FA_L.ValMax = 1.05
            .FS_FA_B.ValMax = 1.35
            .FS_BT_D.ValMax = 1.2
            .FS_MR.ValMax = 1.5
            .FS_MR_E.ValMax = 1.3
            .FS_TH.ValMax = 1.5

        End With

        ' Entry 1 matches entry 0 apart from F_EQ = 0.0, F_LP = 1.2 instead of 1.05, F_DriveEarth
        ' = 1.35 instead of 1.05, the gravity wall factors and the Description text.
        j = 1
        S1.S(j).Name = "STR/GEO (Set B)"
        S1.S(j).Description = "STR/GEO Set B, from BS 6349-1-2-2016 (BS EN 1997 Set A1)"
        S1.S(j).F_C = 1.0
        S1.S(j).F_Fr = 1.0
        S1.S(j).F_Su = 1.0

        S1.S(j).F_EQ = 0.0

        S1.S(j).F_LP = 1.2

        S1.S(j).F_LPfavor = 0.95
        S1.S(j).F_LV = 1.5
        S1.S(j).F_ANCH_P = 1.1
        S1.S(j).F_ANCH_T = 1.1

        S1.S(j).F_Wall = 1.0

        S1.S(j).F_gDSTAB = 1.0


        S1.S(j).F_gSTAB = 0.9

        S1.S(j).F_RES = 1.0

        S1.S(j).F_WaterDR = 1.421
        S1.S(j).F_WaterRES = 1.0

        S1.S(j).F_HYDgDST = 1.35
        S1.S(j).F_HYDgSTAB = 0.9

        S1.S(j).F_DriveEarth = 1.35

        S1.S(j).UseGlobalMultiplierInParatie = True

        S1.S(j).UseWallFS = True
        S1.S(j).AllowFSgeoUSER = True

        S1.S(j).IsService = False

        S1.S(j).F_Qskin = S1.S(j).F_Su
        S1.S(j).F_QskinNails = S1.S(j).F_Qskin

        S1.S(j).F_CnailM = 1.0
        S1.S(j).F_FrNailM = 1.0
        S1.S(j).F_SuNailM = 1.0

        S1.S(j).F_PL = 1.0
        S1.S(j).F_EksB = 1.0

        ' Custom gravity wall factors are assigned only for this entry in this routine, with wall
        ' bearing at 1.35 and the three other factors at 0.95.
        S1.S(j).UseCustomGravityWallFactors = True
        S1.S(j).F_gWall_Sliding = 0.95
        S1.S(j).F_gBackFill_Sliding = 0.95
        S1.S(j).F_gWall_Bearing = 1.35
        S1.S(j).F_gBackFill_Bearing = 0.95


        S1.S(j).RcombPiles = PileDefault.ECP_CODE.R1
        S1.S(j).RcombHelical = PileDefault.ECP_CODE.R1

        S1.S(j).F_Slope = 1.0
        S1.S(j).F_Bearing = 1.0 'Default for Meyerhof

        S1.S(j).F_Sliding = 1.0 'Default for Sliding

        S1.S(j).UseOnlyInSlope = False
        S1.S(j).UseInSlope = True

        S1.S(j).UseFS_STR_Nails = False
        S1.S(j).FS_STR_NAILS = 1.0

        S1.S(j).UseCustomFS_DriveActive = False
        S1.S(j).FS_DriveActive = 1.0

        S1.S(j).UseCustomFS_DriveAtRest = False
        S1.S(j).FS_DriveAtRest = 1.0

        'Connect with Slope cases
        S1.S(j).LinkCaseToSpecificSlopeCase = False
        S1.S(j).SlopeLinkCase = 0

        S1.S(j).HasFSslopeRequirements = True
        S1.S(j).FS_SlopeMinRequired_0General = 1.0
        S1.S(j).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(j).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(j).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(j).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(j).FS_SlopeMinRequired_4ExtremeEQK = -1.0

        S1.S(j).DivideRatEnd = False
        S1.S(j).FS_STR_SoilNailFacing = 1.35
        S1.S(j).UseFS_STR_SoinNailFacing = True
        S1.S(j).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(j).UseSoilReinf_FS = False
        If S1.S(j).UseSoilReinf_FS Then
            S1.S(j).FS_SteelStrip_Static = 0.75
            S1.S(j).FS_SteelStrip_Eq = 1.0
            S1.S(j).FS_SteelGrid_Static = 0.65
            S1.S(j).FS_SteelGrid_Eq = 0.85
            S1.S(j).FS_Geosynthetics_Static = 0.9
            S1.S(j).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(j).FS_SteelStrip_Static = 1.0
            S1.S(j).FS_SteelStrip_Eq = 1.0
            S1.S(j).FS_SteelGrid_Static = 1.0
            S1.S(j).FS_SteelGrid_Eq = 1.0
            S1.S(j).FS_Geosynthetics_Static = 1.0
            S1.S(j).FS_Geosynthetics_Eq = 1.0
        End If

        ' The extended table has the same ValMax values as entry 0.
        S1.S(j).HasExtendedBS_6349_definitions = True
        With S1.S(j)
            .FS_WV.ValMax = 1.5
            .FS_WT.ValMax = 1.5
            .FS_FA_T.ValMax = 1.35
            .FS_FA_C.ValMax = 1.5
            .FS_FA_L.ValMax = 1.05
            .FS_FA_B.ValMax = 1.35
            .FS_BT_D.ValMax = 1.2
            .FS_MR.ValMax = 1.5
            .FS_MR_E.ValMax = 1.3
            .FS_TH.ValMax = 1.5

        End With

        ' Entry 2 is the only one with factored material strengths (C 1.25, Fr 1.25, Su 1.4), and
        ' no Description is assigned to it.
        j = 2
        S1.S(j).Name = "STR/GEO Set C, EN A2"
        S1.S(j).F_C = 1.25
        S1.S(j).F_Fr = 1.25
        S1.S(j).F_Su = 1.4


        S1.S(j).F_EQ = 0.0

        S1.S(j).F_LP = 1.0
        S1.S(j).F_LV = 1.3
        S1.S(j).F_ANCH_P = 1.1
        S1.S(j).F_ANCH_T = 1.1

        S1.S(j).F_Wall = 1.0

        S1.S(j).F_gDSTAB = 1.0


        S1.S(j).F_gSTAB = 0.9

        S1.S(j).F_RES = 1.0

        S1.S(j).F_WaterDR = 1.0
        S1.S(j).F_WaterRES = 1.0

        S1.S(j).F_HYDgDST = 1.35
        S1.S(j).F_HYDgSTAB = 0.9

        S1.S(j).F_DriveEarth = 1.0

        ' Entry 2 is the only one that turns off the global multiplier and user geo factors;
        ' entries 0 and 1 set both to True.
        S1.S(j).UseGlobalMultiplierInParatie = False


        ' F_LVfavor is assigned only in this entry; the other two keep whatever value they held
        ' before.
        S1.S(j).F_LPfavor = 1.0
        S1.S(j).F_LVfavor = 0.0

        S1.S(j).UseWallFS = True
        S1.S(j).AllowFSgeoUSER = False

        S1.S(j).IsService = False
        ' Set to 1.4 directly rather than copied from F_Su; the value is the same, but later edits
        ' to F_Su will not carry over to it.
        S1.S(j).F_Qskin = 1.4

        S1.S(j).F_FrNailM = 1.35
        S1.S(j).F_CnailM = 1.7
        S1.S(j).F_SuNailM = 1.4

        S1.S(j).F_PL = 1.0
        S1.S(j).F_EksB = 1.0


        ' Placed after F_Qskin is set, so the nail skin factor takes 1.4; moving this line earlier
        ' would copy the stale value.
        S1.S(j).F_QskinNails = S1.S(j).F_Qskin

        ' Entry 2 takes its pile references from the EC7 Set C R3 factors, while entries 0 and 1
        ' use ECP_CODE.R1.
        S1.S(j).RcombPiles = PileDefault.EC7_Set_C.R3
        S1.S(j).RcombHelical = PileDefault.EC7_Set_C.R3

        S1.S(j).F_Slope = 1.0 'Checking in slopes module
        S1.S(j).F_Bearing = 1.0 'Default for Meyerhof

        S1.S(j).F_Sliding = 1.0 'Default for Sliding

        S1.S(j).UseOnlyInSlope = False
        S1.S(j).UseInSlope = True 'Use in SLOPES

        S1.S(j).UseFS_STR_Nails = False
        S1.S(j).FS_STR_NAILS = 1.0

        S1.S(j).UseCustomFS_DriveActive = False
        S1.S(j).FS_DriveActive = 1.0

        S1.S(j).UseCustomFS_DriveAtRest = False
        S1.S(j).FS_DriveAtRest = 1.0

        'Connect with Slope cases
        S1.S(j).LinkCaseToSpecificSlopeCase = False
        S1.S(j).SlopeLinkCase = 0

        S1.S(j).HasFSslopeRequirements = True
        S1.S(j).FS_SlopeMinRequired_0General = 1.0
        S1.S(j).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(j).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(j).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(j).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(j).FS_SlopeMinRequired_4ExtremeEQK = -1.0

        S1.S(j).DivideRatEnd = False
        S1.S(j).FS_STR_SoilNailFacing = 1.35
        S1.S(j).UseFS_STR_SoinNailFacing = True
        S1.S(j).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(j).UseSoilReinf_FS = False
        If S1.S(j).UseSoilReinf_FS Then
            S1.S(j).FS_SteelStrip_Static = 0.75
            S1.S(j).FS_SteelStrip_Eq = 1.0
            S1.S(j).FS_SteelGrid_Static = 0.65
            S1.S(j).FS_SteelGrid_Eq = 0.85
            S1.S(j).FS_Geosynthetics_Static = 0.9
            S1.S(j).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(j).FS_SteelStrip_Static = 1.0
            S1.S(j).FS_SteelStrip_Eq = 1.0
            S1.S(j).FS_SteelGrid_Static = 1.0
            S1.S(j).FS_SteelGrid_Eq = 1.0
            S1.S(j).FS_Geosynthetics_Static = 1.0
            S1.S(j).FS_Geosynthetics_Eq = 1.0
        End If

        ' The extended maxima are lower than in entries 0 and 1, for example FS_WV 1.3 against 1.5
        ' and FS_TH 1.2 against 1.5.
        S1.S(j).HasExtendedBS_6349_definitions = True
        With S1.S(j)
            .FS_WV.ValMax = 1.3
            .FS_WT.ValMax = 1.15
            .FS_FA_T.ValMax = 1.15
            .FS_FA_C.ValMax = 1.3
            .FS_FA_L.ValMax = 1.0
            .FS_FA_B.ValMax = 1.15
            .FS_BT_D.ValMax = 1.1
            .FS_MR.ValMax = 1.3
            .FS_MR_E.ValMax = 1.15
            .FS_TH.ValMax = 1.2

        End With

    End Sub

#End Region

End Module
