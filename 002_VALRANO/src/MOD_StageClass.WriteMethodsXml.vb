' Serializes one stage's analysis-method settings into a single StageMethods XML element that
' carries the caller's ID as an attribute. Most settings become flat child elements named after
' their members, and fields of nested settings objects are flattened into dotted element names.
' Lists, pressure envelopes and option objects are passed to their own writers, which nest their
' output inside the same element. The caller supplies an open XmlWriter, and the method leaves it
' just after the closing tag. Writing also has one side effect on the stage: it creates a default
' MinPressureOpts when none exists.
Option Explicit On
Imports VALRANO.MOD_XML

Partial Module MOD_StageClass
    Partial Public Class Stage

        ''' <summary>
        ''' W and w are the same parameter, because Visual Basic identifiers are not case-sensitive.
        ''' Neither the writer nor ID is reassigned here, so ByRef has no visible effect on the
        ''' caller. The writer must be at a point where a new element may start.
        ''' </summary>
        Sub WriteMethodsToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)

            ' Opens the wrapper element that every later write nests inside. It stays open until
            ' WriteEndElement at the end of the method, so each step in between adds a child
            ' element.
            w.WriteStartElement("StageMethods")

            ' XmlWriter accepts attributes only right after a start tag and before any content.
            ' Moving this line below the first WriteElementString would make the writer throw
            ' InvalidOperationException.
            W.WriteAttributeString("ID", ID)

            ' Each WriteElementString writes a complete child element with a literal name and the
            ' member's value as text. The value is taken as a String, so any Boolean member is
            ' written as True or False.
            W.WriteElementString("AnalyzeSlopeStability", Me.AnalyzeSlopeStability)
            W.WriteElementString("Calculate_BasalFS", Me.Calculate_BasalFS)
            ' Output from the shared list writer is nested here under the given name. This places
            ' it between Calculate_BasalFS and WallConditions in document order.
            BasalFSmethod.WriteXMLlist(W, Me.BasalFS_Methods, "BasalFS_Methods")

            W.WriteElementString("WallConditions", Me.WallConditions)
            W.WriteElementString("PerformConsolidation", Me.PerformConsolidation)
            W.WriteElementString("PerformStrengthReductionAnalysis", Me.PerformStrengthReductionAnalysis)
            W.WriteElementString("Clough_Calculate", Me.Clough_Calculate)
            W.WriteElementString("Converge", Me.Converge)
            W.WriteElementString("Drive_PressureMethod", Me.Drive_PressureMethod)

            W.WriteElementString("DriveType_PressuresBelowGrade", Me.DriveType_PressuresBelowGrade)
            ' Dotted names flatten fields of the nested below-grade settings into sibling
            ' elements. XML names allow periods after the first character, so these names are
            ' valid. Because each name is a literal string, renaming a field does not change the
            ' written name.
            W.WriteElementString("Drive_ActiveSlopeSettingsBelowGrade.PressureStart", Me.Drive_ActiveSlopeSettingsBelowGrade.PressureStart)
            W.WriteElementString("Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope", Me.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope)
            W.WriteElementString("Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT", Me.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT)
            W.WriteElementString("Drive_ActiveSlopeSettingsBelowGrade.UseH", Me.Drive_ActiveSlopeSettingsBelowGrade.UseH)
            W.WriteElementString("Drive_ActiveSlopeSettingsBelowGrade.mH", Me.Drive_ActiveSlopeSettingsBelowGrade.mH)

            W.WriteElementString("Bearing_Capacity_Equation", Me.Bearing_Capacity_Equation)

            ' The Drive_ group below is written as flat, independent elements. Each one is emitted
            ' whatever the selected Drive_PressureMethod, so unused options are still saved.
            W.WriteElementString("Drive_Ka_Htri", Me.Drive_Ka_Htri)
            W.WriteElementString("Drive_Ka_HtriBot", Me.Drive_Ka_HtriBot)
            W.WriteElementString("Drive_Ka_Mult", Me.Drive_Ka_Mult)
            W.WriteElementString("Drive_KaKoRat", Me.Drive_KaKoRat)
            W.WriteElementString("Drive_Use3D", Me.Drive_Use3D)
            W.WriteElementString("Drive_3DUseSimpleWedge", Me.Drive_3DUseSimpleWedge)
            W.WriteElementString("Drive_TwoStep_RM1", Me.Drive_TwoStep_RM1)
            W.WriteElementString("Drive_TwoStep_RM2", Me.Drive_TwoStep_RM2)
            W.WriteElementString("Drive_TwoStep_PERCENT", Me.Drive_TwoStep_PERCENT)
            W.WriteElementString("mClay", Me.mClay)
            W.WriteElementString("Drive_KaTrap_UseHdefinition", Me.Drive_KaTrap_UseHdefinition)
            W.WriteElementString("Drive_AdaptiveApparent_HtriangType", Me.Drive_AdaptiveApparent_HtriangType)
            W.WriteElementString("Drive_AdaptiveApparent_HsupBot", Me.Drive_AdaptiveApparent_HsupBot)
            W.WriteElementString("Drive_AdaptiveApparent_HsupTop", Me.Drive_AdaptiveApparent_HsupTop)
            W.WriteElementString("Drive_AdaptiveApparent_PressureMethod", Me.Drive_AdaptiveApparent_PressureMethod)
            W.WriteElementString("Drive_AdaptiveApparent_mKa", Me.Drive_AdaptiveApparent_mKa)
            W.WriteElementString("Drive_AdaptiveApparent_UsePeckForSu", Me.Drive_AdaptiveApparent_UsePeckForSu)
            W.WriteElementString("Drive_AdaptiveApparent_mHthrust", Me.Drive_AdaptiveApparent_mHthrust)

            W.WriteElementString("Drive_UseHfromBrokenSlope", Me.Drive_UseHfromBrokenSlope)

            ' FixedEarth and FreeEarth are written as two separate elements. Nothing here checks
            ' whether they agree.
            W.WriteElementString("FixedEarth", Me.FixedEarth)
            W.WriteElementString("FreeEarth", Me.FreeEarth)
            W.WriteElementString("UseRowesMomentReduction", Me.UseRowesMomentReduction)

            W.WriteElementString("FS_STR_Wall", Me.FS_STR_Wall)
            W.WriteElementString("Multi_Auto", Me.Multi_Auto)
            W.WriteElementString("Multi_DistributeF", Me.Multi_DistributeF)
            W.WriteElementString("Multi_Fixed", Me.Multi_Fixed)
            W.WriteElementString("Mutli_PreviousDx", Me.Mutli_PreviousDx)
            W.WriteElementString("Resist_PressureMethod", Me.Resist_PressureMethod)
            W.WriteElementString("Resist_Ko_M", Me.Resist_Ko_M)
            W.WriteElementString("Resist_KpDIV", Me.Resist_KpDIV)
            W.WriteElementString("Resist_IgnorePassiveForEmbedmentDepth", Me.Resist_IgnorePassiveForEmbedmentDepth)
            W.WriteElementString("Resist_IgnorePasssiveDepth", Me.Resist_IgnorePasssiveDepth)
            ' Passive-slope fields of the resisting side are flattened the same way as the
            ' below-grade driving settings above.
            W.WriteElementString("RES_PassiveSlopeSettings.PressureStart", Me.RES_PassiveSlopeSettings.PressureStart)
            W.WriteElementString("RES_PassiveSlopeSettings.DepthToStart", Me.RES_PassiveSlopeSettings.DepthToStart)
            W.WriteElementString("RES_PassiveSlopeSettings.PassiveSlope", Me.RES_PassiveSlopeSettings.PassiveSlope)
            W.WriteElementString("RES_PassiveSlopeSettings.PassiveSlopeBelowGWT", Me.RES_PassiveSlopeSettings.PassiveSlopeBelowGWT)
            W.WriteElementString("RES_Use3D", Me.RES_Use3D)
            W.WriteElementString("RES_PassiveSofteningDepth", Me.RES_PassiveSofteningDepth)
            W.WriteElementString("RES_UsePassiveSofteningCohesion", Me.RES_UsePassiveSofteningCohesion)

            ' The four schedule values are written one after another in the order shown, not
            ' grouped by meaning.
            W.WriteElementString("Stage_Duration", Me.Stage_Duration)
            W.WriteElementString("Stage_EndDate", Me.Stage_EndDate)
            W.WriteElementString("Stage_Overlap", Me.Stage_Overlap)
            W.WriteElementString("Stage_StartDate", Me.Stage_StartDate)

            W.WriteElementString("UndrainedAnalysis", Me.UndrainedAnalysis)

            W.WriteElementString("Use_FS_Embed", Me.Use_FS_Embed)
            W.WriteElementString("Use_FS_PAS", Me.Use_FS_PAS)
            W.WriteElementString("Use_FS_ROT", Me.Use_FS_ROT)
            W.WriteElementString("Use_FS_ROT_NETMETHOD", Me.Use_FS_ROT_NETMETHOD)
            W.WriteElementString("Use_FS_Circular", Me.Use_FS_Circular)
            W.WriteElementString("Use_FS_TipWedge", Me.Use_FS_TipWedge)
            W.WriteElementString("CircularFS_SlopeMethod", Me.CircularFS_SlopeMethod)
            W.WriteElementString("UseAutoSchedule", Me.UseAutoSchedule)
            W.WriteElementString("UseCost", Me.UseCost)
            W.WriteElementString("UseWallAxial", Me.UseWallAxial)
            W.WriteElementString("IncludeWallWeight", Me.IncludeWallWeight)
            W.WriteElementString("UseWallFRA", Me.UseWallFRA)
            W.WriteElementString("UseWallFRP", Me.UseWallFRP)
            W.WriteElementString("UseWallFS", Me.UseWallFS)
            W.WriteElementString("UseWallKaC", Me.UseWallKaC)
            W.WriteElementString("UseWallKpC", Me.UseWallKpC)
            W.WriteElementString("RESIST_KP_EQUATION_DFR", Me.RESIST_KP_EQUATION_DFR)

            W.WriteElementString("SETTL_Calc", Me.SETTL_Calc)
            W.WriteElementString("SETTL_DcminF", Me.SETTL_DcminF)
            W.WriteElementString("SETTL_DsF", Me.SETTL_DsF)
            W.WriteElementString("SETTL_nD", Me.SETTL_nD)
            W.WriteElementString("SETTL_Spring_Clough", Me.SETTL_Spring_Clough)
            W.WriteElementString("SETTL_SupportsArePermanent", Me.SETTL_SupportsArePermanent)
            W.WriteElementString("SETTL_iFP", Me.SETTL_iFP)
            W.WriteElementString("Clough_Factors", Me.Clough_Factors)
            W.WriteElementString("SETTL_RAT_CANT", Me.SETTL_RAT_CANT)
            W.WriteElementString("SETTL_RAT_SUP_INPLACE", Me.SETTL_RAT_SUP_INPLACE)
            W.WriteElementString("SETTL_RAT_SUP_REMOVED", Me.SETTL_RAT_SUP_REMOVED)
            W.WriteElementString("STRIP_UseParatie", Me.STRIP_UseParatie)
            W.WriteElementString("STRIP_BETA", Me.STRIP_BETA)
            W.WriteElementString("Use_Zcut", Me.Use_Zcut)
            W.WriteElementString("Zcut", Me.Zcut)

            W.WriteElementString("WallBeamAnalysisType", Me.WallBeamAnalysisType)
            W.WriteElementString("WallBeam_NegativeMomentPercent", Me.WallBeam_NegativeMomentPercent)
            W.WriteElementString("SoilCode_Case", Me.SoilCode_Case)
            W.WriteElementString("SoilCode_Index", Me.SoilCode_Index)
            W.WriteElementString("SoilCode_Use", Me.SoilCode_Use)


            W.WriteElementString("UseMultipleCodes", Me.UseMultipleCodes)

            ' The starting 0 is always overwritten, because both branches below assign up before
            ' it is used.
            Dim up As Integer = 0
            If Me.Mult_Codes IsNot Nothing Then
                ' GetUpperBound(0) is the last index, not the length. For example, a five-element
                ' Mult_Codes gives up = 4.
                up = Me.Mult_Codes.GetUpperBound(0)
            Else
                ' -1 marks a missing array, since a non-empty array always has an upper bound of 0
                ' or more.
                up = -1
            End If
            ' Each array is written in full; up only goes into the ID attribute.
            WriteBooleanArrayToXM(W, "Mult_Codes", Me.Mult_Codes, up)
            ' Takes the bound computed from Mult_Codes, not its own. If Mult_CodesIsIncluded has a
            ' different length, its ID attribute still reports the Mult_Codes bound.
            WriteBooleanArrayToXM(W, "Mult_CodesIsIncluded", Me.Mult_CodesIsIncluded, up)
            W.WriteElementString("mElasticLoads", Me.mElasticLoads)

            W.WriteElementString("UsePassiveInteractionFactor", Me.UsePassiveInteractionFactor)
            W.WriteElementString("DeadManInteractionFactor", Me.DeadManInteractionFactor)

            ' The earthquake settings that follow are written in full even when EQ_Use is off.
            ' This keeps every EQ_ element present in the output.
            W.WriteElementString("EQ_ax", Me.EQ_ax)
            W.WriteElementString("EQ_ay", Me.EQ_ay)
            W.WriteElementString("EQ_UseCodeAx", Me.EQ_UseCodeAx)
            W.WriteElementString("EQ_CodeIndex", Me.EQ_CodeIndex)

            W.WriteElementString("EQ_Hexc", Me.EQ_Hexc)
            W.WriteElementString("EQ_Method", Me.EQ_Method)
            W.WriteElementString("EQ_Use", Me.EQ_Use)
            W.WriteElementString("EQ_B", Me.EQ_B)
            W.WriteElementString("EQ_kFlag", Me.EQ_kFlag)
            W.WriteElementString("EQ_Ru", Me.EQ_Ru)
            W.WriteElementString("EQ_Ubot", Me.EQ_Ubot)
            W.WriteElementString("EQ_Utop", Me.EQ_Utop)
            W.WriteElementString("EQ_Zbot", Me.EQ_Zbot)
            W.WriteElementString("EQ_Ztop", Me.EQ_Ztop)
            W.WriteElementString("EQ_aHbase", Me.EQ_aHbase)
            W.WriteElementString("EQ_aMax", Me.EQ_aMax)
            W.WriteElementString("EQ_DXallowDes", Me.EQ_DXallowDes)
            W.WriteElementString("EQ_Gamma", Me.EQ_Gamma)
            W.WriteElementString("EQ_R", Me.EQ_R)
            W.WriteElementString("EQ_kH", Me.EQ_kH)
            W.WriteElementString("EQ_Kv_DH", Me.EQ_Kv_DH)
            W.WriteElementString("EQ_S", Me.EQ_S)
            W.WriteElementString("EQ_St", Me.EQ_St)
            W.WriteElementString("EQ_Tc", Me.EQ_Tc)
            W.WriteElementString("EQ_vMax", Me.EQ_vMax)
            W.WriteElementString("EQ_VmaxByAmax", Me.EQ_VmaxByAmax)
            W.WriteElementString("EQ_ZS", Me.EQ_ZS)
            W.WriteElementString("EQ_Fo", Me.EQ_Fo)
            W.WriteElementString("EQ_UseCodeAx", Me.EQ_UseCodeAx)
            W.WriteElementString("EQ_SoilType", Me.EQ_SoilType)
            W.WriteElementString("EQ_WallIsRigid", Me.EQ_WallIsRigid)
            W.WriteElementString("EQ_Rmethod", Me.EQ_Rmethod)

            ' These three values are written as ordinary sibling elements, like the other EQ_
            ' settings.
            W.WriteElementString("EQ_ITA_alpha", Me.EQ_ITA_alpha)
            W.WriteElementString("EQ_ITA_beta", Me.EQ_ITA_beta)
            W.WriteElementString("EQ_ITA_Us", Me.EQ_ITA_Us)

            W.WriteElementString("EQ_UseWallInertia", Me.EQ_UseWallInertia)
            W.WriteElementString("EQ_UseCustomHwall", Me.EQ_UseCustomHwall)


            ' EQ_Hwall is written regardless of EQ_UseCustomHwall. The flag and its value are
            ' saved independently.
            W.WriteElementString("EQ_Hwall", Me.EQ_Hwall)
            W.WriteElementString("EQ_HydroDynamic_UsePressures", Me.EQ_HydroDynamic_UsePressures)
            W.WriteElementString("EQ_UseCustomTrapezoid", Me.EQ_UseCustomTrapezoid)
            W.WriteElementString("EQ_TrapTopPercent", Me.EQ_TrapTopPercent)
            W.WriteElementString("EQ_IgnoreFreeWaterHydrodynamic", Me.EQ_IgnoreFreeWaterHydrodynamic)

            W.WriteElementString("EQ_UseAutoActiveSearchFX_EQ", Me.EQ_UseAutoActiveSearchFX_EQ)
            W.WriteElementString("EQ_MO_TO_ROCK", Me.EQ_MO_TO_ROCK)

            W.WriteElementString("UseNetWaterForceMethod", Me.UseNetWaterForceMethod)
            W.WriteElementString("Use50PerCentLimitStiffProfiles", Me.Use50PerCentLimitStiffProfiles)

            W.WriteElementString("Use_UserTiebackGEOFS", Me.Use_UserTiebackGEOFS)

            ' The geotechnical and structural tieback factors are each written next to the setting
            ' that selects their use. Both are always written.
            W.WriteElementString("FS_TiebackGEO", Me.FS_TiebackGEO)
            W.WriteElementString("TiebackSTRmode", Me.TiebackSTRmode)

            W.WriteElementString("FS_TiebackSTR", Me.FS_TiebackSTR)

            W.WriteElementString("PassiveMaxPressure", Me.PassiveMaxPressure)
            W.WriteElementString("UseMaxPassivePressure", Me.UseMaxPassivePressure)

            W.WriteElementString("UseElasticityRigidityEquations", Me.UseElasticityRigidityEquations)
            W.WriteElementString("PARATIE_UseConventionalFS", Me.PARATIE_UseConventionalFS)

            W.WriteElementString("UseLongTermConditions", Me.UseLongTermConditions)

            ' The wedge fields are flattened under a WedgeSettings. prefix. A WedgeSettings value
            ' of Nothing would stop the write with an exception here, leaving StageMethods
            ' unclosed.
            W.WriteElementString("WedgeSettings.UseWedgeOptimization", Me.WedgeSettings.UseWedgeOptimization)
            W.WriteElementString("WedgeSettings.WEDGE_ADJUST_FOR_LIMITS", Me.WedgeSettings.WEDGE_ADJUST_FOR_LIMITS)
            W.WriteElementString("WedgeSettings.Wedge_PAS_DX", Me.WedgeSettings.Wedge_PAS_DX)
            W.WriteElementString("WedgeSettings.Wedge_ACT_DX", Me.WedgeSettings.Wedge_ACT_DX)
            W.WriteElementString("WedgeSettings.Wedge_ForceACT", Me.WedgeSettings.Wedge_ForceACT)
            W.WriteElementString("WedgeSettings.Wedge_ForcePAS", Me.WedgeSettings.Wedge_ForcePAS)
            W.WriteElementString("WedgeSettings.Wedge_ACTmax", Me.WedgeSettings.Wedge_ACTmax)
            W.WriteElementString("WedgeSettings.Wedge_ACTmin", Me.WedgeSettings.Wedge_ACTmin)
            W.WriteElementString("WedgeSettings.Wedge_PASmax", Me.WedgeSettings.Wedge_PASmax)
            W.WriteElementString("WedgeSettings.Wedge_PASmin", Me.WedgeSettings.Wedge_PASmin)
            W.WriteElementString("WedgeSettings.WedgeAnalysisType", Me.WedgeSettings.WedgeAnalysisType)
            W.WriteElementString("WedgeSettings.UsePressureRatingMethod", Me.WedgeSettings.UsePressureRatingMethod)
            W.WriteElementString("WedgeSettings.THETA", Me.WedgeSettings.THETA)
            W.WriteElementString("WedgeSettings.UseDistributionAngleActive", Me.WedgeSettings.UseDistributionAngleActive)

            W.WriteElementString("UseDifferentCenterWaterEL", Me.UseDifferentCenterWaterEL)
            W.WriteElementString("OptionStoreIntermediateSlopes", Me.OptionStoreIntermediateSlopes)
            W.WriteElementString("IncludeWallFrictionForClays", Me.IncludeWallFrictionForClays)
            W.WriteElementString("SlopeCharacterize", Me.SlopeCharacterize)
            W.WriteElementString("FSslopeMinSuggested", Me.FSslopeMinSuggested)

            ' Fields of the settings object are flattened under a CALTRANS_Settings. prefix,
            ' following the same pattern as WedgeSettings.
            W.WriteElementString("CALTRANS_Settings.AssumeNegativeDisplacementAtBase", Me.CALTRANS_Settings.AssumeNegativeDisplacementAtBase)
            W.WriteElementString("CALTRANS_Settings.mTopStrut", Me.CALTRANS_Settings.mTopStrut)
            W.WriteElementString("CALTRANS_Settings.MultiplyTopStrutForce", Me.CALTRANS_Settings.MultiplyTopStrutForce)
            W.WriteElementString("CALTRANS_Settings.NegPercentDX", Me.CALTRANS_Settings.NegPercentDX)
            W.WriteElementString("CALTRANS_Settings.UseCantileverDeflectionMethod", Me.CALTRANS_Settings.UseCantileverDeflectionMethod)
            W.WriteElementString("CALTRANS_Settings.DoFixDepthPercent", Me.CALTRANS_Settings.DoFixDepthPercent)
            W.WriteElementString("CALTRANS_Settings.OptModifyWL2", Me.CALTRANS_Settings.OptModifyWL2)
            W.WriteElementString("CALTRANS_Settings.WLbyVAL", Me.CALTRANS_Settings.WLbyVAL)

            W.WriteElementString("Calculate_AxialGEO", Me.Calculate_AxialGEO)

            ' The active and passive objects use the same WriteToXML call. Only the element name
            ' and the third argument differ, so both nest inside StageMethods.
            Me.ActiveCFS.WriteToXML(w, "ActiveCFS", "active")
            Me.PassiveCFS.WriteToXML(W, "PassiveCFS", "passive")

            ' ArchingSettingsNL and SheetPileCorrosionSettings are used without a Nothing check,
            ' unlike the optional objects further down.
            Me.ArchingSettingsNL.WriteToXML(w, "ArchingSettingsNL", "arching")


            Me.SheetPileCorrosionSettings.WriteToXML(w, "SheetPileCorrosionSettings", "corrosion")


            ' The five pressure envelopes go through the MOD_XML helper. Each gets its own element
            ' name and a short tag argument (UL, UR, DR, RES, EQ) passed alongside the data.
            WriteCustomPressureEnvelopeToXML(w, "UPRESSL", Me.UPRESSL, "UL")
            WriteCustomPressureEnvelopeToXML(w, "UPRESSR", Me.UPRESSR, "UR")
            WriteCustomPressureEnvelopeToXML(w, "DR_PRESS", Me.DR_PRESS, "DR")
            WriteCustomPressureEnvelopeToXML(w, "RES_PRESS", Me.RES_PRESS, "RES")
            WriteCustomPressureEnvelopeToXML(w, "EQ_PRESS", Me.EQ_Press, "EQ")


            ' The flag is written unconditionally. The start surface it refers to is written only
            ' when one exists.
            w.WriteElementString("UseSlopeAutoSearchStartSurface", Me.UseSlopeAutoSearchStartSurface)
            ' When SlopeAutoSearchStart is Nothing, no SLP element is written at all, so the
            ' output may lack it.
            If Me.SlopeAutoSearchStart IsNot Nothing Then
                Me.SlopeAutoSearchStart.WriteToXML(w, "SLP", "SlopeAutoSearchStart")
            End If

            ' The list writer receives the whole CustomSlopeSurface collection with the element
            ' name and the "all" argument. Any Nothing handling happens inside that writer.
            SurfaceLine.WriteListToXML(w, Me.CustomSlopeSurface, "CustomSlopeSurface", "all")

            ' Writing changes the stage here: a missing MinPressureOpts is replaced by a new
            ' default instance and kept afterwards. This guarantees that a MinPress element is
            ' always written.
            If Me.MinPressureOpts Is Nothing Then Me.MinPressureOpts = New MinDrivingPressures
            ' Runs after the check above, so MinPressureOpts is never Nothing at this point.
            Me.MinPressureOpts.WriteToXML(w, "MinPress")

            ' The roller compaction loads are written as a list under RollerCompact by the shared
            ' list writer.
            RollerLoad.WriteXMLlist(w, Me.RollerCompact, "RollerCompact")

            w.WriteElementString("UseArcLengthControl", Me.UseArcLengthControl)
            w.WriteElementString("UseCustomFEtolerance", Me.UseCustomFEtolerance)

            ' The three FE_ tolerance values are written even when UseCustomFEtolerance is off.
            w.WriteElementString("FE_ConvergeTolerance", Me.FE_ConvergeTolerance)
            w.WriteElementString("FE_InitialSubStepIncrement", Me.FE_InitialSubStepIncrement)
            w.WriteElementString("FE_SubStepRelativeTolerance", Me.FE_SubStepRelativeTolerance)

            ' AnalysisType, dynaDt and dynaN are written as plain sibling elements, with no check
            ' that they fit together.
            w.WriteElementString("AnalysisType", Me.AnalysisType)
            w.WriteElementString("dynaDt", Me.dynaDt)
            w.WriteElementString("dynaN", Me.dynaN)

            ' The wave settings write their own nested Waves element. Only IsTidal is taken from
            ' Water, as a single dotted element.
            Me.WaveSettings.WriteToXml(w, "Waves")
            w.WriteElementString("Water.IsTidal", Me.Water.IsTidal)

            w.WriteElementString("UseCustomFSpiles", Me.UseCustomFSpiles)

            ' The two pile factors are written regardless of UseCustomFSpiles, as with the other
            ' flag-and-value pairs.
            w.WriteElementString("FS_PILE_SHAFT", Me.FS_PILE_SHAFT)
            w.WriteElementString("FS_PILE_BEARING", Me.FS_PILE_BEARING)

            w.WriteElementString("PileSTRcode", Me.PileSTRcode)

            w.WriteElementString("InclinoReadType", Me.InclinoReadType)

            w.WriteElementString("FHWA_PECK_SOFT_CLAY_METHOD", Me.FHWA_PECK_SOFT_CLAY_METHOD)
            ' Inclinometer readings are written only when present. They go under the element name
            ' IclinoRead, with True passed to their writer.
            If Me.InclinoRead IsNot Nothing Then
                Me.InclinoRead.WriteToXML(w, "IclinoRead", True)
            End If

            ' TunnelOpts, when present, is written under the short name Opts. When it is Nothing,
            ' no element is written.
            If Me.TunnelOpts IsNot Nothing Then Me.TunnelOpts.WriteToXML(w, "Opts")

            ' Closes StageMethods. If any earlier write throws, this line is not reached and the
            ' element is left open in the writer.
            W.WriteEndElement()
        End Sub

    End Class
End Module
