Partial Module MOD_SoilCodes
    ''' <summary>
    ''' S1 is ByRef, so both ReDim statements below replace the caller's own arrays, not a local
    ''' copy of them.
    ''' </summary>
    Public Sub Set_Default_CALTRANS_2012(ByRef S1 As General_SoilCode)
        Dim c As Integer
        ' This instance is built only to reach SetDefaultServiceUSA below; the constructor
        ' argument 0 is passed as is, and the object is not stored anywhere once the method ends.
        Dim ULSdetFact As New PileResistanceFactors(0)
        ' The upper bound of 4 gives five slots, one per case written below. Preserve keeps the
        ' existing entries 0 to 4 and drops any above index 4, so adding a sixth case block needs
        ' this bound raised first, or writing at c = 5 raises an IndexOutOfRangeException.
        ReDim Preserve S1.S(4)

        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = 4
        S1.Name = "CALTRANS LRFD (2012)"
        ' Without Preserve, any previous pile factors are thrown away and three empty slots,
        ' indices 0 to 2, are left.
        ReDim S1.PileR(2)
        ' Each slot gets its own PileResistanceFactors(2) before the defaults call, so
        ' SetDefaultServiceUSA receives three allocated entries rather than empty references.
        For i As Integer = 0 To S1.PileR.GetUpperBound(0)
            S1.PileR(i) = New PileResistanceFactors(2)
        Next
        ' This call has to stay after the allocation loop; placing it before the loop would pass
        ' it an array of empty slots.
        ULSdetFact.SetDefaultServiceUSA(S1.PileR)

        S1.HasAASHTOdefs = True
        ' c is the index of the case being written. Each later block begins with c = c + 1, so the
        ' order of the blocks decides where a case sits in S1.S, and moving a block moves its
        ' index.
        c = 0
        S1.S(c).Name = "Service I"
        S1.S(c).Description = "Normal operational use with winds up to 55 mph. Combination to be used with slope stability. " + _
            "For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"
        S1.S(c).F_C = 1
        S1.S(c).F_Fr = 1
        S1.S(c).F_Su = 1
        S1.S(c).F_EQ = 1
        S1.S(c).F_LP = 1
        S1.S(c).F_LV = 1
        S1.S(c).F_ANCH_P = 1
        S1.S(c).F_ANCH_T = 1
        S1.S(c).F_Wall = 1
        S1.S(c).F_gDSTAB = 1
        S1.S(c).F_gSTAB = 1
        S1.S(c).F_RES = 1
        S1.S(c).F_WaterDR = 1
        S1.S(c).F_WaterRES = 1
        S1.S(c).F_HYDgDST = 1
        S1.S(c).F_HYDgSTAB = 1
        S1.S(c).F_DriveEarth = 1
        S1.S(c).UseGlobalMultiplierInParatie = False
        S1.S(c).F_LPfavor = 1
        S1.S(c).F_LVfavor = 1
        S1.S(c).UseWallFS = False
        S1.S(c).AllowFSgeoUSER = True
        S1.S(c).IsService = True
        S1.S(c).F_Qskin = 1 'nailing case overrides
        ' The nail skin pair in this case, 2 and 1.8, is larger than the 1.54 and 1.39 stored by
        ' every strength and extreme case below.
        S1.S(c).F_QskinNails = 2
        S1.S(c).F_QskinNailsTests = 1.8
        S1.S(c).F_CnailM = 1 'nailing case overrides
        S1.S(c).F_FrNailM = 1 'nailing case overrides
        S1.S(c).F_SuNailM = 1 'nailing case overrides
        S1.S(c).F_PL = 1 'nailing case overrides
        S1.S(c).F_EksB = 1  'nailing case overrides - UG-0 is the key parameters -INSTALLATION TYPE
        ' All five cases store the same pair, RcombPiles = 0 and RcombHelical = 2.
        S1.S(c).RcombPiles = 0
        S1.S(c).RcombHelical = 2
        S1.S(c).F_Slope = 1
        S1.S(c).F_Bearing = 1
        S1.S(c).F_Sliding = 1
        S1.S(c).UseOnlyInSlope = False
        S1.S(c).UseInSlope = True
        S1.S(c).UseFS_STR_Nails = True
        ' UseFS_STR_Nails is true only in this case, so FS_STR_NAILS = 2 is the only nail
        ' structural value switched on; the other cases store 1 with the switch off.
        S1.S(c).FS_STR_NAILS = 2
        S1.S(c).UseCustomFS_DriveActive = False
        S1.S(c).FS_DriveActive = 1
        S1.S(c).UseCustomFS_DriveAtRest = False
        S1.S(c).FS_DriveAtRest = 1
        S1.S(c).LinkCaseToSpecificSlopeCase = False
        S1.S(c).SlopeLinkCase = 0
        ' The positive slope minimums that follow are switched on only for this case. The other
        ' blocks set HasFSslopeRequirements False and store -1 in every minimum except the general
        ' one, which stays at 1.
        S1.S(c).HasFSslopeRequirements = True
        S1.S(c).FS_SlopeMinRequired_0General = 1
        S1.S(c).FS_SlopeMinRequired_1Excavate = 1.2
        S1.S(c).FS_SlopeMinRequired_2Temporary = Math.Round(1 / 0.75, 3)
        S1.S(c).FS_SlopeMinRequired_3Permanent = Math.Round(1 / 0.65, 3)
        S1.S(c).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(c).FS_SlopeMinRequired_4ExtremeEQK = 1.1
        S1.S(c).DivideRatEnd = False
        ' The facing values 1.35 and 1.5 for permanent facing, with the switch on, are repeated
        ' unchanged in all five cases.
        S1.S(c).FS_STR_SoilNailFacing = 1.35
        S1.S(c).UseFS_STR_SoinNailFacing = True
        S1.S(c).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(c).UseSoilReinf_FS = True
        If (S1.S(c).UseSoilReinf_FS) Then
            ' The static and earthquake reinforcement values written here, 0.75/1, 0.65/0.85 and
            ' 0.9/1.2, are the same in all five cases.
            S1.S(c).FS_SteelStrip_Static = 0.75
            S1.S(c).FS_SteelStrip_Eq = 1
            S1.S(c).FS_SteelGrid_Static = 0.65
            S1.S(c).FS_SteelGrid_Eq = 0.85
            S1.S(c).FS_Geosynthetics_Static = 0.9
            S1.S(c).FS_Geosynthetics_Eq = 1.2 'minimum as recomended by Elias in Geosynthetics walls
        Else
            S1.S(c).FS_SteelStrip_Static = 1
            S1.S(c).FS_SteelStrip_Eq = 1
            S1.S(c).FS_SteelGrid_Static = 1
            S1.S(c).FS_SteelGrid_Eq = 1
            S1.S(c).FS_Geosynthetics_Static = 1
            S1.S(c).FS_Geosynthetics_Eq = 1
        End If
        S1.S(c).UseCustomGravityWallFactors = False
        S1.S(c).F_gWall_Bearing = 1
        S1.S(c).F_gWall_Sliding = 1
        S1.S(c).F_gBackFill_Bearing = 1
        S1.S(c).F_gBackFill_Sliding = 1

        c = c + 1 '1'
        ' Index 1. From here on, each block also sets IsService and UseInSlope False.
        S1.S(c).Name = "Strength Ia"
        S1.S(c).Description = "Basic load combination relating to normal use without wind (with min factors for permanent favorable loads). " + _
            "Combination is not applicable to slope stability analysis."
        S1.S(c).F_C = 1
        S1.S(c).F_Fr = 1
        S1.S(c).F_Su = 1
        S1.S(c).F_EQ = 0
        S1.S(c).F_LP = 1
        S1.S(c).F_LV = 1.75
        S1.S(c).F_ANCH_P = 1.11
        S1.S(c).F_ANCH_T = 1
        S1.S(c).F_Wall = 1
        S1.S(c).F_gDSTAB = 1
        S1.S(c).F_gSTAB = 1
        S1.S(c).F_RES = 1
        S1.S(c).F_WaterDR = 1
        S1.S(c).F_WaterRES = 1
        S1.S(c).F_HYDgDST = 1
        S1.S(c).F_HYDgSTAB = 1
        ' Every non-service case stores 1.35 for F_DriveEarth, against 1 in Service I.
        S1.S(c).F_DriveEarth = 1.35
        S1.S(c).UseGlobalMultiplierInParatie = False
        ' Ia pairs F_LP = 1 with F_LPfavor = 0.9, while Ib pairs F_LP = 1.35 with F_LPfavor = 1.
        ' Apart from name and description, this pair is the only difference between the two
        ' blocks.
        S1.S(c).F_LPfavor = 0.9
        ' A favourable variable-load factor of 0 means no favourable variable load is credited in
        ' this case. The same holds in every non-service case.
        S1.S(c).F_LVfavor = 0
        S1.S(c).UseWallFS = False
        S1.S(c).AllowFSgeoUSER = True
        S1.S(c).IsService = False
        S1.S(c).F_Qskin = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_QskinNails = 1.54 ' UG-1     'inputs is UG-3
        S1.S(c).F_QskinNailsTests = 1.39 ' UG-1     'inputs is UG-3
        S1.S(c).F_CnailM = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_FrNailM = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_SuNailM = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_PL = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_EksB = 1 ' UG-1     'inputs is UG-3
        S1.S(c).RcombPiles = 0
        S1.S(c).RcombHelical = 2
        S1.S(c).F_Slope = 1
        S1.S(c).F_Bearing = 1.818
        S1.S(c).F_Sliding = 1
        S1.S(c).UseOnlyInSlope = False
        S1.S(c).UseInSlope = False
        S1.S(c).UseFS_STR_Nails = False
        S1.S(c).FS_STR_NAILS = 1
        S1.S(c).UseCustomFS_DriveActive = True
        S1.S(c).FS_DriveActive = 1.5
        S1.S(c).UseCustomFS_DriveAtRest = True
        S1.S(c).FS_DriveAtRest = 1.35
        S1.S(c).LinkCaseToSpecificSlopeCase = False
        S1.S(c).SlopeLinkCase = 0
        S1.S(c).HasFSslopeRequirements = False
        S1.S(c).FS_SlopeMinRequired_0General = 1
        ' The -1 in these five minimums goes together with HasFSslopeRequirements = False above.
        ' Only the general minimum keeps a value of 1.
        S1.S(c).FS_SlopeMinRequired_1Excavate = -1
        S1.S(c).FS_SlopeMinRequired_2Temporary = -1
        S1.S(c).FS_SlopeMinRequired_3Permanent = -1
        S1.S(c).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(c).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1.S(c).DivideRatEnd = False
        S1.S(c).FS_STR_SoilNailFacing = 1.35
        S1.S(c).UseFS_STR_SoinNailFacing = True
        S1.S(c).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(c).UseSoilReinf_FS = True
        If (S1.S(c).UseSoilReinf_FS) Then
            S1.S(c).FS_SteelStrip_Static = 0.75
            S1.S(c).FS_SteelStrip_Eq = 1
            S1.S(c).FS_SteelGrid_Static = 0.65
            S1.S(c).FS_SteelGrid_Eq = 0.85
            S1.S(c).FS_Geosynthetics_Static = 0.9
            S1.S(c).FS_Geosynthetics_Eq = 1.2 'minimum as recomended by Elias in Geosynthetics walls
        Else
            S1.S(c).FS_SteelStrip_Static = 1
            S1.S(c).FS_SteelStrip_Eq = 1
            S1.S(c).FS_SteelGrid_Static = 1
            S1.S(c).FS_SteelGrid_Eq = 1
            S1.S(c).FS_Geosynthetics_Static = 1
            S1.S(c).FS_Geosynthetics_Eq = 1
        End If
        ' Switching this on makes the four values below, 1.25, 0.9, 1.35 and 1, the gravity wall
        ' factors for this case.
        S1.S(c).UseCustomGravityWallFactors = True
        S1.S(c).F_gWall_Bearing = 1.25
        S1.S(c).F_gWall_Sliding = 0.9
        S1.S(c).F_gBackFill_Bearing = 1.35
        S1.S(c).F_gBackFill_Sliding = 1

        c = c + 1 '2'
        ' Index 2.
        S1.S(c).Name = "Strength Ib"
        S1.S(c).Description = "Basic load combination relating to normal use without wind (with max factors for permanent favorable loads). " + _
            "Combination is not applicable to slope stability analysis."
        S1.S(c).F_C = 1
        S1.S(c).F_Fr = 1
        S1.S(c).F_Su = 1
        S1.S(c).F_EQ = 0
        ' Here F_LP rises to 1.35, and F_LPfavor further down is 1. These are the Ib half of the
        ' pair described for Strength Ia.
        S1.S(c).F_LP = 1.35
        S1.S(c).F_LV = 1.75
        S1.S(c).F_ANCH_P = 1.11
        S1.S(c).F_ANCH_T = 1
        S1.S(c).F_Wall = 1
        S1.S(c).F_gDSTAB = 1
        S1.S(c).F_gSTAB = 1
        S1.S(c).F_RES = 1
        S1.S(c).F_WaterDR = 1
        S1.S(c).F_WaterRES = 1
        S1.S(c).F_HYDgDST = 1
        S1.S(c).F_HYDgSTAB = 1
        S1.S(c).F_DriveEarth = 1.35
        S1.S(c).UseGlobalMultiplierInParatie = False
        S1.S(c).F_LPfavor = 1
        S1.S(c).F_LVfavor = 0
        S1.S(c).UseWallFS = False
        S1.S(c).AllowFSgeoUSER = True
        S1.S(c).IsService = False
        S1.S(c).F_Qskin = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_QskinNails = 1.54 ' UG-1     'inputs is UG-3
        S1.S(c).F_QskinNailsTests = 1.39 ' UG-1     'inputs is UG-3
        S1.S(c).F_CnailM = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_FrNailM = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_SuNailM = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_PL = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_EksB = 1 ' UG-1     'inputs is UG-3
        S1.S(c).RcombPiles = 0
        S1.S(c).RcombHelical = 2
        S1.S(c).F_Slope = 1
        S1.S(c).F_Bearing = 1.818
        S1.S(c).F_Sliding = 1
        S1.S(c).UseOnlyInSlope = False
        S1.S(c).UseInSlope = False
        S1.S(c).UseFS_STR_Nails = False
        S1.S(c).FS_STR_NAILS = 1
        S1.S(c).UseCustomFS_DriveActive = True
        S1.S(c).FS_DriveActive = 1.5
        S1.S(c).UseCustomFS_DriveAtRest = True
        S1.S(c).FS_DriveAtRest = 1.35
        S1.S(c).LinkCaseToSpecificSlopeCase = False
        S1.S(c).SlopeLinkCase = 0
        S1.S(c).HasFSslopeRequirements = False
        S1.S(c).FS_SlopeMinRequired_0General = 1
        S1.S(c).FS_SlopeMinRequired_1Excavate = -1
        S1.S(c).FS_SlopeMinRequired_2Temporary = -1
        S1.S(c).FS_SlopeMinRequired_3Permanent = -1
        S1.S(c).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(c).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1.S(c).DivideRatEnd = False
        S1.S(c).FS_STR_SoilNailFacing = 1.35
        S1.S(c).UseFS_STR_SoinNailFacing = True
        S1.S(c).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(c).UseSoilReinf_FS = True
        If (S1.S(c).UseSoilReinf_FS) Then
            S1.S(c).FS_SteelStrip_Static = 0.75
            S1.S(c).FS_SteelStrip_Eq = 1
            S1.S(c).FS_SteelGrid_Static = 0.65
            S1.S(c).FS_SteelGrid_Eq = 0.85
            S1.S(c).FS_Geosynthetics_Static = 0.9
            S1.S(c).FS_Geosynthetics_Eq = 1.2 'minimum as recomended by Elias in Geosynthetics walls
        Else
            S1.S(c).FS_SteelStrip_Static = 1
            S1.S(c).FS_SteelStrip_Eq = 1
            S1.S(c).FS_SteelGrid_Static = 1
            S1.S(c).FS_SteelGrid_Eq = 1
            S1.S(c).FS_Geosynthetics_Static = 1
            S1.S(c).FS_Geosynthetics_Eq = 1
        End If
        S1.S(c).UseCustomGravityWallFactors = True
        S1.S(c).F_gWall_Bearing = 1.25
        S1.S(c).F_gWall_Sliding = 0.9
        S1.S(c).F_gBackFill_Bearing = 1.35
        S1.S(c).F_gBackFill_Sliding = 1


        c = c + 1 '3'
        ' Index 3. Its factors copy Strength Ib except for the variable-load factor below.
        S1.S(c).Name = "Strength II"
        S1.S(c).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles"
        S1.S(c).F_C = 1
        S1.S(c).F_Fr = 1
        S1.S(c).F_Su = 1
        S1.S(c).F_EQ = 0
        S1.S(c).F_LP = 1.35
        ' Strength II lowers the variable-load factor from 1.75 to 1.35 and keeps F_LP at 1.35.
        S1.S(c).F_LV = 1.35
        S1.S(c).F_ANCH_P = 1.11 '1.35 from ex 1, IF PERMAMENT
        S1.S(c).F_ANCH_T = 1
        S1.S(c).F_Wall = 1
        S1.S(c).F_gDSTAB = 1
        S1.S(c).F_gSTAB = 1
        S1.S(c).F_RES = 1
        S1.S(c).F_WaterDR = 1
        S1.S(c).F_WaterRES = 1
        S1.S(c).F_HYDgDST = 1
        S1.S(c).F_HYDgSTAB = 1
        S1.S(c).F_DriveEarth = 1.35
        S1.S(c).UseGlobalMultiplierInParatie = False
        S1.S(c).F_LPfavor = 1
        S1.S(c).F_LVfavor = 0
        S1.S(c).UseWallFS = False
        S1.S(c).AllowFSgeoUSER = True
        S1.S(c).IsService = False
        S1.S(c).F_Qskin = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_QskinNails = 1.54 ' UG-1     'inputs is UG-3
        S1.S(c).F_QskinNailsTests = 1.39 ' UG-1     'inputs is UG-3
        S1.S(c).F_CnailM = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_FrNailM = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_SuNailM = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_PL = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_EksB = 1 ' UG-1     'inputs is UG-3
        S1.S(c).FS_STR_SoilNailFacing = 1.35
        S1.S(c).RcombPiles = 0
        S1.S(c).RcombHelical = 2
        S1.S(c).F_Slope = 1
        S1.S(c).F_Bearing = 1.818
        S1.S(c).F_Sliding = 1
        S1.S(c).UseOnlyInSlope = False
        S1.S(c).UseInSlope = False
        S1.S(c).UseFS_STR_Nails = False
        S1.S(c).FS_STR_NAILS = 1
        S1.S(c).UseCustomFS_DriveActive = True
        S1.S(c).FS_DriveActive = 1.5
        S1.S(c).UseCustomFS_DriveAtRest = True
        S1.S(c).FS_DriveAtRest = 1.35
        S1.S(c).LinkCaseToSpecificSlopeCase = False
        S1.S(c).SlopeLinkCase = 0
        S1.S(c).HasFSslopeRequirements = False
        S1.S(c).FS_SlopeMinRequired_0General = 1
        S1.S(c).FS_SlopeMinRequired_1Excavate = -1
        S1.S(c).FS_SlopeMinRequired_2Temporary = -1
        S1.S(c).FS_SlopeMinRequired_3Permanent = -1
        S1.S(c).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(c).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1.S(c).DivideRatEnd = False
        S1.S(c).FS_STR_SoilNailFacing = 1.35
        S1.S(c).UseFS_STR_SoinNailFacing = True
        S1.S(c).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(c).UseSoilReinf_FS = True
        If (S1.S(c).UseSoilReinf_FS) Then
            S1.S(c).FS_SteelStrip_Static = 0.75
            S1.S(c).FS_SteelStrip_Eq = 1
            S1.S(c).FS_SteelGrid_Static = 0.65
            S1.S(c).FS_SteelGrid_Eq = 0.85
            S1.S(c).FS_Geosynthetics_Static = 0.9
            S1.S(c).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(c).FS_SteelStrip_Static = 1
            S1.S(c).FS_SteelStrip_Eq = 1
            S1.S(c).FS_SteelGrid_Static = 1
            S1.S(c).FS_SteelGrid_Eq = 1
            S1.S(c).FS_Geosynthetics_Static = 1
            S1.S(c).FS_Geosynthetics_Eq = 1
        End If
        S1.S(c).UseCustomGravityWallFactors = True
        S1.S(c).F_gWall_Bearing = 1.25
        S1.S(c).F_gWall_Sliding = 0.9
        S1.S(c).F_gBackFill_Bearing = 1.35
        S1.S(c).F_gBackFill_Sliding = 1

        c = c + 1 '4
        ' Index 4, the last slot, which matches the upper bound of 4 set by the ReDim at the
        ' start.
        S1.S(c).Name = "Extreme I"
        S1.S(c).Description = "EQK: Load combination including earthquake, load factor gammaEQ might have to be determined for each project."
        S1.S(c).F_C = 1
        S1.S(c).F_Fr = 1
        S1.S(c).F_Su = 1
        S1.S(c).F_EQ = 1 ' 3 not included in CALTRANS - Varies between 1.0 and 0.5. Assumed using 1.0
        S1.S(c).F_LP = 1.35
        ' Variable load drops to 0.5 in this case while F_LP stays at 1.35, so permanent loads are
        ' weighted more heavily than variable ones here.
        S1.S(c).F_LV = 0.5
        S1.S(c).F_ANCH_P = 1.11
        S1.S(c).F_ANCH_T = 1
        S1.S(c).F_Wall = 1
        S1.S(c).F_gDSTAB = 1
        S1.S(c).F_gSTAB = 1
        S1.S(c).F_RES = 1
        S1.S(c).F_WaterDR = 1
        ' Both water factors stay at 1 here as in all other cases, so the earthquake case does not
        ' change water weighting.
        S1.S(c).F_WaterRES = 1 'when internal, then 1.0
        S1.S(c).F_HYDgDST = 1
        S1.S(c).F_HYDgSTAB = 1
        S1.S(c).F_DriveEarth = 1.35
        S1.S(c).UseGlobalMultiplierInParatie = False
        S1.S(c).F_LPfavor = 1
        S1.S(c).F_LVfavor = 0
        S1.S(c).UseWallFS = False
        S1.S(c).AllowFSgeoUSER = True
        S1.S(c).IsService = False
        S1.S(c).F_Qskin = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_QskinNails = 1.54 ' UG-1     'inputs is UG-3
        S1.S(c).F_QskinNailsTests = 1.39 ' UG-1     'inputs is UG-3
        S1.S(c).F_CnailM = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_FrNailM = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_SuNailM = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_PL = 1 ' UG-1     'inputs is UG-3
        S1.S(c).F_EksB = 1 ' UG-1     'inputs is UG-3
        S1.S(c).RcombPiles = 0
        S1.S(c).RcombHelical = 2
        S1.S(c).F_Slope = 1
        S1.S(c).F_Bearing = 1.818
        S1.S(c).F_Sliding = 1
        S1.S(c).UseOnlyInSlope = False
        S1.S(c).UseInSlope = False
        S1.S(c).UseFS_STR_Nails = False
        S1.S(c).FS_STR_NAILS = 1
        S1.S(c).UseCustomFS_DriveActive = True
        S1.S(c).FS_DriveActive = 1.5
        S1.S(c).UseCustomFS_DriveAtRest = True
        S1.S(c).FS_DriveAtRest = 1.35
        S1.S(c).LinkCaseToSpecificSlopeCase = False
        S1.S(c).SlopeLinkCase = 0
        S1.S(c).HasFSslopeRequirements = False
        S1.S(c).FS_SlopeMinRequired_0General = 1
        S1.S(c).FS_SlopeMinRequired_1Excavate = -1
        S1.S(c).FS_SlopeMinRequired_2Temporary = -1
        S1.S(c).FS_SlopeMinRequired_3Permanent = -1
        S1.S(c).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(c).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1.S(c).DivideRatEnd = False
        S1.S(c).FS_STR_SoilNailFacing = 1.35
        S1.S(c).UseFS_STR_SoinNailFacing = True
        S1.S(c).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(c).UseSoilReinf_FS = True
        If (S1.S(c).UseSoilReinf_FS) Then
            S1.S(c).FS_SteelStrip_Static = 0.75
            S1.S(c).FS_SteelStrip_Eq = 1
            S1.S(c).FS_SteelGrid_Static = 0.65
            S1.S(c).FS_SteelGrid_Eq = 0.85
            S1.S(c).FS_Geosynthetics_Static = 0.9
            S1.S(c).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(c).FS_SteelStrip_Static = 1
            S1.S(c).FS_SteelStrip_Eq = 1
            S1.S(c).FS_SteelGrid_Static = 1
            S1.S(c).FS_SteelGrid_Eq = 1
            S1.S(c).FS_Geosynthetics_Static = 1
            S1.S(c).FS_Geosynthetics_Eq = 1
        End If
        ' Writing this block ends the routine with all five slots 0 to 4 filled. None of the
        ' blocks reads back any value from another case.
        S1.S(c).UseCustomGravityWallFactors = True
        S1.S(c).F_gWall_Bearing = 1.25
        S1.S(c).F_gWall_Sliding = 0.9
        S1.S(c).F_gBackFill_Bearing = 1.35
        S1.S(c).F_gBackFill_Sliding = 1

    End Sub
End Module
