' Copies the settings of one Stage into another Stage instance, field by field, with Boolean flags
' choosing which groups are copied. Copy is the broad entry point: it optionally copies the name,
' always runs Copy_Methods with soil codes, custom pressures and custom slope surfaces turned on,
' and then optionally copies ground surfaces, the base-wall flag and groundwater data.
' CopyStage_Surfaces first copies the ground surfaces and three custom pressure profiles, and can
' then run Copy_Methods without soil codes or slope surfaces. Array members on the target are
' re-dimensioned before their elements are copied, and most nested settings objects are handed to
' their own Copy, CopyTo or Clone members. Two steps create a missing object on the source itself
' before reading from it.
Partial Module MOD_StageClass
    Partial Public Class Stage

        ''' <summary>
        ''' Fills ST2 from this stage. ST2 is ByRef, so a Nothing argument is replaced by a new
        ''' Stage that the caller receives. Copy_Methods runs before the surface, wall and water
        ''' steps, so those steps write on top of an already filled target.
        ''' </summary>
        Public Sub Copy(ByRef ST2 As Stage, ByVal CopyWallActive As Boolean, ByVal CopySurface As Boolean, ByVal OptCopyWater As Boolean, ByVal OptCopyName As Boolean)

            If ST2 Is Nothing Then
                ST2 = New Stage
            End If

            ' When OptCopyName is False, ST2 keeps the name it already had, or the constructor's
            ' value if it was just created.
            If OptCopyName = True Then
                ST2.Name = Me.Name
            End If

            ' The literals turn on soil codes, custom pressures and custom slope surfaces, and the
            ' final False means the analysis type is copied as well. The parameters are ByRef, but
            ' literals send nothing back to this method.
            Copy_Methods(ST2, True, True, True, False)

            ' Copy_Methods does not copy SurfaceL or SurfaceR, so without this flag ST2 keeps its
            ' own ground surfaces.
            If CopySurface = True Then
                Call CopyStage_Surface(ST2)
            End If

            ' BaseWallIsActive is set nowhere else in this file, so it changes only when this flag
            ' is set.
            If CopyWallActive = True Then
                ST2.BaseWallIsActive = Me.BaseWallIsActive
            End If

            ' Copy_Methods has already set ST2.Water.IsTidal, and CopyStage_WaterData does not
            ' write IsTidal, so the earlier value survives this call.
            If OptCopyWater = True Then
                Call CopyStage_WaterData(Me.Water, ST2.Water)
            End If

        End Sub

        ''' <summary>
        ''' Scalar settings are always copied, except the analysis type when DoNotCopyAnalysisType
        ''' is set. The other flags decide whether soil-code selections, custom pressure profiles
        ''' and custom slope surfaces are copied as well.
        ''' </summary>
        Public Sub Copy_Methods(ByRef ST2 As Stage, ByRef CopySoilCodeOptionsB As Boolean, ByRef CopyCustomPressuresB As Boolean, ByRef CopyCustomSlopeSurfaces As Boolean, ByRef DoNotCopyAnalysisType As Boolean)
            ' n is reused as the upper bound in every array block below. Each block sets n again
            ' before using it.
            Dim n As Integer
            Dim I As Integer

            ' ST2 is ByRef, so a new Stage created here is returned to the caller. Callers such as
            ' Copy rely on this when they pass Nothing.
            If ST2 Is Nothing Then
                ST2 = New Stage
            End If

            ' Each plain assignment from here mirrors one setting. A new Stage setting that is not
            ' added to this list is not copied, and ST2 keeps its old value for it.
            ST2.AnalyzeSlopeStability = Me.AnalyzeSlopeStability
            ST2.Calculate_BasalFS = Me.Calculate_BasalFS
            ' This BasalFSmethod instance exists only so its Copy can be called. Copy reads this
            ' stage's BasalFS_Methods and writes ST2's.
            Dim b As BasalFSmethod = New BasalFSmethod(0)
            b.Copy(BasalFS_Methods, ST2.BasalFS_Methods)

            ST2.WallConditions = Me.WallConditions
            ST2.PerformConsolidation = Me.PerformConsolidation
            ST2.Clough_Calculate = Me.Clough_Calculate
            ST2.Converge = Me.Converge
            ST2.Drive_PressureMethod = Me.Drive_PressureMethod
            ST2.PerformStrengthReductionAnalysis = Me.PerformStrengthReductionAnalysis
            ST2.DriveType_PressuresBelowGrade = Me.DriveType_PressuresBelowGrade
            ' The members are copied one by one into ST2's existing
            ' Drive_ActiveSlopeSettingsBelowGrade object, so that object must already exist on
            ' ST2.
            ST2.Drive_ActiveSlopeSettingsBelowGrade.PressureStart = Me.Drive_ActiveSlopeSettingsBelowGrade.PressureStart
            ST2.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope = Me.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope
            ST2.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT = Me.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT
            ST2.Drive_ActiveSlopeSettingsBelowGrade.UseH = Me.Drive_ActiveSlopeSettingsBelowGrade.UseH
            ST2.Drive_ActiveSlopeSettingsBelowGrade.mH = Me.Drive_ActiveSlopeSettingsBelowGrade.mH
            ST2.Bearing_Capacity_Equation = Me.Bearing_Capacity_Equation
            ST2.Drive_Ka_Htri = Me.Drive_Ka_Htri
            ST2.Drive_Ka_HtriBot = Me.Drive_Ka_HtriBot
            ST2.Drive_Ka_Mult = Me.Drive_Ka_Mult
            ST2.Drive_KaKoRat = Me.Drive_KaKoRat
            ST2.Drive_Use3D = Me.Drive_Use3D
            ST2.Drive_3DUseSimpleWedge = Me.Drive_3DUseSimpleWedge
            ST2.Drive_TwoStep_RM1 = Me.Drive_TwoStep_RM1
            ST2.Drive_TwoStep_RM2 = Me.Drive_TwoStep_RM2
            ST2.Drive_TwoStep_PERCENT = Me.Drive_TwoStep_PERCENT
            ST2.mClay = Me.mClay
            ST2.Drive_KaTrap_UseHdefinition = Me.Drive_KaTrap_UseHdefinition
            ST2.Drive_AdaptiveApparent_HtriangType = Me.Drive_AdaptiveApparent_HtriangType
            ST2.Drive_AdaptiveApparent_HsupBot = Me.Drive_AdaptiveApparent_HsupBot
            ST2.Drive_AdaptiveApparent_HsupTop = Me.Drive_AdaptiveApparent_HsupTop
            ST2.Drive_AdaptiveApparent_PressureMethod = Me.Drive_AdaptiveApparent_PressureMethod
            ST2.Drive_AdaptiveApparent_mKa = Me.Drive_AdaptiveApparent_mKa
            ST2.Drive_AdaptiveApparent_UsePeckForSu = Me.Drive_AdaptiveApparent_UsePeckForSu
            ST2.Drive_AdaptiveApparent_mHthrust = Me.Drive_AdaptiveApparent_mHthrust
            ST2.Drive_UseHfromBrokenSlope = Me.Drive_UseHfromBrokenSlope
            ST2.FixedEarth = Me.FixedEarth
            ST2.FreeEarth = Me.FreeEarth
            ST2.UseRowesMomentReduction = Me.UseRowesMomentReduction
            ST2.FS_STR_Wall = Me.FS_STR_Wall
            ST2.Multi_Auto = Me.Multi_Auto
            ST2.Multi_DistributeF = Me.Multi_DistributeF
            ST2.Multi_Fixed = Me.Multi_Fixed
            ST2.Mutli_PreviousDx = Me.Mutli_PreviousDx
            ST2.Resist_PressureMethod = Me.Resist_PressureMethod
            ST2.Resist_Ko_M = Me.Resist_Ko_M
            ST2.Resist_KpDIV = Me.Resist_KpDIV
            ST2.Resist_IgnorePassiveForEmbedmentDepth = Me.Resist_IgnorePassiveForEmbedmentDepth
            ST2.Resist_IgnorePasssiveDepth = Me.Resist_IgnorePasssiveDepth
            ' RES_PassiveSlopeSettings is filled member by member in the same way, so ST2's
            ' instance must already exist.
            ST2.RES_PassiveSlopeSettings.PressureStart = Me.RES_PassiveSlopeSettings.PressureStart
            ST2.RES_PassiveSlopeSettings.DepthToStart = Me.RES_PassiveSlopeSettings.DepthToStart
            ST2.RES_PassiveSlopeSettings.PassiveSlope = Me.RES_PassiveSlopeSettings.PassiveSlope
            ST2.RES_PassiveSlopeSettings.PassiveSlopeBelowGWT = Me.RES_PassiveSlopeSettings.PassiveSlopeBelowGWT
            ST2.RES_Use3D = Me.RES_Use3D
            ST2.RES_PassiveSofteningDepth = Me.RES_PassiveSofteningDepth
            ST2.RES_UsePassiveSofteningCohesion = Me.RES_UsePassiveSofteningCohesion
            ' Schedule values (duration, start, end and overlap) are copied as a group, so the
            ' copy has the same timing as the source.
            ST2.Stage_Duration = Me.Stage_Duration
            ST2.Stage_EndDate = Me.Stage_EndDate
            ST2.Stage_Overlap = Me.Stage_Overlap
            ST2.Stage_StartDate = Me.Stage_StartDate

            ST2.UndrainedAnalysis = Me.UndrainedAnalysis

            ST2.Use_FS_Embed = Me.Use_FS_Embed
            ST2.Use_FS_PAS = Me.Use_FS_PAS
            ST2.Use_FS_ROT = Me.Use_FS_ROT
            ST2.Use_FS_ROT_NETMETHOD = Me.Use_FS_ROT_NETMETHOD
            ST2.Use_FS_Circular = Me.Use_FS_Circular
            ST2.Use_FS_TipWedge = Me.Use_FS_TipWedge
            ST2.CircularFS_SlopeMethod = Me.CircularFS_SlopeMethod

            ST2.UseAutoSchedule = Me.UseAutoSchedule
            ST2.UseCost = Me.UseCost
            ST2.UseWallAxial = Me.UseWallAxial
            ST2.IncludeWallWeight = Me.IncludeWallWeight
            ST2.UseWallFRA = Me.UseWallFRA
            ST2.UseWallFRP = Me.UseWallFRP
            ST2.UseWallFS = Me.UseWallFS
            ST2.UseWallKaC = Me.UseWallKaC
            ST2.UseWallKpC = Me.UseWallKpC

            ST2.RESIST_KP_EQUATION_DFR = Me.RESIST_KP_EQUATION_DFR

            'SETTLEMENT DATA

            ST2.SETTL_Calc = Me.SETTL_Calc
            ST2.SETTL_DcminF = Me.SETTL_DcminF
            ST2.SETTL_DsF = Me.SETTL_DsF
            ST2.SETTL_nD = Me.SETTL_nD
            ST2.SETTL_Spring_Clough = Me.SETTL_Spring_Clough
            ST2.SETTL_SupportsArePermanent = Me.SETTL_SupportsArePermanent
            ST2.SETTL_iFP = Me.SETTL_iFP
            ST2.Clough_Factors = Me.Clough_Factors

            ST2.SETTL_RAT_CANT = Me.SETTL_RAT_CANT
            ST2.SETTL_RAT_SUP_INPLACE = Me.SETTL_RAT_SUP_INPLACE
            ST2.SETTL_RAT_SUP_REMOVED = Me.SETTL_RAT_SUP_REMOVED
            ST2.STRIP_UseParatie = Me.STRIP_UseParatie
            ST2.STRIP_BETA = Me.STRIP_BETA

            '9.2 slope stability
            ST2.Use_Zcut = Me.Use_Zcut
            ST2.Zcut = Me.Zcut

            'wall beam type
            ST2.WallBeamAnalysisType = Me.WallBeamAnalysisType
            ST2.WallBeam_NegativeMomentPercent = Me.WallBeam_NegativeMomentPercent

            ' With the flag off, ST2 keeps its own soil code case, index and use settings, and its
            ' multiple-code arrays are only resized.
            If CopySoilCodeOptionsB = True Then

                ST2.SoilCode_Case = Me.SoilCode_Case
                ST2.SoilCode_Index = Me.SoilCode_Index
                ST2.SoilCode_Use = Me.SoilCode_Use

                ST2.UseMultipleCodes = Me.UseMultipleCodes
                Try 'copy multiple code selections
                    ' Mult_CodesIsIncluded is indexed with the bound of Mult_Codes. If Mult_Codes
                    ' is Nothing, or the inclusion array is shorter, an exception moves control to
                    ' the Catch, even part way through the loop.
                    n = Me.Mult_Codes.GetUpperBound(0)
                    ' ReDim without Preserve throws away ST2's previous entries, so the target
                    ' ends up exactly as long as the source. For example, a source upper bound of
                    ' 3 gives two arrays of 4 entries, and indices 0 to 3 are copied.
                    ReDim ST2.Mult_Codes(n)
                    ReDim ST2.Mult_CodesIsIncluded(n)
                    For I = 0 To n
                        ST2.Mult_Codes(I) = Me.Mult_Codes(I)
                        ST2.Mult_CodesIsIncluded(I) = Me.Mult_CodesIsIncluded(I)
                    Next I
                Catch ex As Exception
                    ' The fallback sizes both target arrays to the UserSoilCodes upper bound.
                    ' Preserve keeps whatever the target already held up to that length, including
                    ' entries the failed loop had already copied.
                    n = MOD_SoilCodes.UserSoilCodes.GetUpperBound(0)
                    ReDim Preserve ST2.Mult_Codes(n)
                    ReDim Preserve ST2.Mult_CodesIsIncluded(n)
                End Try
            Else
                ' ST2's own selections are kept but fitted to the current user soil code list. For
                ' example, a target with 3 entries and a UserSoilCodes upper bound of 5 ends up
                ' with 6 entries: the first 3 are kept and the new ones take default values. Any
                ' exception here is ignored.
                Try
                    n = MOD_SoilCodes.UserSoilCodes.GetUpperBound(0)
                    ReDim Preserve ST2.Mult_Codes(n)
                    ReDim Preserve ST2.Mult_CodesIsIncluded(n)
                Catch ex As Exception

                End Try
            End If


            ST2.mElasticLoads = Me.mElasticLoads
            ST2.UsePassiveInteractionFactor = Me.UsePassiveInteractionFactor
            ST2.DeadManInteractionFactor = Me.DeadManInteractionFactor

            '630 EQ wall
            ST2.EQ_ax = Me.EQ_ax
            ' The earthquake settings are all copied without any flag.
            ST2.EQ_ay = Me.EQ_ay
            ST2.EQ_UseCodeAx = Me.EQ_UseCodeAx
            ST2.EQ_CodeIndex = Me.EQ_CodeIndex
            ST2.EQ_Hexc = Me.EQ_Hexc
            ST2.EQ_Method = Me.EQ_Method
            ST2.EQ_Use = Me.EQ_Use
            ST2.EQ_B = Me.EQ_B
            ST2.EQ_kFlag = Me.EQ_kFlag
            ST2.EQ_Ru = Me.EQ_Ru
            ST2.EQ_Ubot = Me.EQ_Ubot
            ST2.EQ_Utop = Me.EQ_Utop
            ST2.EQ_Zbot = Me.EQ_Zbot
            ST2.EQ_Ztop = Me.EQ_Ztop
            ST2.EQ_aHbase = Me.EQ_aHbase
            ST2.EQ_aMax = Me.EQ_aMax
            ST2.EQ_DXallowDes = Me.EQ_DXallowDes
            ST2.EQ_Gamma = Me.EQ_Gamma
            ST2.EQ_R = Me.EQ_R
            ST2.EQ_kH = Me.EQ_kH
            ST2.EQ_Kv_DH = Me.EQ_Kv_DH
            ST2.EQ_S = Me.EQ_S
            ST2.EQ_St = Me.EQ_St
            ST2.EQ_Tc = Me.EQ_Tc
            ST2.EQ_vMax = Me.EQ_vMax
            ST2.EQ_VmaxByAmax = Me.EQ_VmaxByAmax
            ST2.EQ_ZS = Me.EQ_ZS
            ST2.EQ_Fo = Me.EQ_Fo
            ST2.EQ_UseCodeAx = Me.EQ_UseCodeAx
            ST2.EQ_SoilType = Me.EQ_SoilType
            ST2.EQ_WallIsRigid = Me.EQ_WallIsRigid
            ST2.EQ_Rmethod = Me.EQ_Rmethod
            ST2.EQ_ITA_alpha = Me.EQ_ITA_alpha
            ST2.EQ_ITA_beta = Me.EQ_ITA_beta
            ST2.EQ_ITA_Us = Me.EQ_ITA_Us
            ST2.EQ_UseWallInertia = Me.EQ_UseWallInertia
            ST2.EQ_UseCustomHwall = Me.EQ_UseCustomHwall
            ST2.EQ_Hwall = Me.EQ_Hwall
            ST2.EQ_HydroDynamic_UsePressures = Me.EQ_HydroDynamic_UsePressures
            ST2.EQ_UseCustomTrapezoid = Me.EQ_UseCustomTrapezoid
            ST2.EQ_TrapTopPercent = Me.EQ_TrapTopPercent
            ST2.EQ_IgnoreFreeWaterHydrodynamic = Me.EQ_IgnoreFreeWaterHydrodynamic
            ST2.EQ_UseAutoActiveSearchFX_EQ = Me.EQ_UseAutoActiveSearchFX_EQ
            ST2.EQ_MO_TO_ROCK = Me.EQ_MO_TO_ROCK


            ST2.UseNetWaterForceMethod = Me.UseNetWaterForceMethod
            ST2.Use50PerCentLimitStiffProfiles = Me.Use50PerCentLimitStiffProfiles

            ST2.Use_UserTiebackGEOFS = Me.Use_UserTiebackGEOFS
            ST2.FS_TiebackGEO = Me.FS_TiebackGEO

            ST2.TiebackSTRmode = Me.TiebackSTRmode
            ST2.FS_TiebackSTR = Me.FS_TiebackSTR

            ST2.PassiveMaxPressure = Me.PassiveMaxPressure
            ST2.UseMaxPassivePressure = Me.UseMaxPassivePressure
            ST2.UseElasticityRigidityEquations = Me.UseElasticityRigidityEquations
            ST2.PARATIE_UseConventionalFS = Me.PARATIE_UseConventionalFS
            ST2.UseLongTermConditions = Me.UseLongTermConditions

            ' WedgeSettings is filled member by member into ST2's existing object rather than
            ' being replaced.
            ST2.WedgeSettings.UseWedgeOptimization = Me.WedgeSettings.UseWedgeOptimization
            ST2.WedgeSettings.WEDGE_ADJUST_FOR_LIMITS = Me.WedgeSettings.WEDGE_ADJUST_FOR_LIMITS
            ST2.WedgeSettings.Wedge_PAS_DX = Me.WedgeSettings.Wedge_PAS_DX
            ST2.WedgeSettings.Wedge_ACT_DX = Me.WedgeSettings.Wedge_ACT_DX
            ST2.WedgeSettings.Wedge_ForceACT = Me.WedgeSettings.Wedge_ForceACT
            ST2.WedgeSettings.Wedge_ForcePAS = Me.WedgeSettings.Wedge_ForcePAS
            ST2.WedgeSettings.Wedge_ACTmax = Me.WedgeSettings.Wedge_ACTmax
            ST2.WedgeSettings.Wedge_ACTmin = Me.WedgeSettings.Wedge_ACTmin
            ST2.WedgeSettings.Wedge_PASmax = Me.WedgeSettings.Wedge_PASmax
            ST2.WedgeSettings.Wedge_PASmin = Me.WedgeSettings.Wedge_PASmin
            ST2.WedgeSettings.WedgeAnalysisType = Me.WedgeSettings.WedgeAnalysisType
            ST2.WedgeSettings.UsePressureRatingMethod = Me.WedgeSettings.UsePressureRatingMethod
            ST2.WedgeSettings.THETA = Me.WedgeSettings.THETA
            ST2.WedgeSettings.UseDistributionAngleActive = Me.WedgeSettings.UseDistributionAngleActive

            ST2.UseDifferentCenterWaterEL = Me.UseDifferentCenterWaterEL
            ST2.OptionStoreIntermediateSlopes = Me.OptionStoreIntermediateSlopes
            ST2.IncludeWallFrictionForClays = Me.IncludeWallFrictionForClays
            ST2.SlopeCharacterize = Me.SlopeCharacterize
            ST2.FSslopeMinSuggested = Me.FSslopeMinSuggested

            ' CALTRANS_Settings is also copied member by member, so ST2's instance must exist.
            ST2.CALTRANS_Settings.AssumeNegativeDisplacementAtBase = Me.CALTRANS_Settings.AssumeNegativeDisplacementAtBase
            ST2.CALTRANS_Settings.mTopStrut = Me.CALTRANS_Settings.mTopStrut
            ST2.CALTRANS_Settings.MultiplyTopStrutForce = Me.CALTRANS_Settings.MultiplyTopStrutForce
            ST2.CALTRANS_Settings.NegPercentDX = Me.CALTRANS_Settings.NegPercentDX
            ST2.CALTRANS_Settings.UseCantileverDeflectionMethod = Me.CALTRANS_Settings.UseCantileverDeflectionMethod
            ST2.CALTRANS_Settings.DoFixDepthPercent = Me.CALTRANS_Settings.DoFixDepthPercent
            ST2.CALTRANS_Settings.OptModifyWL2 = Me.CALTRANS_Settings.OptModifyWL2
            ST2.CALTRANS_Settings.WLbyVAL = Me.CALTRANS_Settings.WLbyVAL

            ST2.Calculate_AxialGEO = Me.Calculate_AxialGEO

            ' These nested settings objects copy themselves into ST2's existing instances through
            ' CopyTo, so ST2 must already hold non-Nothing targets.
            Me.ActiveCFS.CopyTo(ST2.ActiveCFS)
            Me.PassiveCFS.CopyTo(ST2.PassiveCFS)

            Me.ArchingSettingsNL.CopyTo(ST2.ArchingSettingsNL)

            Me.SheetPileCorrosionSettings.Copy(ST2.SheetPileCorrosionSettings, True)

            ' Five profiles follow the same pattern: UPRESSL, UPRESSR, DR_PRESS, RES_PRESS and
            ' EQ_Press. Each has its own Try, so a failure in one does not stop the others.
            If CopyCustomPressuresB = True Then
                Try
                    ' The bound comes from P, and Y is read with the same index. For example, a P
                    ' upper bound of 4 gives target P and Y arrays of 5 entries each, with indices
                    ' 0 to 4 copied. A Nothing P, or a shorter Y, moves control to the Catch.
                    n = Me.UPRESSL.P.GetUpperBound(0)
                    'I can't just do a true/false check as the number of custom pressures 
                    ' being defined might change from save to save
                    ReDim ST2.UPRESSL.P(n)
                    ReDim ST2.UPRESSL.Y(n)

                    For I = 0 To n
                        ST2.UPRESSL.P(I) = Me.UPRESSL.P(I)
                        ST2.UPRESSL.Y(I) = Me.UPRESSL.Y(I)
                    Next
                Catch ex As Exception
                    ' The fallback rebuilds the target as two 2-entry arrays. Only Y(1) is set, to
                    ' -1, and every other entry keeps its default value. Anything copied before
                    ' the failure is discarded.
                    n = 1
                    ReDim ST2.UPRESSL.P(n)
                    ReDim ST2.UPRESSL.Y(n)
                    ST2.UPRESSL.Y(n) = -1

                End Try

                Try
                    n = Me.UPRESSR.P.GetUpperBound(0)
                    'I can't just do a true/false check as the number of custom pressures 
                    ' being defined might change from save to save
                    ReDim ST2.UPRESSR.P(n)
                    ReDim ST2.UPRESSR.Y(n)

                    For I = 0 To n
                        ST2.UPRESSR.P(I) = Me.UPRESSR.P(I)
                        ST2.UPRESSR.Y(I) = Me.UPRESSR.Y(I)
                    Next
                Catch ex As Exception
                    n = 1
                    ReDim ST2.UPRESSR.P(n)
                    ReDim ST2.UPRESSR.Y(n)
                    ST2.UPRESSR.Y(n) = -1

                End Try

                Try
                    n = Me.DR_PRESS.P.GetUpperBound(0)
                    'I can't just do a true/false check as the number of custom pressures 
                    ' being defined might change from save to save
                    ReDim ST2.DR_PRESS.P(n)
                    ReDim ST2.DR_PRESS.Y(n)

                    For I = 0 To n
                        ST2.DR_PRESS.P(I) = Me.DR_PRESS.P(I)
                        ST2.DR_PRESS.Y(I) = Me.DR_PRESS.Y(I)
                    Next
                Catch ex As Exception
                    n = 1
                    ReDim ST2.DR_PRESS.P(n)
                    ReDim ST2.DR_PRESS.Y(n)
                    ST2.DR_PRESS.Y(n) = -1

                End Try


                Try
                    n = Me.RES_PRESS.P.GetUpperBound(0)
                    'I can't just do a true/false check as the number of custom pressures 
                    ' being defined might change from save to save
                    ReDim ST2.RES_PRESS.P(n)
                    ReDim ST2.RES_PRESS.Y(n)

                    For I = 0 To n
                        ST2.RES_PRESS.P(I) = Me.RES_PRESS.P(I)
                        ST2.RES_PRESS.Y(I) = Me.RES_PRESS.Y(I)
                    Next
                Catch ex As Exception
                    n = 1
                    ReDim ST2.RES_PRESS.P(n)
                    ReDim ST2.RES_PRESS.Y(n)
                    ST2.RES_PRESS.Y(n) = -1

                End Try

                Try
                    n = Me.EQ_Press.P.GetUpperBound(0)
                    'I can't just do a true/false check as the number of custom pressures 
                    ' being defined might change from save to save
                    ReDim ST2.EQ_Press.P(n)
                    ReDim ST2.EQ_Press.Y(n)

                    For I = 0 To n
                        ST2.EQ_Press.P(I) = Me.EQ_Press.P(I)
                        ST2.EQ_Press.Y(I) = Me.EQ_Press.Y(I)
                    Next
                Catch ex As Exception
                    n = 1
                    ReDim ST2.EQ_Press.P(n)
                    ReDim ST2.EQ_Press.Y(n)
                    ST2.EQ_Press.Y(n) = -1

                End Try

            End If


            ' This flag is copied even when CopyCustomSlopeSurfaces is False, while the surfaces
            ' it refers to are copied only with the flag.
            ST2.UseSlopeAutoSearchStartSurface = Me.UseSlopeAutoSearchStartSurface
            If CopyCustomSlopeSurfaces = True Then
                ' SurfGRND is used only as the instance on which Copy is called. Its own contents
                ' are never read.
                Dim SurfGRND As ModBorings.SurfaceLine = New ModBorings.SurfaceLine
                Dim SurfLine1 As ModBorings.SurfaceLine
                Dim SurfLine2 As ModBorings.SurfaceLine

                ' The target list is cleared and rebuilt. Each entry is a new SurfaceLine filled
                ' by Copy, so ST2's list does not hold the source's SurfaceLine objects.
                ST2.CustomSlopeSurface.Clear()
                For Each SurfLine1 In Me.CustomSlopeSurface
                    SurfLine2 = New ModBorings.SurfaceLine
                    SurfGRND.Copy(SurfLine1, SurfLine2)
                    ST2.CustomSlopeSurface.Add(SurfLine2)
                Next

                ' The start surface is copied into ST2's existing SlopeAutoSearchStart object
                ' rather than assigned.
                SurfGRND.Copy(Me.SlopeAutoSearchStart, ST2.SlopeAutoSearchStart)
            End If

            'added 1-8-09
            If Me.MinPressureOpts Is Nothing Then
                Me.MinPressureOpts = New MinDrivingPressures()
            End If
            Me.MinPressureOpts.CopyTo(ST2.MinPressureOpts)


            ' A shared CopyList moves the roller compaction entries from this stage's list into
            ' ST2's.
            MOD_Compaction_Pressures.RollerLoad.CopyList(Me.RollerCompact, ST2.RollerCompact)

            'added 9/03/2010 
            ST2.UseArcLengthControl = Me.UseArcLengthControl

            ' The custom finite-element tolerance flag and its three values are copied together,
            ' so the copy keeps the same convergence settings.
            ST2.UseCustomFEtolerance = Me.UseCustomFEtolerance
            ST2.FE_ConvergeTolerance = Me.FE_ConvergeTolerance
            ST2.FE_InitialSubStepIncrement = Me.FE_InitialSubStepIncrement
            ST2.FE_SubStepRelativeTolerance = Me.FE_SubStepRelativeTolerance

            ' CopyStage_Surfaces passes its own option here, so callers can keep ST2's analysis
            ' type while copying everything else.
            If DoNotCopyAnalysisType = False Then
                ST2.AnalysisType = Me.AnalysisType
            End If
            ST2.dynaDt = Me.dynaDt
            ST2.dynaN = Me.dynaN

            ' WaveSettings and TunnelOpts are set from Clone results rather than by assigning the
            ' source's references.
            ST2.WaveSettings = Me.WaveSettings.Clone
            ' Only IsTidal is copied from the water data in this method. The other groundwater
            ' fields are handled by CopyStage_WaterData.
            ST2.Water.IsTidal = Me.Water.IsTidal
            ST2.UseCustomFSpiles = Me.UseCustomFSpiles
            ST2.FS_PILE_SHAFT = Me.FS_PILE_SHAFT
            ST2.FS_PILE_BEARING = Me.FS_PILE_BEARING
            ST2.PileSTRcode = Me.PileSTRcode

            ST2.TunnelOpts = Me.TunnelOpts.Clone

            ST2.FHWA_PECK_SOFT_CLAY_METHOD = Me.FHWA_PECK_SOFT_CLAY_METHOD

        End Sub

        ' 3/17/2014 separate method into a two steps: copy stage surfaces and then copy other methods
        Public Sub CopyStage_Surfaces(ByRef ST2 As Stage, ByRef CopyMethodsB As Boolean, _
        ByVal OptDoNotCopyAnalysisType As Boolean)

            ' The ground surfaces are copied first, then the driving, left and right custom
            ' pressure profiles.
            Call CopyStage_Surface(ST2)
            ' One Try covers all three profiles. An exception in one skips the profiles after it
            ' without any notice, and leaves the ones before it copied.
            Try
                ' Unlike Copy_Methods, the bound here comes from Y, and P is read with the same
                ' index.
                Dim NL As Integer = Me.DR_PRESS.Y.GetUpperBound(0)
                ReDim ST2.DR_PRESS.Y(NL)
                ReDim ST2.DR_PRESS.P(NL)
                Dim I As Integer
                For I = 0 To NL
                    ST2.DR_PRESS.Y(I) = Me.DR_PRESS.Y(I)
                    ST2.DR_PRESS.P(I) = Me.DR_PRESS.P(I)
                Next

                NL = Me.UPRESSL.Y.GetUpperBound(0)
                ReDim ST2.UPRESSL.Y(NL)
                ReDim ST2.UPRESSL.P(NL)
                For I = 0 To NL
                    ST2.UPRESSL.Y(I) = Me.UPRESSL.Y(I)
                    ST2.UPRESSL.P(I) = Me.UPRESSL.P(I)
                Next

                NL = Me.UPRESSR.Y.GetUpperBound(0)
                ReDim ST2.UPRESSR.Y(NL)
                ReDim ST2.UPRESSR.P(NL)
                For I = 0 To NL
                    ST2.UPRESSR.Y(I) = Me.UPRESSR.Y(I)
                    ST2.UPRESSR.P(I) = Me.UPRESSR.P(I)
                Next


            Catch ex As Exception

            End Try

            ' The flags turn off soil codes and slope surfaces but turn on custom pressures. That
            ' call copies DR_PRESS, UPRESSL and UPRESSR again and also copies RES_PRESS and
            ' EQ_Press, and it passes on the analysis-type option.
            If CopyMethodsB = True Then
                Me.Copy_Methods(ST2, False, True, False, OptDoNotCopyAnalysisType)
            End If

        End Sub


        ''' <summary>
        ''' Mirrors SurfaceL and SurfaceR onto ST2, and a Nothing source side makes the target side
        ''' Nothing. Every index is overwritten after ReDim Preserve, so the target ends up exactly
        ''' as long as the source. For example, a source upper bound of 2 cuts a 6-entry target to 3
        ''' entries, all from the source. ST2 itself is not created here.
        ''' </summary>
        Public Sub CopyStage_Surface(ByRef ST2 As Stage)

            If Not Me.SurfaceL Is Nothing Then
                Dim n As Integer = Me.SurfaceL.GetUpperBound(0)

                ReDim Preserve ST2.SurfaceL(n)

                Dim I As Integer
                For I = 0 To n
                    ST2.SurfaceL(I) = Me.SurfaceL(I)
                Next

            Else
                ST2.SurfaceL = Nothing
            End If


            If Not Me.SurfaceR Is Nothing Then
                Dim n As Integer = Me.SurfaceR.GetUpperBound(0)

                ReDim Preserve ST2.SurfaceR(n)

                Dim I As Integer
                For I = 0 To n
                    ST2.SurfaceR(I) = Me.SurfaceR(I)
                Next

            Else
                ST2.SurfaceR = Nothing
            End If


        End Sub

        ''' <summary>
        ''' Follows the same rules as CopyStage_Surface but only for SurfaceL, so ST2's SurfaceR is
        ''' left as it was.
        ''' </summary>
        Public Sub CopyStage_SurfaceLeft(ByRef ST2 As Stage)

            If Not Me.SurfaceL Is Nothing Then
                Dim n As Integer = Me.SurfaceL.GetUpperBound(0)

                ReDim Preserve ST2.SurfaceL(n)

                Dim I As Integer
                For I = 0 To n
                    ST2.SurfaceL(I) = Me.SurfaceL(I)
                Next I

            Else
                ST2.SurfaceL = Nothing
            End If


        End Sub

        ''' <summary>
        ''' Copies the groundwater fields from W1 into W2. W2 is ByRef, so a Nothing W2 is replaced
        ''' by a new instance that the caller receives.
        ''' </summary>
        Public Sub CopyStage_WaterData(ByRef W1 As GroundWaterStageData, ByRef W2 As GroundWaterStageData)
            If W2 Is Nothing Then
                W2 = New GroundWaterStageData
            End If

            W2.ConstantHead = W1.ConstantHead
            ' The target always gets a new SurfaceLine, so any custom surface W2 held before is
            ' dropped whatever W1 holds.
            W2.CustomSurface = New SurfaceLine
            If W1.CustomSurface Is Nothing Then
                ' The source is changed here: a missing custom surface on W1 is replaced by an
                ' empty SurfaceLine so that Copy has something to read.
                W1.CustomSurface = New SurfaceLine
            End If
            ' Copy is called on W1.CustomSurface only as a helper instance. The first argument is
            ' the source and the second is the new target.
            W1.CustomSurface.Copy(W1.CustomSurface, W2.CustomSurface)
            W2.Dexc = W1.Dexc
            W2.Mode = W1.Mode
            W2.Type = W1.Type
            W2.UpdatePressures = W1.UpdatePressures
            W2.UseCustomSurface = W1.UseCustomSurface
            W2.UseLining = W1.UseLining
            W2.UsePorePressureLines = W1.UsePorePressureLines
            W2.Z = W1.Z
            W2.Zexc = W1.Zexc

        End Sub


    End Class

End Module
