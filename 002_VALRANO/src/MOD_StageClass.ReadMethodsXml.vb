' Populates one Stage's analysis settings from saved XML. ReadMethodsXML walks a list of sibling
' elements, and for each element whose local name matches a case label it converts the element's
' text into the matching field or property of the same Stage. Plain values go through CBool, CInt,
' CDbl, CStr or CDate. Nested settings objects and lists are handed the element, or its child
' nodes, and parse themselves through their own ReadXML, ReadFromXML or ReadXMLlist methods.
' Elements whose names match no label are ignored, and any setting absent from the list keeps
' whatever value the Stage already held.
Imports VALRANO.ModBorings
Imports VALRANO.MOD_Compaction_Pressures
Imports VALRANO.MOD_MinPressuresClass
Imports VALRANO.MOD_SlopeActivePassive
Imports System.Xml
Imports VALRANO.MOD_ArchingLEM
Imports VALRANO.MOD_SheetPileCorrosion
Imports VALRANO.MOD_WavePressures
Imports VALRANO.MOD_InclinometerMomentConnector
Imports VALRANO.MOD_TunnelSettlementCalcs


Partial Module MOD_StageClass
    Partial Public Class Stage

        ''' <summary>
        ''' Reads every node in wn in document order and stores each result on this Stage; the
        ''' method returns nothing, and its whole effect is these assignments. Each element is
        ''' handled on its own, so element order only matters when a name repeats: for plain values
        ''' the later element wins. A conversion that fails throws out of the loop. The Stage then
        ''' keeps the elements before the bad one already applied, and everything after it is left
        ''' unread.
        ''' </summary>
        Sub ReadMethodsXML(ByRef wn As XmlNodeList)

            ' wn is only enumerated here, so an empty list leaves the Stage unchanged. Comment and
            ' whitespace nodes have LocalName values such as #comment or #whitespace, so they
            ' match no case and are skipped.
            For Each xn As XmlNode In wn

                ' LocalName drops any namespace prefix, so a prefixed element is matched by its
                ' bare name. Labels containing a dot, such as WedgeSettings.THETA, are ordinary
                ' XML element names; they route a flat element into one member of a nested
                ' settings object.
                Select Case xn.LocalName

                    Case "AnalyzeSlopeStability"
                        ' CBool accepts True or False text regardless of letter case, and also
                        ' accepts numeric text: 0 gives False and any other number gives True. So
                        ' both "true" and "1" switch this option on, and text like "yes" throws.
                        AnalyzeSlopeStability = CBool(xn.InnerText)
                    Case "Calculate_BasalFS"
                        Calculate_BasalFS = CBool(xn.InnerText)
                    Case "BasalFS_Methods"
                        ' The BasalFS_Methods collection is filled by the shared reader on
                        ' BasalFSmethod from this element's children, not from InnerText.
                        BasalFSmethod.ReadXMLlist(xn.ChildNodes, BasalFS_Methods)
                    Case "WallConditions"
                        ' Integer settings like this one go through CInt, which rounds a
                        ' fractional tie to the even neighbour. For example, "2.5" stores 2 and
                        ' "3.5" stores 4, while non-numeric text throws.
                        WallConditions = CInt(xn.InnerText)
                    Case "PerformConsolidation"
                        PerformConsolidation = CBool(xn.InnerText)
                    Case "PerformStrengthReductionAnalysis"
                        PerformStrengthReductionAnalysis = CBool(xn.InnerText)
                    Case "Clough_Calculate"
                        Clough_Calculate = CBool(xn.InnerText)


                    Case "Converge"
                        ' CDbl parses with the current culture's number format. The decimal
                        ' separator written in the file therefore has to match the reading
                        ' machine's culture, or the value can change or fail to parse.
                        Converge = CDbl(xn.InnerText)


                    Case "Drive_PressureMethod"
                        Drive_PressureMethod = CInt(xn.InnerText)

                    Case "DriveType_PressuresBelowGrade"
                        DriveType_PressuresBelowGrade = CInt(xn.InnerText)


                    ' The five Drive_ActiveSlopeSettingsBelowGrade entries each set one member of
                    ' the same object, and they may arrive in any order or be partly absent. This
                    ' method never creates that object; it writes into whatever
                    ' Drive_ActiveSlopeSettingsBelowGrade already holds.
                    Case "Drive_ActiveSlopeSettingsBelowGrade.PressureStart"
                        Drive_ActiveSlopeSettingsBelowGrade.PressureStart = CDbl(xn.InnerText)

                    Case "Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope"
                        Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope = CDbl(xn.InnerText)

                    Case "Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT"
                        Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT = CDbl(xn.InnerText)

                    Case "Drive_ActiveSlopeSettingsBelowGrade.UseH"
                        Drive_ActiveSlopeSettingsBelowGrade.UseH = CBool(xn.InnerText)

                    Case "Drive_ActiveSlopeSettingsBelowGrade.mH"
                        Drive_ActiveSlopeSettingsBelowGrade.mH = CDbl(xn.InnerText)


                    Case "Bearing_Capacity_Equation"
                        Bearing_Capacity_Equation = CInt(xn.InnerText)

                    Case "Drive_Ka_Htri"
                        Drive_Ka_Htri = CDbl(xn.InnerText)
                    Case "Drive_Ka_HtriBot"
                        Drive_Ka_HtriBot = CDbl(xn.InnerText)
                    Case "Drive_Ka_Mult"
                        Drive_Ka_Mult = CDbl(xn.InnerText)
                    Case "Drive_KaKoRat"
                        Drive_KaKoRat = CDbl(xn.InnerText)
                    Case "Drive_Use3D"
                        Drive_Use3D = CBool(xn.InnerText)
                    Case "Drive_3DUseSimpleWedge"
                        Drive_3DUseSimpleWedge = CBool(xn.InnerText)
                    Case "Drive_TwoStep_RM1"
                        Drive_TwoStep_RM1 = CDbl(xn.InnerText)
                    Case "Drive_TwoStep_RM2"
                        Drive_TwoStep_RM2 = CDbl(xn.InnerText)
                    Case "Drive_TwoStep_PERCENT"
                        Drive_TwoStep_PERCENT = CDbl(xn.InnerText)
                    Case "mClay"
                        mClay = CDbl(xn.InnerText)

                    Case "Drive_KaTrap_UseHdefinition"
                        Drive_KaTrap_UseHdefinition = CBool(xn.InnerText)


                    Case "Drive_AdaptiveApparent_HtriangType"
                        Drive_AdaptiveApparent_HtriangType = CInt(xn.InnerText)
                    Case "Drive_AdaptiveApparent_HsupBot"
                        Drive_AdaptiveApparent_HsupBot = CDbl(xn.InnerText)
                    Case "Drive_AdaptiveApparent_HsupTop"
                        Drive_AdaptiveApparent_HsupTop = CDbl(xn.InnerText)
                    Case "Drive_AdaptiveApparent_PressureMethod"
                        Drive_AdaptiveApparent_PressureMethod = CInt(xn.InnerText)

                    Case "Drive_AdaptiveApparent_mKa"
                        Drive_AdaptiveApparent_mKa = CDbl(xn.InnerText)

                    Case "Drive_AdaptiveApparent_UsePeckForSu"
                        Drive_AdaptiveApparent_UsePeckForSu = CBool(xn.InnerText)
                    Case "Drive_AdaptiveApparent_mHthrust"
                        Drive_AdaptiveApparent_mHthrust = CDbl(xn.InnerText)


                    Case "Drive_UseHfromBrokenSlope"
                        Drive_UseHfromBrokenSlope = CBool(xn.InnerText)

                    Case "FixedEarth"
                        FixedEarth = CBool(xn.InnerText)

                    Case "FreeEarth"
                        FreeEarth = CBool(xn.InnerText)


                    Case "UseRowesMomentReduction"
                        UseRowesMomentReduction = CBool(xn.InnerText)


                    Case "FS_STR_Wall" : FS_STR_Wall = CDbl(xn.InnerText)


                    ' The Multi_ flags use the single-line colon form. Each element name,
                    ' including Mutli_PreviousDx as spelled, must match the saved tag exactly, or
                    ' the value is silently skipped.
                    Case "Multi_Auto" : Multi_Auto = CBool(xn.InnerText)
                    Case "Multi_DistributeF" : Multi_DistributeF = CBool(xn.InnerText)
                    Case "Multi_Fixed" : Multi_Fixed = CBool(xn.InnerText)
                    Case "Mutli_PreviousDx" : Mutli_PreviousDx = CBool(xn.InnerText)


                    Case "Resist_PressureMethod"
                        Resist_PressureMethod = CInt(xn.InnerText)


                    Case "Resist_Ko_M"
                        Resist_Ko_M = CDbl(xn.InnerText)

                    Case "Resist_KpDIV"
                        Resist_KpDIV = CDbl(xn.InnerText)

                    Case "Resist_IgnorePassiveForEmbedmentDepth"
                        Resist_IgnorePassiveForEmbedmentDepth = CBool(xn.InnerText)

                    ' This depth is a separate element from the Boolean in the previous case, so a
                    ' file can carry either one without the other, and each keeps its old value
                    ' when absent.
                    Case "Resist_IgnorePasssiveDepth"
                        Resist_IgnorePasssiveDepth = CDbl(xn.InnerText)

                    ' As on the driving side, these four elements fill members of the
                    ' RES_PassiveSlopeSettings object already held, rather than replacing it.
                    Case "RES_PassiveSlopeSettings.PressureStart"
                        RES_PassiveSlopeSettings.PressureStart = CDbl(xn.InnerText)


                    Case "RES_PassiveSlopeSettings.DepthToStart"
                        RES_PassiveSlopeSettings.DepthToStart = CDbl(xn.InnerText)

                    Case "RES_PassiveSlopeSettings.PassiveSlope"
                        RES_PassiveSlopeSettings.PassiveSlope = CDbl(xn.InnerText)

                    Case "RES_PassiveSlopeSettings.PassiveSlopeBelowGWT"
                        RES_PassiveSlopeSettings.PassiveSlopeBelowGWT = CDbl(xn.InnerText)

                    Case "RES_Use3D"
                        RES_Use3D = CBool(xn.InnerText)


                    Case "RES_PassiveSofteningDepth"
                        RES_PassiveSofteningDepth = CDbl(xn.InnerText)

                    Case "RES_UsePassiveSofteningCohesion"
                        RES_UsePassiveSofteningCohesion = CBool(xn.InnerText)

                    Case "Stage_Duration"
                        Stage_Duration = CDbl(xn.InnerText)

                    Case "Stage_EndDate"
                        ' CDate reads the text with the current culture's date format. A date
                        ' saved on a day-first machine and read on a month-first machine can
                        ' therefore swap day and month, or throw when the day exceeds 12.
                        Stage_EndDate = CDate(xn.InnerText)

                    Case "Stage_Overlap"
                        Stage_Overlap = CDbl(xn.InnerText)

                    Case "Stage_StartDate"
                        Stage_StartDate = CDate(xn.InnerText)

                    Case "UndrainedAnalysis"
                        ' UndrainedAnalysis goes through CInt rather than CBool, so the element is
                        ' expected to hold numeric text.
                        UndrainedAnalysis = CInt(xn.InnerText)


                    Case "Use_FS_Embed"
                        Use_FS_Embed = CBool(xn.InnerText)
                    Case "Use_FS_PAS"
                        Use_FS_PAS = CBool(xn.InnerText)

                    Case "Use_FS_ROT"
                        Use_FS_ROT = CBool(xn.InnerText)
                    Case "Use_FS_ROT_NETMETHOD"
                        Use_FS_ROT_NETMETHOD = CBool(xn.InnerText)
                    Case "Use_FS_Circular"
                        Use_FS_Circular = CBool(xn.InnerText)
                    Case "Use_FS_TipWedge"
                        Use_FS_TipWedge = CBool(xn.InnerText)

                    Case "CircularFS_SlopeMethod"
                        CircularFS_SlopeMethod = CInt(xn.InnerText)

                    Case "UseAutoSchedule"
                        UseAutoSchedule = CBool(xn.InnerText)
                    Case "UseCost"
                        UseCost = CBool(xn.InnerText)

                    Case "UseWallAxial"
                        UseWallAxial = CBool(xn.InnerText)
                    Case "IncludeWallWeight"
                        IncludeWallWeight = CBool(xn.InnerText)
                    Case "UseWallFRA"
                        UseWallFRA = CBool(xn.InnerText)
                    Case "UseWallFRP"
                        UseWallFRP = CBool(xn.InnerText)
                    Case "UseWallFS"
                        UseWallFS = CBool(xn.InnerText)
                    Case "UseWallKaC"
                        UseWallKaC = CBool(xn.InnerText)
                    Case "UseWallKpC"
                        UseWallKpC = CBool(xn.InnerText)

                    Case "RESIST_KP_EQUATION_DFR"
                        RESIST_KP_EQUATION_DFR = CInt(xn.InnerText)


                    Case "SETTL_Calc"
                        SETTL_Calc = CBool(xn.InnerText)
                    Case "SETTL_DcminF"
                        SETTL_DcminF = CDbl(xn.InnerText)

                    Case "SETTL_DsF"
                        SETTL_DsF = CDbl(xn.InnerText)

                    Case "SETTL_nD"
                        SETTL_nD = CInt(xn.InnerText)

                    Case "SETTL_Spring_Clough"
                        SETTL_Spring_Clough = CBool(xn.InnerText)

                    Case "SETTL_SupportsArePermanent"
                        SETTL_SupportsArePermanent = CBool(xn.InnerText)

                    Case "SETTL_iFP"
                        SETTL_iFP = CDbl(xn.InnerText)
                    Case "Clough_Factors"
                        Clough_Factors = CBool(xn.InnerText)
                    Case "SETTL_RAT_CANT"
                        SETTL_RAT_CANT = CDbl(xn.InnerText)
                    Case "SETTL_RAT_SUP_INPLACE"
                        SETTL_RAT_SUP_INPLACE = CDbl(xn.InnerText)
                    Case "SETTL_RAT_SUP_REMOVED"
                        SETTL_RAT_SUP_REMOVED = CDbl(xn.InnerText)


                    Case "STRIP_UseParatie"
                        STRIP_UseParatie = CBool(xn.InnerText)
                    Case "STRIP_BETA"
                        STRIP_BETA = CDbl(xn.InnerText)

                    Case "Use_Zcut"
                        Use_Zcut = CBool(xn.InnerText)
                    Case "Zcut"
                        Zcut = CDbl(xn.InnerText)

                    Case "WallBeamAnalysisType"
                        WallBeamAnalysisType = CInt(xn.InnerText)

                    Case "WallBeam_NegativeMomentPercent"
                        WallBeam_NegativeMomentPercent = CDbl(xn.InnerText)

                    Case "SoilCode_Case"
                        SoilCode_Case = CInt(xn.InnerText)
                    Case "SoilCode_Index"
                        SoilCode_Index = CInt(xn.InnerText)
                    Case "SoilCode_Use"
                        SoilCode_Use = CBool(xn.InnerText)

                    Case "UseMultipleCodes"
                        UseMultipleCodes = CBool(xn.InnerText)
                    Case "Mult_Codes"
                        ' Both Boolean arrays are filled by ReadBooleanArrayFromXML from the whole
                        ' element, not its text. UseMultipleCodes is its own element, so the
                        ' arrays are loaded whether or not that flag is set.
                        ReadBooleanArrayFromXML(xn, Mult_Codes)
                    Case "Mult_CodesIsIncluded"
                        ReadBooleanArrayFromXML(xn, Mult_CodesIsIncluded)

                    Case "mElasticLoads"
                        mElasticLoads = CDbl(xn.InnerText)

                    Case "UsePassiveInteractionFactor"
                        UsePassiveInteractionFactor = CBool(xn.InnerText)
                    Case "DeadManInteractionFactor"
                        DeadManInteractionFactor = CDbl(xn.InnerText)

                    Case "EQ_ax"
                        EQ_ax = CDbl(xn.InnerText)

                    Case "EQ_ay"
                        EQ_ay = CDbl(xn.InnerText)

                    Case "EQ_UseCodeAx"
                        EQ_UseCodeAx = CBool(xn.InnerText)

                    Case "EQ_CodeIndex"
                        EQ_CodeIndex = CInt(xn.InnerText)

                    Case "EQ_Hexc"
                        EQ_Hexc = CBool(xn.InnerText)

                    Case "EQ_Method"
                        EQ_Method = CInt(xn.InnerText)

                    Case "EQ_Use"
                        EQ_Use = CBool(xn.InnerText)

                    Case "EQ_B"
                        EQ_B = CDbl(xn.InnerText)

                    Case "EQ_kFlag"
                        EQ_kFlag = CInt(xn.InnerText)

                    Case "EQ_Ru"
                        EQ_Ru = CDbl(xn.InnerText)

                    Case "EQ_Ubot"
                        EQ_Ubot = CDbl(xn.InnerText)

                    Case "EQ_Utop"
                        EQ_Utop = CDbl(xn.InnerText)

                    Case "EQ_Zbot"
                        EQ_Zbot = CDbl(xn.InnerText)

                    Case "EQ_Ztop"
                        EQ_Ztop = CDbl(xn.InnerText)

                    Case "EQ_aHbase"
                        EQ_aHbase = CDbl(xn.InnerText)

                    Case "EQ_aMax"
                        EQ_aMax = CDbl(xn.InnerText)

                    Case "EQ_DXallowDes"
                        EQ_DXallowDes = CDbl(xn.InnerText)

                    Case "EQ_Gamma"
                        EQ_Gamma = CDbl(xn.InnerText)

                    Case "EQ_R"
                        EQ_R = CDbl(xn.InnerText)

                    Case "EQ_kH"
                        EQ_kH = CDbl(xn.InnerText)

                    Case "EQ_Kv_DH"
                        EQ_Kv_DH = CDbl(xn.InnerText)

                    Case "EQ_S"
                        EQ_S = CDbl(xn.InnerText)

                    Case "EQ_St"
                        EQ_St = CDbl(xn.InnerText)

                    Case "EQ_Tc"
                        EQ_Tc = CDbl(xn.InnerText)

                    Case "EQ_vMax"
                        EQ_vMax = CDbl(xn.InnerText)

                    Case "EQ_VmaxByAmax"
                        EQ_VmaxByAmax = CDbl(xn.InnerText)

                    Case "EQ_ZS"
                        EQ_ZS = CDbl(xn.InnerText)

                    Case "EQ_Fo"
                        EQ_Fo = CDbl(xn.InnerText)

                    Case "EQ_SoilType"
                        ' InnerText is already a string, so CStr stores the text unchanged,
                        ' including any whitespace inside the element.
                        EQ_SoilType = CStr(xn.InnerText)

                    Case "EQ_WallIsRigid"
                        EQ_WallIsRigid = CBool(xn.InnerText)

                    Case "EQ_Rmethod"
                        EQ_Rmethod = CInt(xn.InnerText)

                    Case "EQ_ITA_alpha"
                        EQ_ITA_alpha = CDbl(xn.InnerText)

                    Case "EQ_ITA_beta"
                        EQ_ITA_beta = CDbl(xn.InnerText)

                    Case "EQ_ITA_Us"
                        EQ_ITA_Us = CDbl(xn.InnerText)

                    Case "EQ_UseWallInertia"
                        EQ_UseWallInertia = CBool(xn.InnerText)

                    Case "EQ_UseCustomHwall"
                        EQ_UseCustomHwall = CBool(xn.InnerText)

                    Case "EQ_Hwall"
                        EQ_Hwall = CDbl(xn.InnerText)

                    Case "EQ_HydroDynamic_UsePressures"
                        EQ_HydroDynamic_UsePressures = CBool(xn.InnerText)

                    Case "EQ_UseCustomTrapezoid"
                        EQ_UseCustomTrapezoid = CBool(xn.InnerText)

                    Case "EQ_TrapTopPercent"
                        EQ_TrapTopPercent = CDbl(xn.InnerText)

                    Case "EQ_IgnoreFreeWaterHydrodynamic"
                        EQ_IgnoreFreeWaterHydrodynamic = CBool(xn.InnerText)

                    Case "EQ_UseAutoActiveSearchFX_EQ"
                        EQ_UseAutoActiveSearchFX_EQ = CBool(xn.InnerText)

                    Case "EQ_MO_TO_ROCK"
                        EQ_MO_TO_ROCK = CBool(xn.InnerText)

                    Case "UseNetWaterForceMethod"
                        UseNetWaterForceMethod = CBool(xn.InnerText)

                    Case "Use50PerCentLimitStiffProfiles"
                        Use50PerCentLimitStiffProfiles = CBool(xn.InnerText)

                    Case "Use_UserTiebackGEOFS"
                        Use_UserTiebackGEOFS = CBool(xn.InnerText)

                    Case "FS_TiebackGEO"
                        FS_TiebackGEO = CDbl(xn.InnerText)


                    Case "TiebackSTRmode"
                        TiebackSTRmode = CInt(xn.InnerText)

                    Case "FS_TiebackSTR"
                        FS_TiebackSTR = CDbl(xn.InnerText)

                    Case "PassiveMaxPressure"
                        PassiveMaxPressure = CDbl(xn.InnerText)

                    Case "UseMaxPassivePressure"
                        UseMaxPassivePressure = CBool(xn.InnerText)

                    Case "UseElasticityRigidityEquations"
                        UseElasticityRigidityEquations = CBool(xn.InnerText)

                    Case "PARATIE_UseConventionalFS"
                        PARATIE_UseConventionalFS = CBool(xn.InnerText)

                    Case "UseLongTermConditions"
                        UseLongTermConditions = CBool(xn.InnerText)

                    ' The WedgeSettings entries write into the existing WedgeSettings object one
                    ' member at a time, so a file holding only some of them leaves the rest at
                    ' their current values. The min and max pairs below are stored exactly as
                    ' read, with no ordering check between them here.
                    Case "WedgeSettings.UseWedgeOptimization"
                        WedgeSettings.UseWedgeOptimization = CBool(xn.InnerText)
                    Case "WedgeSettings.WEDGE_ADJUST_FOR_LIMITS"
                        WedgeSettings.WEDGE_ADJUST_FOR_LIMITS = CBool(xn.InnerText)
                    Case "WedgeSettings.Wedge_PAS_DX"
                        WedgeSettings.Wedge_PAS_DX = CDbl(xn.InnerText)
                    Case "WedgeSettings.Wedge_ACT_DX"
                        WedgeSettings.Wedge_ACT_DX = CDbl(xn.InnerText)

                    Case "WedgeSettings.Wedge_ForceACT"
                        WedgeSettings.Wedge_ForceACT = CBool(xn.InnerText)
                    Case "WedgeSettings.Wedge_ForcePAS"
                        WedgeSettings.Wedge_ForcePAS = CBool(xn.InnerText)

                    Case "WedgeSettings.Wedge_ACTmax"
                        WedgeSettings.Wedge_ACTmax = CDbl(xn.InnerText)
                    Case "WedgeSettings.Wedge_ACTmin"
                        WedgeSettings.Wedge_ACTmin = CDbl(xn.InnerText)

                    Case "WedgeSettings.Wedge_PASmax"
                        WedgeSettings.Wedge_PASmax = CDbl(xn.InnerText)
                    Case "WedgeSettings.Wedge_PASmin"
                        WedgeSettings.Wedge_PASmin = CDbl(xn.InnerText)

                    Case "WedgeSettings.WedgeAnalysisType"
                        WedgeSettings.WedgeAnalysisType = CInt(xn.InnerText)

                    Case "WedgeSettings.UsePressureRatingMethod"
                        WedgeSettings.UsePressureRatingMethod = CBool(xn.InnerText)


                    Case "WedgeSettings.THETA"
                        WedgeSettings.THETA = CDbl(xn.InnerText)

                    Case "WedgeSettings.UseDistributionAngleActive"
                        WedgeSettings.UseDistributionAngleActive = CBool(xn.InnerText)

                    Case "UseDifferentCenterWaterEL"
                        UseDifferentCenterWaterEL = CBool(xn.InnerText)

                    Case "OptionStoreIntermediateSlopes"
                        OptionStoreIntermediateSlopes = CBool(xn.InnerText)


                    Case "IncludeWallFrictionForClays"
                        IncludeWallFrictionForClays = CBool(xn.InnerText)
                    Case "SlopeCharacterize"
                        SlopeCharacterize = CInt(xn.InnerText)
                    Case "FSslopeMinSuggested"
                        FSslopeMinSuggested = CDbl(xn.InnerText)


                    ' CALTRANS_Settings is filled the same way as WedgeSettings: one element per
                    ' member, applied to the object already held by the Stage.
                    Case "CALTRANS_Settings.AssumeNegativeDisplacementAtBase"
                        CALTRANS_Settings.AssumeNegativeDisplacementAtBase = CBool(xn.InnerText)

                    Case "CALTRANS_Settings.mTopStrut"
                        CALTRANS_Settings.mTopStrut = CDbl(xn.InnerText)
                    Case "CALTRANS_Settings.MultiplyTopStrutForce"
                        CALTRANS_Settings.MultiplyTopStrutForce = CBool(xn.InnerText)
                    Case "CALTRANS_Settings.NegPercentDX"
                        CALTRANS_Settings.NegPercentDX = CDbl(xn.InnerText)
                    Case "CALTRANS_Settings.UseCantileverDeflectionMethod"
                        CALTRANS_Settings.UseCantileverDeflectionMethod = CBool(xn.InnerText)
                    Case "CALTRANS_Settings.DoFixDepthPercent"
                        CALTRANS_Settings.DoFixDepthPercent = CDbl(xn.InnerText)
                    Case "CALTRANS_Settings.OptModifyWL2"
                        CALTRANS_Settings.OptModifyWL2 = CBool(xn.InnerText)
                    Case "CALTRANS_Settings.WLbyVAL"
                        CALTRANS_Settings.WLbyVAL = CDbl(xn.InnerText)


                    Case "Calculate_AxialGEO"
                        Calculate_AxialGEO = CBool(xn.InnerText)


                    Case "ActiveCFS"
                        ' ActiveCFS is replaced by a freshly constructed calculator before
                        ' reading. Anything set on the previous object is discarded, and only what
                        ' the child nodes specify is applied over the new object's initial state.
                        ' A repeated ActiveCFS element therefore fully overrides the first.
                        ActiveCFS = New ActivePassivePressureCalculator()
                        ActiveCFS.ReadXML(xn.ChildNodes)

                    Case "PassiveCFS"
                        PassiveCFS = New ActivePassivePressureCalculator()
                        PassiveCFS.ReadXML(xn.ChildNodes)
                    ' ArchingSettingsNL, SheetPileCorrosionSettings and PassiveCFS above all
                    ' follow the same replace-then-read pattern as ActiveCFS.
                    Case "ArchingSettingsNL"
                        ArchingSettingsNL = New ArchingEquationsLEM()
                        ArchingSettingsNL.ReadXML(xn.ChildNodes)
                    Case "SheetPileCorrosionSettings"
                        SheetPileCorrosionSettings = New SheetPileCorrosion()
                        SheetPileCorrosionSettings.ReadXML(xn.ChildNodes)

                    Case "UPRESSL"
                        ' Each custom envelope is read by the same routine, which receives the
                        ' element itself and the target envelope, so UPRESSL, UPRESSR, DR_PRESS,
                        ' RES_PRESS and EQ_Press load independently. The tag EQ_PRESS reaches
                        ' EQ_Press because Visual Basic identifiers ignore letter case.
                        ReadCustomPressureEnvelopeXML(xn, UPRESSL)
                    Case "UPRESSR"
                        ReadCustomPressureEnvelopeXML(xn, UPRESSR)
                    Case "DR_PRESS"
                        ReadCustomPressureEnvelopeXML(xn, DR_PRESS)
                    Case "RES_PRESS"
                        ReadCustomPressureEnvelopeXML(xn, RES_PRESS)
                    Case "EQ_PRESS"
                        ReadCustomPressureEnvelopeXML(xn, EQ_Press)

                    Case "UseSlopeAutoSearchStartSurface"
                        UseSlopeAutoSearchStartSurface = CBool(xn.InnerText)
                    Case "SlopeAutoSearchStart"
                        ' SlopeAutoSearchStart is rebuilt as a new SurfaceLine. Unlike the ReadXML
                        ' readers in this method, ReadFromXML is given the element itself rather
                        ' than its child nodes. UseSlopeAutoSearchStartSurface is read separately,
                        ' so the surface is loaded even when that flag is off.
                        SlopeAutoSearchStart = New SurfaceLine
                        SlopeAutoSearchStart.ReadFromXML(xn)
                    Case "CustomSlopeSurface"
                        ' CustomSlopeSurface is a collection filled by the shared SurfaceLine list
                        ' reader from this element's children.
                        SurfaceLine.ReadXMLlist(xn.ChildNodes, CustomSlopeSurface)

                    Case "MinDrivingPressures"
                        ' Unlike ActiveCFS and the other nested settings, MinPressureOpts is
                        ' created only when none exists. An object already on the Stage is reused,
                        ' so any of its values the XML does not mention survive the read, and a
                        ' second MinDrivingPressures element reads into the same object.
                        If MinPressureOpts Is Nothing Then MinPressureOpts = New MinDrivingPressures
                        MinPressureOpts.ReadFromXML(xn.ChildNodes)

                    Case "RollerCompact"
                        ' RollerCompact is filled through the shared RollerLoad list reader, in
                        ' the same way as BasalFS_Methods.
                        RollerLoad.ReadXMLlist(xn.ChildNodes, RollerCompact)


                    Case "UseArcLengthControl"
                        UseArcLengthControl = CBool(xn.InnerText)
                    Case "UseCustomFEtolerance"
                        UseCustomFEtolerance = CBool(xn.InnerText)
                    Case "FE_ConvergeTolerance"
                        FE_ConvergeTolerance = CDbl(xn.InnerText)
                    Case "AnalysisType"
                        AnalysisType = CInt(xn.InnerText)
                    Case "dynaN"
                        dynaN = CInt(xn.InnerText)
                    Case "dynaDt"
                        dynaDt = CDbl(xn.InnerText)

                    Case "FE_InitialSubStepIncrement"
                        FE_InitialSubStepIncrement = CDbl(xn.InnerText)
                    Case "FE_SubStepRelativeTolerance"
                        FE_SubStepRelativeTolerance = CDbl(xn.InnerText)

                    Case "WaveAnalysisSettings"
                        ' WaveSettings is neither created nor checked for Nothing here; the object
                        ' already held reads the child nodes directly.
                        WaveSettings.ReadXML(xn.ChildNodes)
                    Case "Water.IsTidal"
                        ' Sets one member of the Water object held by the Stage; IsTidal is the
                        ' only Water member this method reads.
                        Water.IsTidal = CBool(xn.InnerText)
                    Case "UseCustomFSpiles"
                        UseCustomFSpiles = CBool(xn.InnerText)
                    Case "FS_PILE_SHAFT"
                        FS_PILE_SHAFT = CDbl(xn.InnerText)
                    Case "FS_PILE_BEARING"
                        FS_PILE_BEARING = CDbl(xn.InnerText)
                    Case "PileSTRcode"
                        PileSTRcode = CInt(xn.InnerText)
                    Case "InclinoReadType"
                        InclinoReadType = CInt(xn.InnerText)
                    Case "InclinometerMomentResult"
                        ' InclinoRead is replaced by a new InclinometerMomentResult that reads the
                        ' child nodes. InclinoReadType comes from its own element, so the two are
                        ' stored independently.
                        InclinoRead = New InclinometerMomentResult
                        InclinoRead.ReadXML(xn.ChildNodes)
                    Case "TunnelSettlementOptions"
                        ' TunnelOpts uses the same replace-then-read pattern, so an earlier
                        ' TunnelSettlementOptions object is discarded.
                        TunnelOpts = New TunnelSettlementOptions
                        TunnelOpts.ReadXML(xn.ChildNodes)


                    ' This is the final label, and there is no Case Else, so any element not
                    ' matched by now is dropped without notice. That includes misspelled names and
                    ' names no case handles.
                    Case "FHWA_PECK_SOFT_CLAY_METHOD"
                        FHWA_PECK_SOFT_CLAY_METHOD = CInt(xn.InnerText)

                End Select
            Next

        End Sub

    End Class
End Module
