Option Explicit On

Partial Module MOD_SoilCodes
#Region "UI"
#Region "AASHTO"

    ''' <summary>
    ''' Fills S1 with five load combinations at fixed slots: 0 Service I, 1 Strength Ia, 2 Strength
    ''' Ib, 3 Strength II and 4 Extreme I. It also resets the three pile resistance factor sets. A
    ''' non-empty OverWriteName replaces only the display name; GeneralCodeMode stays the AASHTO
    ''' code either way.
    ''' </summary>
    Public Sub Set_AASHTO_LRFD8(ByRef S1 As General_SoilCode, Optional ByVal OverWriteName As String = "")
        ' The four Index variables only name the slot numbers 1 to 4. Each is assigned once, just
        ' before its block, so moving a combination to another slot means changing that single
        ' assignment and keeping it within the bound of the first ReDim. S1 is passed ByRef, so
        ' the caller sees every change made here.
        Dim IndexStrengthIa As Integer
        Dim IndexStrengthIb As Integer
        Dim IndexStrengthII As Integer
        Dim IndexExtremeEventI As Integer
        ' IndexOfCase is the counter for the loop that fills S1.PileR.
        Dim IndexOfCase As Integer
		Dim D As PileResistanceFactors

		' Preserve keeps entries already in slots 0 to 4 and drops anything above 4. Fields this
		' routine does not assign keep their previous values.
		ReDim Preserve S1.S(0 To 4)


		' The flag and GeneralCodeMode are both written on every call. After the call they
		' describe this code, whatever S1 held before.
		S1.HasGeneralCodeMode = True

		' The mode is set regardless of OverWriteName, so a renamed code still carries the AASHTO
		' identity.
		S1.GeneralCodeMode = General_SoilCode.AVAILABLE_GENERAL_CODES.AASHTO_LRFD_8_18

		' The default name is written first and unconditionally, so any name S1 carried before the
		' call is lost even when OverWriteName is empty.
		S1.Name = "AASHTO LRFD 8 (2018)"
		' An empty string means "keep the default name".
		If (OverWriteName <> "") Then
			' VB string comparison treats Nothing as equal to an empty string, so passing Nothing
			' also keeps the default name. Any other text, including a string of spaces, replaces
			' it.
			S1.Name = OverWriteName
		End If


		' This ReDim has no Preserve, so any earlier pile factors are discarded and rebuilt below.
		ReDim S1.PileR(0 To 2)
		' The bound is read back from the array rather than hard-coded, so resizing the ReDim
		' above still fills every slot. With 0 To 2 this loop runs three times.
		For IndexOfCase = 0 To S1.PileR.GetUpperBound(0)


			' Each slot receives its own newly constructed object, all built with the same
			' argument 2, before any defaults are written into them.
			S1.PileR(IndexOfCase) = New PileResistanceFactors(2)
		Next
		' D is only used to call SetDefaultServiceUSA, which receives the whole S1.PileR array.
		D = New PileResistanceFactors(0)

		' This runs after the loop, so every slot of S1.PileR already holds a new object when the
		' defaults are written.
		D.SetDefaultServiceUSA(S1.PileR)

		' Slot 0 below is addressed with the literal 0 rather than through this variable.
		IndexOfCase = 0
        ' Slot 0 is the only combination flagged as a service case and the only one flagged for
        ' slope use. The remaining four slots carry strength and extreme factors.
        S1.S(0).Name = "Service I"
        ' The descriptions are plain text stored beside the name. No factor below is read from or
        ' derived from them.
        S1.S(0).Description = "Normal operational use with winds up to 55 mph. Combination to be used with slope stability. For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"


        ' F_C, F_Fr and F_Su are 1 in all five combinations, so none of them changes between
        ' service, strength and extreme.
        S1.S(0).F_C = 1
        S1.S(0).F_Fr = 1
        S1.S(0).F_Su = 1
        S1.S(0).F_EQ = 0
        S1.S(0).F_LP = 1
        S1.S(0).F_LV = 1
        ' F_ANCH_T and F_Wall are also 1 in all five combinations.
        S1.S(0).F_ANCH_P = 1
        S1.S(0).F_ANCH_T = 1
        S1.S(0).F_Wall = 1

        ' Every stabilising, destabilising, water and hydraulic factor is 1 in all five
        ' combinations.
        S1.S(0).F_gDSTAB = 1
        S1.S(0).F_gSTAB = 1

        ' F_RES is 1 in the service and extreme combinations and 1.33 in the three strength
        ' combinations.
        S1.S(0).F_RES = 1


        S1.S(0).F_WaterDR = 1
        S1.S(0).F_WaterRES = 1

        S1.S(0).F_HYDgDST = 1
        S1.S(0).F_HYDgSTAB = 1

        S1.S(0).F_DriveEarth = 1

        ' UseGlobalMultiplierInParatie, UseWallFS and AllowFSgeoUSER hold the same values, False,
        ' False and True, in all five combinations.
        S1.S(0).UseGlobalMultiplierInParatie = False
        ' F_LPfavor is 1 here and in Ib, II and Extreme I. Only Ia lowers it.
        S1.S(0).F_LPfavor = 1
        S1.S(0).F_LVfavor = 1
        S1.S(0).UseWallFS = False

        S1.S(0).AllowFSgeoUSER = True

        ' IsService is True only in this slot. The other four set it False.
        S1.S(0).IsService = True
        ' F_Qskin, the three nail multipliers F_CnailM, F_FrNailM and F_SuNailM, and F_PL are 1 in
        ' all five combinations.
        S1.S(0).F_Qskin = 1

        ' Every other combination uses 1.54 for this and 1.39 for the test-based value.
        S1.S(0).F_QskinNails = 2 ' 5.3, FHWA-IF-03-017
        S1.S(0).F_QskinNailsTests = 1.8

        S1.S(0).F_CnailM = 1
        S1.S(0).F_FrNailM = 1
        S1.S(0).F_SuNailM = 1

        S1.S(0).F_PL = 1
        S1.S(0).F_EksB = 1 ' SS factor in Service = 1      

        ' RcombPiles 0 and RcombHelical 2 are the same in all five combinations.
        S1.S(0).RcombPiles = 0
        S1.S(0).RcombHelical = 2

        ' F_Slope and F_Sliding are 1 in all five combinations. F_Bearing is the only one of the
        ' three whose value changes between slots.
        S1.S(0).F_Slope = 1
        S1.S(0).F_Bearing = 1
        S1.S(0).F_Sliding = 1

        S1.S(0).UseOnlyInSlope = False
        S1.S(0).UseInSlope = True

        ' UseFS_STR_Nails is True with FS_STR_NAILS 2 only in this slot. Every other slot sets the
        ' flag False and the value 1.
        S1.S(0).UseFS_STR_Nails = True
        S1.S(0).FS_STR_NAILS = 2

        S1.S(0).UseCustomFS_DriveActive = False
        S1.S(0).FS_DriveActive = 1
        S1.S(0).UseCustomFS_DriveAtRest = False
        S1.S(0).FS_DriveAtRest = 1

        ' No slot links to a specific slope case: the flag is False and SlopeLinkCase is 0 in all
        ' five.
        S1.S(0).LinkCaseToSpecificSlopeCase = False
        S1.S(0).SlopeLinkCase = 0
        ' HasFSslopeRequirements is True only here, making this the only slot whose per-type
        ' minimums are positive. They are 1 general, 1.2 excavation, 1.333 temporary, 1.538
        ' permanent and 1.1 for both extreme kinds.
        S1.S(0).HasFSslopeRequirements = True
        S1.S(0).FS_SlopeMinRequired_0General = 1
        S1.S(0).FS_SlopeMinRequired_1Excavate = 1.2
        ' Rounded to three decimals: 4 / 3 = 1.333.
        S1.S(0).FS_SlopeMinRequired_2Temporary = Math.Round(4 / 3, 3)
        ' 2 / 1.3 = 1.538461..., stored as 1.538.
        S1.S(0).FS_SlopeMinRequired_3Permanent = Math.Round(2 / 1.3, 3)
        ' The extreme-water minimum is written before the earthquake one. These are independent
        ' assignments, so the order has no effect.
        S1.S(0).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(0).FS_SlopeMinRequired_4ExtremeEQK = 1.1

        ' DivideRatEnd is False in all five combinations.
        S1.S(0).DivideRatEnd = False
        ' The facing factors (1.35 temporary, 1.5 permanent) are identical in all five
        ' combinations.
        S1.S(0).FS_STR_SoilNailFacing = 1.35
        S1.S(0).UseFS_STR_SoinNailFacing = True
        S1.S(0).FS_STR_SoilNailFacingPermanent = 1.5

        ' The flag is set just before the test, so these reinforcement values always come from the
        ' first branch. They are the same in all five combinations.
        S1.S(0).UseSoilReinf_FS = True
        If (S1.S(0).UseSoilReinf_FS = True) Then
            ' In every slot each static value is below its Eq partner: 0.75 against 1 for strips,
            ' 0.65 against 0.85 for grids, 0.9 against 1.2 for geosynthetics.
            S1.S(0).FS_SteelStrip_Static = 0.75
            S1.S(0).FS_SteelStrip_Eq = 1

            S1.S(0).FS_SteelGrid_Static = 0.65
            S1.S(0).FS_SteelGrid_Eq = 0.85

            S1.S(0).FS_Geosynthetics_Static = 0.9
            S1.S(0).FS_Geosynthetics_Eq = 1.2

        Else
            ' If the flag above were set False, every static and Eq value for this slot would fall
            ' to 1. That would remove the 0.65, 0.75, 0.85, 0.9 and 1.2 values used by the first
            ' branch.
            S1.S(0).FS_SteelStrip_Static = 1
            S1.S(0).FS_SteelStrip_Eq = 1

            S1.S(0).FS_SteelGrid_Static = 1
            S1.S(0).FS_SteelGrid_Eq = 1

            S1.S(0).FS_Geosynthetics_Static = 1
            S1.S(0).FS_Geosynthetics_Eq = 1
        End If


        S1.S(0).UseCustomGravityWallFactors = False
        S1.S(0).F_gWall_Bearing = 1
        S1.S(0).F_gWall_Sliding = 1
        S1.S(0).F_gBackFill_Bearing = 1
        S1.S(0).F_gBackFill_Sliding = 1

        ' Slots 1 to 4 must stay within the 0 To 4 bound set by the ReDim above.
        IndexStrengthIa = 1

        ' CUSTOM 
        S1.S(IndexStrengthIa).Name = "Strength Ia"
        S1.S(IndexStrengthIa).Description = "Basic load combination relating to normal use without wind (with min factors for permanent favorable loads). Combination is not applicable to slope stability analysis."

        ' Compared with Service I, this slot changes F_LV, F_ANCH_P, F_RES, F_DriveEarth,
        ' F_LPfavor, F_LVfavor, IsService, the nail skin pair, F_Bearing and UseInSlope. It also
        ' changes the nail and drive flags, the slope requirements and the gravity-wall set, while
        ' F_LP stays 1.
        S1.S(IndexStrengthIa).F_C = 1
        S1.S(IndexStrengthIa).F_Fr = 1
        S1.S(IndexStrengthIa).F_Su = 1
        S1.S(IndexStrengthIa).F_EQ = 0
        ' Ia and Ib differ only in the permanent load pair: Ia has F_LP 1 with F_LPfavor 0.9, and
        ' Ib has F_LP 1.35 with F_LPfavor 1. This gives the minimum and maximum bounds named in
        ' the descriptions.
        S1.S(IndexStrengthIa).F_LP = 1
        S1.S(IndexStrengthIa).F_LV = 1.75
        ' F_ANCH_P is 1.11 in every combination except Service I, where it is 1.
        S1.S(IndexStrengthIa).F_ANCH_P = 1.11
        S1.S(IndexStrengthIa).F_ANCH_T = 1
        S1.S(IndexStrengthIa).F_Wall = 1


        S1.S(IndexStrengthIa).F_gDSTAB = 1
        S1.S(IndexStrengthIa).F_gSTAB = 1


        S1.S(IndexStrengthIa).F_RES = 1.33

        S1.S(IndexStrengthIa).F_WaterDR = 1
        S1.S(IndexStrengthIa).F_WaterRES = 1

        S1.S(IndexStrengthIa).F_HYDgDST = 1
        S1.S(IndexStrengthIa).F_HYDgSTAB = 1

        ' F_DriveEarth is 1.35 only in the three strength combinations.
        S1.S(IndexStrengthIa).F_DriveEarth = 1.35

        S1.S(IndexStrengthIa).UseGlobalMultiplierInParatie = False
        S1.S(IndexStrengthIa).F_LPfavor = 0.9
        ' F_LVfavor is 0 in every combination except Service I, where it is 1.
        S1.S(IndexStrengthIa).F_LVfavor = 0

        S1.S(IndexStrengthIa).UseWallFS = False

        S1.S(IndexStrengthIa).AllowFSgeoUSER = True


        S1.S(IndexStrengthIa).IsService = False

        S1.S(IndexStrengthIa).F_Qskin = 1

        S1.S(IndexStrengthIa).F_QskinNails = 1.54
        S1.S(IndexStrengthIa).F_QskinNailsTests = 1.39

        S1.S(IndexStrengthIa).F_CnailM = 1
        S1.S(IndexStrengthIa).F_FrNailM = 1
        S1.S(IndexStrengthIa).F_SuNailM = 1

        S1.S(IndexStrengthIa).F_PL = 1
        S1.S(IndexStrengthIa).F_EksB = 1


        S1.S(IndexStrengthIa).RcombPiles = 0
        S1.S(IndexStrengthIa).RcombHelical = 2

        S1.S(IndexStrengthIa).F_Slope = 1
        ' F_Bearing is 1.818 in every combination except Service I, where it is 1.
        S1.S(IndexStrengthIa).F_Bearing = 1.818
        S1.S(IndexStrengthIa).F_Sliding = 1

        S1.S(IndexStrengthIa).UseOnlyInSlope = False
        ' UseInSlope is False, which matches the description saying this combination does not
        ' apply to slope stability.
        S1.S(IndexStrengthIa).UseInSlope = False

        ' The flag is off here, but FS_STR_NAILS is still written as 1. Without this write the
        ' field would keep whatever value it held before the call, since ReDim Preserve keeps old
        ' slot contents.
        S1.S(IndexStrengthIa).UseFS_STR_Nails = False
        S1.S(IndexStrengthIa).FS_STR_NAILS = 1

        S1.S(IndexStrengthIa).UseCustomFS_DriveActive = True
        S1.S(IndexStrengthIa).FS_DriveActive = 1.5
        S1.S(IndexStrengthIa).UseCustomFS_DriveAtRest = True
        S1.S(IndexStrengthIa).FS_DriveAtRest = 1.35

        S1.S(IndexStrengthIa).LinkCaseToSpecificSlopeCase = False
        S1.S(IndexStrengthIa).SlopeLinkCase = 0
        ' With requirements off, the general minimum stays 1 and each per-type minimum holds -1.
        ' The same pattern repeats in Ib, II and Extreme I.
        S1.S(IndexStrengthIa).HasFSslopeRequirements = False
        S1.S(IndexStrengthIa).FS_SlopeMinRequired_0General = 1
        S1.S(IndexStrengthIa).FS_SlopeMinRequired_1Excavate = -1
        S1.S(IndexStrengthIa).FS_SlopeMinRequired_2Temporary = -1
        S1.S(IndexStrengthIa).FS_SlopeMinRequired_3Permanent = -1
        S1.S(IndexStrengthIa).FS_SlopeMinRequired_5ExtremeWater = -1 'for extreme events --> water--> no FS requirements
        S1.S(IndexStrengthIa).FS_SlopeMinRequired_4ExtremeEQK = -1


        S1.S(IndexStrengthIa).DivideRatEnd = False
        S1.S(IndexStrengthIa).FS_STR_SoilNailFacing = 1.35
        S1.S(IndexStrengthIa).UseFS_STR_SoinNailFacing = True
        S1.S(IndexStrengthIa).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(IndexStrengthIa).UseSoilReinf_FS = True
        If (S1.S(IndexStrengthIa).UseSoilReinf_FS = True) Then
            S1.S(IndexStrengthIa).FS_SteelStrip_Static = 0.75
            S1.S(IndexStrengthIa).FS_SteelStrip_Eq = 1

            S1.S(IndexStrengthIa).FS_SteelGrid_Static = 0.65
            S1.S(IndexStrengthIa).FS_SteelGrid_Eq = 0.85

            S1.S(IndexStrengthIa).FS_Geosynthetics_Static = 0.9
            S1.S(IndexStrengthIa).FS_Geosynthetics_Eq = 1.2

        Else
            S1.S(IndexStrengthIa).FS_SteelStrip_Static = 1
            S1.S(IndexStrengthIa).FS_SteelStrip_Eq = 1

            S1.S(IndexStrengthIa).FS_SteelGrid_Static = 1
            S1.S(IndexStrengthIa).FS_SteelGrid_Eq = 1

            S1.S(IndexStrengthIa).FS_Geosynthetics_Static = 1
            S1.S(IndexStrengthIa).FS_Geosynthetics_Eq = 1
        End If


        S1.S(IndexStrengthIa).UseCustomGravityWallFactors = True
        S1.S(IndexStrengthIa).F_gWall_Bearing = 1.25
        S1.S(IndexStrengthIa).F_gWall_Sliding = 0.9
        S1.S(IndexStrengthIa).F_gBackFill_Bearing = 1.35
        S1.S(IndexStrengthIa).F_gBackFill_Sliding = 1

        ' Ib repeats Ia field by field. An edit to a value shared by the strength slots has to be
        ' made in Ia, Ib, II and, where it applies, Extreme I, or the slots will drift apart.
        IndexStrengthIb = 2
        ' CUSTOM 
        S1.S(IndexStrengthIb).Name = "Strength Ib"
        S1.S(IndexStrengthIb).Description = "Basic load combination relating to normal use without wind (with max factors for permanent favorable loads). Combination is not applicable to slope stability analysis."

        S1.S(IndexStrengthIb).F_C = 1
        S1.S(IndexStrengthIb).F_Fr = 1
        S1.S(IndexStrengthIb).F_Su = 1
        S1.S(IndexStrengthIb).F_EQ = 0
        ' Only F_LP and F_LPfavor differ from Strength Ia.
        S1.S(IndexStrengthIb).F_LP = 1.35
        S1.S(IndexStrengthIb).F_LV = 1.75
        S1.S(IndexStrengthIb).F_ANCH_P = 1.11
        S1.S(IndexStrengthIb).F_ANCH_T = 1
        S1.S(IndexStrengthIb).F_Wall = 1

        S1.S(IndexStrengthIb).F_gDSTAB = 1
        S1.S(IndexStrengthIb).F_gSTAB = 1


        S1.S(IndexStrengthIb).F_RES = 1.33

        S1.S(IndexStrengthIb).F_WaterDR = 1
        S1.S(IndexStrengthIb).F_WaterRES = 1

        S1.S(IndexStrengthIb).F_HYDgDST = 1
        S1.S(IndexStrengthIb).F_HYDgSTAB = 1

        S1.S(IndexStrengthIb).F_DriveEarth = 1.35

        S1.S(IndexStrengthIb).UseGlobalMultiplierInParatie = False

        S1.S(IndexStrengthIb).F_LPfavor = 1
        S1.S(IndexStrengthIb).F_LVfavor = 0
        S1.S(IndexStrengthIb).UseWallFS = False
        S1.S(IndexStrengthIb).AllowFSgeoUSER = True


        S1.S(IndexStrengthIb).IsService = False

        S1.S(IndexStrengthIb).F_Qskin = 1

        S1.S(IndexStrengthIb).F_QskinNails = 1.54
        S1.S(IndexStrengthIb).F_QskinNailsTests = 1.39

        S1.S(IndexStrengthIb).F_CnailM = 1
        S1.S(IndexStrengthIb).F_FrNailM = 1
        S1.S(IndexStrengthIb).F_SuNailM = 1

        S1.S(IndexStrengthIb).F_PL = 1
        S1.S(IndexStrengthIb).F_EksB = 1

        S1.S(IndexStrengthIb).RcombPiles = 0
        S1.S(IndexStrengthIb).RcombHelical = 2

        S1.S(IndexStrengthIb).F_Slope = 1
        S1.S(IndexStrengthIb).F_Bearing = 1.818
        S1.S(IndexStrengthIb).F_Sliding = 1

        S1.S(IndexStrengthIb).UseOnlyInSlope = False
        S1.S(IndexStrengthIb).UseInSlope = False

        S1.S(IndexStrengthIb).UseFS_STR_Nails = False
        S1.S(IndexStrengthIb).FS_STR_NAILS = 1

        S1.S(IndexStrengthIb).UseCustomFS_DriveActive = True
        S1.S(IndexStrengthIb).FS_DriveActive = 1.5
        S1.S(IndexStrengthIb).UseCustomFS_DriveAtRest = True
        S1.S(IndexStrengthIb).FS_DriveAtRest = 1.35

        S1.S(IndexStrengthIb).LinkCaseToSpecificSlopeCase = False
        S1.S(IndexStrengthIb).SlopeLinkCase = 0
        S1.S(IndexStrengthIb).HasFSslopeRequirements = False
        S1.S(IndexStrengthIb).FS_SlopeMinRequired_0General = 1
        S1.S(IndexStrengthIb).FS_SlopeMinRequired_1Excavate = -1
        S1.S(IndexStrengthIb).FS_SlopeMinRequired_2Temporary = -1
        S1.S(IndexStrengthIb).FS_SlopeMinRequired_3Permanent = -1
        S1.S(IndexStrengthIb).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(IndexStrengthIb).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(IndexStrengthIb).DivideRatEnd = False
        S1.S(IndexStrengthIb).FS_STR_SoilNailFacing = 1.35
        S1.S(IndexStrengthIb).UseFS_STR_SoinNailFacing = True
        S1.S(IndexStrengthIb).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(IndexStrengthIb).UseSoilReinf_FS = True
        If (S1.S(IndexStrengthIb).UseSoilReinf_FS = True) Then
            S1.S(IndexStrengthIb).FS_SteelStrip_Static = 0.75
            S1.S(IndexStrengthIb).FS_SteelStrip_Eq = 1

            S1.S(IndexStrengthIb).FS_SteelGrid_Static = 0.65
            S1.S(IndexStrengthIb).FS_SteelGrid_Eq = 0.85

            S1.S(IndexStrengthIb).FS_Geosynthetics_Static = 0.9
            S1.S(IndexStrengthIb).FS_Geosynthetics_Eq = 1.2

        Else
            S1.S(IndexStrengthIb).FS_SteelStrip_Static = 1
            S1.S(IndexStrengthIb).FS_SteelStrip_Eq = 1

            S1.S(IndexStrengthIb).FS_SteelGrid_Static = 1
            S1.S(IndexStrengthIb).FS_SteelGrid_Eq = 1

            S1.S(IndexStrengthIb).FS_Geosynthetics_Static = 1
            S1.S(IndexStrengthIb).FS_Geosynthetics_Eq = 1
        End If


        S1.S(IndexStrengthIb).UseCustomGravityWallFactors = True
        S1.S(IndexStrengthIb).F_gWall_Bearing = 1.25
        S1.S(IndexStrengthIb).F_gWall_Sliding = 0.9
        S1.S(IndexStrengthIb).F_gBackFill_Bearing = 1.35
        S1.S(IndexStrengthIb).F_gBackFill_Sliding = 1

        IndexStrengthII = 3
        ' CUSTOM 
        S1.S(IndexStrengthII).Name = "Strength II"
        ' Unlike Ia and Ib, this description does not mention slope stability. UseInSlope is still
        ' False below, as in every slot except Service I.
        S1.S(IndexStrengthII).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles"

        S1.S(IndexStrengthII).F_C = 1
        S1.S(IndexStrengthII).F_Fr = 1
        S1.S(IndexStrengthII).F_Su = 1
        S1.S(IndexStrengthII).F_EQ = 0
        S1.S(IndexStrengthII).F_LP = 1.35
        ' Strength II matches Strength Ib except for this variable load factor: 1.35 instead of
        ' 1.75.
        S1.S(IndexStrengthII).F_LV = 1.35
        S1.S(IndexStrengthII).F_ANCH_P = 1.11
        S1.S(IndexStrengthII).F_ANCH_T = 1
        S1.S(IndexStrengthII).F_Wall = 1
        S1.S(IndexStrengthII).F_gDSTAB = 1
        S1.S(IndexStrengthII).F_gSTAB = 1


        S1.S(IndexStrengthII).F_RES = 1.33

        S1.S(IndexStrengthII).F_WaterDR = 1
        S1.S(IndexStrengthII).F_WaterRES = 1

        S1.S(IndexStrengthII).F_HYDgDST = 1
        S1.S(IndexStrengthII).F_HYDgSTAB = 1

        S1.S(IndexStrengthII).F_DriveEarth = 1.35

        S1.S(IndexStrengthII).UseGlobalMultiplierInParatie = False

        S1.S(IndexStrengthII).F_LPfavor = 1
        S1.S(IndexStrengthII).F_LVfavor = 0
        S1.S(IndexStrengthII).UseWallFS = False
        S1.S(IndexStrengthII).AllowFSgeoUSER = True


        S1.S(IndexStrengthII).IsService = False

        S1.S(IndexStrengthII).F_Qskin = 1

        S1.S(IndexStrengthII).F_QskinNails = 1.54
        S1.S(IndexStrengthII).F_QskinNailsTests = 1.39

        S1.S(IndexStrengthII).F_CnailM = 1
        S1.S(IndexStrengthII).F_FrNailM = 1
        S1.S(IndexStrengthII).F_SuNailM = 1

        S1.S(IndexStrengthII).F_PL = 1
        S1.S(IndexStrengthII).F_EksB = 1
        S1.S(IndexStrengthII).FS_STR_SoilNailFacing = 1.35


        S1.S(IndexStrengthII).RcombPiles = 0
        S1.S(IndexStrengthII).RcombHelical = 2

        S1.S(IndexStrengthII).F_Slope = 1
        S1.S(IndexStrengthII).F_Bearing = 1.818
        S1.S(IndexStrengthII).F_Sliding = 1

        S1.S(IndexStrengthII).UseOnlyInSlope = False
        S1.S(IndexStrengthII).UseInSlope = False

        S1.S(IndexStrengthII).UseFS_STR_Nails = False
        S1.S(IndexStrengthII).FS_STR_NAILS = 1

        S1.S(IndexStrengthII).UseCustomFS_DriveActive = True
        S1.S(IndexStrengthII).FS_DriveActive = 1.5
        S1.S(IndexStrengthII).UseCustomFS_DriveAtRest = True
        S1.S(IndexStrengthII).FS_DriveAtRest = 1.35

        S1.S(IndexStrengthII).LinkCaseToSpecificSlopeCase = False
        S1.S(IndexStrengthII).SlopeLinkCase = 0
        S1.S(IndexStrengthII).HasFSslopeRequirements = False
        S1.S(IndexStrengthII).FS_SlopeMinRequired_0General = 1
        S1.S(IndexStrengthII).FS_SlopeMinRequired_1Excavate = -1
        S1.S(IndexStrengthII).FS_SlopeMinRequired_2Temporary = -1
        S1.S(IndexStrengthII).FS_SlopeMinRequired_3Permanent = -1
        S1.S(IndexStrengthII).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(IndexStrengthII).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(IndexStrengthII).DivideRatEnd = False
        S1.S(IndexStrengthII).FS_STR_SoilNailFacing = 1.35
        S1.S(IndexStrengthII).UseFS_STR_SoinNailFacing = True
        S1.S(IndexStrengthII).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(IndexStrengthII).UseSoilReinf_FS = True
        If (S1.S(IndexStrengthII).UseSoilReinf_FS = True) Then
            S1.S(IndexStrengthII).FS_SteelStrip_Static = 0.75
            S1.S(IndexStrengthII).FS_SteelStrip_Eq = 1

            S1.S(IndexStrengthII).FS_SteelGrid_Static = 0.65
            S1.S(IndexStrengthII).FS_SteelGrid_Eq = 0.85

            S1.S(IndexStrengthII).FS_Geosynthetics_Static = 0.9
            S1.S(IndexStrengthII).FS_Geosynthetics_Eq = 1.2

        Else
            S1.S(IndexStrengthII).FS_SteelStrip_Static = 1
            S1.S(IndexStrengthII).FS_SteelStrip_Eq = 1

            S1.S(IndexStrengthII).FS_SteelGrid_Static = 1
            S1.S(IndexStrengthII).FS_SteelGrid_Eq = 1

            S1.S(IndexStrengthII).FS_Geosynthetics_Static = 1
            S1.S(IndexStrengthII).FS_Geosynthetics_Eq = 1
        End If


        S1.S(IndexStrengthII).UseCustomGravityWallFactors = True
        S1.S(IndexStrengthII).F_gWall_Bearing = 1.25
        S1.S(IndexStrengthII).F_gWall_Sliding = 0.9
        S1.S(IndexStrengthII).F_gBackFill_Bearing = 1.35
        S1.S(IndexStrengthII).F_gBackFill_Sliding = 1

        IndexExtremeEventI = 4
        S1.S(IndexExtremeEventI).Name = "Extreme I"
        ' F_EQ holds the earthquake load factor. 1 is a default that, per the description, may
        ' need a project-specific value.
        S1.S(IndexExtremeEventI).Description = "EQK: Load combination including earthquake, load factor gammaEQ might have to be determined for each project."

        S1.S(IndexExtremeEventI).F_C = 1
        S1.S(IndexExtremeEventI).F_Fr = 1
        S1.S(IndexExtremeEventI).F_Su = 1
        ' Slot 4 is the only place F_EQ is nonzero. A project-specific earthquake factor has to be
        ' written here after this routine runs, because each call resets it to 1.
        S1.S(IndexExtremeEventI).F_EQ = 1
        S1.S(IndexExtremeEventI).F_LP = 1
        ' Variable load is cut to 0.5 here, while permanent load stays at 1.
        S1.S(IndexExtremeEventI).F_LV = 0.5
        S1.S(IndexExtremeEventI).F_ANCH_P = 1.11
        S1.S(IndexExtremeEventI).F_ANCH_T = 1
        S1.S(IndexExtremeEventI).F_Wall = 1

        S1.S(IndexExtremeEventI).F_gDSTAB = 1
        S1.S(IndexExtremeEventI).F_gSTAB = 1


        S1.S(IndexExtremeEventI).F_RES = 1

        S1.S(IndexExtremeEventI).F_WaterDR = 1
        S1.S(IndexExtremeEventI).F_WaterRES = 1

        S1.S(IndexExtremeEventI).F_HYDgDST = 1
        S1.S(IndexExtremeEventI).F_HYDgSTAB = 1

        S1.S(IndexExtremeEventI).F_DriveEarth = 1

        S1.S(IndexExtremeEventI).UseGlobalMultiplierInParatie = False

        S1.S(IndexExtremeEventI).F_LPfavor = 1
        ' F_LVfavor 0 with F_LPfavor 1 is the same pair used by Ib and II.
        S1.S(IndexExtremeEventI).F_LVfavor = 0
        S1.S(IndexExtremeEventI).UseWallFS = False
        S1.S(IndexExtremeEventI).AllowFSgeoUSER = True


        S1.S(IndexExtremeEventI).IsService = False

        S1.S(IndexExtremeEventI).F_Qskin = 1

        S1.S(IndexExtremeEventI).F_QskinNails = 1.54
        S1.S(IndexExtremeEventI).F_QskinNailsTests = 1.39

        S1.S(IndexExtremeEventI).F_CnailM = 1
        S1.S(IndexExtremeEventI).F_FrNailM = 1
        S1.S(IndexExtremeEventI).F_SuNailM = 1

        S1.S(IndexExtremeEventI).F_PL = 1
        S1.S(IndexExtremeEventI).F_EksB = 1

        S1.S(IndexExtremeEventI).RcombPiles = 0
        S1.S(IndexExtremeEventI).RcombHelical = 2

        S1.S(IndexExtremeEventI).F_Slope = 1
        S1.S(IndexExtremeEventI).F_Bearing = 1.818
        S1.S(IndexExtremeEventI).F_Sliding = 1

        S1.S(IndexExtremeEventI).UseOnlyInSlope = False
        ' UseInSlope stays False, so this earthquake combination is not flagged for slope use. Its
        ' slope minimum fields below hold -1, like those of the strength slots.
        S1.S(IndexExtremeEventI).UseInSlope = False

        S1.S(IndexExtremeEventI).UseFS_STR_Nails = False
        S1.S(IndexExtremeEventI).FS_STR_NAILS = 1

        S1.S(IndexExtremeEventI).UseCustomFS_DriveActive = True
        ' Both drive factors are custom here but set to 1, so there is no amplification under the
        ' extreme event.
        S1.S(IndexExtremeEventI).FS_DriveActive = 1
        S1.S(IndexExtremeEventI).UseCustomFS_DriveAtRest = True
        S1.S(IndexExtremeEventI).FS_DriveAtRest = 1

        S1.S(IndexExtremeEventI).LinkCaseToSpecificSlopeCase = False
        S1.S(IndexExtremeEventI).SlopeLinkCase = 0
        S1.S(IndexExtremeEventI).HasFSslopeRequirements = False
        S1.S(IndexExtremeEventI).FS_SlopeMinRequired_0General = 1
        S1.S(IndexExtremeEventI).FS_SlopeMinRequired_1Excavate = -1
        S1.S(IndexExtremeEventI).FS_SlopeMinRequired_2Temporary = -1
        S1.S(IndexExtremeEventI).FS_SlopeMinRequired_3Permanent = -1
        S1.S(IndexExtremeEventI).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(IndexExtremeEventI).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1.S(IndexExtremeEventI).DivideRatEnd = False
        S1.S(IndexExtremeEventI).FS_STR_SoilNailFacing = 1.35
        S1.S(IndexExtremeEventI).UseFS_STR_SoinNailFacing = True
        S1.S(IndexExtremeEventI).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(IndexExtremeEventI).UseSoilReinf_FS = True
        If (S1.S(IndexExtremeEventI).UseSoilReinf_FS = True) Then
            S1.S(IndexExtremeEventI).FS_SteelStrip_Static = 0.75
            S1.S(IndexExtremeEventI).FS_SteelStrip_Eq = 1

            S1.S(IndexExtremeEventI).FS_SteelGrid_Static = 0.65
            S1.S(IndexExtremeEventI).FS_SteelGrid_Eq = 0.85

            S1.S(IndexExtremeEventI).FS_Geosynthetics_Static = 0.9
            S1.S(IndexExtremeEventI).FS_Geosynthetics_Eq = 1.2

        Else
            S1.S(IndexExtremeEventI).FS_SteelStrip_Static = 1
            S1.S(IndexExtremeEventI).FS_SteelStrip_Eq = 1

            S1.S(IndexExtremeEventI).FS_SteelGrid_Static = 1
            S1.S(IndexExtremeEventI).FS_SteelGrid_Eq = 1

            S1.S(IndexExtremeEventI).FS_Geosynthetics_Static = 1
            S1.S(IndexExtremeEventI).FS_Geosynthetics_Eq = 1
        End If


        ' Slot 4's gravity-wall set is the final write. The caller receives every change through
        ' the ByRef parameter S1, and the routine returns nothing else.
        S1.S(IndexExtremeEventI).UseCustomGravityWallFactors = True
        S1.S(IndexExtremeEventI).F_gWall_Bearing = 1.25
        S1.S(IndexExtremeEventI).F_gWall_Sliding = 0.9
        S1.S(IndexExtremeEventI).F_gBackFill_Bearing = 1.35
        S1.S(IndexExtremeEventI).F_gBackFill_Sliding = 1


    End Sub


#End Region

#End Region

End Module
