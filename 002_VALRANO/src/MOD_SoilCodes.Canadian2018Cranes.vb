' Builds a crane-oriented Canadian soil-code preset inside the General_SoilCode passed by
' reference. The preset has seven design cases in S1.S: index 0 is the service case and indices 1
' to 6 are crane cases. It also holds two pile resistance factor tables, S1.PileR and
' S1.PileR_AASHTO. The routine first sizes the case array and the PileR table, then writes each
' case field by field and hands it to a helper. SetAASHTOcaseFactors runs before the service
' values are written, while SetCanadianCaseFactors runs after each crane case's values, so in
' crane cases that helper's assignments win. A closing loop then writes the same three settings
' into every case, after all the helpers have run.
Option Strict Off
Option Explicit On

Imports System.IO
Imports VALRANO.MOD_STRINGS
Imports DeepEx
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports VALRANO.Vector
Imports VALRANO.MOD_DrawingClasses
Imports VALRANO.MOD_FORMS
Imports DeepExCloudMSG.DeepExMsgClass
Imports Newtonsoft.Json

Partial Module MOD_SoilCodes


#Region "CANADIAN CODE 2010/2018 tailor made for CRANES ONLY AS A CHOICE"


    '=================================================================================================
    '   Notes:
    '      R10=Rd (Case 1)
    '      R11=Rd (Case 1)
    '
    '=================================================================================================
    Public Sub Set_Canadian_2018_BraviVel(ByRef S1 As General_SoilCode, Optional OverWriteName As String = "")
        '-------------------------------------------------------------------------------------------------
        'FORMAT THE SAME WAY AS IN FILE:
        'DeepEx\_FORM_MANAGE_SOIL_CODES.vb 
        'Sub Form_INITIALIZE_SoilCodes_WITHOUT_UPDATE(ByVal Skipthis As Boolean)
        '-------------------------------------------------------------------------------------------------
        'THIS SUB IS CALLED ONLY ON: Public Sub Form_READ_SoilCodes(Optional first01 As String = "")
        '...and only in:       If lastlen < 330 Then
        '-------------------------------------------------------------------------------------------------
        Dim i, iaux As Integer
        ' R1 is created only so that SetDefaultServiceUSA can be called through it; the array
        ' handed to that call is S1.PileR, not anything stored in R1.
        Dim R1 As PileResistanceFactors

        ' ReDim Preserve sets the upper bound to 6, giving seven cases (indices 0 to 6). Entries
        ' that already existed keep any fields this routine does not assign, and entries past
        ' index 6 are dropped. Adding a case means raising this bound and giving the new case the
        ' next index below.
        ReDim Preserve S1.S(6)
        S1.HasGeneralCodeMode = True
        ' The mode constant is written once for the whole preset; the per-case constants passed to
        ' SetCanadianCaseFactors further down are separate values and do not change it.
        S1.GeneralCodeMode = CANADIAN_CASE_4
        S1.Name = "CAN NR24-28-2018 (Cranes)"
        ' An empty OverWriteName, the default, keeps the built-in label. Any non-empty text
        ' replaces it, so a caller can load the same factors under another name.
        If OverWriteName <> "" Then S1.Name = OverWriteName
        '----------------------------------------------------------
        'SET UP R10-R11.....
        '----------------------------------------------------------
        ReDim S1.PileR(2)
        ' The ReDim on the line above has no Preserve, so earlier PileR contents are discarded and
        ' three slots (0 to 2) remain. This loop fills each slot with a newly constructed
        ' PileResistanceFactors(2) before the whole array is passed to SetDefaultServiceUSA.
        For i = 0 To S1.PileR.GetUpperBound(0)
            S1.PileR(i) = New PileResistanceFactors(2)
        Next i
        R1 = New PileResistanceFactors(0)
        ' SetDefaultServiceUSA receives the full three-entry PileR array built just above. This
        ' must stay after the loop, or the call would get slots that were never constructed.
        R1.SetDefaultServiceUSA(S1.PileR)
        '-----------------------------------------------------------------------------------------------
        'AASHTO definitions... - SERVICE
        '-----------------------------------------------------------------------------------------------
        S1.HasAASHTOdefs = True
        ' iaux picks the case being written. It is set directly to 0 through 4, then advanced with
        ' += 1 for cases 5 and 6, and its final value bounds the closing loop.
        iaux = 0
        S1.S(iaux).Name = "Service"
        S1.S(iaux).Description = "Service case"
        ' SetAASHTOcaseFactors runs before the explicit assignments that follow. Where it and this
        ' block write the same field, the value written here is the one that stays.
        Call SetAASHTOcaseFactors(S1.S(iaux), 8)
        ' Each partial factor in the service case is 1.0. The crane cases raise several of them
        ' instead, for example F_LV to 1.75, F_ANCH_P to 1.11, F_RES to 1.33 and F_DriveEarth to
        ' 1.35 in case 1.
        S1.S(iaux).F_C = 1.0
        S1.S(iaux).F_Fr = 1.0
        S1.S(iaux).F_Su = 1.0
        S1.S(iaux).F_EQ = 1.0
        S1.S(iaux).F_LP = 1.0
        S1.S(iaux).F_LV = 1.0
        S1.S(iaux).F_ANCH_P = 1.0
        S1.S(iaux).F_ANCH_T = 1.0

        S1.S(iaux).F_Wall = 1.0
        S1.S(iaux).F_gDSTAB = 1.0
        S1.S(iaux).F_gSTAB = 1.0
        S1.S(iaux).F_RES = 1.0
        S1.S(iaux).F_WaterDR = 1.0
        S1.S(iaux).F_WaterRES = 1.0
        S1.S(iaux).F_HYDgDST = 1.0
        S1.S(iaux).F_HYDgSTAB = 1.0
        S1.S(iaux).F_DriveEarth = 1.0
        ' UseGlobalMultiplierInParatie, UseWallFS and AllowFSgeoUSER take the same values (False,
        ' False, True) in all seven cases of this preset.
        S1.S(iaux).UseGlobalMultiplierInParatie = False
        S1.S(iaux).F_LPfavor = 1.0
        S1.S(iaux).F_LVfavor = 1.0
        S1.S(iaux).UseWallFS = False
        S1.S(iaux).AllowFSgeoUSER = True
        ' IsService is True only at index 0; each crane case below sets it to False.
        S1.S(iaux).IsService = True

        S1.S(iaux).F_Qskin = 1.0
        ' The service case uses nail skin factors of 2 and 1.8, while every crane case uses 1.54
        ' and the rounded reciprocal 1.39.
        S1.S(iaux).F_QskinNails = 2
        S1.S(iaux).F_QskinNailsTests = 1.8
        S1.S(iaux).F_CnailM = 1.0
        S1.S(iaux).F_FrNailM = 1.0
        S1.S(iaux).F_SuNailM = 1.0
        S1.S(iaux).F_PL = 1.0
        S1.S(iaux).F_EksB = 1.0
        ' RcombPiles 0 and RcombHelical 2 are the same in all seven cases.
        S1.S(iaux).RcombPiles = 0
        S1.S(iaux).RcombHelical = 2
        S1.S(iaux).F_Slope = 1.0
        S1.S(iaux).F_Bearing = 1.0
        S1.S(iaux).F_Sliding = 1.0
        S1.S(iaux).UseOnlyInSlope = False
        ' Only the service case has UseInSlope set to True; all six crane cases set it to False.
        S1.S(iaux).UseInSlope = True
        S1.S(iaux).UseFS_STR_Nails = True
        ' Service turns the structural nail factor on at 2.0. The crane cases turn it off and
        ' leave FS_STR_NAILS at 1.0.
        S1.S(iaux).FS_STR_NAILS = 2.0
        ' The custom driving factors stay off here, with placeholder values of 1. Each crane case
        ' turns both on, with 1.5 for active and 1.35 for at-rest.
        S1.S(iaux).UseCustomFS_DriveActive = False
        S1.S(iaux).FS_DriveActive = 1
        S1.S(iaux).UseCustomFS_DriveAtRest = False
        S1.S(iaux).FS_DriveAtRest = 1
        S1.S(iaux).LinkCaseToSpecificSlopeCase = False
        S1.S(iaux).SlopeLinkCase = 0


        ' Only the service case carries slope minimums, with HasFSslopeRequirements set to True.
        ' The crane cases set the flag to False, keep 1.0 for the general entry and write -1.0
        ' into the other five categories.
        S1.S(iaux).HasFSslopeRequirements = True
        S1.S(iaux).FS_SlopeMinRequired_0General = 1.0
        S1.S(iaux).FS_SlopeMinRequired_1Excavate = 1.2
        ' These two are stored as reciprocals rounded to three decimals: 1/0.75 = 1.3333… becomes
        ' 1.333, and 1/0.65 = 1.53846… becomes 1.538.
        S1.S(iaux).FS_SlopeMinRequired_2Temporary = Math.Round(1.0 / 0.75, 3)
        S1.S(iaux).FS_SlopeMinRequired_3Permanent = Math.Round(1.0 / 0.65, 3)
        S1.S(iaux).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(iaux).FS_SlopeMinRequired_4ExtremeEQK = 1.1

        S1.S(iaux).DivideRatEnd = False
        'Soil Nailing .......
        S1.S(iaux).FS_STR_SoilNailFacing = 1.35
        ' The facing value 1.35 and the permanent facing value 1.5 are the same in every case of
        ' this preset.
        S1.S(iaux).UseFS_STR_SoinNailFacing = True
        'Soil Nailing Permanent.......
        S1.S(iaux).FS_STR_SoilNailFacingPermanent = 1.5
        'Reinf.....                                  
        S1.S(iaux).UseSoilReinf_FS = True
        If S1.S(iaux).UseSoilReinf_FS = False Then
            S1.S(iaux).FS_SteelStrip_Static = 1.0
            S1.S(iaux).FS_SteelStrip_Eq = 1.0
            S1.S(iaux).FS_SteelGrid_Static = 1.0
            S1.S(iaux).FS_SteelGrid_Eq = 1.0
            S1.S(iaux).FS_Geosynthetics_Static = 1.0
            S1.S(iaux).FS_Geosynthetics_Eq = 1.0
        Else
            ' These are reciprocals rounded to two decimals: 1/1.33 = 0.7519 gives 0.75, 1/1.54 =
            ' 0.6494 gives 0.65, 1/1.18 = 0.8475 gives 0.85, 1/1.11 = 0.9009 gives 0.90, and
            ' 1/0.83 = 1.2048 gives 1.20. The steel strip earthquake value stays at 1.0. The same
            ' six numbers are written in all seven cases.
            S1.S(iaux).FS_SteelStrip_Static = Math.Round(1.0 / 1.33, 2)
            S1.S(iaux).FS_SteelStrip_Eq = 1.0
            S1.S(iaux).FS_SteelGrid_Static = Math.Round(1.0 / 1.54, 2)
            S1.S(iaux).FS_SteelGrid_Eq = Math.Round(1.0 / 1.18, 2)
            S1.S(iaux).FS_Geosynthetics_Static = Math.Round(1.0 / 1.11, 2)
            S1.S(iaux).FS_Geosynthetics_Eq = Math.Round(1.0 / 0.83, 2)
        End If


        ' The service case leaves the custom gravity-wall flag off with all four factors at 1.0.
        ' Each crane case turns it on, with 1.25 and 0.90 for the wall and 1.35 and 1.00 for the
        ' backfill.
        S1.S(iaux).UseCustomGravityWallFactors = False
        S1.S(iaux).F_gWall_Bearing = 1.0
        S1.S(iaux).F_gWall_Sliding = 1.0
        S1.S(iaux).F_gBackFill_Bearing = 1.0
        S1.S(iaux).F_gBackFill_Sliding = 1.0

        ' S1.PileR_AASHTO is filled once, between the service case and the crane cases. It is a
        ' different field from the three S1.PileR entries prepared at the top.
        Call SetUpCanadian_NBCC_PileResistanceFactors_2005(S1.PileR_AASHTO)
        '-----------------------------------------------------------------------------------------------
        'AASHTO definitions... - CASE 1-CRANES
        '-----------------------------------------------------------------------------------------------
        iaux = 1
        ' Case 1 is the only crane case with F_LP 1.0 and F_LPfavor 0.9. Cases 2 and 3 use 1.35
        ' and 1.0 for these two fields.
        S1.S(iaux).Name = "1-Cranes"
        S1.S(iaux).Description = "LRFD Cranes"
        S1.S(iaux).F_C = 1.0
        S1.S(iaux).F_Fr = 1.0
        S1.S(iaux).F_Su = 1.0
        ' F_EQ is 0 in crane cases 1 to 3, and 1.0 in cases 4 to 6 and in the service case.
        S1.S(iaux).F_EQ = 0
        S1.S(iaux).F_LP = 1.0
        S1.S(iaux).F_LV = 1.75
        ' F_ANCH_P is 1.11 in all six crane cases, against 1.0 in the service case.
        S1.S(iaux).F_ANCH_P = 1.11
        S1.S(iaux).F_ANCH_T = 1.0

        S1.S(iaux).F_Wall = 1.0
        S1.S(iaux).F_gDSTAB = 1.0
        S1.S(iaux).F_gSTAB = 1.0
        ' F_RES is 1.33 in cases 1 to 3 and drops back to 1.0 in cases 4 to 6.
        S1.S(iaux).F_RES = 1.33
        S1.S(iaux).F_WaterDR = 1.0
        S1.S(iaux).F_WaterRES = 1.0
        S1.S(iaux).F_HYDgDST = 1.0
        S1.S(iaux).F_HYDgSTAB = 1.0
        ' F_DriveEarth is 1.35 in every crane case, compared with 1.0 for service.
        S1.S(iaux).F_DriveEarth = 1.35
        S1.S(iaux).UseGlobalMultiplierInParatie = False
        S1.S(iaux).F_LPfavor = 0.9
        ' F_LVfavor is 0 in every crane case, against 1.0 in the service case.
        S1.S(iaux).F_LVfavor = 0
        S1.S(iaux).UseWallFS = False
        S1.S(iaux).AllowFSgeoUSER = True
        S1.S(iaux).IsService = False

        S1.S(iaux).F_Qskin = 1.0
        S1.S(iaux).F_QskinNails = 1.54
        ' 1/0.72 = 1.3889, which rounds to two decimals as 1.39. The same value appears in all six
        ' crane cases.
        S1.S(iaux).F_QskinNailsTests = Math.Round(1.0 / 0.72, 2)
        S1.S(iaux).F_CnailM = 1.0
        S1.S(iaux).F_FrNailM = 1.0
        S1.S(iaux).F_SuNailM = 1.0
        S1.S(iaux).F_PL = 1.0
        S1.S(iaux).F_EksB = 1.0
        S1.S(iaux).RcombPiles = 0
        S1.S(iaux).RcombHelical = 2

        S1.S(iaux).F_Slope = 1.0
        ' F_Bearing is 1.818 in all six crane cases and 1.0 in the service case.
        S1.S(iaux).F_Bearing = 1.818
        S1.S(iaux).F_Sliding = 1.0
        S1.S(iaux).UseOnlyInSlope = False
        S1.S(iaux).UseInSlope = False
        S1.S(iaux).UseFS_STR_Nails = False
        S1.S(iaux).FS_STR_NAILS = 1.0
        ' Unlike the service case, both custom driving factors are switched on here, and the same
        ' pair (1.5, 1.35) repeats in cases 2 to 6.
        S1.S(iaux).UseCustomFS_DriveActive = True
        S1.S(iaux).FS_DriveActive = 1.5
        S1.S(iaux).UseCustomFS_DriveAtRest = True
        S1.S(iaux).FS_DriveAtRest = 1.35
        S1.S(iaux).LinkCaseToSpecificSlopeCase = False
        S1.S(iaux).SlopeLinkCase = 0

        ' With the flag set to False, the -1.0 entries sit unused next to a general minimum of
        ' 1.0. This pattern is identical in cases 1 to 6.
        S1.S(iaux).HasFSslopeRequirements = False
        S1.S(iaux).FS_SlopeMinRequired_0General = 1.0
        S1.S(iaux).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(iaux).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(iaux).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(iaux).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(iaux).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(iaux).DivideRatEnd = False
        'Soil Nailing .......
        S1.S(iaux).FS_STR_SoilNailFacing = 1.35
        S1.S(iaux).UseFS_STR_SoinNailFacing = True
        'Soil Nailing Permanent.......
        S1.S(iaux).FS_STR_SoilNailFacingPermanent = 1.5
        'Reinf.....                                  
        S1.S(iaux).UseSoilReinf_FS = True
        If S1.S(iaux).UseSoilReinf_FS = False Then
            S1.S(iaux).FS_SteelStrip_Static = 1.0
            S1.S(iaux).FS_SteelStrip_Eq = 1.0
            S1.S(iaux).FS_SteelGrid_Static = 1.0
            S1.S(iaux).FS_SteelGrid_Eq = 1.0
            S1.S(iaux).FS_Geosynthetics_Static = 1.0
            S1.S(iaux).FS_Geosynthetics_Eq = 1.0
        Else
            S1.S(iaux).FS_SteelStrip_Static = Math.Round(1.0 / 1.33, 2)
            S1.S(iaux).FS_SteelStrip_Eq = 1.0
            S1.S(iaux).FS_SteelGrid_Static = Math.Round(1.0 / 1.54, 2)
            S1.S(iaux).FS_SteelGrid_Eq = Math.Round(1.0 / 1.18, 2)
            S1.S(iaux).FS_Geosynthetics_Static = Math.Round(1.0 / 1.11, 2)
            S1.S(iaux).FS_Geosynthetics_Eq = Math.Round(1.0 / 0.83, 2)
        End If

        ' The crane cases switch the gravity-wall factors on with the same four values in each
        ' case, so changing one case means changing all six if they are to stay alike.
        S1.S(iaux).UseCustomGravityWallFactors = True
        S1.S(iaux).F_gWall_Bearing = 1.25
        S1.S(iaux).F_gWall_Sliding = 0.90
        S1.S(iaux).F_gBackFill_Bearing = 1.35
        S1.S(iaux).F_gBackFill_Sliding = 1.00

        ' SetCanadianCaseFactors runs after every field above is written, so any field it assigns
        ' replaces the value set in this block. Each crane case passes its own constant,
        ' CANADIAN_CASE_1_CRANE through CANADIAN_CASE_6_CRANE, in turn.
        Call SetCanadianCaseFactors(S1.S(iaux), CANADIAN_CASE_1_CRANE)

        '-----------------------------------------------------------------------------------------------
        'AASHTO definitions... - CASE 2-CRANES
        '-----------------------------------------------------------------------------------------------
        iaux = 2
        ' Apart from name and description, case 2 differs from case 1 only in F_LP (1.35 instead
        ' of 1.0) and F_LPfavor (1.0 instead of 0.9).
        S1.S(iaux).Name = "2-Cranes"
        S1.S(iaux).Description = "LRFD cranes"
        S1.S(iaux).F_C = 1.0
        S1.S(iaux).F_Fr = 1.0
        S1.S(iaux).F_Su = 1.0
        S1.S(iaux).F_EQ = 0
        S1.S(iaux).F_LP = 1.35
        S1.S(iaux).F_LV = 1.75
        S1.S(iaux).F_ANCH_P = 1.11
        S1.S(iaux).F_ANCH_T = 1.0

        S1.S(iaux).F_Wall = 1.0
        S1.S(iaux).F_gDSTAB = 1.0
        S1.S(iaux).F_gSTAB = 1.0
        S1.S(iaux).F_RES = 1.33
        S1.S(iaux).F_WaterDR = 1.0
        S1.S(iaux).F_WaterRES = 1.0
        S1.S(iaux).F_HYDgDST = 1.0
        S1.S(iaux).F_HYDgSTAB = 1.0
        S1.S(iaux).F_DriveEarth = 1.35
        S1.S(iaux).UseGlobalMultiplierInParatie = False
        S1.S(iaux).F_LPfavor = 1.0
        S1.S(iaux).F_LVfavor = 0
        S1.S(iaux).UseWallFS = False
        S1.S(iaux).AllowFSgeoUSER = True
        S1.S(iaux).IsService = False

        S1.S(iaux).F_Qskin = 1.0
        S1.S(iaux).F_QskinNails = 1.54
        S1.S(iaux).F_QskinNailsTests = Math.Round(1.0 / 0.72, 2)
        S1.S(iaux).F_CnailM = 1.0
        S1.S(iaux).F_FrNailM = 1.0
        S1.S(iaux).F_SuNailM = 1.0
        S1.S(iaux).F_PL = 1.0
        S1.S(iaux).F_EksB = 1.0
        S1.S(iaux).RcombPiles = 0
        S1.S(iaux).RcombHelical = 2

        S1.S(iaux).F_Slope = 1.0
        S1.S(iaux).F_Bearing = 1.818
        S1.S(iaux).F_Sliding = 1.0
        S1.S(iaux).UseOnlyInSlope = False
        S1.S(iaux).UseInSlope = False
        S1.S(iaux).UseFS_STR_Nails = False
        S1.S(iaux).FS_STR_NAILS = 1.0
        S1.S(iaux).UseCustomFS_DriveActive = True
        S1.S(iaux).FS_DriveActive = 1.5
        S1.S(iaux).UseCustomFS_DriveAtRest = True
        S1.S(iaux).FS_DriveAtRest = 1.35
        S1.S(iaux).LinkCaseToSpecificSlopeCase = False
        S1.S(iaux).SlopeLinkCase = 0

        S1.S(iaux).HasFSslopeRequirements = False
        S1.S(iaux).FS_SlopeMinRequired_0General = 1.0
        S1.S(iaux).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(iaux).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(iaux).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(iaux).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(iaux).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(iaux).DivideRatEnd = False
        'Soil Nailing .......
        S1.S(iaux).FS_STR_SoilNailFacing = 1.35
        S1.S(iaux).UseFS_STR_SoinNailFacing = True
        'Soil Nailing Permanent.......
        S1.S(iaux).FS_STR_SoilNailFacingPermanent = 1.5
        'Reinf.....                                  
        S1.S(iaux).UseSoilReinf_FS = True
        If S1.S(iaux).UseSoilReinf_FS = False Then
            S1.S(iaux).FS_SteelStrip_Static = 1.0
            S1.S(iaux).FS_SteelStrip_Eq = 1.0
            S1.S(iaux).FS_SteelGrid_Static = 1.0
            S1.S(iaux).FS_SteelGrid_Eq = 1.0
            S1.S(iaux).FS_Geosynthetics_Static = 1.0
            S1.S(iaux).FS_Geosynthetics_Eq = 1.0
        Else
            S1.S(iaux).FS_SteelStrip_Static = Math.Round(1.0 / 1.33, 2)
            S1.S(iaux).FS_SteelStrip_Eq = 1.0
            S1.S(iaux).FS_SteelGrid_Static = Math.Round(1.0 / 1.54, 2)
            S1.S(iaux).FS_SteelGrid_Eq = Math.Round(1.0 / 1.18, 2)
            S1.S(iaux).FS_Geosynthetics_Static = Math.Round(1.0 / 1.11, 2)
            S1.S(iaux).FS_Geosynthetics_Eq = Math.Round(1.0 / 0.83, 2)
        End If

        S1.S(iaux).UseCustomGravityWallFactors = True
        S1.S(iaux).F_gWall_Bearing = 1.25
        S1.S(iaux).F_gWall_Sliding = 0.90
        S1.S(iaux).F_gBackFill_Bearing = 1.35
        S1.S(iaux).F_gBackFill_Sliding = 1.00

        ' Each case must call its helper after its own block and before iaux moves on, since the
        ' helper is given S1.S(iaux).
        Call SetCanadianCaseFactors(S1.S(iaux), CANADIAN_CASE_2_CRANE)

        '-----------------------------------------------------------------------------------------------
        'AASHTO definitions... - CASE 3-CRANES
        '-----------------------------------------------------------------------------------------------
        iaux = 3
        ' Case 3 matches case 2 except that F_LV drops from 1.75 to 1.35.
        S1.S(iaux).Name = "3-Cranes"
        S1.S(iaux).Description = "LRFD Cranes"
        S1.S(iaux).F_C = 1.0
        S1.S(iaux).F_Fr = 1.0
        S1.S(iaux).F_Su = 1.0
        S1.S(iaux).F_EQ = 0
        S1.S(iaux).F_LP = 1.35
        S1.S(iaux).F_LV = 1.35
        S1.S(iaux).F_ANCH_P = 1.11
        S1.S(iaux).F_ANCH_T = 1.0

        S1.S(iaux).F_Wall = 1.0
        S1.S(iaux).F_gDSTAB = 1.0
        S1.S(iaux).F_gSTAB = 1.0
        S1.S(iaux).F_RES = 1.33
        S1.S(iaux).F_WaterDR = 1.0
        S1.S(iaux).F_WaterRES = 1.0
        S1.S(iaux).F_HYDgDST = 1.0
        S1.S(iaux).F_HYDgSTAB = 1.0
        S1.S(iaux).F_DriveEarth = 1.35
        S1.S(iaux).UseGlobalMultiplierInParatie = False
        S1.S(iaux).F_LPfavor = 1.0
        S1.S(iaux).F_LVfavor = 0
        S1.S(iaux).UseWallFS = False
        S1.S(iaux).AllowFSgeoUSER = True
        S1.S(iaux).IsService = False

        S1.S(iaux).F_Qskin = 1.0
        S1.S(iaux).F_QskinNails = 1.54
        S1.S(iaux).F_QskinNailsTests = Math.Round(1.0 / 0.72, 2)
        S1.S(iaux).F_CnailM = 1.0
        S1.S(iaux).F_FrNailM = 1.0
        S1.S(iaux).F_SuNailM = 1.0
        S1.S(iaux).F_PL = 1.0
        S1.S(iaux).F_EksB = 1.0
        S1.S(iaux).FS_STR_SoilNailFacing = 1.35
        S1.S(iaux).RcombPiles = 0
        S1.S(iaux).RcombHelical = 2

        S1.S(iaux).F_Slope = 1.0
        S1.S(iaux).F_Bearing = 1.818
        S1.S(iaux).F_Sliding = 1.0
        S1.S(iaux).UseOnlyInSlope = False
        S1.S(iaux).UseInSlope = False
        S1.S(iaux).UseFS_STR_Nails = False
        S1.S(iaux).FS_STR_NAILS = 1.0
        S1.S(iaux).UseCustomFS_DriveActive = True
        S1.S(iaux).FS_DriveActive = 1.5
        S1.S(iaux).UseCustomFS_DriveAtRest = True
        S1.S(iaux).FS_DriveAtRest = 1.35
        S1.S(iaux).LinkCaseToSpecificSlopeCase = False
        S1.S(iaux).SlopeLinkCase = 0

        S1.S(iaux).HasFSslopeRequirements = False
        S1.S(iaux).FS_SlopeMinRequired_0General = 1.0
        S1.S(iaux).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(iaux).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(iaux).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(iaux).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(iaux).FS_SlopeMinRequired_4ExtremeEQK = -1.0

        S1.S(iaux).DivideRatEnd = False
        'Soil Nailing .......
        S1.S(iaux).FS_STR_SoilNailFacing = 1.35
        S1.S(iaux).UseFS_STR_SoinNailFacing = True
        'Soil Nailing Permanent.......
        S1.S(iaux).FS_STR_SoilNailFacingPermanent = 1.5
        'Reinf.....                                  
        S1.S(iaux).UseSoilReinf_FS = True
        If S1.S(iaux).UseSoilReinf_FS = False Then
            S1.S(iaux).FS_SteelStrip_Static = 1.0
            S1.S(iaux).FS_SteelStrip_Eq = 1.0
            S1.S(iaux).FS_SteelGrid_Static = 1.0
            S1.S(iaux).FS_SteelGrid_Eq = 1.0
            S1.S(iaux).FS_Geosynthetics_Static = 1.0
            S1.S(iaux).FS_Geosynthetics_Eq = 1.0
        Else
            S1.S(iaux).FS_SteelStrip_Static = Math.Round(1.0 / 1.33, 2)
            S1.S(iaux).FS_SteelStrip_Eq = 1.0
            S1.S(iaux).FS_SteelGrid_Static = Math.Round(1.0 / 1.54, 2)
            S1.S(iaux).FS_SteelGrid_Eq = Math.Round(1.0 / 1.18, 2)
            S1.S(iaux).FS_Geosynthetics_Static = Math.Round(1.0 / 1.11, 2)
            S1.S(iaux).FS_Geosynthetics_Eq = Math.Round(1.0 / 0.83, 2)
        End If


        S1.S(iaux).UseCustomGravityWallFactors = True
        S1.S(iaux).F_gWall_Bearing = 1.25
        S1.S(iaux).F_gWall_Sliding = 0.90
        S1.S(iaux).F_gBackFill_Bearing = 1.35
        S1.S(iaux).F_gBackFill_Sliding = 1.00

        ' This call still sees iaux = 3; the next block sets iaux to 4 directly.
        Call SetCanadianCaseFactors(S1.S(iaux), CANADIAN_CASE_3_CRANE)
        '-----------------------------------------------------------------------------------------------
        'AASHTO definitions... - CASE 4-CRANES
        '-----------------------------------------------------------------------------------------------
        iaux = 4
        ' Cases 4, 5 and 6 share the same factor values: F_EQ 1.0, F_LP 1.35, F_LV 0.5 and F_RES
        ' 1.0. They differ only in name, description and the constant passed to
        ' SetCanadianCaseFactors.
        S1.S(iaux).Name = "4-Cranes"
        S1.S(iaux).Description = "LRFD cranes"
        S1.S(iaux).F_C = 1.0
        S1.S(iaux).F_Fr = 1.0
        S1.S(iaux).F_Su = 1.0
        S1.S(iaux).F_EQ = 1.0
        S1.S(iaux).F_LP = 1.35
        S1.S(iaux).F_LV = 0.5
        S1.S(iaux).F_ANCH_P = 1.11
        S1.S(iaux).F_ANCH_T = 1.0

        S1.S(iaux).F_Wall = 1.0
        S1.S(iaux).F_gDSTAB = 1.0
        S1.S(iaux).F_gSTAB = 1.0
        S1.S(iaux).F_RES = 1.0
        S1.S(iaux).F_WaterDR = 1.0
        S1.S(iaux).F_WaterRES = 1.0
        S1.S(iaux).F_HYDgDST = 1.0
        S1.S(iaux).F_HYDgSTAB = 1.0
        S1.S(iaux).F_DriveEarth = 1.35
        S1.S(iaux).UseGlobalMultiplierInParatie = False
        S1.S(iaux).F_LPfavor = 1.0
        S1.S(iaux).F_LVfavor = 0
        S1.S(iaux).UseWallFS = False
        S1.S(iaux).AllowFSgeoUSER = True
        S1.S(iaux).IsService = False

        S1.S(iaux).F_Qskin = 1.0
        S1.S(iaux).F_QskinNails = 1.54
        S1.S(iaux).F_QskinNailsTests = Math.Round(1.0 / 0.72, 2)
        S1.S(iaux).F_CnailM = 1.0
        S1.S(iaux).F_FrNailM = 1.0
        S1.S(iaux).F_SuNailM = 1.0
        S1.S(iaux).F_PL = 1.0
        S1.S(iaux).F_EksB = 1.0
        S1.S(iaux).RcombPiles = 0
        S1.S(iaux).RcombHelical = 2

        S1.S(iaux).F_Slope = 1.0
        S1.S(iaux).F_Bearing = 1.818
        S1.S(iaux).F_Sliding = 1.0
        S1.S(iaux).UseOnlyInSlope = False
        S1.S(iaux).UseInSlope = False
        S1.S(iaux).UseFS_STR_Nails = False
        S1.S(iaux).FS_STR_NAILS = 1.0
        S1.S(iaux).UseCustomFS_DriveActive = True
        S1.S(iaux).FS_DriveActive = 1.5
        S1.S(iaux).UseCustomFS_DriveAtRest = True
        S1.S(iaux).FS_DriveAtRest = 1.35
        S1.S(iaux).LinkCaseToSpecificSlopeCase = False
        S1.S(iaux).SlopeLinkCase = 0

        S1.S(iaux).HasFSslopeRequirements = False
        S1.S(iaux).FS_SlopeMinRequired_0General = 1.0
        S1.S(iaux).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(iaux).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(iaux).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(iaux).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(iaux).FS_SlopeMinRequired_4ExtremeEQK = -1.0

        S1.S(iaux).DivideRatEnd = False
        'Soil Nailing .......
        S1.S(iaux).FS_STR_SoilNailFacing = 1.35
        S1.S(iaux).UseFS_STR_SoinNailFacing = True
        'Soil Nailing Permanent.......
        S1.S(iaux).FS_STR_SoilNailFacingPermanent = 1.5
        'Reinf.....                                  
        S1.S(iaux).UseSoilReinf_FS = True
        If S1.S(iaux).UseSoilReinf_FS = False Then
            S1.S(iaux).FS_SteelStrip_Static = 1.0
            S1.S(iaux).FS_SteelStrip_Eq = 1.0
            S1.S(iaux).FS_SteelGrid_Static = 1.0
            S1.S(iaux).FS_SteelGrid_Eq = 1.0
            S1.S(iaux).FS_Geosynthetics_Static = 1.0
            S1.S(iaux).FS_Geosynthetics_Eq = 1.0
        Else
            S1.S(iaux).FS_SteelStrip_Static = Math.Round(1.0 / 1.33, 2)
            S1.S(iaux).FS_SteelStrip_Eq = 1.0
            S1.S(iaux).FS_SteelGrid_Static = Math.Round(1.0 / 1.54, 2)
            S1.S(iaux).FS_SteelGrid_Eq = Math.Round(1.0 / 1.18, 2)
            S1.S(iaux).FS_Geosynthetics_Static = Math.Round(1.0 / 1.11, 2)
            S1.S(iaux).FS_Geosynthetics_Eq = Math.Round(1.0 / 0.83, 2)
        End If

        S1.S(iaux).UseCustomGravityWallFactors = True
        S1.S(iaux).F_gWall_Bearing = 1.25
        S1.S(iaux).F_gWall_Sliding = 0.9
        S1.S(iaux).F_gBackFill_Bearing = 1.35
        S1.S(iaux).F_gBackFill_Sliding = 1.00

        ' From here on iaux is advanced rather than assigned, so the next two cases rely on this
        ' block having set iaux to 4.
        Call SetCanadianCaseFactors(S1.S(iaux), CANADIAN_CASE_4_CRANE)

        '-----------------------------------------------------------------------------------------------
        'AASHTO definitions... - CASE 5-CRANES
        '-----------------------------------------------------------------------------------------------
        iaux += 1
        ' This case lands at index 5 only because iaux was 4 before the += 1 on the line above.
        S1.S(iaux).Name = "5-Cranes"
        S1.S(iaux).Description = "LRFD Cranes"
        S1.S(iaux).F_C = 1.0
        S1.S(iaux).F_Fr = 1.0
        S1.S(iaux).F_Su = 1.0
        S1.S(iaux).F_EQ = 1.0
        S1.S(iaux).F_LP = 1.35
        S1.S(iaux).F_LV = 0.5
        S1.S(iaux).F_ANCH_P = 1.11
        S1.S(iaux).F_ANCH_T = 1.0

        S1.S(iaux).F_Wall = 1.0
        S1.S(iaux).F_gDSTAB = 1.0
        S1.S(iaux).F_gSTAB = 1.0
        S1.S(iaux).F_RES = 1.0
        S1.S(iaux).F_WaterDR = 1.0
        S1.S(iaux).F_WaterRES = 1.0
        S1.S(iaux).F_HYDgDST = 1.0
        S1.S(iaux).F_HYDgSTAB = 1.0
        S1.S(iaux).F_DriveEarth = 1.35
        S1.S(iaux).UseGlobalMultiplierInParatie = False
        S1.S(iaux).F_LPfavor = 1.0
        S1.S(iaux).F_LVfavor = 0
        S1.S(iaux).UseWallFS = False
        S1.S(iaux).AllowFSgeoUSER = True
        S1.S(iaux).IsService = False

        S1.S(iaux).F_Qskin = 1.0
        S1.S(iaux).F_QskinNails = 1.54
        S1.S(iaux).F_QskinNailsTests = Math.Round(1.0 / 0.72, 2)
        S1.S(iaux).F_CnailM = 1.0
        S1.S(iaux).F_FrNailM = 1.0
        S1.S(iaux).F_SuNailM = 1.0
        S1.S(iaux).F_PL = 1.0
        S1.S(iaux).F_EksB = 1.0
        S1.S(iaux).RcombPiles = 0
        S1.S(iaux).RcombHelical = 2

        S1.S(iaux).F_Slope = 1.0
        S1.S(iaux).F_Bearing = 1.818
        S1.S(iaux).F_Sliding = 1.0
        S1.S(iaux).UseOnlyInSlope = False
        S1.S(iaux).UseInSlope = False
        S1.S(iaux).UseFS_STR_Nails = False
        S1.S(iaux).FS_STR_NAILS = 1.0
        S1.S(iaux).UseCustomFS_DriveActive = True
        S1.S(iaux).FS_DriveActive = 1.5
        S1.S(iaux).UseCustomFS_DriveAtRest = True
        S1.S(iaux).FS_DriveAtRest = 1.35
        S1.S(iaux).LinkCaseToSpecificSlopeCase = False
        S1.S(iaux).SlopeLinkCase = 0

        S1.S(iaux).HasFSslopeRequirements = False
        S1.S(iaux).FS_SlopeMinRequired_0General = 1.0
        S1.S(iaux).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(iaux).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(iaux).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(iaux).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(iaux).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(iaux).DivideRatEnd = False
        'Soil Nailing .......
        S1.S(iaux).FS_STR_SoilNailFacing = 1.35
        S1.S(iaux).UseFS_STR_SoinNailFacing = True
        'Soil Nailing Permanent.......
        S1.S(iaux).FS_STR_SoilNailFacingPermanent = 1.5
        'Reinf.....                                  
        S1.S(iaux).UseSoilReinf_FS = True
        If S1.S(iaux).UseSoilReinf_FS = False Then
            S1.S(iaux).FS_SteelStrip_Static = 1.0
            S1.S(iaux).FS_SteelStrip_Eq = 1.0
            S1.S(iaux).FS_SteelGrid_Static = 1.0
            S1.S(iaux).FS_SteelGrid_Eq = 1.0
            S1.S(iaux).FS_Geosynthetics_Static = 1.0
            S1.S(iaux).FS_Geosynthetics_Eq = 1.0
        Else
            S1.S(iaux).FS_SteelStrip_Static = Math.Round(1.0 / 1.33, 2)
            S1.S(iaux).FS_SteelStrip_Eq = 1.0
            S1.S(iaux).FS_SteelGrid_Static = Math.Round(1.0 / 1.54, 2)
            S1.S(iaux).FS_SteelGrid_Eq = Math.Round(1.0 / 1.18, 2)
            S1.S(iaux).FS_Geosynthetics_Static = Math.Round(1.0 / 1.11, 2)
            S1.S(iaux).FS_Geosynthetics_Eq = Math.Round(1.0 / 0.83, 2)
        End If

        S1.S(iaux).UseCustomGravityWallFactors = True
        S1.S(iaux).F_gWall_Bearing = 1.25
        S1.S(iaux).F_gWall_Sliding = 0.9
        S1.S(iaux).F_gBackFill_Bearing = 1.35
        S1.S(iaux).F_gBackFill_Sliding = 1.00

        ' Once this call returns, iaux is incremented again for the last case, which lands at
        ' index 6, the top of the array sized at the start.
        Call SetCanadianCaseFactors(S1.S(iaux), CANADIAN_CASE_5_CRANE)
        '-----------------------------------------------------------------------------------------------
        'AASHTO definitions... - CASE 6-CRANES
        '-----------------------------------------------------------------------------------------------
        iaux += 1
        ' Index 6 breaks the naming pattern with "Case 6 (EQ)" instead of "6-Cranes", though its
        ' factors match cases 4 and 5.
        S1.S(iaux).Name = "Case 6 (EQ)"
        S1.S(iaux).Description = "Seismic with crane"
        S1.S(iaux).F_C = 1.0
        S1.S(iaux).F_Fr = 1.0
        S1.S(iaux).F_Su = 1.0
        S1.S(iaux).F_EQ = 1.0
        S1.S(iaux).F_LP = 1.35
        S1.S(iaux).F_LV = 0.5
        S1.S(iaux).F_ANCH_P = 1.11
        S1.S(iaux).F_ANCH_T = 1.0

        S1.S(iaux).F_Wall = 1.0
        S1.S(iaux).F_gDSTAB = 1.0
        S1.S(iaux).F_gSTAB = 1.0
        S1.S(iaux).F_RES = 1.0
        S1.S(iaux).F_WaterDR = 1.0
        S1.S(iaux).F_WaterRES = 1.0
        S1.S(iaux).F_HYDgDST = 1.0
        S1.S(iaux).F_HYDgSTAB = 1.0
        S1.S(iaux).F_DriveEarth = 1.35
        S1.S(iaux).UseGlobalMultiplierInParatie = False
        S1.S(iaux).F_LPfavor = 1.0
        S1.S(iaux).F_LVfavor = 0
        S1.S(iaux).UseWallFS = False
        S1.S(iaux).AllowFSgeoUSER = True
        S1.S(iaux).IsService = False

        S1.S(iaux).F_Qskin = 1.0
        S1.S(iaux).F_QskinNails = 1.54
        S1.S(iaux).F_QskinNailsTests = Math.Round(1.0 / 0.72, 2)
        S1.S(iaux).F_CnailM = 1.0
        S1.S(iaux).F_FrNailM = 1.0
        S1.S(iaux).F_SuNailM = 1.0
        S1.S(iaux).F_PL = 1.0
        S1.S(iaux).F_EksB = 1.0
        S1.S(iaux).RcombPiles = 0
        S1.S(iaux).RcombHelical = 2

        S1.S(iaux).F_Slope = 1.0
        S1.S(iaux).F_Bearing = 1.818
        S1.S(iaux).F_Sliding = 1.0
        S1.S(iaux).UseOnlyInSlope = False
        S1.S(iaux).UseInSlope = False
        S1.S(iaux).UseFS_STR_Nails = False
        S1.S(iaux).FS_STR_NAILS = 1.0
        S1.S(iaux).UseCustomFS_DriveActive = True
        S1.S(iaux).FS_DriveActive = 1.5
        S1.S(iaux).UseCustomFS_DriveAtRest = True
        S1.S(iaux).FS_DriveAtRest = 1.35
        S1.S(iaux).LinkCaseToSpecificSlopeCase = False
        S1.S(iaux).SlopeLinkCase = 0

        S1.S(iaux).HasFSslopeRequirements = False
        S1.S(iaux).FS_SlopeMinRequired_0General = 1.0
        S1.S(iaux).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(iaux).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(iaux).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(iaux).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(iaux).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(iaux).DivideRatEnd = False
        'Soil Nailing .......
        S1.S(iaux).FS_STR_SoilNailFacing = 1.35
        S1.S(iaux).UseFS_STR_SoinNailFacing = True
        'Soil Nailing Permanent.......
        S1.S(iaux).FS_STR_SoilNailFacingPermanent = 1.5
        'Reinf.....                                  
        S1.S(iaux).UseSoilReinf_FS = True
        If S1.S(iaux).UseSoilReinf_FS = False Then
            S1.S(iaux).FS_SteelStrip_Static = 1.0
            S1.S(iaux).FS_SteelStrip_Eq = 1.0
            S1.S(iaux).FS_SteelGrid_Static = 1.0
            S1.S(iaux).FS_SteelGrid_Eq = 1.0
            S1.S(iaux).FS_Geosynthetics_Static = 1.0
            S1.S(iaux).FS_Geosynthetics_Eq = 1.0
        Else
            S1.S(iaux).FS_SteelStrip_Static = Math.Round(1.0 / 1.33, 2)
            S1.S(iaux).FS_SteelStrip_Eq = 1.0
            S1.S(iaux).FS_SteelGrid_Static = Math.Round(1.0 / 1.54, 2)
            S1.S(iaux).FS_SteelGrid_Eq = Math.Round(1.0 / 1.18, 2)
            S1.S(iaux).FS_Geosynthetics_Static = Math.Round(1.0 / 1.11, 2)
            S1.S(iaux).FS_Geosynthetics_Eq = Math.Round(1.0 / 0.83, 2)
        End If

        S1.S(iaux).UseCustomGravityWallFactors = True
        S1.S(iaux).F_gWall_Bearing = 1.25
        S1.S(iaux).F_gWall_Sliding = 0.9
        S1.S(iaux).F_gBackFill_Bearing = 1.35
        S1.S(iaux).F_gBackFill_Sliding = 1.00

        ' This is the last per-case helper call; after it iaux holds 6, which the closing loop
        ' uses as its upper bound.
        Call SetCanadianCaseFactors(S1.S(iaux), CANADIAN_CASE_6_CRANE)

        ' Because iaux ends at 6, this loop covers every case from service to case 6. It runs
        ' after all per-case helpers, so these three values replace anything SetAASHTOcaseFactors
        ' or SetCanadianCaseFactors wrote to the same fields.
        For i = 0 To iaux
            S1.S(i).UseExtendedAASHTOdefinitions = True
            S1.S(i).HasAdditionalPHIforNonRedundantPiles = False
            S1.S(i).PHI_NON_REDUNDANT_PILES = 1.0
        Next


    End Sub


#End Region


End Module
