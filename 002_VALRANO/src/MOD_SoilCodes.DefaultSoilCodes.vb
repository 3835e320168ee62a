Partial Module MOD_SoilCodes

    ''' <summary>
    ''' Fills the built-in table of design codes. Each element of S1 is one code, and each element
    ''' of its S array is one load and resistance combination. Codes 0 to 6 and 8 are written out in
    ''' full here. Every other slot up to CANADIAN_CASE_4_CRANE is handed to its own Set_ routine at
    ''' the end.
    ''' </summary>
    Sub Set_DefaultSoilCodes(ByRef S1() As General_SoilCode)

        ' L1 is only used to call the pile-factor setup methods on each code's PileR array; none
        ' of its own state is read afterwards.
        Dim L1 As New PileResistanceFactors(0)


        ' I1 selects the code and j1 the combination inside it. Both are reassigned before every
        ' block, so a block's target depends only on the assignments just above it.
        Dim I1, j1 As Integer

        ' ReDim without Preserve throws away whatever S1 held, so the caller always gets a fresh
        ' table. The upper bound is the last slot filled at the end. Any named slot constant
        ' larger than CANADIAN_CASE_4_CRANE would throw when it is indexed below.
        ReDim S1(CANADIAN_CASE_4_CRANE)

        'custom (global codes)'Codes Global 0*****************************************************************
        ReDim Preserve S1(0).S(0)
        ' Code 0 is written partly through S1(0) and partly through S1(I1); with I1 = 0 both reach
        ' the same element.
        I1 = 0
        ' j1 stays 0 for the whole of code 0, because the code has a single combination. Every
        ' S1(0).S(j1) and S1(I1).S(j1) write below therefore lands in that one element.
        j1 = 0
        ' The default code has a single service combination in which every factor is 1. Analyses
        ' run with it therefore get unfactored loads and strengths.
        S1(0).Name = "Default"
        ' This code does not take part in the general code-mode selection, so GeneralCodeMode is
        ' left at 0.
        S1(I1).HasGeneralCodeMode = False
        S1(I1).GeneralCodeMode = 0

        ' After ReDim Preserve S1(0).S(0) above, S holds exactly one element. Preserve had nothing
        ' to keep: the ReDim of S1 just before left every code's S array as Nothing, and ReDim
        ' Preserve on a Nothing array simply creates it. S1(0) itself needs no New before its
        ' field is reached.
        S1(0).S(j1).Name = "Service Factors"

        ' The elements are written in place through S1(i).S(j). Copying one to a local variable
        ' and editing the copy would not change the table.
        S1(0).S(j1).F_C = 1
        ' F_C, F_Fr and F_Su are the strength factors that the M2 combinations of codes 1 to 3
        ' raise to 1.25, 1.25 and 1.4. In this service set all three are 1, so strength enters
        ' unchanged whichever way a factor is applied.
        S1(0).S(j1).F_Fr = 1
        S1(0).S(j1).F_Su = 1
        ' F_EQ is 1 here, the value the EC7 codes keep for their EQU cases. Their static
        ' combinations set it to 0 instead.
        S1(0).S(j1).F_EQ = 1
        ' F_LP and F_LV at 1 compare with 1.35 and 1.5 in EC7 Comb. 1. A factor of 1 leaves a
        ' permanent or variable load at its entered value, whether the analysis multiplies or
        ' divides by it.
        S1(0).S(j1).F_LP = 1
        S1(0).S(j1).F_LV = 1
        ' Both anchor factors are 1 here. Most Eurocode cases below use 1.1 and the Italian
        ' ultimate cases use 1.2 for F_ANCH_P. Only the EC7 DA-3 cases, the Italian SLE case and
        ' DIN 1054 GZ2 return both to 1.
        S1(0).S(j1).F_ANCH_P = 1
        S1(0).S(j1).F_ANCH_T = 1
        S1(0).S(j1).F_Wall = 1
        ' F_gDSTAB and F_gSTAB form a pair. The EC7 codes split them to 1.1 and 0.9, while here
        ' and in every Italian combination both remain 1.
        S1(0).S(j1).F_gDSTAB = 1
        S1(0).S(j1).F_gSTAB = 1
        S1(0).S(j1).F_RES = 1
        ' F_WaterDR is the water factor that EC7 Comb. 1 raises to 1.35. F_WaterRES, written next,
        ' is 1 in every combination filled in this routine.
        S1(0).S(j1).F_WaterDR = 1
        S1(0).S(j1).F_WaterRES = 1
        ' The hydraulic pair stays at 1 here. The EC7 cases use 1.35 and 0.9 for it, except the
        ' EC7 2007 EQU case, which lowers F_HYDgDST to 1.
        S1(0).S(j1).F_HYDgDST = 1
        S1(0).S(j1).F_HYDgSTAB = 1
        ' F_DriveEarth at 1 goes with UseGlobalMultiplierInParatie = False on the next line. In
        ' this routine the flag is True only where F_DriveEarth is above 1, with DIN 1054 GZ1B LC3
        ' as the single exception.
        S1(0).S(j1).F_DriveEarth = 1
        ' False here means the earth-pressure factor is not applied as a global multiplier.
        S1(0).S(j1).UseGlobalMultiplierInParatie = False

        ' Favourable loads are also taken at 1, so nothing is reduced in this code.
        S1(0).S(j1).F_LPfavor = 1
        S1(0).S(j1).F_LVfavor = 1


        ' Code 0 is the only code whose combination sets UseWallFS False. Every other combination
        ' in this routine sets it True.
        S1(0).S(j1).UseWallFS = False
        ' AllowFSgeoUSER is True here, as in the EC7 action-factored cases. Paired with UseWallFS
        ' False, this gives a combination of flags that no other entry in this routine has.
        S1(0).S(j1).AllowFSgeoUSER = True
        ' IsService marks the whole combination as a service case rather than an ultimate limit
        ' state.
        S1(0).S(j1).IsService = True

        ' The pull-out factors are written as literal 1s rather than copied from F_Su as in codes
        ' 1 to 4. The copy loop after code 4 starts at code 1, so code 0 must set
        ' F_QskinNailsTests itself, which it does two lines further down.
        S1(0).S(j1).F_Qskin = 1
        S1(0).S(j1).F_QskinNails = 1
        S1(0).S(j1).F_QskinNailsTests = 1

        ' The nail strength factors F_CnailM, F_FrNailM and F_SuNailM are 1, matching the soil
        ' strength factors F_C, F_Fr and F_Su above.
        S1(0).S(j1).F_CnailM = 1
        S1(0).S(j1).F_FrNailM = 1
        S1(0).S(j1).F_SuNailM = 1
        ' F_PL and F_EksB are 1. F_EksB stays 1 in every combination written in this routine,
        ' while F_PL ranges from 1 up to 2 in the XP P 94 sensitive cases.
        S1(0).S(j1).F_PL = 1
        S1(0).S(j1).F_EksB = 1

        ' Code 0 writes the six reinforcement factors directly instead of going through the
        ' UseSoilReinf_FS test that the other codes use. The outcome, all six at 1, is what that
        ' test's else branch produces.
        S1(0).S(j1).FS_SteelStrip_Static = 1
        S1(0).S(j1).FS_SteelStrip_Eq = 1
        S1(0).S(j1).FS_SteelGrid_Static = 1
        S1(0).S(j1).FS_SteelGrid_Eq = 1
        S1(0).S(j1).FS_Geosynthetics_Static = 1
        S1(0).S(j1).FS_Geosynthetics_Eq = 1

        ' PileR gets three entries, indices 0 to 2. Each one is constructed before the setup call,
        ' so the call can write into them.
        ReDim S1(0).PileR(2)
        ' After ReDim PileR(2), GetUpperBound(0) returns 2. The loop therefore runs for i2 = 0, 1
        ' and 2, and each of the three slots gets its own new object before the setup call
        ' receives the array.
        For i2 = 0 To S1(0).PileR.GetUpperBound(0)
            S1(0).PileR(i2) = New PileResistanceFactors(2)
        Next
        ' This code takes its pile resistance factors from the service set, not from the EC7 set
        ' used by codes 1, 2, 3 and 8.
        L1.SetDefaultServiceUSA(S1(0).PileR)
        ' Code 0 is the only code where RcombPiles and RcombHelical differ, 0 and 2. In every
        ' other combination written here the two are equal: 0, 3, 1 or 2 in the EC7-based cases, 3
        ' throughout XP P 94, and 3 or 1 in DIN 1054.
        S1(0).S(j1).RcombPiles = 0
        S1(0).S(j1).RcombHelical = 2


        ' F_Slope, F_Bearing and F_Sliding stay at 1 here. In this routine they rise only in the
        ' DA-2 style cases, to 1.1, 1.4 and 1.1, and, for F_Slope alone, to 1.1 in the XP P 94 220
        ' fundamental cases.
        S1(0).S(j1).F_Slope = 1
        S1(0).S(j1).F_Bearing = 1
        S1(0).S(j1).F_Sliding = 1
        ' UseOnlyInSlope False with UseInSlope True keeps the combination available both in slope
        ' analysis and elsewhere. The slope-only cases later in the routine set both flags True.
        S1(0).S(j1).UseOnlyInSlope = False
        S1(0).S(j1).UseInSlope = True

        S1(0).S(j1).UseFS_STR_Nails = False
        S1(0).S(j1).FS_STR_NAILS = 1


        ' These two lines write the same fields as the pair a few lines up, through I1 = 0 and
        ' with the same values. Either way the combination ends with UseOnlyInSlope False and
        ' UseInSlope True.
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True


        S1(I1).S(j1).UseCustomFS_DriveActive = False
        ' After the ReDim of S1, every field starts at its type default: 0 for numbers and False
        ' for flags. A factor meant to be 1 therefore has to be written, and without this line
        ' FS_DriveActive would be 0 here.
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1

        ' With LinkCaseToSpecificSlopeCase False, the index beside it is set to 0. SlopeLinkCase
        ' names a combination of this code only when the flag is True, as in the Greek and DIN
        ' 1054 sets.
        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        ' Code 0 turns HasFSslopeRequirements off and writes -1 even into the general minimum.
        ' Each EC7 combination instead turns the flag on and writes 1 there.
        S1(I1).S(j1).HasFSslopeRequirements = False
        S1(I1).S(j1).FS_SlopeMinRequired_0General = -1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        ' DivideRatEnd is False here. In this routine only the Greek DA-2* case, the DIN 1054 GZ1B
        ' LC1 to LC3 cases and GZ1C LC1 set it True.
        S1(I1).S(j1).DivideRatEnd = False

        ' The facing factor stays at 1 here and UseFS_STR_SoinNailFacing is False, unlike every
        ' Eurocode-based case below.
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = False
        ' FS_STR_SoilNailFacingPermanent is written as 1 even though the flag above is False. The
        ' value is therefore 1, not the default 0, if the flag is switched on later.
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1

        'Codes Global 1***************************************************************************************
        I1 = 1

        ' EC7 1997 has five combinations, S(0) to S(4). Writing S(5) or higher would throw.
        ReDim Preserve S1(I1).S(4)

        ' Code 1 sizes its S array before any of its own fields are set. Codes 2 and 3 write Name
        ' and the mode first, which makes no difference, because ReDim Preserve on S changes only
        ' that array.
        S1(I1).Name = "EC7, 1997"
        S1(I1).HasGeneralCodeMode = True
        ' All EC7-based codes use general code mode 0. The Italian set below is the only one in
        ' this routine with a different mode.
        S1(I1).GeneralCodeMode = 0

        'DA-1
        j1 = 0
        ' Comb. 1 puts the partial factors on the actions: 1.35 on permanent loads and 1.5 on
        ' variable loads. Soil strength stays at 1.
        S1(I1).S(0).Name = "DA-1, Comb. 1: A1 + M1 + R1"
        ' Comb. 1 is the only combination of code 1 with a Description. The other four leave that
        ' String field at its default, Nothing.
        S1(I1).S(0).Description = "STR case 1 for Eurocode 7, 1997)"

        ' These are the M1 strength factors, all three at 1, so the margin in Comb. 1 comes from
        ' the action factors that follow.
        S1(I1).S(0).F_C = 1
        S1(I1).S(0).F_Fr = 1
        S1(I1).S(0).F_Su = 1
        ' F_EQ is 0 in every static case, so seismic loads are left out. Only the EQU case of this
        ' code sets it to 1.
        S1(I1).S(0).F_EQ = 0
        S1(I1).S(0).F_LP = 1.35
        S1(I1).S(0).F_LV = 1.5
        ' The anchor factors are 1.1 in four of this code's combinations and drop to 1 only in
        ' DA-3.
        S1(I1).S(0).F_ANCH_P = 1.1
        S1(I1).S(0).F_ANCH_T = 1.1
        S1(I1).S(0).F_Wall = 1
        ' Destabilising and stabilising weights are taken at 1.1 and 0.9. For example, 100 kN of
        ' destabilising weight counts as 110 kN and 100 kN of stabilising weight as 90 kN.
        S1(I1).S(0).F_gDSTAB = 1.1
        S1(I1).S(0).F_gSTAB = 0.9
        ' F_RES stays 1 in both DA-1 combinations and in EQU. DA-2 and DA-3 of this code raise it
        ' to 1.4.
        S1(I1).S(0).F_RES = 1
        ' Driving water takes 1.35 in Comb. 1 and DA-2 and is 1 in the other three combinations of
        ' this code, DA-3 included, even though DA-3 also uses 1.35 on permanent loads.
        S1(I1).S(0).F_WaterDR = 1.35
        S1(I1).S(0).F_WaterRES = 1
        ' The hydraulic pair of 1.35 and 0.9 is the same in all five combinations of this code, so
        ' it does not depend on which design approach is selected.
        S1(I1).S(0).F_HYDgDST = 1.35
        S1(I1).S(0).F_HYDgSTAB = 0.9
        ' Earth pressures that drive the wall get the same 1.35 as permanent loads, and the global
        ' multiplier flag below switches that on. In Comb. 2 and DA-3 both drop back to 1 and
        ' False.
        S1(I1).S(0).F_DriveEarth = 1.35
        S1(I1).S(0).UseGlobalMultiplierInParatie = True

        ' Favourable permanent loads keep a factor of 1 in every EC7 combination. Only the XP P 94
        ' cases and the DIN 1054 cases after GZ2 reduce it to 0.9.
        S1(I1).S(0).F_LPfavor = 1
        ' A favourable variable load gets a factor of 0, so it is ignored rather than allowed to
        ' help.
        S1(I1).S(0).F_LVfavor = 0

        ' UseWallFS is True for every combination of this code, as it is for every combination
        ' filled after code 0.
        S1(I1).S(0).UseWallFS = True
        ' AllowFSgeoUSER is True in the action-factored cases (Comb. 1, DA-2) and False where the
        ' soil strength is factored.
        S1(I1).S(0).AllowFSgeoUSER = True
        ' IsService False marks Comb. 1 as an ultimate case. In this routine only code 0 and the
        ' Italian SLE case set IsService True.
        S1(I1).S(0).IsService = False

        ' F_Qskin must be set before F_QskinNails, because the nail factor is copied from it. With
        ' F_Su = 1 both end up at 1.
        S1(I1).S(0).F_Qskin = S1(I1).S(0).F_Su
        S1(I1).S(0).F_QskinNails = S1(I1).S(0).F_Qskin

        ' j1 is still 0, so S(j1) is the same combination as S(0) above.
        S1(I1).S(j1).F_CnailM = 1
        ' The nail strength factors are 1 in Comb. 1, matching the unfactored M1 strengths. The
        ' combinations of this code that factor soil strength also raise these.
        S1(I1).S(j1).F_FrNailM = 1
        S1(I1).S(j1).F_SuNailM = 1
        ' F_PL and F_EksB stay at 1 in Comb. 1. Of this code's combinations, DA-3 raises F_PL to
        ' 1.9 and EQU raises it to 1.1.
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1

        ' Only combination 0 of each EC7 code sets up PileR. The array belongs to the code, not to
        ' a combination, so the other combinations share it.
        ReDim S1(I1).PileR(2)
        ' The loop gives each of the three PileR slots of code 1 a new object. Code 1's entries
        ' are therefore separate from the array built for code 0.
        For i2 = 0 To S1(I1).PileR.GetUpperBound(0)
            S1(I1).PileR(i2) = New PileResistanceFactors(2)
        Next
        ' The single L1 instance is reused for every code. It only receives the setup call, and
        ' the array passed in is the one that gets filled.
        L1.SetDefaultEC7(S1(I1).PileR)
        ' Across the EC7-based codes, RcombPiles and RcombHelical follow one pattern: 0 for Comb.
        ' 1 and EQU, 3 for Comb. 2, 1 for DA-2 and 2 for DA-3.
        S1(I1).S(0).RcombPiles = 0
        S1(I1).S(0).RcombHelical = 0

        ' The slope, bearing and sliding factors are 1 in Comb. 1. In this code only DA-2 raises
        ' them.
        S1(I1).S(0).F_Slope = 1
        S1(I1).S(0).F_Bearing = 1
        S1(I1).S(0).F_Sliding = 1
        S1(I1).S(0).UseOnlyInSlope = False
        S1(I1).S(0).UseInSlope = True

        ' UseFS_STR_Nails stays False and FS_STR_NAILS is 1 in each EC7 combination, so no
        ' structural nail factor applies under this code.
        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1


        ' The custom active and at-rest driving factors are off, with values of 1, in every
        ' combination of this code.
        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        ' Comb. 1 does its own slope check, so the link flag is False and SlopeLinkCase is 0.
        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        ' Eurocode combinations require a general minimum slope factor of 1. The specific
        ' situations stay at -1 unless a code gives its own values, as the Italian slope case and
        ' the Greek cases do.
        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1


        ' DivideRatEnd stays False in all combinations of both EC7 1997 and EC7 2007.
        S1(I1).S(j1).DivideRatEnd = False
        ' The nail facing gets 1.35 for the temporary case and 1.5 for the permanent one, and the
        ' flag below turns both on.
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        ' The flag is set to False just before the test, so the else branch runs and all six
        ' reinforcement factors are 1. Setting it True before the test is what would bring in the
        ' 0.75 to 1.2 values.
        S1(I1).S(0).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'DA-2
        j1 = 1
        ' Comb. 2 moves the factoring onto soil strength: 1.25 on cohesion and friction and 1.4 on
        ' undrained strength. Permanent loads drop to 1 and variable loads to 1.3.
        S1(I1).S(j1).Name = "DA-1, Comb. 2: A2 + M2 + R1"

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        S1(I1).S(j1).F_EQ = 0
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1.3
        ' The anchor factors stay at 1.1 even though permanent loads drop to 1. In this code the
        ' anchor factor therefore does not follow F_LP.
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        ' F_gDSTAB 1.1 and F_gSTAB 0.9 are identical in all five combinations of this code.
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1
        ' Water and driving earth pressure are not factored here, because the safety margin
        ' already comes from the reduced strengths.
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 1
        ' Favourable variable loads get 0 in every combination of this code, Comb. 2 included,
        ' even though F_LV itself drops to 1.3 here.
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' F_Qskin is set directly to 1.4, the same value as F_Su, and F_QskinNails copies it
        ' below. The order matters because the copy reads the value current at that moment.
        S1(I1).S(j1).F_Qskin = 1.4
        ' Nail pull-out factors are raised together with the soil strength factors: 1.35 friction,
        ' 1.7 cohesion, 1.4 undrained.
        S1(I1).S(j1).F_FrNailM = 1.35
        S1(I1).S(j1).F_CnailM = 1.7
        S1(I1).S(j1).F_SuNailM = 1.4
        ' F_PL stays 1 in Comb. 2. DA-3 of this code, with the same three nail strength factors,
        ' sets it to 1.9.
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1
        ' Trace: F_Qskin was set to 1.4 above, so F_QskinNails becomes 1.4 here. The copy loop
        ' after code 4 later gives F_QskinNailsTests the same 1.4.
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        ' RcombPiles and RcombHelical are 3 in Comb. 2. Every A2 + M2 combination of the EC7-based
        ' codes in this routine uses that value.
        S1(I1).S(j1).RcombPiles = 3
        S1(I1).S(j1).RcombHelical = 3

        ' The slope, bearing and sliding factors stay at 1. The margin of Comb. 2 is carried by
        ' F_C, F_Fr and F_Su instead.
        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1

        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        ' The slope requirements repeat those of Comb. 1: flag on, general minimum 1, and the five
        ' specific situations at -1.
        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1


        ' The facing factors of 1.35 and 1.5, with the flag on, are the same in all five
        ' combinations of this code.
        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        ' Here the flag is written and tested through the same S(j1), with j1 = 1. The test sees
        ' False, and the else branch sets all six factors to 1.
        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If


        'DA-2*
        j1 = 2
        ' DA-2 keeps the Comb. 1 load factors and puts the margin on resistance instead: 1.4 on
        ' passive resistance and bearing, and 1.1 on slope and sliding.
        S1(I1).S(j1).Name = "DA-2: A1 + M1 + R2"

        ' The M1 set returns: strengths are 1 in DA-2, so its margin sits on resistance and on the
        ' A1 load factors.
        S1(I1).S(j1).F_C = 1
        S1(I1).S(j1).F_Fr = 1
        S1(I1).S(j1).F_Su = 1
        S1(I1).S(j1).F_EQ = 0
        S1(I1).S(j1).F_LP = 1.35
        S1(I1).S(j1).F_LV = 1.5
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1.4
        ' Driving water takes 1.35 as in Comb. 1, while resisting water stays at 1.
        S1(I1).S(j1).F_WaterDR = 1.35
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1.35
        ' Like Comb. 1, this case factors the driving earth pressure by 1.35 and applies it as a
        ' global multiplier.
        S1(I1).S(j1).UseGlobalMultiplierInParatie = True

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        ' AllowFSgeoUSER True goes with the unfactored M1 strengths. Each combination of this code
        ' with F_C above 1 sets it False.
        S1(I1).S(j1).AllowFSgeoUSER = True
        S1(I1).S(j1).IsService = False

        ' Trace: F_Su is 1 in DA-2, so F_Qskin and F_QskinNails come out at 1. The copy loop later
        ' makes F_QskinNailsTests 1 as well.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        ' DA-2 uses 1 for both Rcomb values. The Greek DA-2* case and the DIN 1054 ultimate cases
        ' use the same 1.
        S1(I1).S(j1).RcombPiles = 1
        S1(I1).S(j1).RcombHelical = 1

        S1(I1).S(j1).F_Slope = 1.1
        S1(I1).S(j1).F_Bearing = 1.4
        S1(I1).S(j1).F_Sliding = 1.1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        ' The nail strength factors and F_PL are 1 in DA-2, matching the M1 strength set.
        S1(I1).S(j1).F_FrNailM = 1
        S1(I1).S(j1).F_CnailM = 1
        S1(I1).S(j1).F_SuNailM = 1
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1
        ' F_Qskin has not changed since the copy a few lines up, so this assignment writes the
        ' same 1 again.
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        ' As in the other combinations, the flag is cleared just before it is tested, so only the
        ' else branch takes effect.
        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'DA-3
        j1 = 3
        ' DA-3 factors both loads and soil strength, but anchors drop to 1. F_PL is raised to 1.9
        ' together with the nail strength factors.
        S1(I1).S(j1).Name = "DA-3: (A1* or A1+) + M2 + R3"

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        S1(I1).S(j1).F_EQ = 0
        ' DA-3 pairs the A1 load factors, 1.35 and 1.5, with the M2 strength factors 1.25, 1.25
        ' and 1.4.
        S1(I1).S(j1).F_LP = 1.35
        S1(I1).S(j1).F_LV = 1.5
        S1(I1).S(j1).F_ANCH_P = 1
        S1(I1).S(j1).F_ANCH_T = 1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        ' F_RES is 1.4 in this code's DA-3. The DA-3 of EC7 2007 sets it to 1, so the two codes
        ' differ here.
        S1(I1).S(j1).F_RES = 1.4
        ' Driving water is 1 in DA-3. Driving earth is also 1 a few lines down and the global
        ' multiplier is off, as in Comb. 2.
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' Trace: F_Su is 1.4, so F_Qskin and F_QskinNails become 1.4, as in Comb. 2.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        ' DA-3 uses 2 for both Rcomb values, the same as the DA-3 of EC7 2007.
        S1(I1).S(j1).RcombPiles = 2
        S1(I1).S(j1).RcombHelical = 2

        ' The slope, bearing and sliding factors stay at 1. Unlike DA-2, DA-3 does not raise them.
        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        ' The nail strength factors equal those of Comb. 2 in this code: 1.35, 1.7 and 1.4.
        S1(I1).S(j1).F_FrNailM = 1.35
        S1(I1).S(j1).F_CnailM = 1.7
        S1(I1).S(j1).F_SuNailM = 1.4
        S1(I1).S(j1).F_PL = 1.9
        S1(I1).S(j1).F_EksB = 1
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1

        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'Earthquake
        j1 = 4
        ' EQU is the only combination of this code with F_EQ = 1, so it is the one that carries
        ' seismic loading. Soil strengths take the M2 values.
        S1(I1).S(j1).Name = "EQU: M2 + R1"

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        S1(I1).S(j1).F_EQ = 1
        ' Loads take the A2 values, 1 on permanent and 1.3 on variable loads, as in Comb. 2. EC7
        ' 2007 lowers the variable factor in its EQU case to 1.
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1.3
        ' The anchor factors stay at 1.1 in the seismic case.
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        ' F_RES, driving water and driving earth are all 1 here, and the global multiplier is off.
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' Trace: F_Su is 1.4, so F_Qskin and F_QskinNails are 1.4 in the seismic case too.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        ' EQU shares the Rcomb value 0 with Comb. 1.
        S1(I1).S(j1).RcombPiles = 0
        S1(I1).S(j1).RcombHelical = 0

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        ' Seismic nail factors are lower than the static M2 ones: 1.1, 1.4 and 1.2 against 1.35,
        ' 1.7 and 1.4.
        S1(I1).S(j1).F_FrNailM = 1.1
        S1(I1).S(j1).F_CnailM = 1.4
        S1(I1).S(j1).F_SuNailM = 1.2
        ' F_PL is 1.1 here, between the 1 of Comb. 2 and the 1.9 of DA-3. EC7 2007 sets it to 1 in
        ' its EQU case.
        S1(I1).S(j1).F_PL = 1.1
        S1(I1).S(j1).F_EksB = 1
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1

        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        ' The general slope minimum stays at 1 even in the seismic case, and no situation-specific
        ' minimum is set.
        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If


        'Codes Global 2*****************************************************************************************
        I1 = 2

        ' EC7 2007 has the same five slots as EC7 1997. The notable differences are the nail
        ' factors in Comb. 2 and DA-3 (cohesion 1.6, undrained 1.45) and the seismic variable-load
        ' factor of 1.
        S1(I1).Name = "EC7, 2007"
        ' HasGeneralCodeMode True with mode 0 puts EC7 2007 in the same general mode as EC7 1997,
        ' the Greek set, XP P 94 and BSEN 1997-1.
        S1(I1).HasGeneralCodeMode = True
        S1(I1).GeneralCodeMode = 0
        ' ReDim Preserve comes after Name and the mode flags here. It resizes only S, so those
        ' code-level fields keep the values just written.
        ReDim Preserve S1(I1).S(4)

        'DA-1
        j1 = 0
        S1(I1).S(j1).Name = "DA-1, Comb. 1: A1 + M1 + R1"
        ' Unlike EC7 1997, every combination of this code gets a Description.
        S1(I1).S(j1).Description = "STR combination 1 for Eurocode 7"

        S1(I1).S(j1).F_C = 1
        S1(I1).S(j1).F_Fr = 1
        S1(I1).S(j1).F_Su = 1
        S1(I1).S(j1).F_EQ = 0
        S1(I1).S(j1).F_LP = 1.35
        S1(I1).S(j1).F_LV = 1.5
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1.35
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        ' Comb. 1 of 2007 matches Comb. 1 of 1997 factor for factor, including driving earth at
        ' 1.35 with the global multiplier on.
        S1(I1).S(j1).F_DriveEarth = 1.35
        S1(I1).S(j1).UseGlobalMultiplierInParatie = True

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = True
        S1(I1).S(j1).IsService = False

        ' F_Su is 1, so F_Qskin and F_QskinNails both come out at 1.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin


        ' ReDim creates a new PileR array for this code, so the entries set for earlier codes are
        ' not shared with it.
        ReDim S1(I1).PileR(2)
        ' The pattern is the same three-slot one as in code 1: GetUpperBound(0) is 2, so three new
        ' objects are created before the EC7 setup call fills them.
        For i2 = 0 To S1(I1).PileR.GetUpperBound(0)
            S1(I1).PileR(i2) = New PileResistanceFactors(2)
        Next
        L1.SetDefaultEC7(S1(I1).PileR)
        S1(I1).S(j1).RcombPiles = 0
        S1(I1).S(j1).RcombHelical = 0

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        ' Comb. 1 of 2007 writes the nail factors after the slope flags, where 1997 writes them
        ' before. The order has no effect, because none of these lines reads another field.
        S1(I1).S(j1).F_FrNailM = 1
        S1(I1).S(j1).F_CnailM = 1
        S1(I1).S(j1).F_SuNailM = 1
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1
        ' F_QskinNails was already copied from F_Qskin above, and F_Qskin has not changed, so this
        ' line writes the same 1.
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1

        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5
        ' The reinforcement flag is cleared and tested through S(j1) here, with the same result as
        ' in code 1: all six factors at 1.
        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'DA-2
        j1 = 1
        S1(I1).S(j1).Name = "DA-1, Comb. 2: A2 + M2 + R1"
        S1(I1).S(j1).Description = "STR combination 2 for Eurocode 7"

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        S1(I1).S(j1).F_EQ = 0
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1.3
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        ' AllowFSgeoUSER False goes with the factored M2 strengths, as in Comb. 2 of EC7 1997.
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' Here F_Qskin copies F_Su (1.4) instead of being set as a literal, which gives the same
        ' result as the 1997 entry.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        ' Trace: F_Qskin was copied from F_Su as 1.4, so F_QskinNails is 1.4. The loop after code
        ' 4 later copies 1.4 into F_QskinNailsTests.
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).RcombPiles = 3
        S1(I1).S(j1).RcombHelical = 3

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        ' Comb. 2 in 2007 uses 1.6 on nail cohesion and 1.45 on undrained strength, with F_PL at
        ' 1.9.
        S1(I1).S(j1).F_FrNailM = 1.35
        S1(I1).S(j1).F_CnailM = 1.6
        S1(I1).S(j1).F_SuNailM = 1.45
        S1(I1).S(j1).F_PL = 1.9
        S1(I1).S(j1).F_EksB = 1
        ' F_Qskin is still 1.4, so this second copy leaves F_QskinNails at 1.4.
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'DA-2
        j1 = 2

        S1(I1).S(j1).Name = "DA-2: A1 + M1 + R2"
        S1(I1).S(j1).Description = "GEO failure state for design approach 2 according to Eurocode 7"

        S1(I1).S(j1).F_C = 1
        S1(I1).S(j1).F_Fr = 1
        S1(I1).S(j1).F_Su = 1
        ' DA-2 of 2007 matches DA-2 of 1997: unfactored strengths, A1 loads and F_RES at 1.4.
        S1(I1).S(j1).F_EQ = 0
        S1(I1).S(j1).F_LP = 1.35
        S1(I1).S(j1).F_LV = 1.5
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1.4
        S1(I1).S(j1).F_WaterDR = 1.35
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1.35
        S1(I1).S(j1).UseGlobalMultiplierInParatie = True

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = True
        S1(I1).S(j1).IsService = False

        ' Trace: F_Su is 1, so F_Qskin, F_QskinNails and, through the later loop,
        ' F_QskinNailsTests are all 1.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).RcombPiles = 1
        S1(I1).S(j1).RcombHelical = 1

        ' Slope, bearing and sliding take 1.1, 1.4 and 1.1 only in the DA-2 style cases. These are
        ' the combinations whose names carry R2.
        S1(I1).S(j1).F_Slope = 1.1
        S1(I1).S(j1).F_Bearing = 1.4
        S1(I1).S(j1).F_Sliding = 1.1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).F_FrNailM = 1
        S1(I1).S(j1).F_CnailM = 1
        S1(I1).S(j1).F_SuNailM = 1
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1

        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5


        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'DA-3
        j1 = 3
        ' DA-3 here uses 1.35 and 1.5 on loads with 1 on resistance. Anchors are not factored.
        S1(I1).S(j1).Name = "DA-3: (A1* or A2+) + M2 + R3"
        S1(I1).S(j1).Description = "Design approach 3 according to Eurocode 7, typically used for global stability analysis."

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        S1(I1).S(j1).F_EQ = 0
        S1(I1).S(j1).F_LP = 1.35
        S1(I1).S(j1).F_LV = 1.5
        ' The anchor factors are 1 in this DA-3, as in the DA-3 of EC7 1997.
        S1(I1).S(j1).F_ANCH_P = 1
        S1(I1).S(j1).F_ANCH_T = 1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        ' F_RES is 1 in this DA-3, against 1.4 in the DA-3 of EC7 1997. Apart from names and
        ' descriptions, the two DA-3 entries differ only in F_RES, F_CnailM and F_SuNailM.
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' Trace: F_Su is 1.4, so F_Qskin and F_QskinNails become 1.4.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).RcombPiles = 2
        S1(I1).S(j1).RcombHelical = 2

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        ' The DA-3 nail factors 1.35, 1.6 and 1.45, with F_PL at 1.9, repeat Comb. 2 of this code.
        S1(I1).S(j1).F_FrNailM = 1.35
        S1(I1).S(j1).F_CnailM = 1.6
        S1(I1).S(j1).F_SuNailM = 1.45
        S1(I1).S(j1).F_PL = 1.9
        S1(I1).S(j1).F_EksB = 1
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1

        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If




        'Earthquake
        j1 = 4
        ' In the 2007 seismic case F_LV and F_HYDgDST are both 1, so neither variable loads nor
        ' hydraulic heave are increased.
        S1(I1).S(j1).Name = "EQU: M2 + R1"
        S1(I1).S(j1).Description = "Design approach for seismic conditions or other extreme cases from Eurocode 8."

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1
        ' The anchor factors stay at 1.1 in the seismic case, as in EC7 1997.
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1
        ' F_HYDgSTAB keeps 0.9 while F_HYDgDST is 1, so only the stabilising side of the hydraulic
        ' pair differs from 1 here.
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' Trace: F_Su is 1.4, so F_Qskin and F_QskinNails are 1.4.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).RcombPiles = 0
        S1(I1).S(j1).RcombHelical = 0

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).F_FrNailM = 1.1
        S1(I1).S(j1).F_CnailM = 1.4
        S1(I1).S(j1).F_SuNailM = 1.2
        ' F_PL is 1 here, where the EQU case of EC7 1997 uses 1.1. The three nail strength
        ' factors, 1.1, 1.4 and 1.2, are the same in both codes.
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1

        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5
        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'Codes Global 3*****************************************************************************************
        I1 = 3

        ' The Italian set has seven combinations, S(0) to S(6), and uses general code mode 3. They
        ' are filled in the order 0 to 4, then 6, then 5; every slot is written once.
        S1(I1).Name = "DM08_ITA"
        S1(I1).HasGeneralCodeMode = True
        S1(I1).GeneralCodeMode = 3
        ReDim Preserve S1(I1).S(6)

        'Comb1
        j1 = 0
        S1(I1).S(j1).Name = "Comb. 1: A1+M1+R1"
        S1(I1).S(j1).Description = "Italian adaptation for EC7 combination 1 (STR)"

        S1(I1).S(j1).F_C = 1
        S1(I1).S(j1).F_Fr = 1
        S1(I1).S(j1).F_Su = 1
        S1(I1).S(j1).F_EQ = 0
        ' The Italian factors use 1.3 where EC7 uses 1.35, take prestressed anchors at 1.2, and
        ' leave destabilising and stabilising weights at 1.
        S1(I1).S(j1).F_LP = 1.3
        ' Variable loads keep 1.5 as in EC7, so in Comb. 1 only the permanent-side factors change
        ' to 1.3.
        S1(I1).S(j1).F_LV = 1.5
        S1(I1).S(j1).F_ANCH_P = 1.2
        ' F_ANCH_T stays at 1.1, so the two anchor factors differ, 1.2 and 1.1, in every Italian
        ' ultimate case.
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1
        S1(I1).S(j1).F_gSTAB = 1
        S1(I1).S(j1).F_RES = 1
        ' Driving water, F_HYDgDST and driving earth all use 1.3 in this combination. They take
        ' the place of the 1.35 used for them in EC7 Comb. 1.
        S1(I1).S(j1).F_WaterDR = 1.3
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.3
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1.3
        S1(I1).S(j1).UseGlobalMultiplierInParatie = True

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = True
        S1(I1).S(j1).IsService = False

        ' Trace: F_Su is 1, so F_Qskin and F_QskinNails are 1.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        ' PileR for this code is rebuilt three times, in combinations 0, 6 and 5. Each ReDim
        ' replaces the previous array with fresh objects, and the call after the last one decides
        ' the final values.
        ReDim S1(I1).PileR(2)
        For i2 = 0 To S1(I1).PileR.GetUpperBound(0)
            S1(I1).PileR(i2) = New PileResistanceFactors(2)
        Next
        ' This is the first of three EC7 setups of this code's PileR. The array it fills is
        ' dropped when the S(6) block re-creates PileR.
        L1.SetDefaultEC7(S1(I1).PileR)
        S1(I1).S(j1).RcombPiles = 0
        S1(I1).S(j1).RcombHelical = 0

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).F_FrNailM = 1
        S1(I1).S(j1).F_CnailM = 1
        S1(I1).S(j1).F_SuNailM = 1
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1

        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        ' The temporary nail facing factor follows the Italian 1.3 rather than 1.35. The permanent
        ' value stays at 1.5.
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.3
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'Comb2
        j1 = 1
        ' Comb. 2 factors strength as in M2, with variable loads at 1.3 and permanent loads at 1.
        S1(I1).S(j1).Name = "Comb. 2: A2+M2+R1"
        S1(I1).S(j1).Description = "Italian adaptation for Eurocode 7 for GEO state."

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        S1(I1).S(j1).F_EQ = 0
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1.3
        ' The anchors keep 1.2 and 1.1 in Comb. 2, even though permanent loads drop to 1.
        S1(I1).S(j1).F_ANCH_P = 1.2
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        ' The weight pair stays at 1 and 1 in every Italian combination, where EC7 uses 1.1 and
        ' 0.9.
        S1(I1).S(j1).F_gDSTAB = 1
        S1(I1).S(j1).F_gSTAB = 1
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        ' F_HYDgDST 1.3 and F_HYDgSTAB 0.9 are shared by Comb. 1, 2 and 3, EQK - GEO and the slope
        ' case. Only EQK - STR and SLE set both to 1.
        S1(I1).S(j1).F_HYDgDST = 1.3
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' Trace: F_Su is 1.4, so F_Qskin and F_QskinNails are 1.4.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).RcombPiles = 3
        S1(I1).S(j1).RcombHelical = 3

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        ' Italian nail cohesion uses 1.25, the same as soil cohesion, instead of the 1.7 used in
        ' EC7 Comb. 2.
        S1(I1).S(j1).F_FrNailM = 1.25
        S1(I1).S(j1).F_CnailM = 1.25
        S1(I1).S(j1).F_SuNailM = 1.4
        ' F_PL stays 1 in every Italian combination, unlike the 1.9 of EC7 DA-3.
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        ' The slope link stays off with index 0, as it does in every Italian combination.
        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.3
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'Comb3
        j1 = 2
        ' The seismic GEO case keeps the M2 strength factors and sets F_EQ to 1. Loads are not
        ' factored.
        S1(I1).S(j1).Name = "EQK - GEO"
        S1(I1).S(j1).Description = "Italian adaptation for seismic conditions (EC8)"

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1
        S1(I1).S(j1).F_ANCH_P = 1.2
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1
        S1(I1).S(j1).F_gSTAB = 1
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.3
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' Trace: F_Su is 1.4, so both pull-out factors are 1.4 in the seismic GEO case.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).RcombPiles = 0
        S1(I1).S(j1).RcombHelical = 0

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        ' The nail factors repeat those of Comb. 2: 1.25, 1.25 and 1.4.
        S1(I1).S(j1).F_FrNailM = 1.25
        S1(I1).S(j1).F_CnailM = 1.25
        S1(I1).S(j1).F_SuNailM = 1.4
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1

        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.3
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'Comb3
        j1 = 3
        ' This case is for slope stability only (UseOnlyInSlope is True). It is the one Italian
        ' case that requires a minimum slope factor of 1.1 in every situation.
        S1(I1).S(j1).Name = "ITA: SLOPE"

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        ' The slope case has the same load, strength and F_EQ factors as EQK - GEO. Besides the
        ' slope-only flag and the 1.1 minima, it differs in the nail factors, which become 1.1,
        ' 1.4 and 1.2.
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1
        S1(I1).S(j1).F_ANCH_P = 1.2
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1
        S1(I1).S(j1).F_gSTAB = 1
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.3
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' Trace: F_Su is 1.4, so F_Qskin and F_QskinNails are 1.4.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).RcombPiles = 0
        S1(I1).S(j1).RcombHelical = 0

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        ' UseOnlyInSlope and UseInSlope are both True, so the case is offered in the slope
        ' analysis and not in the wall analysis.
        S1(I1).S(j1).UseOnlyInSlope = True
        S1(I1).S(j1).UseInSlope = True


        S1(I1).S(j1).F_FrNailM = 1.1
        S1(I1).S(j1).F_CnailM = 1.4
        S1(I1).S(j1).F_SuNailM = 1.2
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1

        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1.1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = 1.1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = 1.1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = 1.1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = 1.1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.3
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'Comb3
        j1 = 4
        ' The seismic STR case leaves soil strength, loads and water unfactored and keeps only the
        ' anchor factors 1.2 and 1.1.
        S1(I1).S(j1).Name = "EQK - STR"
        S1(I1).S(j1).Description = "Italian adaptation for seismic conditions (EC8)"

        S1(I1).S(j1).F_C = 1
        S1(I1).S(j1).F_Fr = 1
        S1(I1).S(j1).F_Su = 1
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1
        S1(I1).S(j1).F_ANCH_P = 1.2
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1
        S1(I1).S(j1).F_gSTAB = 1
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1
        S1(I1).S(j1).F_HYDgSTAB = 1
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' Trace: F_Su is 1, so both pull-out factors are 1.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).RcombPiles = 0
        S1(I1).S(j1).RcombHelical = 0

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        ' The nail factors are 1, matching the unfactored strengths of EQK - STR.
        S1(I1).S(j1).F_FrNailM = 1
        S1(I1).S(j1).F_CnailM = 1
        S1(I1).S(j1).F_SuNailM = 1
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1

        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.3
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'SLE
        j1 = 6

        ' SLE is the service case: every factor is 1, favourable variable loads count in full, and
        ' IsService is True.
        S1(I1).S(j1).Name = "SLE: (RARA)"
        S1(I1).S(j1).Description = "Italian adaptation for EC7 combination SLE"

        S1(I1).S(j1).F_C = 1
        S1(I1).S(j1).F_Fr = 1
        S1(I1).S(j1).F_Su = 1
        ' F_EQ is 0 in SLE, so seismic loads are not part of the service case.
        S1(I1).S(j1).F_EQ = 0
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1
        ' The anchors return to 1 in SLE, the only Italian case without the 1.2 and 1.1 anchor
        ' factors.
        S1(I1).S(j1).F_ANCH_P = 1
        S1(I1).S(j1).F_ANCH_T = 1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1
        S1(I1).S(j1).F_gSTAB = 1
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1
        S1(I1).S(j1).F_HYDgSTAB = 1
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 1

        ' SLE is the only Italian case with IsService True. Like Comb. 1 and Comb. 3, it also sets
        ' AllowFSgeoUSER True.
        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = True
        S1(I1).S(j1).IsService = True

        ' Trace: F_Su is 1, so F_Qskin and F_QskinNails are 1.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        ' This is the second rebuild of PileR for code 3. The array filled in Comb. 1 is replaced
        ' here, and this one is replaced again in the Comb. 3 block.
        ReDim S1(I1).PileR(2)
        For i2 = 0 To S1(I1).PileR.GetUpperBound(0)
            S1(I1).PileR(i2) = New PileResistanceFactors(2)
        Next
        L1.SetDefaultEC7(S1(I1).PileR)
        S1(I1).S(j1).RcombPiles = 0
        S1(I1).S(j1).RcombHelical = 0

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).F_FrNailM = 1
        S1(I1).S(j1).F_CnailM = 1
        S1(I1).S(j1).F_SuNailM = 1
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1

        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        ' Both facing factors are 1 here, matching the unfactored service loads.
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'Comb3
        j1 = 5
        ' Comb. 3 has the same load factors as Comb. 1. It differs only by name and description.
        S1(I1).S(j1).Name = "Comb 3: A1+M1+R3"
        S1(I1).S(j1).Description = "Italian adaptation for EC7 combination 3"

        S1(I1).S(j1).F_C = 1
        S1(I1).S(j1).F_Fr = 1
        S1(I1).S(j1).F_Su = 1
        S1(I1).S(j1).F_EQ = 0
        S1(I1).S(j1).F_LP = 1.3
        S1(I1).S(j1).F_LV = 1.5
        S1(I1).S(j1).F_ANCH_P = 1.2
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1
        S1(I1).S(j1).F_gSTAB = 1
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1.3
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.3
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1.3
        S1(I1).S(j1).UseGlobalMultiplierInParatie = True

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = True
        S1(I1).S(j1).IsService = False

        ' Trace: F_Su is 1, so both pull-out factors are 1.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        ' This is the third and last rebuild of PileR for code 3. Because it runs after the S(6)
        ' block, the EC7 call below decides what code 3 ends up with.
        ReDim S1(I1).PileR(2)
        For i2 = 0 To S1(I1).PileR.GetUpperBound(0)
            S1(I1).PileR(i2) = New PileResistanceFactors(2)
        Next
        L1.SetDefaultEC7(S1(I1).PileR)
        S1(I1).S(j1).RcombPiles = 0
        S1(I1).S(j1).RcombHelical = 0

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).F_FrNailM = 1
        S1(I1).S(j1).F_CnailM = 1
        S1(I1).S(j1).F_SuNailM = 1
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0
        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.3
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'Codes Global 4******************************************************************
        I1 = 4

        ' The Greek set has three combinations. DA-3 in S(2) is for slope stability only, and the
        ' other two point to it for their slope checks.
        S1(I1).Name = "EC7-Greece"
        S1(I1).HasGeneralCodeMode = True
        S1(I1).GeneralCodeMode = 0
        ' ReDim Preserve S(2) gives three elements, indices 0 to 2, which is why SlopeLinkCase = 2
        ' in the first two cases is a valid index.
        ReDim Preserve S1(I1).S(2)

        'DA-2*
        j1 = 0
        ' DA-2* uses the EC7 DA-2 load and resistance factors. Its slope analysis is taken from
        ' the linked DA-3 case, as the description says.
        S1(I1).S(j1).Name = "DA-2*: A1 + M1 + R2"
        S1(I1).S(j1).Description = "Greek adaptation for excavations and EC7 (slope stability analysis must be performed with DA-3"

        S1(I1).S(j1).F_C = 1
        S1(I1).S(j1).F_Fr = 1
        S1(I1).S(j1).F_Su = 1
        S1(I1).S(j1).F_EQ = 0
        S1(I1).S(j1).F_LP = 1.35
        S1(I1).S(j1).F_LV = 1.5
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1.4
        S1(I1).S(j1).F_WaterDR = 1.35
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1.35
        S1(I1).S(j1).UseGlobalMultiplierInParatie = True

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = True
        S1(I1).S(j1).IsService = False

        ' Trace: F_Su is 1, so both pull-out factors are 1. The copy loop later sets
        ' F_QskinNailsTests to 1.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).RcombPiles = 1
        S1(I1).S(j1).RcombHelical = 1


        ' Slope, bearing and sliding take the DA-2 values 1.1, 1.4 and 1.1, even though the slope
        ' check of this case is linked to S(2).
        S1(I1).S(j1).F_Slope = 1.1
        S1(I1).S(j1).F_Bearing = 1.4
        S1(I1).S(j1).F_Sliding = 1.1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).F_FrNailM = 1
        S1(I1).S(j1).F_CnailM = 1
        S1(I1).S(j1).F_SuNailM = 1
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        ' SlopeLinkCase holds the index of the case used for slope stability. Here it is 2, the
        ' DA-3 entry filled below. Adding or reordering cases in this code means changing this
        ' index.
        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = True
        S1(I1).S(j1).SlopeLinkCase = 2

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        ' DivideRatEnd is True for this Greek case and for three of the DIN 1054 cases. Every
        ' other case here leaves it False.
        S1(I1).S(j1).DivideRatEnd = True
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'Earthquake
        j1 = 1
        ' With j1 = 1, S(1) is the same entry as S(j1).
        S1(I1).S(1).Name = "EQU: M1 + R1 (GR)"

        ' The Greek EQU case uses the M1 strengths, all 1, where the EC7 EQU cases use M2.
        S1(I1).S(j1).F_C = 1
        S1(I1).S(j1).F_Fr = 1
        S1(I1).S(j1).F_Su = 1
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1
        ' The anchors stay at 1.1, and the weight pair at 1.1 and 0.9, as in EC7.
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        ' F_HYDgDST and driving water are both 1 in this seismic case.
        S1(I1).S(j1).F_HYDgDST = 1
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' Trace: F_Su is 1, so F_Qskin and F_QskinNails are 1.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin


        S1(I1).S(j1).RcombPiles = 0
        S1(I1).S(j1).RcombHelical = 0

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).F_FrNailM = 1
        S1(I1).S(j1).F_CnailM = 1
        S1(I1).S(j1).F_SuNailM = 1
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1


        ' The seismic case also links its slope check to S(2).
        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = True
        ' Trace: index 2 is the last element of this code's S array, the DA-3 slope case written
        ' next.
        S1(I1).S(j1).SlopeLinkCase = 2

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        ' Excavation and temporary situations need a minimum slope factor of 1.1; the others need
        ' 1.
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = 1.1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = 1.1
        ' The same six minima are written again in the DA-3 case below: 1 general, 1.1 for
        ' excavation and temporary, and 1 for the rest.
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = 1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = 1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = 1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'DA-3 (only slope stability)
        j1 = 2
        ' The DA-3 slope case carries the M2 strength factors with F_EQ = 1. Being slope-only, it
        ' is not offered for the wall analysis.
        S1(I1).S(j1).Name = "DA-3: A1-A2+M2+R1"
        S1(I1).S(j1).Description = "EQU state adaptation only for slope stability analysis"

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        ' This case combines F_EQ = 1 with the A1 loads of 1.35 and 1.5. No other combination of
        ' this code raises both.
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1.35
        S1(I1).S(j1).F_LV = 1.5
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1
        ' Driving water and driving earth take 1.35, yet the global multiplier is off. This is the
        ' only combination in this routine with F_DriveEarth above 1 and that flag False.
        S1(I1).S(j1).F_WaterDR = 1.35
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1.35
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' Trace: F_Su is 1.4, so F_Qskin and F_QskinNails are 1.4.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_Su
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).RcombPiles = 0
        S1(I1).S(j1).RcombHelical = 0

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        ' UseOnlyInSlope is True, so the case shows up only in the slope stability analysis.
        S1(I1).S(j1).UseOnlyInSlope = True
        S1(I1).S(j1).UseInSlope = True

        ' The nail factors are 1.25, 1.25 and 1.4, the same set as Italian Comb. 2.
        S1(I1).S(j1).F_FrNailM = 1.25
        S1(I1).S(j1).F_CnailM = 1.25
        S1(I1).S(j1).F_SuNailM = 1.4
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        ' The slope case is the target of the other two links, so its own link flag is off.
        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = 1.1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = 1.1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = 1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = 1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = 1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'DEFAULT SET QSKIN_Tests****************************************
        For i2 = 1 To 4
            ' Codes 1 to 4 never set F_QskinNailsTests, so it is copied here from F_QskinNails for
            ' every combination. The loop must run after those codes are filled and must stop at
            ' 4. Code 5 and later set their own test factors, and extending the loop would
            ' overwrite them (for example 1.4 replaced by 1.8 in code 5, combination 0).
            For j2 = 0 To S1(i2).S.GetUpperBound(0)
                ' Trace: for code 1, GetUpperBound(0) is 4, so j2 runs from 0 to 4, and Comb. 2
                ' copies its F_QskinNails of 1.4 into F_QskinNailsTests. For code 3 the bound is
                ' 6, so all seven Italian combinations are covered, including S(5) and S(6), which
                ' were written out of order.
                S1(i2).S(j2).F_QskinNailsTests = S1(i2).S(j2).F_QskinNails
            Next
        Next



        'Codes Global 5*****************************************************************************************
        I1 = 5
        ' XP P 94 has eight combinations, S(0) to S(7): fundamental and accidental cases in a
        ' standard and a sensitive variant, for two sections.
        ReDim Preserve S1(I1).S(7)

        S1(I1).Name = "XP P 94"
        S1(I1).HasGeneralCodeMode = True
        ' XP P 94 uses general code mode 0, like the EC7 codes.
        S1(I1).GeneralCodeMode = 0

        'FONDAMENTALES
        'Comb1 F1
        j1 = 0
        ' Permanent loads are not increased (F_LP = 1). Favourable permanent loads are reduced to
        ' 0.9 instead, and variable loads use 1.33.
        S1(I1).S(j1).Name = "240 fundamental 1-2a (stand)"
        S1(I1).S(j1).Description = "Basic combination for structures with typical importance"

        ' Every XP P 94 combination uses the same strengths, 1.25, 1.25 and 1.4, with F_EQ 1. The
        ' eight cases differ in F_LV, F_Slope, the nail and pull-out factors, and F_PL.
        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        ' F_EQ is 1 in every combination of this code, including the fundamental ones.
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1.33
        ' The anchors are 1.1, and the weight pair 1.1 and 0.9, in all eight combinations of this
        ' code.
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        ' F_HYDgDST 1.35 and F_HYDgSTAB 0.9 are the same across all eight combinations. So are
        ' driving water and driving earth at 1, with the global multiplier off.
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 0.9
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        ' Each XP P 94 combination sets AllowFSgeoUSER False, matching its factored strengths.
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' RcombPiles and RcombHelical are 3 in every combination of this code.
        S1(I1).S(j1).RcombPiles = 3
        S1(I1).S(j1).RcombHelical = 3

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        ' The standard fundamental nail factors are 1.35, 1.7 and 1.45.
        S1(I1).S(j1).F_FrNailM = 1.35
        S1(I1).S(j1).F_CnailM = 1.7
        S1(I1).S(j1).F_SuNailM = 1.45
        ' Test-based pull-out (1.4) is taken lower than the untested value (1.8). F_Qskin is
        ' copied from the test factor, so the test factor must be assigned first.
        S1(I1).S(j1).F_QskinNails = 1.8
        S1(I1).S(j1).F_QskinNailsTests = 1.4
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_QskinNailsTests
        ' F_PL is 1.9 in the standard fundamental cases, 240 and 220 alike, and 2 in their
        ' sensitive counterparts.
        S1(I1).S(j1).F_PL = 1.9
        S1(I1).S(j1).F_EksB = 1

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1


        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        ' The slope requirements follow the EC7 pattern: flag on, general minimum 1, and specific
        ' situations at -1.
        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5
        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'Comb1 F2
        j1 = 1
        ' The sensitive variant raises the nail factors (1.45, 1.85, 1.6), the test factor (1.5)
        ' and F_PL (2).
        S1(I1).S(j1).Name = "240 fundamental 2b (sens)"
        S1(I1).S(j1).Description = "Basic combination for structures with greater importance"

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        ' The standard and sensitive fundamental cases share F_LV 1.33 and all other load factors.
        ' Only the nail factors, the test factor and F_PL separate them.
        S1(I1).S(j1).F_LV = 1.33
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 0.9
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        S1(I1).S(j1).RcombPiles = 3
        S1(I1).S(j1).RcombHelical = 3

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).F_FrNailM = 1.45
        S1(I1).S(j1).F_CnailM = 1.85
        S1(I1).S(j1).F_SuNailM = 1.6
        ' The untested pull-out factor stays at 1.8 in the sensitive case. Only the tested value
        ' rises, from 1.4 to 1.5.
        S1(I1).S(j1).F_QskinNails = 1.8
        S1(I1).S(j1).F_QskinNailsTests = 1.5
        ' Trace: F_QskinNailsTests was just set to 1.5, so F_Qskin becomes 1.5.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_QskinNailsTests
        S1(I1).S(j1).F_PL = 2
        S1(I1).S(j1).F_EksB = 1

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1


        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5
        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'Accidentelles
        'Comb2 F1
        j1 = 2
        ' In accidental combinations variable loads are taken at 1 and the nail factors drop to
        ' the seismic level.
        S1(I1).S(j1).Name = "240 accidental 1-2a (stand)"
        S1(I1).S(j1).Description = "Accidental (EQK, etc) combination for structures with typical importance"

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 0.9
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        S1(I1).S(j1).RcombPiles = 3
        S1(I1).S(j1).RcombHelical = 3


        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).F_FrNailM = 1.1
        S1(I1).S(j1).F_CnailM = 1.4
        S1(I1).S(j1).F_SuNailM = 1.2
        ' The accidental cases lower the pull-out factors to 1.6 untested and 1.3 tested.
        S1(I1).S(j1).F_QskinNails = 1.6
        S1(I1).S(j1).F_QskinNailsTests = 1.3
        ' Trace: F_Qskin takes the 1.3 test factor written on the line above.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_QskinNailsTests
        ' F_PL drops to 1 in the standard accidental cases and to 1.1 in the sensitive ones.
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1


        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5
        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'Comb2 F2
        j1 = 3
        S1(I1).S(j1).Name = "240 accidental 2b (sens)"
        S1(I1).S(j1).Description = "Accidental combination for sensitive structures"

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 0.9
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' The link flag and index written here are written again, with the same values, further
        ' down in this block.
        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).RcombPiles = 3
        S1(I1).S(j1).RcombHelical = 3

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        ' The sensitive accidental nail factors are 1.2, 1.5 and 1.3, above the 1.1, 1.4 and 1.2
        ' of the standard accidental case.
        S1(I1).S(j1).F_FrNailM = 1.2
        S1(I1).S(j1).F_CnailM = 1.5
        S1(I1).S(j1).F_SuNailM = 1.3
        S1(I1).S(j1).F_QskinNails = 1.6
        S1(I1).S(j1).F_QskinNailsTests = 1.4
        ' Trace: F_Qskin takes the 1.4 test factor written two lines up.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_QskinNailsTests
        S1(I1).S(j1).F_PL = 1.1
        S1(I1).S(j1).F_EksB = 1

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1


        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5
        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'SISMIQUES
        'Comb3 F1
        j1 = 4
        ' The 220 fundamental cases add a factor of 1.1 on slope stability. The 240 cases keep it
        ' at 1.
        S1(I1).S(j1).Name = "220 Fundamental (stand)"

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        ' The 220 fundamental cases keep F_LV at 1.33, like the 240 fundamental ones. F_Slope 1.1
        ' and the nail factors set them apart.
        S1(I1).S(j1).F_LV = 1.33
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 0.9
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False


        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).RcombPiles = 3
        S1(I1).S(j1).RcombHelical = 3

        S1(I1).S(j1).F_Slope = 1.1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True


        ' The 220 standard fundamental case uses nail factors of 1.2, 1.5 and 1.3, the values of
        ' the 240 sensitive accidental case. It keeps the fundamental pull-out factors 1.8 and
        ' 1.4.
        S1(I1).S(j1).F_FrNailM = 1.2
        S1(I1).S(j1).F_CnailM = 1.5
        S1(I1).S(j1).F_SuNailM = 1.3
        S1(I1).S(j1).F_QskinNails = 1.8
        S1(I1).S(j1).F_QskinNailsTests = 1.4
        ' Trace: F_Qskin becomes 1.4 from the test factor above.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_QskinNailsTests
        S1(I1).S(j1).F_PL = 1.9
        S1(I1).S(j1).F_EksB = 1

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1


        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'Comb3 F2
        j1 = 5
        S1(I1).S(j1).Name = "220 Fundamental (sens)"

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1.33
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 0.9
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False


        S1(I1).S(j1).RcombPiles = 3
        S1(I1).S(j1).RcombHelical = 3

        S1(I1).S(j1).F_Slope = 1.1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        ' The 220 sensitive fundamental case raises the nail factors to 1.3, 1.65 and 1.4 and the
        ' test factor to 1.5, with F_PL at 2.
        S1(I1).S(j1).F_FrNailM = 1.3
        S1(I1).S(j1).F_CnailM = 1.65
        S1(I1).S(j1).F_SuNailM = 1.4
        S1(I1).S(j1).F_QskinNails = 1.8
        S1(I1).S(j1).F_QskinNailsTests = 1.5
        ' Trace: F_Qskin becomes 1.5 from the test factor on the line above.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_QskinNailsTests
        S1(I1).S(j1).F_PL = 2
        S1(I1).S(j1).F_EksB = 1

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1


        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5
        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If


        'accidental
        'Comb3 F1
        j1 = 6
        ' The 220 accidental cases set F_LV to 0, so variable loads are left out entirely.
        S1(I1).S(j1).Name = "220 Accidental (stand)"

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 0
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 0.9
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        S1(I1).S(j1).RcombPiles = 3
        S1(I1).S(j1).RcombHelical = 3

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        ' The 220 accidental standard case uses the same nail and pull-out factors as the 240
        ' accidental standard case: 1.1, 1.4 and 1.2, then 1.6 and 1.3.
        S1(I1).S(j1).F_FrNailM = 1.1
        S1(I1).S(j1).F_CnailM = 1.4
        S1(I1).S(j1).F_SuNailM = 1.2
        S1(I1).S(j1).F_QskinNails = 1.6
        S1(I1).S(j1).F_QskinNailsTests = 1.3
        ' Trace: F_Qskin becomes 1.3 from the test factor above.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_QskinNailsTests
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1


        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5
        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'Comb3 F2
        j1 = 7
        S1(I1).S(j1).Name = "220 Accidental (sens)"

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 0
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 0.9
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' UseFS_STR_Nails and FS_STR_NAILS are written here and again further down, with the same
        ' False and 1.
        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).RcombPiles = 3
        S1(I1).S(j1).RcombHelical = 3

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        ' The 220 accidental sensitive nail and pull-out factors, 1.2, 1.5, 1.3, 1.6 and 1.4 with
        ' F_PL 1.1, match the 240 accidental sensitive case.
        S1(I1).S(j1).F_FrNailM = 1.2
        S1(I1).S(j1).F_CnailM = 1.5
        S1(I1).S(j1).F_SuNailM = 1.3
        S1(I1).S(j1).F_QskinNails = 1.6
        S1(I1).S(j1).F_QskinNailsTests = 1.4
        ' Trace: F_Qskin becomes 1.4 from the test factor above.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_QskinNailsTests
        S1(I1).S(j1).F_PL = 1.1
        S1(I1).S(j1).F_EksB = 1

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1


        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If


        'Codes Global 6
        I1 = 6
        ' DIN 1054 has seven combinations: GZ2 in slot 0, GZ1B load cases 1 to 3 in slots 1 to 3,
        ' and the matching GZ1C slope cases in slots 4 to 6.
        ReDim Preserve S1(I1).S(6)

        ' This code assigns neither HasGeneralCodeMode nor GeneralCodeMode, so both keep the
        ' values left by the ReDim of S1: False and 0.
        S1(I1).Name = "DIN 1054 (2005)"
        j1 = 0

        ' GZ2 keeps every factor at 1 and has no slope requirement.
        S1(I1).S(j1).Name = "GZ2 (SLS)"

        S1(I1).S(j1).Description = "Service combination"

        S1(I1).S(j1).F_C = 1
        S1(I1).S(j1).F_Fr = 1
        S1(I1).S(j1).F_Su = 1
        ' F_EQ is 1 in GZ2 and in the three GZ1C cases, and 0 in the three GZ1B cases.
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1
        S1(I1).S(j1).F_ANCH_P = 1
        S1(I1).S(j1).F_ANCH_T = 1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1
        S1(I1).S(j1).F_gSTAB = 1
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1
        S1(I1).S(j1).F_HYDgSTAB = 1
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        ' GZ2 keeps favourable permanent loads at 1. Every other DIN 1054 case reduces them to
        ' 0.9.
        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' FS_STR_SoilNailFacing is written here and again further down, with the same 1.35.
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35

        ' GZ2 uses 3 for both Rcomb values. Every DIN 1054 case after it uses 1.
        S1(I1).S(j1).RcombPiles = 3
        S1(I1).S(j1).RcombHelical = 3

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).F_FrNailM = 1
        S1(I1).S(j1).F_CnailM = 1
        S1(I1).S(j1).F_SuNailM = 1
        S1(I1).S(j1).F_QskinNails = 1
        S1(I1).S(j1).F_QskinNailsTests = 1
        ' Trace: the test factor is 1, so F_Qskin is 1. This code lies outside the copy loop and
        ' sets its test factors itself.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_QskinNailsTests
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1


        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1

        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        ' With HasFSslopeRequirements False, the slope minima below are not required for this
        ' code.
        S1(I1).S(j1).HasFSslopeRequirements = False
        ' The general minimum is still written as 1 here, as in the GZ1B cases, while the
        ' requirements flag stays False.
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5
        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        j1 = 1
        ' GZ1B LC1 factors cohesion and undrained strength by 1.25 but leaves friction at 1.
        ' Passive resistance carries a factor of 1.4 instead.
        S1(I1).S(j1).Name = "GZ 1B_LC1"

        S1(I1).S(j1).Description = "(STR-GE02). General combination CA 1 with Safety Class SC 1. Persistent design situation according to DIN 1055-100:2001 (1) 1st indent. EQU, UPL, and HYD safety factors obtained from GZ1A."


        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1
        S1(I1).S(j1).F_Su = 1.25
        S1(I1).S(j1).F_EQ = 0
        ' F_LP stays at 1 while F_LV is 1.5. Of the DIN 1054 cases, only GZ1B LC1 uses 1.5 for
        ' variable loads.
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1.5
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        ' F_gDSTAB is 1 in every DIN 1054 case. F_gSTAB is 0.9, except for 0.95 in the two LC2
        ' cases and 1 in GZ2.
        S1(I1).S(j1).F_gDSTAB = 1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1.4
        ' In LC1, driving water and driving earth are both 1.35. LC2 lowers driving earth to 1.2
        ' with water at 1, and LC3 puts 1.2 on water with earth at 1.
        S1(I1).S(j1).F_WaterDR = 1.35
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1.35
        S1(I1).S(j1).UseGlobalMultiplierInParatie = True

        S1(I1).S(j1).F_LPfavor = 0.9
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        S1(I1).S(j1).RcombPiles = 1
        S1(I1).S(j1).RcombHelical = 1

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).F_FrNailM = 1
        S1(I1).S(j1).F_CnailM = 1.25
        S1(I1).S(j1).F_SuNailM = 1.25
        ' The pull-out factors are 1.4 untested and 1.1 tested in LC1, and GZ1C LC1 repeats them.
        S1(I1).S(j1).F_QskinNails = 1.4
        S1(I1).S(j1).F_QskinNailsTests = 1.1
        ' Trace: F_Qskin takes the 1.1 test factor.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_QskinNailsTests
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        ' Only GZ1B LC1 and LC2 switch on a custom factor for driving earth pressure at rest: 1.2
        ' and 1.1. Everywhere else the flag is False and the value 1 is kept.
        S1(I1).S(j1).UseCustomFS_DriveAtRest = True
        S1(I1).S(j1).FS_DriveAtRest = 1.2

        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = True
        ' Each GZ1B load case links its slope check to the GZ1C case three slots on: LC1 (1) goes
        ' to 4, LC2 (2) to 5 and LC3 (3) to 6. Moving either group breaks these links.
        S1(I1).S(j1).SlopeLinkCase = j1 + 3

        ' The GZ1B cases leave HasFSslopeRequirements False. The GZ1C cases they link to turn it
        ' on.
        S1(I1).S(j1).HasFSslopeRequirements = False
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = True
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5


        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        j1 = 2
        S1(I1).S(j1).Name = "GZ 1B_LC2"

        S1(I1).S(j1).Description = "(STR-GE02). Rare combination CA 2 with Safety Class SC 1 or General Combination CA1 with condition Safety Class SC2. Transient design situation according to DIN 1055-100:2001 (1), second indent. EQU, UPL, and HYD safety factors obtained from GZ1A."

        ' LC2 lowers the factors to 1.15 on strength, 1.3 on variable loads and 1.3 on passive
        ' resistance, with a stabilising factor of 0.95.
        S1(I1).S(j1).F_C = 1.15
        ' F_Fr stays at 1 in all three GZ1B cases. F_C and F_Su fall from 1.25 in LC1 to 1.15 in
        ' LC2 and 1.1 in LC3.
        S1(I1).S(j1).F_Fr = 1
        S1(I1).S(j1).F_Su = 1.15
        S1(I1).S(j1).F_EQ = 0
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1.3
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1
        S1(I1).S(j1).F_gSTAB = 0.95
        S1(I1).S(j1).F_RES = 1.3
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1
        S1(I1).S(j1).F_HYDgSTAB = 0.95
        S1(I1).S(j1).F_DriveEarth = 1.2
        S1(I1).S(j1).UseGlobalMultiplierInParatie = True

        S1(I1).S(j1).F_LPfavor = 0.9
        S1(I1).S(j1).F_LVfavor = 0


        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        S1(I1).S(j1).RcombPiles = 1
        S1(I1).S(j1).RcombHelical = 1

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).F_FrNailM = 1
        S1(I1).S(j1).F_CnailM = 1.15
        S1(I1).S(j1).F_SuNailM = 1.15
        ' The LC2 pull-out factors are 1.3 untested and 1.1 tested. The tested value is 1.1 in
        ' every DIN 1054 case after GZ2.
        S1(I1).S(j1).F_QskinNails = 1.3
        S1(I1).S(j1).F_QskinNailsTests = 1.1
        ' Trace: F_Qskin takes the 1.1 test factor.
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_QskinNailsTests
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1


        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = True
        S1(I1).S(j1).FS_DriveAtRest = 1.1

        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = True
        S1(I1).S(j1).SlopeLinkCase = j1 + 3

        S1(I1).S(j1).HasFSslopeRequirements = False
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = True
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5


        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If


        j1 = 3
        S1(I1).S(j1).Name = "GZ 1B_LC3"
        S1(I1).S(j1).Description = "(STR-GE02). Accidental combination CA 3 with Safety Class SC 2 or Rare Combination CA 2 with condition of Safety Class SC 3. Accidental design situation or seismic loading according to DIN 1055-100:2001 (1) third and fourth indent. EQU, UPL, and HYD safety factors obtained from GZ1A."

        ' LC3 lowers them further to 1.1 on strength and 1.2 on passive resistance. Variable loads
        ' drop to 1, and F_EQ stays 0 even though the description mentions seismic loading.
        S1(I1).S(j1).F_C = 1.1
        S1(I1).S(j1).F_Fr = 1
        S1(I1).S(j1).F_Su = 1.1
        S1(I1).S(j1).F_EQ = 0
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1.2
        S1(I1).S(j1).F_WaterDR = 1.2
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        ' The global multiplier is on here even though F_DriveEarth is 1. This is the only
        ' combination in this routine with that pairing.
        S1(I1).S(j1).UseGlobalMultiplierInParatie = True

        S1(I1).S(j1).F_LPfavor = 0.9
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        S1(I1).S(j1).RcombPiles = 1
        S1(I1).S(j1).RcombHelical = 1

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).F_FrNailM = 1
        S1(I1).S(j1).F_CnailM = 1.1
        S1(I1).S(j1).F_SuNailM = 1.1
        ' The LC3 pull-out factors are 1.2 untested and 1.1 tested.
        S1(I1).S(j1).F_QskinNails = 1.2
        S1(I1).S(j1).F_QskinNailsTests = 1.1
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_QskinNailsTests
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1


        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1


        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1

        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = True
        ' Trace: j1 is 3, so SlopeLinkCase is 6, the last element of the seven-element S array.
        S1(I1).S(j1).SlopeLinkCase = j1 + 3

        S1(I1).S(j1).HasFSslopeRequirements = False
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = True
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5


        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'GEO ULS - Fond
        j1 = 4
        ' GZ1C is a slope-only case. It factors friction as well as cohesion and undrained
        ' strength by 1.25, where GZ1B leaves friction at 1.
        S1(I1).S(j1).Name = "GZ 1C(GE0-3)"
        S1(I1).S(j1).Description = "Limit state of loss of overall stability in association with GZ1B load combination 1"

        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.25
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        ' GZ1C LC1 puts 1.3 on variable loads, below the 1.5 of GZ1B LC1, and keeps F_RES at 1.4.
        S1(I1).S(j1).F_LV = 1.3
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1.4
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 0.9
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False


        S1(I1).S(j1).RcombPiles = 1
        S1(I1).S(j1).RcombHelical = 1

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        ' UseOnlyInSlope True makes all three GZ1C cases slope-only, in line with their role as
        ' link targets.
        S1(I1).S(j1).UseOnlyInSlope = True
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).F_FrNailM = 1.25
        S1(I1).S(j1).F_CnailM = 1.25
        S1(I1).S(j1).F_SuNailM = 1.25
        ' The pull-out factors match GZ1B LC1: 1.4 and 1.1.
        S1(I1).S(j1).F_QskinNails = 1.4
        S1(I1).S(j1).F_QskinNailsTests = 1.1
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_QskinNailsTests
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1

        ' The three GZ1C cases are the only ones here that switch on a structural nail factor,
        ' 1.15.
        S1(I1).S(j1).UseFS_STR_Nails = True
        S1(I1).S(j1).FS_STR_NAILS = 1.15


        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        ' The GZ1C cases are link targets and do not link further, so their own flag is off.
        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        ' The GZ1C cases turn the slope requirements on, with a general minimum of 1.
        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        ' Of the GZ1C cases only LC1 sets DivideRatEnd. LC2 and LC3 leave it False.
        S1(I1).S(j1).DivideRatEnd = True
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'GEO ULS - Fond
        j1 = 5
        S1(I1).S(j1).Name = "GZ 1C LC2(GEO-3)"
        S1(I1).S(j1).Description = "(GE0-3). Limit state of loss of overall stability in association with GZ1B load combination 2"

        ' GZ1C LC2 factors all three strengths by 1.15, the LC2 level of GZ1B, applied here to
        ' friction as well.
        S1(I1).S(j1).F_C = 1.15
        S1(I1).S(j1).F_Fr = 1.15
        S1(I1).S(j1).F_Su = 1.15
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        ' F_LV is 1.2 here and F_RES is 1 a few lines down, both lower than in GZ1C LC1.
        S1(I1).S(j1).F_LV = 1.2
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1
        S1(I1).S(j1).F_gSTAB = 0.95
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1
        S1(I1).S(j1).F_HYDgSTAB = 0.95
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 0.9
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False


        S1(I1).S(j1).RcombPiles = 1
        S1(I1).S(j1).RcombHelical = 1

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = True
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).F_FrNailM = 1.15
        S1(I1).S(j1).F_CnailM = 1.15
        S1(I1).S(j1).F_SuNailM = 1.15
        ' The pull-out factors of 1.3 and 1.1 repeat GZ1B LC2.
        S1(I1).S(j1).F_QskinNails = 1.3
        S1(I1).S(j1).F_QskinNailsTests = 1.1
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_QskinNailsTests
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1

        ' The structural nail factor of 1.15 is the same in all three GZ1C cases, even though
        ' their strength factors differ.
        S1(I1).S(j1).UseFS_STR_Nails = True
        S1(I1).S(j1).FS_STR_NAILS = 1.15


        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If
        'GEO ULS - Fond
        j1 = 6
        S1(I1).S(j1).Name = "GZ 1C LC3 (GEO-3)"
        S1(I1).S(j1).Description = "(GE0-3). Limit state of loss of overall stability for seismic condtions in association with GZ1B load combination 3"

        ' GZ1C LC3 uses 1.1 on all three strengths and 1 on variable loads.
        S1(I1).S(j1).F_C = 1.1
        S1(I1).S(j1).F_Fr = 1.1
        S1(I1).S(j1).F_Su = 1.1
        S1(I1).S(j1).F_EQ = 1
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 0.9
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False


        S1(I1).S(j1).RcombPiles = 1
        S1(I1).S(j1).RcombHelical = 1

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = True
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).F_FrNailM = 1.1
        S1(I1).S(j1).F_CnailM = 1.1
        S1(I1).S(j1).F_SuNailM = 1.1
        ' The pull-out factors of 1.2 and 1.1 repeat GZ1B LC3.
        S1(I1).S(j1).F_QskinNails = 1.2
        S1(I1).S(j1).F_QskinNailsTests = 1.1
        S1(I1).S(j1).F_Qskin = S1(I1).S(j1).F_QskinNailsTests
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1

        S1(I1).S(j1).UseFS_STR_Nails = True
        S1(I1).S(j1).FS_STR_NAILS = 1.15


        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'AASHTO SET-DEFAULTS
        I1 = 7
        ' Slot 7 is filled by the AASHTO routine. The empty name argument is also passed for the
        ' other AASHTO-based slots, while slot CANADIAN_CASE_5 passes its own name.
        Set_AASHTO_LRFD8(S1(I1), "")

        'SET THE CUSTOM SECTION
        I1 = 8
        ' BSEN 1997-1 has two combinations, S(0) and S(1), with the same factors as EC7 1997 DA-1
        ' Comb. 1 and Comb. 2.
        ReDim Preserve S1(I1).S(1)

        ' BSEN 1997-1 sizes S before setting Name, as code 1 does.
        S1(I1).Name = "BSEN 1997-1"
        S1(I1).HasGeneralCodeMode = True
        S1(I1).GeneralCodeMode = 0 ' 0 = FS ULS, 1 = FS_SLE, 2 = FS EQF

        'DA-1
        j1 = 0
        S1(I1).S(0).Name = "DA-1, Comb. 1: A1 + M1 + R1"
        ' The description text is the same as that of EC7 1997 Comb. 1.
        S1(I1).S(0).Description = "STR case 1 for Eurocode 7, 1997)"

        ' The factors from here to the flags match EC7 1997 Comb. 1 one for one.
        S1(I1).S(0).F_C = 1
        S1(I1).S(0).F_Fr = 1
        S1(I1).S(0).F_Su = 1
        S1(I1).S(0).F_EQ = 0
        S1(I1).S(0).F_LP = 1.35
        S1(I1).S(0).F_LV = 1.5
        S1(I1).S(0).F_ANCH_P = 1.1
        S1(I1).S(0).F_ANCH_T = 1.1
        S1(I1).S(0).F_Wall = 1
        S1(I1).S(0).F_gDSTAB = 1.1
        S1(I1).S(0).F_gSTAB = 0.9
        S1(I1).S(0).F_RES = 1
        S1(I1).S(0).F_WaterDR = 1.35
        S1(I1).S(0).F_WaterRES = 1
        S1(I1).S(0).F_HYDgDST = 1.35
        S1(I1).S(0).F_HYDgSTAB = 0.9
        S1(I1).S(0).F_DriveEarth = 1.35
        S1(I1).S(0).UseGlobalMultiplierInParatie = True

        S1(I1).S(0).F_LPfavor = 1
        S1(I1).S(0).F_LVfavor = 0

        S1(I1).S(0).UseWallFS = True
        S1(I1).S(0).AllowFSgeoUSER = True
        S1(I1).S(0).IsService = False

        ' F_Qskin must be set before F_QskinNails copies it. With F_Su = 1 both are 1.
        S1(I1).S(0).F_Qskin = S1(I1).S(0).F_Su
        S1(I1).S(0).F_QskinNails = S1(I1).S(0).F_Qskin
        ' Code 8 lies outside the copy loop's range of 1 to 4, so it copies F_QskinNails into
        ' F_QskinNailsTests itself. Trace: F_Su = 1 gives 1 for all three factors.
        S1(I1).S(0).F_QskinNailsTests = S1(I1).S(0).F_QskinNails

        S1(I1).S(j1).F_CnailM = 1
        S1(I1).S(j1).F_FrNailM = 1
        S1(I1).S(j1).F_SuNailM = 1
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1

        ' This code builds its own PileR array and fills it with the EC7 pile factors.
        ReDim S1(I1).PileR(2)
        For i2 = 0 To S1(I1).PileR.GetUpperBound(0)
            S1(I1).PileR(i2) = New PileResistanceFactors(2)
        Next
        ' Code 8 fills its own PileR array with the same EC7 setup call as codes 1 to 3.
        L1.SetDefaultEC7(S1(I1).PileR)
        S1(I1).S(0).RcombPiles = 0
        S1(I1).S(0).RcombHelical = 0


        S1(I1).S(0).F_Slope = 1
        S1(I1).S(0).F_Bearing = 1
        S1(I1).S(0).F_Sliding = 1
        S1(I1).S(0).UseOnlyInSlope = False
        S1(I1).S(0).UseInSlope = True

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1


        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        'DA-2
        j1 = 1
        ' Comb. 2 of this code has no Description, as in EC7 1997.
        S1(I1).S(j1).Name = "DA-1, Comb. 2: A2 + M2 + R1"

        ' The factors match EC7 1997 Comb. 2: strengths 1.25, 1.25 and 1.4, with loads at 1 and
        ' 1.3.
        S1(I1).S(j1).F_C = 1.25
        S1(I1).S(j1).F_Fr = 1.25
        S1(I1).S(j1).F_Su = 1.4
        S1(I1).S(j1).F_EQ = 0
        S1(I1).S(j1).F_LP = 1
        S1(I1).S(j1).F_LV = 1.3
        S1(I1).S(j1).F_ANCH_P = 1.1
        S1(I1).S(j1).F_ANCH_T = 1.1
        S1(I1).S(j1).F_Wall = 1
        S1(I1).S(j1).F_gDSTAB = 1.1
        S1(I1).S(j1).F_gSTAB = 0.9
        S1(I1).S(j1).F_RES = 1
        S1(I1).S(j1).F_WaterDR = 1
        S1(I1).S(j1).F_WaterRES = 1
        S1(I1).S(j1).F_HYDgDST = 1.35
        S1(I1).S(j1).F_HYDgSTAB = 0.9
        S1(I1).S(j1).F_DriveEarth = 1
        S1(I1).S(j1).UseGlobalMultiplierInParatie = False

        S1(I1).S(j1).F_LPfavor = 1
        S1(I1).S(j1).F_LVfavor = 0

        S1(I1).S(j1).UseWallFS = True
        S1(I1).S(j1).AllowFSgeoUSER = False
        S1(I1).S(j1).IsService = False

        ' F_Qskin is set to 1.4 directly and then copied to F_QskinNails, as in the EC7 1997
        ' entry.
        S1(I1).S(j1).F_Qskin = 1.4
        S1(I1).S(j1).F_FrNailM = 1.35
        S1(I1).S(j1).F_CnailM = 1.7
        S1(I1).S(j1).F_SuNailM = 1.4
        S1(I1).S(j1).F_PL = 1
        S1(I1).S(j1).F_EksB = 1
        S1(I1).S(j1).F_QskinNails = S1(I1).S(j1).F_Qskin
        ' Trace: F_Qskin of 1.4 goes to F_QskinNails on the line above and then to
        ' F_QskinNailsTests here. Without this line the test factor would stay at 0 from the ReDim
        ' of S1.
        S1(I1).S(j1).F_QskinNailsTests = S1(I1).S(j1).F_QskinNails

        S1(I1).S(j1).RcombPiles = 3
        S1(I1).S(j1).RcombHelical = 3

        S1(I1).S(j1).F_Slope = 1
        S1(I1).S(j1).F_Bearing = 1
        S1(I1).S(j1).F_Sliding = 1
        S1(I1).S(j1).UseOnlyInSlope = False
        S1(I1).S(j1).UseInSlope = True

        S1(I1).S(j1).UseFS_STR_Nails = False
        S1(I1).S(j1).FS_STR_NAILS = 1

        S1(I1).S(j1).UseCustomFS_DriveActive = False
        S1(I1).S(j1).FS_DriveActive = 1
        S1(I1).S(j1).UseCustomFS_DriveAtRest = False
        S1(I1).S(j1).FS_DriveAtRest = 1


        S1(I1).S(j1).LinkCaseToSpecificSlopeCase = False
        S1(I1).S(j1).SlopeLinkCase = 0

        S1(I1).S(j1).HasFSslopeRequirements = True
        S1(I1).S(j1).FS_SlopeMinRequired_0General = 1
        S1(I1).S(j1).FS_SlopeMinRequired_1Excavate = -1
        S1(I1).S(j1).FS_SlopeMinRequired_2Temporary = -1
        S1(I1).S(j1).FS_SlopeMinRequired_3Permanent = -1
        S1(I1).S(j1).FS_SlopeMinRequired_5ExtremeWater = -1
        S1(I1).S(j1).FS_SlopeMinRequired_4ExtremeEQK = -1


        S1(I1).S(j1).DivideRatEnd = False
        S1(I1).S(j1).FS_STR_SoilNailFacing = 1.35
        S1(I1).S(j1).UseFS_STR_SoinNailFacing = True
        S1(I1).S(j1).FS_STR_SoilNailFacingPermanent = 1.5

        S1(I1).S(j1).UseSoilReinf_FS = False
        If S1(I1).S(j1).UseSoilReinf_FS = True Then
            S1(I1).S(j1).FS_SteelStrip_Static = 0.75
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 0.65
            S1(I1).S(j1).FS_SteelGrid_Eq = 0.85
            S1(I1).S(j1).FS_Geosynthetics_Static = 0.9
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1.2
        Else
            S1(I1).S(j1).FS_SteelStrip_Static = 1
            S1(I1).S(j1).FS_SteelStrip_Eq = 1
            S1(I1).S(j1).FS_SteelGrid_Static = 1
            S1(I1).S(j1).FS_SteelGrid_Eq = 1
            S1(I1).S(j1).FS_Geosynthetics_Static = 1
            S1(I1).S(j1).FS_Geosynthetics_Eq = 1
        End If

        ''''''''''''''PENDOT_AASHTO-2012****************************************************************************************
        I1 = 9
        ' The remaining slots are filled by dedicated routines and are not reached by the
        ' F_QskinNailsTests copy loop above.
        Set_Default_PENDOT_AASHTO(S1(I1))

        ''''''''''''''CALTRANS_2012****************************************************************************************
        I1 = AASHTO_2010_ServiceIII
        ' From here on each slot is addressed by a named index constant. What the slot holds is
        ' decided by the routine called, not by the constant's name. For example, the slot
        ' AASHTO_2010_ServiceIII receives the Caltrans set.
        Set_Default_CALTRANS_2012(S1(I1))

        ''''''''''''''CALTRANS_2012_MODIFIED****************************************************************************************
        I1 = AASHTO_2010_ServiceIV
        ' Caltrans 2012 and its modified set are filled by two separate routines into the slots
        ' named AASHTO_2010_ServiceIII and AASHTO_2010_ServiceIV.
        Set_Default_CALTRANS_2012_MODIFIED(S1(I1))

        ''''''''''''''CHINA LEVELS***************************************************************************************************
        I1 = AASHTO_2010_FatigueI
        ' The China levels use the slots named AASHTO_2010_FatigueI and AASHTO_2010_FatigueII for
        ' levels 1 and 2, and CANADIAN_CASE_1 for level 3.
        Set_Default_CHINA_Combs_Level1(S1(I1))

        I1 = AASHTO_2010_FatigueII
        Set_Default_CHINA_Combs_Level2(S1(I1))

        'LEVEL 3
        I1 = CANADIAN_CASE_1
        ' The slot CANADIAN_CASE_1 holds the third China level.
        Set_Default_CHINA_Combs_Level3(S1(I1))

        'SET AS CANADA GSBWT2-LRFD***************************************************************************************************
        I1 = CANADIAN_CASE_2
        ' The slot named CANADIAN_CASE_2 receives the GSBWT2 LRFD set.
        Set_Default_AASHTO_GSBWT2_LRFD(S1(I1))

        'SET AS GFRP 17.2************************************************************************************************************
        I1 = CANADIAN_CASE_3
        ' The slot named CANADIAN_CASE_3 receives the GFRP 17.2 set.
        Set_Default_AASHTO_GFRP_17_2(S1(I1))

        'SET DEFAULT AS CANADIAN_CASE_4 = BS6349 STATIC**********************
        I1 = CANADIAN_CASE_4
        ' The slot CANADIAN_CASE_4 holds the BS6349 combinations.
        Set_Default_BS6349_Combs(S1(I1))

        I1 = CANADIAN_CASE_5
        ' Set_AASHTO_LRFD8 is called for three slots. This is the only one of the three that
        ' passes a non-empty name argument.
        Set_AASHTO_LRFD8(S1(I1), "AASHTO LRFD 9th (2020)")


        'SET DEFAULT AS CANADIAN_CASE_1_CRANE = AASHTO_LRFD6*********************
        I1 = CANADIAN_CASE_1_CRANE
        ' The slot named CANADIAN_CASE_1_CRANE receives the LRFD6 set, with an empty name
        ' argument.
        Set_AASHTO_LRFD6(S1(I1), "")

        'SET DEFAULT AS CANADIAN_CASE_2_CRANE = AASHTO_LRFD8_CRANE*********************
        I1 = CANADIAN_CASE_2_CRANE
        ' The same routine fills slot 7 above, so the two slots start with identical content.
        ' Changes made to one afterwards do not reach the other.
        Set_AASHTO_LRFD8(S1(I1), "")

        'SET DEFAULT AS CANADIAN_CASE_3_CRANE = CANADIAN_2018_WITHOUT CRANES*********
        I1 = CANADIAN_CASE_3_CRANE
        Set_Canadian_2018_WithoutCranes(S1(I1), "")

        ' This is the last assignment of I1; no statement after the call below touches S1.
        I1 = CANADIAN_CASE_4_CRANE
        ' CANADIAN_CASE_4_CRANE is also the upper bound of S1, so this is the last slot in the
        ' table.
        Set_Canadian_2018_BraviVel(S1(I1), "")

    End Sub
End Module
