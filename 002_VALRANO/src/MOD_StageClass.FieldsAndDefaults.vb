' Holds one excavation stage's analysis options and results as public fields of the Stage class,
' with integer option codes named by nearby constants, and resets those options to defaults. The
' constructor only seeds the basal stability method list with one entry. SetDefaultStageMethods
' needs a DesignSection whose Staging(iWall).MyWall is set, and filled UserSoilCodes and
' UnitConvert tables. From these it builds two-point pressure envelopes spanning that wall,
' chooses values that depend on the unit system and creates fresh calculator objects. Result
' values and most IsCalculated flags are left untouched by the reset.
Imports VALRANO.MOD_Stages
Imports VALRANO.MOD_SlopeActivePassive
Imports VALRANO.MODwater
Imports VALRANO.ModMain
Imports VALRANO.MOD_SoilCodes
Partial Module MOD_StageClass
    ''' <summary>
    ''' Codes for the WallConditions field, which starts at WallConditions_General (0) from its
    ''' initializer and is not changed by SetDefaultStageMethods.
    ''' </summary>
    Public Const WallConditions_General As Integer = 0
    Public Const WallConditions_Temporary As Integer = 1
    Public Const WallConditions_Permanent As Integer = 2
    Public Const WallConditions_Extreme As Integer = 3

    Partial Public Class Stage
        Public Name As String

        Public Converge As Double
        Public SurfaceL() As Dpoint
        Public SurfaceR() As Dpoint
        ''' <summary>
        ''' Created by its field initializer together with the stage instance, so it exists before
        ''' the constructor body runs.
        ''' </summary>
        Public Water As New GroundWaterStageData

        Public GRP_L As DetectionPath
        Public GRP_R As DetectionPath

        Public DR_Side As Integer ' 1 = left 0 = right
        '
        Public SpringIsCalculated As Boolean
        ''' <summary>
        ''' Neither FEM flag is cleared by SetDefaultStageMethods.
        ''' </summary>
        Public FEM_IsCalculated As Boolean
        Public FEM_ResultsAvailable As Boolean
        '
        Public Drive_PressureMethod As Integer
        ''' <summary>
        ''' Drive_Ka_Htri is reset to 25.0, but Drive_Ka_HtriBot is not touched by
        ''' SetDefaultStageMethods.
        ''' </summary>
        Public Drive_Ka_Htri, Drive_Ka_HtriBot As Double
        Public Drive_Ka_Mult As Double
        Public Drive_KaKoRat As Double
        Public Drive_TwoStep_RM1, Drive_TwoStep_RM2 As Double
        ''' <summary>
        ''' Only this initializer sets 50, and SetDefaultStageMethods does not touch it, so a reset
        ''' stage keeps any earlier value.
        ''' </summary>
        Public Drive_TwoStep_PERCENT As Double = 50
        '
        Public DriveType_PressuresBelowGrade As Integer ' 0 = normal 1 = zero press below grade, 2 = force ka pressures below grade

        ''' <summary>
        ''' Values stored in DriveType_PressuresBelowGrade. The comment on that field lists only
        ''' codes 0 to 2, while codes 3 and 4 are also defined here.
        ''' </summary>
        Public Const DriveType_Normal_BelowSubgrade As Integer = 0
        Public Const DriveType_Zero_BelowSubgrade As Integer = 1
        Public Const DriveType_ForceKaBelowSubgrade As Integer = 2
        Public Const DriveType_ActiveSlopeBelowSubgrade As Integer = 3

        Public Const DriveType_NYCDEP_BelowSubgrade As Integer = 4

        ''' <summary>
        ''' Driving-side custom envelope of paired depth (Y) and pressure (P) arrays.
        ''' SetDefaultStageMethods rebuilds it with two points.
        ''' </summary>
        Public DR_PRESS As CustomPressureEnvelope
        Public Drive_KaTrap_UseHdefinition As Boolean

        Public Drive_AdaptiveApparent_HtriangType As Integer
        Public Drive_AdaptiveApparent_HsupTop As Double
        Public Drive_AdaptiveApparent_HsupBot As Double 'this is HtriB in the paper
        ''' <summary>
        ''' Codes for Drive_AdaptiveApparent_HtriangType. The reset does not set that field, so a
        ''' new stage keeps the Integer default 0, the User code.
        ''' </summary>
        Public Const Drive_AdaptiveApparent_HtriangType_User As Integer = 0
        Public Const Drive_AdaptiveApparent_HtriangType_PercentSupport As Integer = 1
        Public Drive_AdaptiveApparent_PressureMethod As Integer
        Public Drive_AdaptiveApparent_mKa As Double
        Public Drive_AdaptiveApparent_UsePeckForSu As Boolean
        Public Drive_AdaptiveApparent_mHthrust As Double

        ''' <summary>
        ''' Codes for Drive_AdaptiveApparent_PressureMethod. The reset does not set that field, so a
        ''' new stage keeps 0, FromActive.
        ''' </summary>
        Public Const Drive_AdaptiveApparent_FromActive As Integer = 0
        Public Const Drive_AdaptiveApparent_FromHsoils As Integer = 1
        Public Const Drive_AdaptiveApparent_FromHsoilThrust As Integer = 2
        Public Const Drive_AdaptiveApparent_FromBetweenKaKo As Integer = 3

        Public Drive_ActiveSlopeSettingsBelowGrade As ActivePressureSlopeSettingsBelowSubgrade


        '3D DRIVING SETTINGS
        Public Drive_Use3D As Boolean
        Public Drive_3DUseSimpleWedge As Boolean
        ''' <summary>
        ''' Starts True from its initializer and is not reset by SetDefaultStageMethods.
        ''' </summary>
        Public Drive_UseHfromBrokenSlope As Boolean = True

        '
        Public Resist_PressureMethod As Integer
        Public Resist_KpDIV As Double
        Public Resist_Ko_M As Double
        Public RESIST_KP_EQUATION_DFR As Integer

        'above ignore point p = 0, below ignore point, pass = -4kpc*4c
        Public Resist_IgnorePassiveForEmbedmentDepth As Boolean
        Public Resist_IgnorePasssiveDepth As Double

        '
        Public RES_PRESS As CustomPressureEnvelope
        Public RES_PassiveSlopeSettings As PassivePressureSlopeSettings

        Public RES_Use3D As Boolean

        Public RES_UsePassiveSofteningCohesion As Boolean 'for pls cohesion softening
        Public RES_PassiveSofteningDepth As Double 'for pls cohesion softening

        '
        Public FreeEarth As Boolean
        Public FixedEarth As Boolean
        '
        Public UseRowesMomentReduction As Boolean
        Public Multi_Auto As Boolean
        Public Multi_Fixed As Boolean
        Public Mutli_PreviousDx As Boolean
        Public Multi_DistributeF As Boolean
        '
        Public Use_FS_ROT As Boolean
        Public Use_FS_ROT_NETMETHOD As Boolean
        Public Use_FS_PAS As Boolean
        Public Use_FS_Embed As Boolean
        Public Use_FS_Circular As Boolean
        Public Use_FS_TipWedge As Boolean

        Public CircularFS_SlopeMethod As Integer '0 = fellenius, 1 = modified fellenius 2 = bishops simplified

        Public CircSurface As MOD_SlopeStabl.SlidingSurface
        '
        Public HasFailed As Boolean
        Public ReqToe As Double
        Public ToeFS As Double
        Public ToeFSrot As Double
        Public ToeFSrot_Mdr As Double
        Public ToeFSrot_Mres As Double
        Public ToeFSpas As Double
        Public ToeFSpas_Fdr As Double
        Public ToeFSpas_Fres As Double
        Public ToeFSembed As Double

        Public ToeFS_Mob As Double
        Public ToeFSmob_Fdr As Double
        Public ToeFSmob_Fres As Double
        Public ToeFS_Circular As Double
        Public Toe_TipResist As Double
        '
        Public FS_Active As Double
        Public FS_Active_TRUE As Double
        Public FS_Active_Theory As Double
        '
        Public FS_FEM_C_PHI As Double
        Public IsCalculated As Boolean
        Public ToeFS_required As FS_RequirementsToe
        '
        Public UseNetWaterForceMethod As Boolean
        Public Pwp(,) As GroundWaterPoint
        Public FlowNetIsCalculated As Boolean
        '
        Public FShyd As Double
        Public FSupl As Double
        Public FShydIsCalculated As Boolean
        '
        Public UseWallFRA, UseWallFRP, UseWallKaC, UseWallKpC, UseWallAxial, IncludeWallWeight, UseWallFS As Boolean
        Public FS_STR_Wall As Double
        Public AnalyzeSlopeStability As Boolean


        Public SlopeStabIsCalculated As Boolean

        Public SLP(,) As MOD_SlopeStabl.SlopePoint
        Public SlopeS As MOD_SlopeStabl.SlopeSurface

        Public SlopeSur As MOD_SlopeStabl.SlidingSurface

        Public SLPcrit As MOD_SlopeStabl.SlopePoint

        Public SlopeSurfaceIntermediate() As ModBorings.SurfaceLine
        ''' <summary>
        ''' SetDefaultStageMethods empties this list with Clear rather than replacing it, so any
        ''' other reference to the same list also sees it emptied.
        ''' </summary>
        Public CustomSlopeSurface As New List(Of ModBorings.SurfaceLine)


        Public UseSlopeAutoSearchStartSurface As Boolean
        ''' <summary>
        ''' Created once with the stage. Neither it nor UseSlopeAutoSearchStartSurface is touched by
        ''' the reset.
        ''' </summary>
        Public SlopeAutoSearchStart As New ModBorings.SurfaceLine

        Public OptionStoreIntermediateSlopes As Boolean
        Public Cost_S As MOD_COST.StageCost
        Public UseCost As Boolean

        Public UseAutoSchedule As Boolean

        Public CostIsCalculated As Boolean

        Public Stage_StartDate, Stage_EndDate As Date
        Public Stage_Overlap, Stage_Duration As Double

        Public Calculate_BasalFS As Boolean '=true calculate basal stability

        ''' <summary>
        ''' The constructor adds one BasalFSmethod(0). SetDefaultStageMethods neither clears nor
        ''' re-adds entries, so repeated resets keep whatever list is present.
        ''' </summary>
        Public BasalFS_Methods As New List(Of BasalFSmethod)
        Public FS_BasalStability As Double
        Public FS_BasalIsCalculated As Boolean
        '
        Public EI_Stiff As Double
        Public DX_Clough As Double
        Public DX_CloughP As Double
        Public FS_Clouph As Double
        Public FS_Bearing As Double
        Public Clough_Calculate As Boolean '= true calculate settlement
        Public Clough_Factors As Boolean '= true calculate settlement using ST. Clough Factors 1970
        Public Clough_IsCalculated As Boolean
        '
        Public UndrainedAnalysis As Integer ' 0 = C'-Phi', 1 = Phi = 0, 2 = TSA
        '
        Public SoilCode_Use As Boolean
        Public SoilCode_Index As Integer
        Public SoilCode_Case As Integer
        '
        Public SETTL_Calc, SETTL_Spring_Clough, SETTL_SupportsArePermanent As Boolean
        Public SETTL_nD As Integer
        Public SETTL_xy() As Dpoint
        Public SETTL_dv() As Double
        Public SETTL_dH() As Double
        Public SETTL_Dvsmax As Double
        Public SETTL_Avs, SETTL_Ahs As Double
        Public SETTL_Dvcmax, SETTL_Avc, SETTL_Ahc As Double
        Public SETTL_DcminF As Double
        Public SETTL_DsF As Double
        Public SETTL_Dc As Double
        Public SETTL_iFP As Double
        Public SETTL_Calculated As Boolean 'flag = true settlement has been calculated
        '
        Public SETTL_Max As Double
        Public SETTL_Min As Double
        '
        Public SETTL_RAT_CANT As Double
        Public SETTL_RAT_SUP_INPLACE As Double
        Public SETTL_RAT_SUP_REMOVED As Double
        '
        '
        Public SETTL_AVX As Double
        Public SETTL_AVY As Double
        Public SETTL_Am As Double
        Public SETTL_As As Double
        Public SETTL_Apl As Double
        Public SETTL_Ad As Double
        Public SETTL_Ab As Double
        Public SETTL_Acs As Double
        Public SETTL_DxSurface As Double
        '
        Public UPRESSL As CustomPressureEnvelope
        Public UPRESSR As CustomPressureEnvelope
        '
        Public STRIP_UseParatie As Boolean
        Public STRIP_BETA As Double 'horozontal strip angle
        '
        Public STAT() As DEEP_Statistic
        Public STAT_ConfidenceParameters As DEEP_Statistic
        '
        Public UseMultipleCodes As Boolean
        ''' <summary>
        ''' SetDefaultStageMethods reallocates both flag arrays. Each gets one element per index of
        ''' the first dimension of UserSoilCodes, and all elements start False.
        ''' </summary>
        Public Mult_Codes() As Boolean
        Public Mult_CodesIsIncluded() As Boolean
        Public mClay, mElasticLoads As Double
        Public Use50PerCentLimitStiffProfiles As Boolean
        '
        Public Zcut As Double
        Public Use_Zcut As Boolean
        '
        Public EQ_Use, EQ_IsCalculated As Boolean
        Public EQ_Method As Integer
        Public EQ_UseCodeAx As Boolean
        Public EQ_CodeIndex As Integer
        Public EQ_ax, EQ_ay, EQ_B As Double
        Public EQ_Hexc As Boolean
        Public EQ_Utop, EQ_Ubot As Double
        '
        Public EQ_Ztop, EQ_Zbot As Double
        Public EQ_Ru As Double
        '
        Public EQ_kFlag As Integer
        Public EQ_St As Double
        Public EQ_Press As CustomPressureEnvelope
        '
        Public EQ_AutoDisplacement As Boolean
        Public EQ_aHbase As Double
        '
        Public EQ_S, EQ_R, EQ_Gamma As Double
        '
        Public EQ_kH As Double
        Public EQ_Kv_UH As Double
        Public EQ_Kv_DH As Double
        Public EQ_ZS As Double
        '
        Public EQ_DXallowDes As Double
        Public EQ_VmaxByAmax As Double
        Public EQ_aMax, EQ_Tc, EQ_vMax As Double
        '
        Public EQ_Fo As Double
        Public EQ_SoilType As String
        Public EQ_WallIsRigid As Boolean
        Public EQ_UseCustomHwall As Boolean
        '
        Public EQ_UseWallInertia As Boolean
        Public EQ_Hwall As Double
        '
        Public EQ_ITA_alpha As Double 'HSE alpha method
        Public EQ_ITA_beta As Double 'HSE slope distance
        Public EQ_ITA_Us As Double 'withdrawn
        '
        Public EQ_Rmethod As Integer
        Public EQ_HydroDynamic_UsePressures As Boolean
        '
        Public EQ_FEQsoil, EQ_FEQwater As Double
        '
        Public EQ_UseCustomTrapezoid As Boolean
        Public EQ_TrapTopPercent As Double

        Public EQ_IgnoreFreeWaterHydrodynamic As Boolean

        Public EQ_UseAutoActiveSearchFX_EQ As Boolean

        Public EQ_MO_TO_ROCK As Boolean
        '
        Public STRmax As Double
        '
        Public IncludeInReport As Boolean = True
        '
        Public Use_UserTiebackGEOFS As Boolean 'allows user to set Fs of tieback
        Public FS_TiebackGEO As Double
        Public TiebackSTRmode As Integer
        Public FS_TiebackSTR As Double
        '
        Public UseMaxPassivePressure As Boolean
        Public PassiveMaxPressure As Double
        '
        Public UseElasticityRigidityEquations As Boolean
        '
        Public PARATIE_UseConventionalFS As Boolean
        '
        Public UseLongTermConditions As Boolean
        '
        Public BaseWallIsActive As Boolean
        Public AnyWallIsActive As Boolean
        Public WallBottomActive As Double
        Public WallTopActive As Double
        '
        Public WedgeSettings As WedgeAnalysisSettings
        '
        Public UseDifferentCenterWaterEL As Boolean
        Public QwaterFlow As Double
        Public WaterIsPluggedLeft As Boolean
        Public WaterIsPluggedRight As Boolean
        '
        Public IncludeWallFrictionForClays As Boolean
        '
        Public SlopeCharacterize As Integer
        Public FSslopeMinSuggested As Double '-1 means not defined
        '
        Public Calculate_AxialGEO As Boolean
        Public AxialGeoIsCalculated As Boolean
        '
        Public WallBeamAnalysisType As Integer
        Public WallBeam_NegativeMomentPercent As Double
        Public HasFS_Buckling_Hoop As Boolean
        Public FS_BucklingHoop As Double
        Public CALTRANS_Settings As CALTRANS_CT_Settings

        ''' <summary>
        ''' SetDefaultStageMethods replaces both calculators with new instances, dropping any state
        ''' the previous ones held.
        ''' </summary>
        Public ActiveCFS As ActivePassivePressureCalculator
        Public PassiveCFS As ActivePassivePressureCalculator
        '
        Public TipWedgeFS As New MOD_ToeBaseWedge.ToeBaseStabilityCalc

        Public ArchingSettingsNL As MOD_ArchingLEM.ArchingEquationsLEM

        Public SheetPileCorrosionSettings As MOD_SheetPileCorrosion.SheetPileCorrosion

        '3D DRIVING RESULTS
        Public Drive_3D_RatioResults As Ratios2D3Darching
        Public UseBaseResistanceInToeFS As Boolean

        '
        Public MyXML As MOD_XmlResults.MyXML_Result
        Public UsePassiveInteractionFactor As Boolean
        ''' <summary>
        ''' Both this initializer and SetDefaultStageMethods set the factor to 1.
        ''' </summary>
        Public DeadManInteractionFactor As Double = 1

        '
        Public MinPressureOpts As New MOD_MinPressuresClass.MinDrivingPressures

        Public RollerCompact As New List(Of MOD_Compaction_Pressures.RollerLoad)


        Public UseArcLengthControl As Boolean = True
        '
        Public UseCustomFEtolerance As Boolean = False
        ''' <summary>
        ''' Set only at construction. UseCustomFEtolerance starts False, and the reset touches none
        ''' of these.
        ''' </summary>
        Public FE_ConvergeTolerance As Double = 0.03
        Public FE_InitialSubStepIncrement As Double = 0.2
        Public FE_SubStepRelativeTolerance As Double = 0.03

        Public FE_resetdisps As Boolean = False
        '
        Public WallConditions As Integer = 0
        Public PerformConsolidation As Boolean
        Public PerformStrengthReductionAnalysis As Boolean
        Public AnalysisType As Integer
        ''' <summary>
        ''' Codes for AnalysisType. The field itself starts at 0 (plastic) and is not reset by
        ''' SetDefaultStageMethods.
        ''' </summary>
        Public Const Analysistype_plastic As Integer = 0
        Public Const Analysistype_Consolidation As Integer = 1
        Public Const Analysistype_strenghtReduction As Integer = 2
        Public Const Analysistype_Dynamic As Integer = 3
        '
        Public dynaDt As Double = 0.01
        Public dynaN As Integer = 100
        '
        Public WaveSettings As New WaveAnalysisSettings

        Public Bearing_Capacity_Equation As Integer = 0

        Public UseCustomFSpiles As Boolean = True
        Public FS_PILE_SHAFT As Double = 3 '3 = default
        Public FS_PILE_BEARING As Double = 3 '3 = default

        Public PileSTRcode As Integer = -1 'default no code used


        Public InclinoReadType As Integer = 0
        '
        Public Const InclinoReadType_None As Integer = 0
        Public Const InclinoReadType_FromINCL As Integer = 1
        Public Const InclinoReadType_User As Integer = 2
        '0 = none, 1=from inclinometers, 2=wall movements from user Instruments
        Public InclinoRead As New MOD_InclinometerMomentConnector.InclinometerMomentResult

        Public TunnelOpts As New MOD_TunnelSettlementCalcs.TunnelSettlementOptions

        Public FHWA_PECK_SOFT_CLAY_METHOD As Integer = 0

        ''' <summary>
        ''' Field initializers run before this body, so BasalFS_Methods already exists here, and
        ''' every newly built Stage holds exactly one basal method.
        ''' </summary>
        Public Sub New()
            BasalFS_Methods.Add(New BasalFSmethod(0))
        End Sub

        ''' <summary>
        ''' Resets input options for the wall at DS.Staging(iWall). n serves only to space stage
        ''' start dates 30 days apart. Neither ByRef argument is reassigned. UserSoilCodes must be
        ''' allocated first, because GetUpperBound on Nothing throws.
        ''' </summary>
        Public Sub SetDefaultStageMethods(ByRef DS As DesignSection, ByRef n As Integer, Optional ByVal iWall As Integer = 0)
            '
            ReDim Mult_Codes(UserSoilCodes.GetUpperBound(0))
            ReDim Mult_CodesIsIncluded(UserSoilCodes.GetUpperBound(0))

            CustomSlopeSurface.Clear()

            Drive_KaKoRat = 0.5
            Drive_PressureMethod = 0 'normal trapz
            Drive_Ka_Mult = 1.3
            Drive_Ka_Htri = 25.0
            Drive_AdaptiveApparent_UsePeckForSu = True
            ' UnitSystem 1 takes fixed values. Every other system scales the two constants by the
            ' ratio of the S factor at UnitConvert(1) to the S factor at UnitConvert(UnitSystem -
            ' 1).
            If DS.ProjectInfo.UnitSystem = 1 Then
                Drive_TwoStep_RM1 = 0.024
                Drive_TwoStep_RM2 = 0.012
            Else
                Dim fval As Double = (UnitConvert(1).S / UnitConvert(DS.ProjectInfo.UnitSystem - 1).S)
                ' Rounded to one decimal more than the system's stresses, so that MPa (m_MN) keep
                ' their digits. With fval = 1 (SI) this gives RM1 = 3.77, and the line below gives
                ' RM2 = 1.89.
                Dim nDec As Integer = UnitConvert(DS.ProjectInfo.UnitSystem - 1).rS + 1
                ' Example: a factor ratio of 0.001 with rS = 3 gives nDec = 4, so RM1 =
                ' Round(0.0037716…, 4) = 0.0038 and RM2 = Round(0.0018858…, 4) = 0.0019.
                Drive_TwoStep_RM1 = Math.Round(3.771653543307086 * fval, nDec)
                ' This constant is exactly half the RM1 constant, so before rounding RM2 is always
                ' half of RM1 in every unit system, including the fixed pair 0.024 and 0.012.
                Drive_TwoStep_RM2 = Math.Round(1.885826771653543 * fval, nDec)
            End If
            '
            DriveType_PressuresBelowGrade = DriveType_Normal_BelowSubgrade '0

            ' Only these four CALTRANS members are reset. Any other member of CALTRANS_Settings
            ' keeps its previous value.
            CALTRANS_Settings.AssumeNegativeDisplacementAtBase = False
            CALTRANS_Settings.mTopStrut = 1.15
            CALTRANS_Settings.MultiplyTopStrutForce = False
            CALTRANS_Settings.NegPercentDX = 15

            ' ReDim without Preserve discards any earlier custom envelope, and P(0) and P(1) come
            ' back as 0.0. Y runs from the wall top down by the wall length: Top = 5 and L = 20
            ' give Y = {5, -15}.
            ReDim DR_PRESS.Y(1)
            ReDim DR_PRESS.P(1)
            DR_PRESS.Y(0) = DS.Staging(iWall).MyWall.Top
            DR_PRESS.Y(1) = DS.Staging(iWall).MyWall.Top - DS.Staging(iWall).MyWall.L
            '
            ReDim RES_PRESS.Y(1)
            ReDim RES_PRESS.P(1)
            RES_PRESS.Y(0) = DS.Staging(iWall).MyWall.Top
            RES_PRESS.Y(1) = DS.Staging(iWall).MyWall.Top - DS.Staging(iWall).MyWall.L

            ' UPRESSL and UPRESSR are rebuilt the same way, so after a reset all four envelopes
            ' share the same depths and zero pressures.
            ReDim UPRESSL.Y(1)
            ReDim UPRESSL.P(1)
            UPRESSL.Y(0) = DS.Staging(iWall).MyWall.Top
            UPRESSL.Y(1) = DS.Staging(iWall).MyWall.Top - DS.Staging(iWall).MyWall.L
            '
            ReDim UPRESSR.Y(1)
            ReDim UPRESSR.P(1)
            UPRESSR.Y(0) = DS.Staging(iWall).MyWall.Top
            UPRESSR.Y(1) = DS.Staging(iWall).MyWall.Top - DS.Staging(iWall).MyWall.L

            Resist_PressureMethod = 1
            Resist_Ko_M = 1.5
            Resist_KpDIV = 1.5
            RESIST_KP_EQUATION_DFR = 1

            Resist_IgnorePassiveForEmbedmentDepth = False
            Resist_IgnorePasssiveDepth = 0.5
            ' The ignore depth is 0.5 unless UnitSystem is 1, where it becomes 2.0. The ignore
            ' switch itself is turned off just above.
            If DS.ProjectInfo.UnitSystem = 1 Then Resist_IgnorePasssiveDepth = 2.0
            '
            FreeEarth = True
            FixedEarth = False
            '
            UseRowesMomentReduction = False
            '
            Multi_Auto = False
            Multi_Fixed = True
            Mutli_PreviousDx = False
            '
            Use_FS_PAS = True
            Use_FS_ROT = True
            Use_FS_Embed = True
            '
            UseWallFRA = False
            UseWallFRP = False
            UseWallKaC = False
            UseWallKpC = False
            UseWallAxial = False
            UseWallFS = True
            FS_STR_Wall = 1.5
            '
            AnalyzeSlopeStability = False
            ' This is the only IsCalculated-style flag the reset clears. FEM_IsCalculated,
            ' SETTL_Calculated, EQ_IsCalculated and the other result flags are left as they were.
            SlopeStabIsCalculated = False
            '
            EQ_Use = False
            EQ_ax = 0.0 'new way, only ax is used to define the pga
            EQ_ay = 0.0
            EQ_Method = 0
            EQ_CodeIndex = 0
            EQ_B = 0.75
            EQ_St = 1.0
            '
            Clough_Calculate = True
            '
            Calculate_BasalFS = True
            '
            mElasticLoads = 1.0
            '
            SETTL_Calc = True

            SETTL_nD = 20
            SETTL_iFP = 4.5
            SETTL_Spring_Clough = False 'true uses the clough formulation, false uses the settlement method
            SETTL_DcminF = 0.35
            SETTL_DsF = 1.4
            '
            SETTL_RAT_CANT = 1.0
            '
            SETTL_RAT_SUP_INPLACE = 0.85
            SETTL_RAT_SUP_REMOVED = 1.1
            '
            mClay = 0.3
            '
            Stage_StartDate = Today.Date.AddDays(30 * n)
            Stage_Duration = 30
            Stage_EndDate = Stage_StartDate.AddDays(30)
            Stage_Overlap = 0
            '
            EQ_Fo = 0.0
            EQ_R = 1.0
            EQ_Gamma = 1.0
            EQ_S = 1.0
            EQ_DXallowDes = 0.0
            EQ_aHbase = 0.0
            EQ_aMax = 0.0
            EQ_vMax = 0.0
            EQ_VmaxByAmax = 0.0
            EQ_Tc = 0.0
            EQ_kFlag = 0
            EQ_Kv_DH = 0.0
            EQ_Kv_UH = 0.0
            EQ_ZS = 0
            EQ_Ubot = 0
            EQ_Utop = 0
            EQ_Zbot = 0
            EQ_Ztop = 0
            EQ_UseCodeAx = False
            EQ_SoilType = "None"
            '
            EQ_WallIsRigid = False
            '
            EQ_ITA_alpha = 0.0
            EQ_ITA_Us = 0.0
            EQ_ITA_beta = 0.0
            EQ_UseCustomHwall = False
            EQ_UseWallInertia = False
            '
            IncludeInReport = True
            '
            UseNetWaterForceMethod = True
            '
            UndrainedAnalysis = 2 'TSA
            '
            UseMaxPassivePressure = False
            ' This cap is given a value here, but UseMaxPassivePressure is set to False just
            ' above.
            PassiveMaxPressure = 3.0
            PARATIE_UseConventionalFS = False
            '
            STRIP_UseParatie = True
            STRIP_BETA = 45.0
            ' Active and passive wedge limits are set symmetrically: a minimum of 0.75 and a
            ' maximum of 1.25, with a 0.25 step on each side.
            WedgeSettings.UseWedgeOptimization = True
            WedgeSettings.Wedge_ForceACT = False
            WedgeSettings.Wedge_ForcePAS = False
            WedgeSettings.WEDGE_ADJUST_FOR_LIMITS = True
            WedgeSettings.Wedge_ACT_DX = 0.25
            WedgeSettings.Wedge_PAS_DX = 0.25
            WedgeSettings.Wedge_ACTmax = 1.25
            WedgeSettings.Wedge_ACTmin = 0.75
            WedgeSettings.Wedge_PASmax = 1.25
            WedgeSettings.Wedge_PASmin = 0.75
            WedgeSettings.WedgeAnalysisType = 1
            WedgeSettings.UseDistributionAngleActive = False
            WedgeSettings.THETA = 45.0

            TiebackSTRmode = 0
            ' Use_UserTiebackGEOFS and FS_TiebackGEO are not reset here, only the structural mode
            ' and factor.
            FS_TiebackSTR = 0.6

            UseDifferentCenterWaterEL = False
            '
            IncludeWallFrictionForClays = False
            '
            IncludeInReport = True
            '
            SlopeCharacterize = 0
            FSslopeMinSuggested = -1.0
            '
            Try
                SlopeSur = New MOD_SlopeStabl.SlidingSurface
            Catch ex As Exception
            End Try

            '
            EQ_UseCustomTrapezoid = False
            ' 200.0 / 3.0 is about 66.667 as a Double.
            EQ_TrapTopPercent = 200.0 / 3.0

            ' The two calculators are built with the same project info. They differ only in the
            ' Boolean argument: False for ActiveCFS and True for PassiveCFS.
            ActiveCFS = New MOD_SlopeActivePassive.ActivePassivePressureCalculator(DS.ProjectInfo, False)

            PassiveCFS = New MOD_SlopeActivePassive.ActivePassivePressureCalculator(DS.ProjectInfo, True)
            ArchingSettingsNL = New MOD_ArchingLEM.ArchingEquationsLEM
            ' The corrosion settings take the unit system at creation, so a later change of unit
            ' system needs another reset to reach them.
            SheetPileCorrosionSettings = New MOD_SheetPileCorrosion.SheetPileCorrosion(DS.ProjectInfo.UnitSystem)
            UsePassiveInteractionFactor = False
            DeadManInteractionFactor = 1.0
            '
            TunnelOpts.SetDefault(DS.ProjectInfo.UnitSystem)

        End Sub
    End Class
End Module
