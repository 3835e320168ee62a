' Fills a General_SoilCode with the AASHTO LRFD 6 design settings: its name and code mode, two
' pile resistance factor arrays, and five load cases in S at indices 0 to 4 (Service I, Strength
' Ia, Strength Ib, Strength II, Extreme I). Set_AASHTO_LRFD6 builds each case the same way: it
' writes a name and description, calls SetAASHTOcaseFactors with a case number, then assigns a
' fixed block of factors and flags. Because that block comes after the call, its values win over
' anything the call leaves in the same members. SetUpAASHTO_PileResistanceFactors_2012 supplies
' the three AASHTO pile factor objects stored in PileR_AASHTO. A closing loop turns on the
' extended AASHTO definitions and the non-redundant pile factor for all five cases.
Imports System.Math

Imports VALRANO.MOD_SoilCodes

Partial Module MOD_SoilCodes

    ''' <summary>
    ''' S1 is passed ByRef and changed in place. OverWriteName only replaces the display name.
    ''' Members that this routine never assigns keep whatever value they held before the call.
    ''' </summary>
    Public Sub Set_AASHTO_LRFD6(ByRef S1 As General_SoilCode, Optional OverWriteName As String = "")
        Dim Ss As Integer
        Dim PR As PileResistanceFactors

        ' Preserve keeps any entries already at indices 0 to 4, so their unassigned members
        ' survive, and it drops entries above 4. The code below writes every index from 0 to 4,
        ' and that count must match this bound.
        ReDim Preserve S1.S(4)

        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = eGeneralCodeMode.AASHTO_LRFD6
        S1.Name = "AASHTO LRFD 6 (2012)"

        ' An empty OverWriteName leaves the default name set just above.
        If OverWriteName <> "" Then S1.Name = OverWriteName

        'AASHTO 2012
        ReDim S1.PileR(2)
        ' The ReDim above has no Preserve, so earlier PileR contents are discarded. This loop puts
        ' a new PileResistanceFactors, built with argument 2, into each of the three slots.
        For Ss = 0 To S1.PileR.GetUpperBound(0)
            S1.PileR(Ss) = New PileResistanceFactors(2)
        Next

        S1.HasAASHTOdefs = True

        ' This instance is used only to call SetDefaultServiceUSA on S1.PileR and is not stored
        ' anywhere. The call comes after the loop, so every slot it receives already holds an
        ' object.
        PR = New PileResistanceFactors(0)
        PR.SetDefaultServiceUSA(S1.PileR)
        ' Replaces S1.PileR_AASHTO with three new objects, indexed driven, drilled, micropile.
        SetUpAASHTO_PileResistanceFactors_2012(S1.PileR_AASHTO)

        Ss = 0
        S1.S(Ss).Name = "Service I"
        S1.S(Ss).Description = "Normal operational use with winds up to 55 mph. Combination to be used with slope stability. For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"
        ' Called before the explicit assignments below, so any member set both there and here ends
        ' up with the value written here. The same pattern repeats for every case.
        SetAASHTOcaseFactors(S1.S(Ss), 8)

        S1.S(Ss).F_C = 1
        S1.S(Ss).F_Fr = 1
        S1.S(Ss).F_Su = 1
        S1.S(Ss).F_EQ = 1
        S1.S(Ss).F_LP = 1
        S1.S(Ss).F_LV = 1
        S1.S(Ss).F_ANCH_P = 1
        S1.S(Ss).F_ANCH_T = 1
        S1.S(Ss).F_Wall = 1
        S1.S(Ss).F_gDSTAB = 1
        S1.S(Ss).F_gSTAB = 1
        S1.S(Ss).F_RES = 1
        S1.S(Ss).F_WaterDR = 1
        S1.S(Ss).F_WaterRES = 1
        S1.S(Ss).F_HYDgDST = 1
        S1.S(Ss).F_HYDgSTAB = 1
        S1.S(Ss).F_DriveEarth = 1

        S1.S(Ss).UseGlobalMultiplierInParatie = False
        S1.S(Ss).F_LPfavor = 1
        S1.S(Ss).F_LVfavor = 1

        S1.S(Ss).UseWallFS = False
        S1.S(Ss).AllowFSgeoUSER = True
        ' Case 0 is the only case marked as service; indices 1 to 4 set this to False.
        S1.S(Ss).IsService = True ' 2018.02.27: Linking parameters in Paratie properly.

        S1.S(Ss).F_Qskin = 1
        ' Nail skin factors here are 2 and 1.8, against 1.54 and 1.39 in every strength and
        ' extreme case.
        S1.S(Ss).F_QskinNails = 2
        S1.S(Ss).F_QskinNailsTests = 1.8

        S1.S(Ss).F_CnailM = 1
        S1.S(Ss).F_FrNailM = 1
        S1.S(Ss).F_SuNailM = 1
        S1.S(Ss).F_PL = 1

        S1.S(Ss).F_EksB = 1
        S1.S(Ss).RcombPiles = ePileLoadCombo.LRFD
        S1.S(Ss).RcombHelical = eHelicalLoadCombo.LRFD

        S1.S(Ss).F_Slope = 1
        S1.S(Ss).F_Bearing = 1
        S1.S(Ss).F_Sliding = 1

        S1.S(Ss).UseOnlyInSlope = False
        ' Only this case is offered to slope analysis, and it is also the only one using
        ' FS_STR_NAILS (2 here, 1 elsewhere with the flag off).
        S1.S(Ss).UseInSlope = True
        S1.S(Ss).UseFS_STR_Nails = True
        S1.S(Ss).FS_STR_NAILS = 2

        S1.S(Ss).UseCustomFS_DriveActive = False
        S1.S(Ss).FS_DriveActive = 1
        S1.S(Ss).UseCustomFS_DriveAtRest = False
        S1.S(Ss).FS_DriveAtRest = 1

        S1.S(Ss).LinkCaseToSpecificSlopeCase = False
        S1.S(Ss).SlopeLinkCase = eCalcType.Static

        ' Only the service case turns slope requirements on and fills all five category minimums
        ' with positive values.
        S1.S(Ss).HasFSslopeRequirements = True
        S1.S(Ss).FS_SlopeMinRequired_0General = 1
        S1.S(Ss).FS_SlopeMinRequired_1Excavate = 1.2
        ' Math.Round to three decimals stores these as 1.333 and 1.538 rather than the full
        ' repeating fractions.
        S1.S(Ss).FS_SlopeMinRequired_2Temporary = Round(1.3333333333333333, 3)
        S1.S(Ss).FS_SlopeMinRequired_3Permanent = Round(1.5384615384615383, 3)
        S1.S(Ss).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(Ss).FS_SlopeMinRequired_4ExtremeEQK = 1.1
        S1.S(Ss).DivideRatEnd = False


        S1.S(Ss).FS_STR_SoilNailFacing = 1.35

        S1.S(Ss).UseFS_STR_SoinNailFacing = True
        S1.S(Ss).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(Ss).UseSoilReinf_FS = True
        ' The flag set just above picks the branch. With it True, the reduced strip, grid and
        ' geosynthetic factors apply (for example 0.75 static, 1 seismic for strips); with it
        ' False, all six become 1.
        If S1.S(Ss).UseSoilReinf_FS Then
            S1.S(Ss).FS_SteelStrip_Static = 0.75
            S1.S(Ss).FS_SteelStrip_Eq = 1
            S1.S(Ss).FS_SteelGrid_Static = 0.65
            S1.S(Ss).FS_SteelGrid_Eq = 0.85
            S1.S(Ss).FS_Geosynthetics_Static = 0.9
            S1.S(Ss).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(Ss).FS_SteelStrip_Static = 1
            S1.S(Ss).FS_SteelStrip_Eq = 1
            S1.S(Ss).FS_SteelGrid_Static = 1
            S1.S(Ss).FS_SteelGrid_Eq = 1
            S1.S(Ss).FS_Geosynthetics_Static = 1
            S1.S(Ss).FS_Geosynthetics_Eq = 1
        End If

        '//For AASHTO. Used only for cells that have specific override of global values - Checkbox in Cells dialog
        S1.S(Ss).UseCustomGravityWallFactors = False
        ' The custom gravity wall flag is False for this case and these stay at 1. Cases 1 to 4
        ' turn the flag on with 1.25, 0.9, 1.35 and 1.
        S1.S(Ss).F_gWall_Bearing = 1
        S1.S(Ss).F_gWall_Sliding = 1
        S1.S(Ss).F_gBackFill_Bearing = 1
        S1.S(Ss).F_gBackFill_Sliding = 1

        Ss = 1
        S1.S(Ss).Name = "Strength Ia"
        S1.S(Ss).Description = "Basic load combination relating to normal use without wind (with min factors for permanent favorable loads). Combination is not applicable to slope stability analysis."
        SetAASHTOcaseFactors(S1.S(Ss), 1)

        S1.S(Ss).F_C = 1
        S1.S(Ss).F_Fr = 1
        S1.S(Ss).F_Su = 1
        ' Strength cases exclude the earthquake load with F_EQ = 0, while variable load uses 1.75
        ' and F_ANCH_P becomes 1.11.
        S1.S(Ss).F_EQ = 0
        S1.S(Ss).F_LP = 1
        S1.S(Ss).F_LV = 1.75
        S1.S(Ss).F_ANCH_P = 1.11
        S1.S(Ss).F_ANCH_T = 1
        S1.S(Ss).F_Wall = 1
        S1.S(Ss).F_gDSTAB = 1
        S1.S(Ss).F_gSTAB = 1
        S1.S(Ss).F_RES = 1.33
        S1.S(Ss).F_WaterDR = 1
        S1.S(Ss).F_WaterRES = 1
        S1.S(Ss).F_HYDgDST = 1
        S1.S(Ss).F_HYDgSTAB = 1
        S1.S(Ss).F_DriveEarth = 1.35

        S1.S(Ss).UseGlobalMultiplierInParatie = False
        ' Strength Ia and Ib differ only in permanent loads: Ia uses F_LP 1 with F_LPfavor 0.9,
        ' while Ib uses F_LP 1.35 with F_LPfavor 1. F_LVfavor is 0 in both, so favourable variable
        ' load counts for nothing.
        S1.S(Ss).F_LPfavor = 0.9
        S1.S(Ss).F_LVfavor = 0

        S1.S(Ss).UseWallFS = False
        S1.S(Ss).AllowFSgeoUSER = True
        S1.S(Ss).IsService = False ' 2018.02.27: Linking parameters in Paratie properly.

        S1.S(Ss).F_Qskin = 1
        S1.S(Ss).F_QskinNails = 1.54
        S1.S(Ss).F_QskinNailsTests = 1.39

        S1.S(Ss).F_CnailM = 1
        S1.S(Ss).F_FrNailM = 1
        S1.S(Ss).F_SuNailM = 1
        S1.S(Ss).F_PL = 1

        S1.S(Ss).F_EksB = 1
        S1.S(Ss).RcombPiles = ePileLoadCombo.LRFD
        S1.S(Ss).RcombHelical = eHelicalLoadCombo.LRFD

        S1.S(Ss).F_Slope = 1
        S1.S(Ss).F_Bearing = 1.818
        S1.S(Ss).F_Sliding = 1

        S1.S(Ss).UseOnlyInSlope = False
        S1.S(Ss).UseInSlope = False
        S1.S(Ss).UseFS_STR_Nails = False
        S1.S(Ss).FS_STR_NAILS = 1

        S1.S(Ss).UseCustomFS_DriveActive = True
        S1.S(Ss).FS_DriveActive = 1.5
        S1.S(Ss).UseCustomFS_DriveAtRest = True
        S1.S(Ss).FS_DriveAtRest = 1.35

        S1.S(Ss).LinkCaseToSpecificSlopeCase = False
        S1.S(Ss).SlopeLinkCase = eCalcType.Static

        S1.S(Ss).HasFSslopeRequirements = False
        S1.S(Ss).FS_SlopeMinRequired_0General = 1
        ' With HasFSslopeRequirements False, the category minimums are filled with -1 and only the
        ' general minimum stays 1. The same pattern repeats in cases 2 to 4.
        S1.S(Ss).FS_SlopeMinRequired_1Excavate = -1
        S1.S(Ss).FS_SlopeMinRequired_2Temporary = -1
        S1.S(Ss).FS_SlopeMinRequired_3Permanent = -1
        S1.S(Ss).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(Ss).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1.S(Ss).DivideRatEnd = False

        S1.S(Ss).FS_STR_SoilNailFacing = 1.35

        S1.S(Ss).UseFS_STR_SoinNailFacing = True
        S1.S(Ss).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(Ss).UseSoilReinf_FS = True
        If S1.S(Ss).UseSoilReinf_FS Then
            S1.S(Ss).FS_SteelStrip_Static = 0.75
            S1.S(Ss).FS_SteelStrip_Eq = 1
            S1.S(Ss).FS_SteelGrid_Static = 0.65
            S1.S(Ss).FS_SteelGrid_Eq = 0.85
            S1.S(Ss).FS_Geosynthetics_Static = 0.9
            S1.S(Ss).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(Ss).FS_SteelStrip_Static = 1
            S1.S(Ss).FS_SteelStrip_Eq = 1
            S1.S(Ss).FS_SteelGrid_Static = 1
            S1.S(Ss).FS_SteelGrid_Eq = 1
            S1.S(Ss).FS_Geosynthetics_Static = 1
            S1.S(Ss).FS_Geosynthetics_Eq = 1
        End If

        '//For AASHTO. Used only for cells that have specific override of global values - Checkbox in Cells dialog
        S1.S(Ss).UseCustomGravityWallFactors = True
        S1.S(Ss).F_gWall_Bearing = 1.25
        S1.S(Ss).F_gWall_Sliding = 0.9
        S1.S(Ss).F_gBackFill_Bearing = 1.35
        S1.S(Ss).F_gBackFill_Sliding = 1

        Ss = 2
        S1.S(Ss).Name = "Strength Ib"
        S1.S(Ss).Description = "Basic load combination relating to normal use without wind (with max factors for permanent favorable loads). Combination is not applicable to slope stability analysis."
        SetAASHTOcaseFactors(S1.S(Ss), 1)

        S1.S(Ss).F_C = 1
        S1.S(Ss).F_Fr = 1
        S1.S(Ss).F_Su = 1
        S1.S(Ss).F_EQ = 0
        ' This is the only line separating Ib from Ia besides F_LPfavor below: permanent load is
        ' taken at its maximum factor, 1.35.
        S1.S(Ss).F_LP = 1.35
        S1.S(Ss).F_LV = 1.75
        S1.S(Ss).F_ANCH_P = 1.11
        S1.S(Ss).F_ANCH_T = 1
        S1.S(Ss).F_Wall = 1
        S1.S(Ss).F_gDSTAB = 1
        S1.S(Ss).F_gSTAB = 1
        S1.S(Ss).F_RES = 1.33
        S1.S(Ss).F_WaterDR = 1
        S1.S(Ss).F_WaterRES = 1
        S1.S(Ss).F_HYDgDST = 1
        S1.S(Ss).F_HYDgSTAB = 1
        S1.S(Ss).F_DriveEarth = 1.35

        S1.S(Ss).UseGlobalMultiplierInParatie = False
        S1.S(Ss).F_LPfavor = 1
        S1.S(Ss).F_LVfavor = 0

        S1.S(Ss).UseWallFS = False
        S1.S(Ss).AllowFSgeoUSER = True
        S1.S(Ss).IsService = False ' 2018.02.27: Linking parameters in Paratie properly.

        S1.S(Ss).F_Qskin = 1
        S1.S(Ss).F_QskinNails = 1.54
        S1.S(Ss).F_QskinNailsTests = 1.39

        S1.S(Ss).F_CnailM = 1
        S1.S(Ss).F_FrNailM = 1
        S1.S(Ss).F_SuNailM = 1
        S1.S(Ss).F_PL = 1

        S1.S(Ss).F_EksB = 1
        S1.S(Ss).RcombPiles = ePileLoadCombo.LRFD
        S1.S(Ss).RcombHelical = eHelicalLoadCombo.LRFD

        S1.S(Ss).F_Slope = 1
        S1.S(Ss).F_Bearing = 1.818
        S1.S(Ss).F_Sliding = 1


        S1.S(Ss).UseOnlyInSlope = False
        S1.S(Ss).UseInSlope = False
        S1.S(Ss).UseFS_STR_Nails = False
        S1.S(Ss).FS_STR_NAILS = 1

        S1.S(Ss).UseCustomFS_DriveActive = True
        S1.S(Ss).FS_DriveActive = 1.5
        S1.S(Ss).UseCustomFS_DriveAtRest = True
        S1.S(Ss).FS_DriveAtRest = 1.35

        S1.S(Ss).LinkCaseToSpecificSlopeCase = False
        S1.S(Ss).SlopeLinkCase = eCalcType.Static

        S1.S(Ss).HasFSslopeRequirements = False
        S1.S(Ss).FS_SlopeMinRequired_0General = 1
        S1.S(Ss).FS_SlopeMinRequired_1Excavate = -1
        S1.S(Ss).FS_SlopeMinRequired_2Temporary = -1
        S1.S(Ss).FS_SlopeMinRequired_3Permanent = -1
        S1.S(Ss).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(Ss).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1.S(Ss).DivideRatEnd = False

        S1.S(Ss).FS_STR_SoilNailFacing = 1.35

        S1.S(Ss).UseFS_STR_SoinNailFacing = True
        S1.S(Ss).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(Ss).UseSoilReinf_FS = True
        If S1.S(Ss).UseSoilReinf_FS Then
            S1.S(Ss).FS_SteelStrip_Static = 0.75
            S1.S(Ss).FS_SteelStrip_Eq = 1
            S1.S(Ss).FS_SteelGrid_Static = 0.65
            S1.S(Ss).FS_SteelGrid_Eq = 0.85
            S1.S(Ss).FS_Geosynthetics_Static = 0.9
            S1.S(Ss).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(Ss).FS_SteelStrip_Static = 1
            S1.S(Ss).FS_SteelStrip_Eq = 1
            S1.S(Ss).FS_SteelGrid_Static = 1
            S1.S(Ss).FS_SteelGrid_Eq = 1
            S1.S(Ss).FS_Geosynthetics_Static = 1
            S1.S(Ss).FS_Geosynthetics_Eq = 1
        End If

        '//For AASHTO. Used only for cells that have specific override of global values - Checkbox in Cells dialog
        S1.S(Ss).UseCustomGravityWallFactors = True
        S1.S(Ss).F_gWall_Bearing = 1.25
        S1.S(Ss).F_gWall_Sliding = 0.9
        S1.S(Ss).F_gBackFill_Bearing = 1.35
        S1.S(Ss).F_gBackFill_Sliding = 1

        Ss = 3
        S1.S(Ss).Name = "Strength II"
        SetAASHTOcaseFactors(S1.S(Ss), 2)
        S1.S(Ss).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles"

        S1.S(Ss).F_C = 1
        S1.S(Ss).F_Fr = 1
        S1.S(Ss).F_Su = 1
        S1.S(Ss).F_EQ = 0
        S1.S(Ss).F_LP = 1.35
        ' Strength II differs from Strength Ib only in variable load, 1.35 instead of 1.75.
        S1.S(Ss).F_LV = 1.35
        S1.S(Ss).F_ANCH_P = 1.11
        S1.S(Ss).F_ANCH_T = 1
        S1.S(Ss).F_Wall = 1
        S1.S(Ss).F_gDSTAB = 1
        S1.S(Ss).F_gSTAB = 1
        S1.S(Ss).F_RES = 1.33
        S1.S(Ss).F_WaterDR = 1
        S1.S(Ss).F_WaterRES = 1
        S1.S(Ss).F_HYDgDST = 1
        S1.S(Ss).F_HYDgSTAB = 1
        S1.S(Ss).F_DriveEarth = 1.35

        S1.S(Ss).UseGlobalMultiplierInParatie = False
        S1.S(Ss).F_LPfavor = 1
        S1.S(Ss).F_LVfavor = 0

        S1.S(Ss).UseWallFS = False
        S1.S(Ss).AllowFSgeoUSER = True
        S1.S(Ss).IsService = False ' 2018.02.27: Linking parameters in Paratie properly.

        S1.S(Ss).F_Qskin = 1
        S1.S(Ss).F_QskinNails = 1.54
        S1.S(Ss).F_QskinNailsTests = 1.39

        S1.S(Ss).F_CnailM = 1
        S1.S(Ss).F_FrNailM = 1
        S1.S(Ss).F_SuNailM = 1
        S1.S(Ss).F_PL = 1

        S1.S(Ss).F_EksB = 1
        ' The same value is written again further down in this case, so editing only one of the
        ' two lines leaves the other in effect.
        S1.S(Ss).FS_STR_SoilNailFacing = 1.35
        S1.S(Ss).RcombPiles = ePileLoadCombo.LRFD
        S1.S(Ss).RcombHelical = eHelicalLoadCombo.LRFD

        S1.S(Ss).F_Slope = 1
        S1.S(Ss).F_Bearing = 1.818
        S1.S(Ss).F_Sliding = 1

        S1.S(Ss).UseOnlyInSlope = False
        S1.S(Ss).UseInSlope = False
        S1.S(Ss).UseFS_STR_Nails = False
        S1.S(Ss).FS_STR_NAILS = 1

        S1.S(Ss).UseCustomFS_DriveActive = True
        S1.S(Ss).FS_DriveActive = 1.5
        S1.S(Ss).UseCustomFS_DriveAtRest = True
        S1.S(Ss).FS_DriveAtRest = 1.35

        S1.S(Ss).LinkCaseToSpecificSlopeCase = False
        S1.S(Ss).SlopeLinkCase = eCalcType.Static

        S1.S(Ss).HasFSslopeRequirements = False
        S1.S(Ss).FS_SlopeMinRequired_0General = 1
        S1.S(Ss).FS_SlopeMinRequired_1Excavate = -1
        S1.S(Ss).FS_SlopeMinRequired_2Temporary = -1
        S1.S(Ss).FS_SlopeMinRequired_3Permanent = -1
        S1.S(Ss).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(Ss).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1.S(Ss).DivideRatEnd = False

        S1.S(Ss).FS_STR_SoilNailFacing = 1.35

        S1.S(Ss).UseFS_STR_SoinNailFacing = True
        S1.S(Ss).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(Ss).UseSoilReinf_FS = True
        If S1.S(Ss).UseSoilReinf_FS Then
            S1.S(Ss).FS_SteelStrip_Static = 0.75
            S1.S(Ss).FS_SteelStrip_Eq = 1
            S1.S(Ss).FS_SteelGrid_Static = 0.65
            S1.S(Ss).FS_SteelGrid_Eq = 0.85
            S1.S(Ss).FS_Geosynthetics_Static = 0.9
            S1.S(Ss).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(Ss).FS_SteelStrip_Static = 1
            S1.S(Ss).FS_SteelStrip_Eq = 1
            S1.S(Ss).FS_SteelGrid_Static = 1
            S1.S(Ss).FS_SteelGrid_Eq = 1
            S1.S(Ss).FS_Geosynthetics_Static = 1
            S1.S(Ss).FS_Geosynthetics_Eq = 1
        End If

        '//For AASHTO. Used only for cells that have specific override of global values - Checkbox in Cells dialog
        S1.S(Ss).UseCustomGravityWallFactors = True
        S1.S(Ss).F_gWall_Bearing = 1.25
        S1.S(Ss).F_gWall_Sliding = 0.9
        S1.S(Ss).F_gBackFill_Bearing = 1.35
        S1.S(Ss).F_gBackFill_Sliding = 1

        Ss = 4
        S1.S(Ss).Name = "Extreme I"
        S1.S(Ss).Description = "EQK: Load combination including earthquake, load factor gammaEQ might have to be determined for each project."
        SetAASHTOcaseFactors(S1.S(Ss), 6)

        S1.S(Ss).F_C = 1
        S1.S(Ss).F_Fr = 1
        S1.S(Ss).F_Su = 1
        S1.S(Ss).F_EQ = 1
        S1.S(Ss).F_LP = 1
        S1.S(Ss).F_LV = 0.5
        S1.S(Ss).F_ANCH_P = 1.11
        S1.S(Ss).F_ANCH_T = 1
        S1.S(Ss).F_Wall = 1
        S1.S(Ss).F_gDSTAB = 1
        S1.S(Ss).F_gSTAB = 1
        S1.S(Ss).F_RES = 1
        S1.S(Ss).F_WaterDR = 1
        S1.S(Ss).F_WaterRES = 1
        S1.S(Ss).F_HYDgDST = 1
        S1.S(Ss).F_HYDgSTAB = 1
        S1.S(Ss).F_DriveEarth = 1

        S1.S(Ss).UseGlobalMultiplierInParatie = False
        S1.S(Ss).F_LPfavor = 1
        S1.S(Ss).F_LVfavor = 0

        S1.S(Ss).UseWallFS = False
        S1.S(Ss).AllowFSgeoUSER = True
        S1.S(Ss).IsService = False ' 2018.02.27: Linking parameters in Paratie properly.

        S1.S(Ss).F_Qskin = 1
        S1.S(Ss).F_QskinNails = 1.54
        S1.S(Ss).F_QskinNailsTests = 1.39

        S1.S(Ss).F_CnailM = 1
        S1.S(Ss).F_FrNailM = 1
        S1.S(Ss).F_SuNailM = 1
        S1.S(Ss).F_PL = 1

        S1.S(Ss).F_EksB = 1
        S1.S(Ss).RcombPiles = ePileLoadCombo.LRFD
        S1.S(Ss).RcombHelical = eHelicalLoadCombo.LRFD

        S1.S(Ss).F_Slope = 1
        S1.S(Ss).F_Bearing = 1.818
        S1.S(Ss).F_Sliding = 1

        S1.S(Ss).UseOnlyInSlope = False
        S1.S(Ss).UseInSlope = False
        S1.S(Ss).UseFS_STR_Nails = False
        S1.S(Ss).FS_STR_NAILS = 1

        S1.S(Ss).UseCustomFS_DriveActive = True
        S1.S(Ss).FS_DriveActive = 1
        S1.S(Ss).UseCustomFS_DriveAtRest = True
        S1.S(Ss).FS_DriveAtRest = 1.35

        S1.S(Ss).LinkCaseToSpecificSlopeCase = False
        S1.S(Ss).SlopeLinkCase = eCalcType.Static

        S1.S(Ss).HasFSslopeRequirements = False
        S1.S(Ss).FS_SlopeMinRequired_0General = 1
        S1.S(Ss).FS_SlopeMinRequired_1Excavate = -1
        S1.S(Ss).FS_SlopeMinRequired_2Temporary = -1
        S1.S(Ss).FS_SlopeMinRequired_3Permanent = -1
        S1.S(Ss).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(Ss).FS_SlopeMinRequired_4ExtremeEQK = -1
        S1.S(Ss).DivideRatEnd = False

        S1.S(Ss).FS_STR_SoilNailFacing = 1.35

        S1.S(Ss).UseFS_STR_SoinNailFacing = True
        S1.S(Ss).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(Ss).UseSoilReinf_FS = True
        If S1.S(Ss).UseSoilReinf_FS Then
            S1.S(Ss).FS_SteelStrip_Static = 0.75
            S1.S(Ss).FS_SteelStrip_Eq = 1
            S1.S(Ss).FS_SteelGrid_Static = 0.65
            S1.S(Ss).FS_SteelGrid_Eq = 0.85
            S1.S(Ss).FS_Geosynthetics_Static = 0.9
            S1.S(Ss).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(Ss).FS_SteelStrip_Static = 1
            S1.S(Ss).FS_SteelStrip_Eq = 1
            S1.S(Ss).FS_SteelGrid_Static = 1
            S1.S(Ss).FS_SteelGrid_Eq = 1
            S1.S(Ss).FS_Geosynthetics_Static = 1
            S1.S(Ss).FS_Geosynthetics_Eq = 1
        End If

        '//For AASHTO. Used only for cells that have specific override of global values - Checkbox in Cells dialog
        S1.S(Ss).UseCustomGravityWallFactors = True
        S1.S(Ss).F_gWall_Bearing = 1.25
        S1.S(Ss).F_gWall_Sliding = 0.9
        S1.S(Ss).F_gBackFill_Bearing = 1.35
        S1.S(Ss).F_gBackFill_Sliding = 1

        '' Expand capability of all AASHTO cases
        For Ss = 0 To Ss
            '//2020.08.25: Expanded loads for AAASHTO and multipliers for loads
            S1.S(Ss).UseExtendedAASHTOdefinitions = True
            ' The loop bound was read once, as 4, from Ss before Ss restarted at 0, so this body
            ' runs for indices 0 through 4. Adding a case means the last assignment to Ss before
            ' the loop must be the new top index.
            S1.S(Ss).HasAdditionalPHIforNonRedundantPiles = True
            ' Every one of the five cases gets the same non-redundant pile factor, 0.8.
            S1.S(Ss).PHI_NON_REDUNDANT_PILES = 0.8
        Next


    End Sub

    ''' <summary>
    ''' PR is ByRef, so the caller's array variable is replaced, not just filled. Callers such as
    ''' Set_AASHTO_LRFD6 pass S1.PileR_AASHTO and get exactly three entries back.
    ''' </summary>
    Public Sub SetUpAASHTO_PileResistanceFactors_2012(ByRef PR() As Pile_ResistaceFactorsAASHTO)
        ' ReDim without Preserve discards any previous entries before three new objects are
        ' created.
        ReDim PR(2)
        PR(0) = New Pile_ResistaceFactorsAASHTO
        PR(1) = New Pile_ResistaceFactorsAASHTO
        PR(2) = New Pile_ResistaceFactorsAASHTO

        ' Index order is fixed as 0 driven pile, 1 drilled pile, 2 micropile. Code reading
        ' PileR_AASHTO by index depends on this order.
        PR(0).SetAASHTO_DrivenPile_2012()
        PR(1).SetAASHTO_DrilledPile_2012()
        PR(2).SetAASHTO_Micropile_2012()
    End Sub

End Module
