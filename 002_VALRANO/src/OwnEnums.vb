' The program's own code sets (enum-like names) that belong to no other part: soil, water,
' pressure-method and wall codes of the stages and sections, with the integer codes the
' calculations compare them with.

''' <summary>Stage.DR_Side, the side of the retained (driving) ground: as eDR, NONE for both sides.</summary>
Public Enum DR_direction
    LEFT = eDR.DR_Left
    NONE = 0
    RIGHT = eDR.DR_Right
End Enum

''' <summary>Soil.SoilType codes (and SoilSpring.SoilType): 0 sand (cohesionless), 1 clay, 5 rock.</summary>
Public Enum SoilType
    cohesionless = 0
    CLAY = 1
    ROCK = 5
End Enum

''' <summary>SoilSpring.SoilType of a stage: 0 an effective-stress spring, 1 a total-stress (undrained clay) spring.</summary>
Public Enum SoilTypeNum
    Effective = 0
End Enum

''' <summary>Stage.UndrainedAnalysis, how undrained clays are analysed (see undrained_analysis_types).</summary>
Public Class SoilCode
    Public Enum UndrainedMethod
        ''' <summary>Undrained with the undrained friction angle FRu and Su (code 3).</summary>
        EffectiveStress = 3
    End Enum
End Class

''' <summary>
''' Stage.UndrainedAnalysis: 0 the soil's own c and friction, 1 all clays φ = 0 with Su, 2 only the
''' clays flagged undrained, 3 the undrained friction FRu with Su reduced to keep the strength.
''' </summary>
Public Enum undrained_analysis_types
    UserDefinedUseOperatorSelectedFrU = 0
    ProgramUsesOnlySuAndFrEqualsZero = 1
    ProgramUsesSuUnlessUndrained_Then_ModuleUsesSuAndFrEqualsZero = 2
    UseOperatorSelectedFriction_ReduceCohesionAccordinglyToMaintainAvgShearStrength = 3
End Enum

''' <summary>The undrained design commands, as Stage.UndrainedAnalysis codes 1 to 3.</summary>
Public Enum _UndrainedMode
    CheckByStageOnConsolough = undrained_analysis_types.ProgramUsesOnlySuAndFrEqualsZero
    AnalysisVerification = undrained_analysis_types.ProgramUsesSuUnlessUndrained_Then_ModuleUsesSuAndFrEqualsZero
    SensAnalysis = undrained_analysis_types.UseOperatorSelectedFriction_ReduceCohesionAccordinglyToMaintainAvgShearStrength
End Enum

''' <summary>
''' GroundWaterStageData.Mode: 1 hydrostatic, 2 one-dimensional flow around the wall, 3 the
''' two-dimensional flownet on a grid, 5 steady unconfined flow in the finite-element model.
''' </summary>
Public Enum enumWaterMode
    Hydrostatic = 1
    Flownet = 3
    SteadyUnconfined = 5
End Enum

''' <summary>
''' The groundwater drop commands, as GroundWaterStageData.Mode: no drop is the hydrostatic mode,
''' the head dropping to zero at the berm the one-dimensional flow mode; the others are their own codes.
''' </summary>
Public Enum _GroundWaterMode
    NoDrop = enumWaterMode.Hydrostatic
    BermDropZero = 2
    StripDropToZero = 4
    FrequencyDrop = 6
    NavalFacingCriteria1101 = 7
    ConsiderDifferentReductions = 8
End Enum

''' <summary>GroundWaterStageData.Type: 2 keeps the water levels as given (a constant projected line).</summary>
Public Enum Water_Type
    Constant_Projection_Line = 2
End Enum

''' <summary>
''' Stage.Drive_PressureMethod: 0 active pressures from the vertical soil stress (the minimum
''' active pressures are a stage option on top of it), 1 at rest, 3 the trapezoid (Hazen)
''' envelope. The commands' other methods have their own codes from 17 on; the calculation has
''' no envelope of its own for them, so they keep the active pressures of method 0.
''' </summary>
Public Enum _DrivingMethod
    VerticalSoilStress = 0
    MinimumActive = 0
    StrengthReduction = 17
    CutSlopeIntersection = 18
    Caquot_in1946 = 19
    Culmann = 20
    ProntoStrutLoads = 21
    TRITER_AEP = 22
    Semin_Aashto97 = 23
    TessariAppliedPressures = 24
    DrivingMethod_CantileverdAnchored = 25
End Enum

''' <summary>Stage.Drive_PressureMethod as the RT-wall and trapezoid checks name it.</summary>
Public Enum PressureMethod
    Coulomb = _DrivingMethod.VerticalSoilStress
    HazenMethod = 3
End Enum

''' <summary>
''' Stage.Resist_PressureMethod: 0 Ko from the vertical soil stress, 1 Semin, 2 CATBIRD, 3 Sherman,
''' 4 Bowles, 5 Terzaghi-Peck, 6 passive pressures from a slope search.
''' </summary>
Public Enum _ResistanceMethod
    VerticalSoilStress = 0
    Semin = 1
    CATBIRD = 2
    Sherman = 3
    Bowles = 4
    TerzaghiPeck = 5
    PassiveSlope = 6
End Enum

''' <summary>
''' Stage.RESIST_KP_EQUATION_DFR, the passive coefficient with wall friction: 0 Coulomb, 2 DM7.2
''' (Appendix B), 4 EC7 analytical (EAB with Rankine), 5 user-defined friction ratio.
''' </summary>
Public Enum _DFR_Mode
    Unknown = 0
    Appendix_B = 2
    EBA_Rankine = 4
    USERDEFINED_FR_KR = 5
End Enum

''' <summary>
''' Stage.DriveType_PressuresBelowGrade: 0 water and ultimate pressures below subgrade, 1 the
''' soil's own pressures only, 2 active pressures, 3 active with the adiabatic increment.
''' </summary>
Public Enum _DriveBelowExcavated
    Phorizontal_Uta = 0
    Phorizontal_Usoil = 1
    Active = 2
    ActiveWithAdiabaticIncrement = 3
End Enum

''' <summary>SoilCodeCase.RcombPiles / RcombHelical: 0 the largest of the pile combinations, 2 service II.</summary>
Public Enum LoadCombinationR
    Rcombine_MAX_PL_LT = 0
    Rcombine_SERV_II = 2
End Enum

''' <summary>SoilCodeCase.SlopeLinkCase: 0 the static slope case.</summary>
Public Enum eCalcType
    [Static] = 0
End Enum

''' <summary>General_SoilCode.GeneralCodeMode: 0 FS ULS, 1 FS SLE, 2 FS EQF, 4 the AASHTO/LRFD codes.</summary>
Public Enum eGeneralCodeMode
    AASHTO_LRFD6 = 4
    AASHTO_2019_PENDOT = 4
End Enum

''' <summary>
''' Wall.WallType codes (WallInstance.WallType() gives 7 for a real-time retaining wall):
''' 0 soldier piles, 1 steel sheet piles, 2 secant piles, 3 tangent piles, 4 diaphragm (in situ)
''' walls, 5 soldier piles with tremied concrete, 6 custom sections, 7 retaining wall, 8 combined
''' sheet piles, 9 box sheet piles, 10 timber sheet walls, 11 vinyl sheet walls, 12 micro piles.
''' RW, V1BLOCK2 and TimberKingPost are RT_Wall.Type codes.
''' </summary>
Public Enum E_WallType
    Soldier = 0
    SoldierPile = 0
    DrivenConcrete = 0
    SteelTube = 0
    CastInPlace = 0
    DiaphragmWall_Modular_with_CustomSection = 0
    SheetPile = 1
    SteelSheetPile = 1
    SecantPile = 2
    SecantPileWall = 2
    ContiguousPile = 2
    SECANT_STC_WALL = 2
    SecantWall_Modular_with_CustomSection = 2
    MSM = 3
    PlainPile = 3
    ANCHORED_TANGENT_PILE_WALL = 3
    ContiguousBoredPileWall_Modular_with_CustomSection = 3
    Slurry = 4
    ColumnPile = 4
    ConcreteDiaphragm = 4
    Insitu = 4
    BASEMENT_WALLS = 4
    User_Solid_Section_Plain_or_Reinforced = 4
    PTCSpile = 5
    SteelPile = 5
    HP_1 = 5
    SOLDIER_PILES_SECANT_EL = 5
    CustomSection = 6
    RT_Wall = 7
    RetainingWall = 7
    PlainConcretePile = 7
    CombinedSheetPile = 8
    BoxSheetPile = 9
    boxSheet = 9
    TimberSheetPile = 10
    Timber = 10
    WoodSheets = 10
    VinylSheetPile = 11
    MicroPile = 12
    RW = 0
    TimberKingPost = 15
    V1BLOCK2 = 16
End Enum

''' <summary>Wall.WallTypeClassIndex of a reinforced concrete soldier pile (WallTypeClass.TYPE_SP_ReinforcedConcrete).</summary>
Public Enum DEEPEX_Wall_Types
    Concrete_Pile = 0
End Enum

''' <summary>WallSegment.ToeType: 0 the wall length of the section, 1 the same toe elevation, 2 the user's L1-L2.</summary>
Public Enum WallTOE
    Fixed = 0
    Straight = 0
End Enum

''' <summary>Wall.WallTypeClassIndex of the concrete wall sections drawn in plan (the WallTypeClass catalogue indexes).</summary>
Public Enum ConcreteSectionIndex
    CircularShaft = MOD_WallTypeClass.WallTypeClass.TYPE_SP_ReinforcedConcrete
    MassiceSlab_Horizontal = MOD_WallTypeClass.WallTypeClass.TYPE_Diaphragm_RECT
    TSlab = MOD_WallTypeClass.WallTypeClass.TYPE_Diaphragm_Tsection
    TSlabReversed = MOD_WallTypeClass.WallTypeClass.TYPE_Diaphragm_TsectionInverted
End Enum

''' <summary>DataSeriesSettings.MarkStyle: 0 a circle (see MarkPath).</summary>
Public Enum MarkStyle
    CIRCLE = 0
End Enum

''' <summary>DataSeriesSettings.MarkStyle of a surcharge mark: 5 the diagonal lines.</summary>
Public Enum SymbolStyle
    DrawLine135 = 5
End Enum

''' <summary>SteelBeam.Type of the king piles of a combined sheet pile wall: wide flange (HEA, HEB, IPE) as BeamType, 7 narrow-flange IPN beams.</summary>
Public Enum SteelBeamTypes
    HEA_HEB_IPE = BeamType.WSection
    IPN = 7
End Enum

''' <summary>ExtrudedStructure.DamageAnalysisMode: 0 not assessed, 2 assessed from the global (3D) settlements, as Building.DamageAnalysisMode.</summary>
Public Enum CbeExtrudedStructureDamageAnalysisMode
    IGNORE = 0
    ASSESS_TWO_CRITERIA = 2
End Enum

''' <summary>SubwayAlignment.Type: 1 a utility line (0 a subway line).</summary>
Public Enum ENUM_LineType
    utility = 1
End Enum

''' <summary>The station template being placed in the plan view (tempShapeType): 2 a station along a subway line.</summary>
Public Enum EnumTemplateShape
    stationsubway = 2
End Enum

''' <summary>
''' Support.Type as the finite-element model reads it (MOD_Supports.SupportType): tieback, strut,
''' raker (axial only), slab, fixed (elastic) support, spring section, wale support (elastic
''' incremental), 7 a row of piles (the support's own pile, MyPile).
''' </summary>
Public Enum stiType
    tieBack = SupportType.Tieback
    strut = SupportType.Strut
    strutOnlyAxial = SupportType.Raker
    RakerTypeBase = SupportType.Slab
    ElasticSupport = SupportType.FixedSupport
    springSection = SupportType.Spring
    elasticIncremental = SupportType.WALE
    pileRow = 7
End Enum

''' <summary>Support.Type 7: a support made of a row of piles (Support.MyPile), the older form of a support element.</summary>
Public Enum SupportTypes
    ISOLATED_PILES_OLD_WAY = stiType.pileRow
End Enum

''' <summary>
''' Support.Type as the code factors on support reactions group it: temporary anchors (tiebacks),
''' temporary braces (struts), permanent braces (slabs), permanent anchors (fixed supports),
''' anchor groups (wale supports) and rows of piles.
''' </summary>
Public Enum eSupportType
    TEMP_ANCHOR = SupportType.Tieback
    TEMP_BRACE = SupportType.Strut
    PERM_BRACE = SupportType.Slab
    PERM_ANCHOR = SupportType.FixedSupport
    ANCHOR_GROUP = SupportType.WALE
    ROW_PILES = stiType.pileRow
End Enum

''' <summary>
''' Support.Type of the supports of a gravity (RT) wall, in the order of the support types:
''' plane anchorages (tiebacks), ICE anchorages (struts), SAND anchorages (rakers), soldier
''' anchorages (slabs), helical anchors in compression and in tension.
''' </summary>
Public Enum support_types
    Anchor_Plane = 0
    Anchor_ICE = 1
    Anchor_SAND = 2
    Anchor_Soldier = 3
    Anchor_Helical_P = 4
    Anchor_Helical_T = 5
End Enum

''' <summary>RT_Wall.GeneralType of the walls on piles, beyond the types 0 to 4 of RT_GeneralTypes: 5 a pile or barrette wall.</summary>
Public Enum RT_Type
    PileOrBarrette = 5
End Enum

''' <summary>RT_Wall.GeneralType of the pile walls that carry supports: 6 contiguous piles, 7 a single anchored pile wall.</summary>
Public Enum ZwType
    ContiguousPileWall = 6
    SingleAnchoredPileWall = 7
End Enum

''' <summary>RT_Wall.GeneralType of the quay walls: 3 a quay wall (RT_GeneralTypes.Quay), 8 a sheet-pile quay wall.</summary>
Public Enum GeneralWalls
    QUAY = RT_GeneralTypes.Quay
    SHEET_PILE_QUAY = 8
End Enum
