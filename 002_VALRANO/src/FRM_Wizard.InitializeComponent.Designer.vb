Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Wizard))
        Me.TBC_Wizard = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GRB_Toe = New System.Windows.Forms.GroupBox()
        Me.PAN_ToeFS = New System.Windows.Forms.Panel()
        Me.LabelCantFS = New Elegant.Ui.Label()
        Me.TXT_ToeMinFS_CANT = New Elegant.Ui.TextBox()
        Me.Label54 = New Elegant.Ui.Label()
        Me.Label52 = New Elegant.Ui.Label()
        Me.LAB_L19 = New Elegant.Ui.Label()
        Me.RTXT_TOE_DL = New Elegant.Ui.TextBox()
        Me.TXT_ToeMinFS = New Elegant.Ui.TextBox()
        Me.EfgGroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label27 = New Elegant.Ui.Label()
        Me.TXT_DUR = New Elegant.Ui.TextBox()
        Me.Label19 = New Elegant.Ui.Label()
        Me.Label7 = New Elegant.Ui.Label()
        Me.DATE_1 = New System.Windows.Forms.DateTimePicker()
        Me.CHK_Toe_AutoDesign = New Elegant.Ui.CheckBox()
        Me.EfgGroupBox6 = New System.Windows.Forms.GroupBox()
        Me.PAN_FE_FULL = New System.Windows.Forms.Panel()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.RB_FEM = New Elegant.Ui.RadioButton()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.CBX_WaterMethod = New System.Windows.Forms.ComboBox()
        Me.CHK_ConsiderArching = New System.Windows.Forms.CheckBox()
        Me.PAN_NL = New System.Windows.Forms.Panel()
        Me.PIC_NL = New System.Windows.Forms.PictureBox()
        Me.PAN_LEM_NL = New System.Windows.Forms.Panel()
        Me.CHK_NL_USE_LEM = New System.Windows.Forms.CheckBox()
        Me.CHK_CreateLinkedDS = New System.Windows.Forms.CheckBox()
        Me.PIC_LEM_NL = New System.Windows.Forms.PictureBox()
        Me.PAN_LEM_PIC = New System.Windows.Forms.Panel()
        Me.PIC_LEM = New System.Windows.Forms.PictureBox()
        Me.GRB_ClassicalMethods = New System.Windows.Forms.GroupBox()
        Me.CHK_Ciria_Passive_Softening = New System.Windows.Forms.CheckBox()
        Me.CHK_NetPressure = New System.Windows.Forms.CheckBox()
        Me.CBX_MIN_PRESSURE_TYPE = New System.Windows.Forms.ComboBox()
        Me.PAN_AdaptKaKo = New System.Windows.Forms.Panel()
        Me.LAB_AdaptKaKo = New System.Windows.Forms.Label()
        Me.TXT_RatKaKo = New Elegant.Ui.TextBox()
        Me.CBX_LEM_BeamSupportAnalysis = New System.Windows.Forms.ComboBox()
        Me.CBX_Classical = New System.Windows.Forms.ComboBox()
        Me.RB_AnalysisBoth = New Elegant.Ui.RadioButton()
        Me.RB_Conventional = New Elegant.Ui.RadioButton()
        Me.RB_Paratie = New Elegant.Ui.RadioButton()
        Me.LAB_Describe = New System.Windows.Forms.Label()
        Me.Label39 = New Elegant.Ui.Label()
        Me.Label1 = New Elegant.Ui.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.EfgGroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Label43 = New Elegant.Ui.Label()
        Me.Label59 = New Elegant.Ui.Label()
        Me.CBX_SheetPile1 = New System.Windows.Forms.ComboBox()
        Me.CBX_SoldierPile1 = New System.Windows.Forms.ComboBox()
        Me.BTN_Edit_RT_Wall = New Elegant.Ui.Button()
        Me.PBX_WallType = New System.Windows.Forms.PictureBox()
        Me.LAB_L6 = New Elegant.Ui.Label()
        Me.LAB_L7 = New Elegant.Ui.Label()
        Me.LAB_L15 = New Elegant.Ui.Label()
        Me.Label37 = New Elegant.Ui.Label()
        Me.TXT_Sact = New Elegant.Ui.TextBox()
        Me.TXT_Spas = New Elegant.Ui.TextBox()
        Me.TXT_Swall = New Elegant.Ui.TextBox()
        Me.TXT_Dwall = New Elegant.Ui.TextBox()
        Me.Label38 = New Elegant.Ui.Label()
        Me.Label20 = New Elegant.Ui.Label()
        Me.Label8 = New Elegant.Ui.Label()
        Me.Label6 = New Elegant.Ui.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.RB_Custom = New Elegant.Ui.RadioButton()
        Me.RB_RT_Wall = New Elegant.Ui.RadioButton()
        Me.RB_SPTCWall = New Elegant.Ui.RadioButton()
        Me.RB_DiaphragmWall = New Elegant.Ui.RadioButton()
        Me.RB_TangentPile = New Elegant.Ui.RadioButton()
        Me.RB_SecantPile = New Elegant.Ui.RadioButton()
        Me.RB_SheetPile = New Elegant.Ui.RadioButton()
        Me.RB_SoldierPile = New Elegant.Ui.RadioButton()
        Me.GAL_PROB_TYPE = New Elegant.Ui.Gallery()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.GRB_SUPPORT_DIMENSIONS = New System.Windows.Forms.GroupBox()
        Me.GRB_Angles = New System.Windows.Forms.GroupBox()
        Me.TXT_Angle = New Elegant.Ui.TextBox()
        Me.Label28 = New Elegant.Ui.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.GRB_SUP_SECTIONS = New System.Windows.Forms.GroupBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BTN_EditSTR = New Elegant.Ui.Button()
        Me.CBX_Index = New System.Windows.Forms.ComboBox()
        Me.CHK_NewSupportSections = New Elegant.Ui.CheckBox()
        Me.GRB_FREE_LENGTH = New System.Windows.Forms.GroupBox()
        Me.CBX_TiebackFreeLength = New System.Windows.Forms.ComboBox()
        Me.CHK_RakersToSamePoint = New Elegant.Ui.CheckBox()
        Me.PAN_LFIX = New System.Windows.Forms.Panel()
        Me.LAB_31 = New Elegant.Ui.Label()
        Me.TXT_Lfix = New Elegant.Ui.TextBox()
        Me.LAB_Lxif = New Elegant.Ui.Label()
        Me.PAN_HORIZONTAL_SPACING = New System.Windows.Forms.Panel()
        Me.LAB_L30 = New Elegant.Ui.Label()
        Me.Label10 = New Elegant.Ui.Label()
        Me.TXT_S = New Elegant.Ui.TextBox()
        Me.PAN_GRV_TOP = New System.Windows.Forms.Panel()
        Me.Label96 = New Elegant.Ui.Label()
        Me.LAB_L73 = New Elegant.Ui.Label()
        Me.TXT_BLOCK_TOP = New Elegant.Ui.TextBox()
        Me.PAN_BLOCKS = New System.Windows.Forms.Panel()
        Me.Label95 = New Elegant.Ui.Label()
        Me.LAB_L72 = New Elegant.Ui.Label()
        Me.TXT_BlockOffset = New Elegant.Ui.TextBox()
        Me.Label94 = New Elegant.Ui.Label()
        Me.LAB_L71 = New Elegant.Ui.Label()
        Me.TXT_BlockWidth = New Elegant.Ui.TextBox()
        Me.Label93 = New Elegant.Ui.Label()
        Me.LAB_L70 = New Elegant.Ui.Label()
        Me.TXT_BlockH = New Elegant.Ui.TextBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.PAN_Hwall2 = New System.Windows.Forms.Panel()
        Me.LAB_SUP_TIEROD = New Elegant.Ui.Label()
        Me.LAB_L27 = New Elegant.Ui.Label()
        Me.TXT_D_TIEROD = New Elegant.Ui.TextBox()
        Me.LabelInitEL = New Elegant.Ui.Label()
        Me.LAB_L26 = New Elegant.Ui.Label()
        Me.TXT_InitialGroundEL = New Elegant.Ui.TextBox()
        Me.LAB_HH2 = New Elegant.Ui.Label()
        Me.LAB_L25 = New Elegant.Ui.Label()
        Me.TXT_Hwall2 = New Elegant.Ui.TextBox()
        Me.PAN_B2 = New System.Windows.Forms.Panel()
        Me.LAB_Bwidth2 = New Elegant.Ui.Label()
        Me.LAB_L24 = New Elegant.Ui.Label()
        Me.TXT_B2 = New Elegant.Ui.TextBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.LAB_Rshaft = New Elegant.Ui.Label()
        Me.LAB_L14 = New Elegant.Ui.Label()
        Me.LAB_L4 = New Elegant.Ui.Label()
        Me.TXT_GWT = New Elegant.Ui.TextBox()
        Me.TXT_Top = New Elegant.Ui.TextBox()
        Me.Label3 = New Elegant.Ui.Label()
        Me.Label2 = New Elegant.Ui.Label()
        Me.LAB_L3 = New Elegant.Ui.Label()
        Me.LAB_L2 = New Elegant.Ui.Label()
        Me.LAB_L1 = New Elegant.Ui.Label()
        Me.TXT_B = New Elegant.Ui.TextBox()
        Me.TXT_Hwall = New Elegant.Ui.TextBox()
        Me.TXT_D = New Elegant.Ui.TextBox()
        Me.Label42 = New Elegant.Ui.Label()
        Me.Label41 = New Elegant.Ui.Label()
        Me.Label40 = New Elegant.Ui.Label()
        Me.PAN_QUAY = New System.Windows.Forms.Panel()
        Me.Label92 = New Elegant.Ui.Label()
        Me.LAB_L66 = New Elegant.Ui.Label()
        Me.TXT_TIDAL = New Elegant.Ui.TextBox()
        Me.Label82 = New Elegant.Ui.Label()
        Me.LAB_L65 = New Elegant.Ui.Label()
        Me.TXT_BASE_GROUND_EL = New Elegant.Ui.TextBox()
        Me.Label75 = New Elegant.Ui.Label()
        Me.TXT_m4 = New Elegant.Ui.TextBox()
        Me.Label79 = New Elegant.Ui.Label()
        Me.TXT_m3 = New Elegant.Ui.TextBox()
        Me.Label80 = New Elegant.Ui.Label()
        Me.TXT_m2 = New Elegant.Ui.TextBox()
        Me.Label81 = New Elegant.Ui.Label()
        Me.TXT_m1 = New Elegant.Ui.TextBox()
        Me.Label78 = New Elegant.Ui.Label()
        Me.LAB_L64 = New Elegant.Ui.Label()
        Me.TXT_L4 = New Elegant.Ui.TextBox()
        Me.Label77 = New Elegant.Ui.Label()
        Me.LAB_L62 = New Elegant.Ui.Label()
        Me.TXT_L3 = New Elegant.Ui.TextBox()
        Me.Label76 = New Elegant.Ui.Label()
        Me.LAB_L61 = New Elegant.Ui.Label()
        Me.TXT_L2 = New Elegant.Ui.TextBox()
        Me.Label74 = New Elegant.Ui.Label()
        Me.LAB_L63 = New Elegant.Ui.Label()
        Me.TXT_L1 = New Elegant.Ui.TextBox()
        Me.Label72 = New Elegant.Ui.Label()
        Me.LAB_L60 = New Elegant.Ui.Label()
        Me.TXT_h1 = New Elegant.Ui.TextBox()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.GRB_StrutOpt = New System.Windows.Forms.GroupBox()
        Me.CBX_StrutType = New System.Windows.Forms.ComboBox()
        Me.PAN_HYD_WALERS = New System.Windows.Forms.Panel()
        Me.BTN_EditHYDwale = New Elegant.Ui.Button()
        Me.CHK_useHYDwalers = New Elegant.Ui.CheckBox()
        Me.GRB_Temperature = New System.Windows.Forms.GroupBox()
        Me.LabelTempFactor = New System.Windows.Forms.Label()
        Me.TXT_BetaTemp = New System.Windows.Forms.TextBox()
        Me.LAB_TEMP = New System.Windows.Forms.Label()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.TXT_Temperature = New System.Windows.Forms.TextBox()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.GRB_2 = New System.Windows.Forms.GroupBox()
        Me.PAN_Tiebacks = New System.Windows.Forms.Panel()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.CHK_TB_EST = New Elegant.Ui.CheckBox()
        Me.CHK_TBModelAsWires = New Elegant.Ui.CheckBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.TXT_TBprestress = New Elegant.Ui.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.CHK_IncludePrestressTiebacks = New Elegant.Ui.CheckBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.TXT_TBdesign = New Elegant.Ui.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.TabPageSoils = New System.Windows.Forms.TabPage()
        Me.PAN_QUAY_SOILS = New System.Windows.Forms.Panel()
        Me.Panel11_DES = New System.Windows.Forms.Panel()
        Me.BTN_QUAY_SELECT_ADD_TYP = New Elegant.Ui.Button()
        Me.Label88 = New System.Windows.Forms.Label()
        Me.Label87 = New System.Windows.Forms.Label()
        Me.Label86 = New System.Windows.Forms.Label()
        Me.Label85 = New System.Windows.Forms.Label()
        Me.CBX_NATURAL_SOIL = New System.Windows.Forms.ComboBox()
        Me.CBX_BASE_SOIL = New System.Windows.Forms.ComboBox()
        Me.CBX_RELIEF_SOIL = New System.Windows.Forms.ComboBox()
        Me.CBX_FILL = New System.Windows.Forms.ComboBox()
        Me.Label84 = New System.Windows.Forms.Label()
        Me.Label83 = New System.Windows.Forms.Label()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.CHK_DefineSoilsFromText = New System.Windows.Forms.CheckBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.CBX_Borings = New Elegant.Ui.ComboBox()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.CHK_SPT_ESTIMATES = New System.Windows.Forms.CheckBox()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.CBX_SPTS = New Elegant.Ui.ComboBox()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.BTN_SPT = New Elegant.Ui.Button()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.BTN_BORINGS = New Elegant.Ui.Button()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.BTN_EDIT_SOIL_TYPES = New Elegant.Ui.Button()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.PIC_Draw1 = New System.Windows.Forms.PictureBox()
        Me.GRB_WallSections = New System.Windows.Forms.GroupBox()
        Me.PAN_RT_WALL = New System.Windows.Forms.Panel()
        Me.CBX_RT_WALL = New System.Windows.Forms.ComboBox()
        Me.BTN_SectionData = New Elegant.Ui.Button()
        Me.CBX_WallSections = New System.Windows.Forms.ComboBox()
        Me.CHK_UseExistingWall = New System.Windows.Forms.CheckBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GRB_Circular = New System.Windows.Forms.GroupBox()
        Me.GRB_Walers = New System.Windows.Forms.GroupBox()
        Me.RB_CircWaler_CONC = New Elegant.Ui.RadioButton()
        Me.PAN_CircWalers = New System.Windows.Forms.Panel()
        Me.LAB_DX41 = New Elegant.Ui.Label()
        Me.TXT_RING_Thick = New Elegant.Ui.TextBox()
        Me.Label51 = New Elegant.Ui.Label()
        Me.LAB_DX40 = New Elegant.Ui.Label()
        Me.TXT_RING_H = New Elegant.Ui.TextBox()
        Me.Label53 = New Elegant.Ui.Label()
        Me.RB_CircWaler_Steel = New Elegant.Ui.RadioButton()
        Me.CBX_RING_SteelSection = New System.Windows.Forms.ComboBox()
        Me.GRB_LinerOptions = New System.Windows.Forms.GroupBox()
        Me.CHK_LinerTensionGap = New System.Windows.Forms.CheckBox()
        Me.LAB_L42 = New Elegant.Ui.Label()
        Me.TXT_LinerThick = New Elegant.Ui.TextBox()
        Me.Label49 = New Elegant.Ui.Label()
        Me.GRB_CapBeam = New System.Windows.Forms.GroupBox()
        Me.LAB_L41 = New Elegant.Ui.Label()
        Me.TXT_CAP_B = New Elegant.Ui.TextBox()
        Me.Label50 = New Elegant.Ui.Label()
        Me.LAB_L40 = New Elegant.Ui.Label()
        Me.TXT_CAP_H = New Elegant.Ui.TextBox()
        Me.Label48 = New Elegant.Ui.Label()
        Me.CHK_CircularWalers = New System.Windows.Forms.CheckBox()
        Me.CHK_ConstructLiners = New System.Windows.Forms.CheckBox()
        Me.CHK_CreateCapBeam = New System.Windows.Forms.CheckBox()
        Me.GRB_6 = New System.Windows.Forms.GroupBox()
        Me.PAN_LB = New System.Windows.Forms.Panel()
        Me.LAB_L32 = New Elegant.Ui.Label()
        Me.TXT_Lb = New Elegant.Ui.TextBox()
        Me.LAB_Setback = New Elegant.Ui.Label()
        Me.PBX_Tie_Setback = New System.Windows.Forms.PictureBox()
        Me.GRB_5 = New System.Windows.Forms.GroupBox()
        Me.PAN_FREE_L = New System.Windows.Forms.Panel()
        Me.LAB_TBFR = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.TXT_AngleB = New Elegant.Ui.TextBox()
        Me.LAB_AngleB = New System.Windows.Forms.Label()
        Me.GRB_1 = New System.Windows.Forms.GroupBox()
        Me.PAN_SUPPORTS = New System.Windows.Forms.Panel()
        Me.CBX_Support = New System.Windows.Forms.ComboBox()
        Me.PBX_Supports = New System.Windows.Forms.PictureBox()
        Me.PAN_Springs = New System.Windows.Forms.Panel()
        Me.Label5 = New Elegant.Ui.Label()
        Me.TXT_K = New Elegant.Ui.TextBox()
        Me.LAB_SP1 = New Elegant.Ui.Label()
        Me.Label21 = New Elegant.Ui.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.PAN_SUP_STAGES = New System.Windows.Forms.Panel()
        Me.RB_SegmentedWall = New Elegant.Ui.RadioButton()
        Me.RB_TIERED = New Elegant.Ui.RadioButton()
        Me.RB_Cantilever = New Elegant.Ui.RadioButton()
        Me.RB_SUP_EL2 = New Elegant.Ui.RadioButton()
        Me.RB_SUP_EL1 = New Elegant.Ui.RadioButton()
        Me.GRB_TIERS = New System.Windows.Forms.GroupBox()
        Me.BTN_TIERS_AUTO_GEN = New Elegant.Ui.Button()
        Me.BTN_AddTier = New Elegant.Ui.Button()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.TXT_h2c = New Elegant.Ui.TextBox()
        Me.LAB_L46 = New System.Windows.Forms.Label()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.DGV_Tiers = New System.Windows.Forms.DataGridView()
        Me.COL_DexcTIER = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_WALL_TOE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_xOffset = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_1stTB = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_VSPACE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GRB_Segmented = New System.Windows.Forms.GroupBox()
        Me.LAB_L45 = New Elegant.Ui.Label()
        Me.TXT_SEG_Embed = New Elegant.Ui.TextBox()
        Me.Label71 = New Elegant.Ui.Label()
        Me.LAB_L44 = New Elegant.Ui.Label()
        Me.TXT_SEG_Dtie = New Elegant.Ui.TextBox()
        Me.Label70 = New Elegant.Ui.Label()
        Me.LAB_L43 = New Elegant.Ui.Label()
        Me.TXT_Seg_Di = New Elegant.Ui.TextBox()
        Me.Label69 = New Elegant.Ui.Label()
        Me.EFG_SUP2 = New System.Windows.Forms.GroupBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.TXT_h2B = New Elegant.Ui.TextBox()
        Me.LAB_L16 = New System.Windows.Forms.Label()
        Me.DGR = New System.Windows.Forms.DataGridView()
        Me.COL_D = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Hexc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_ELEV = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.CHK_Springs = New Elegant.Ui.CheckBox()
        Me.EFG_SUP1 = New System.Windows.Forms.GroupBox()
        Me.PAN_hNextStage = New System.Windows.Forms.Panel()
        Me.Label18 = New Elegant.Ui.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TXT_h = New Elegant.Ui.TextBox()
        Me.LAB_L9 = New Elegant.Ui.Label()
        Me.Label22 = New Elegant.Ui.Label()
        Me.Label24 = New Elegant.Ui.Label()
        Me.LAB_L10 = New Elegant.Ui.Label()
        Me.TXT_h2 = New Elegant.Ui.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label16 = New Elegant.Ui.Label()
        Me.LAB_L8 = New Elegant.Ui.Label()
        Me.TXT_D1 = New Elegant.Ui.TextBox()
        Me.CHK_IncludeZeroLevel = New Elegant.Ui.CheckBox()
        Me.LAB_L5 = New Elegant.Ui.Label()
        Me.TXT_CantD = New Elegant.Ui.TextBox()
        Me.Label13 = New Elegant.Ui.Label()
        Me.TXT_Nsupports = New Elegant.Ui.TextBox()
        Me.CHK_EquallySpace = New Elegant.Ui.CheckBox()
        Me.Label12 = New Elegant.Ui.Label()
        Me.Label9 = New Elegant.Ui.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.GRB_Mooring_Loads = New System.Windows.Forms.GroupBox()
        Me.CHK_MOORING_IGNORE = New System.Windows.Forms.CheckBox()
        Me.PAN_MOORING = New System.Windows.Forms.Panel()
        Me.LAB_WL3 = New System.Windows.Forms.Label()
        Me.LAB_WL2 = New System.Windows.Forms.Label()
        Me.LAB_WL1 = New System.Windows.Forms.Label()
        Me.Label91 = New System.Windows.Forms.Label()
        Me.Label90 = New System.Windows.Forms.Label()
        Me.Label89 = New System.Windows.Forms.Label()
        Me.TXT_Mooring_Load_EQK = New Elegant.Ui.TextBox()
        Me.TXT_Mooring_Load_HighWave = New Elegant.Ui.TextBox()
        Me.TXT_Mooring_Load_Normal = New Elegant.Ui.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PBX_SUR_MODEL = New System.Windows.Forms.PictureBox()
        Me.PAN_STRIP_BETA = New System.Windows.Forms.Panel()
        Me.TXT_STRIP_BETA = New Elegant.Ui.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.CBX_DistributionApproach = New System.Windows.Forms.ComboBox()
        Me.PBX_Surcharge = New System.Windows.Forms.PictureBox()
        Me.PAN_Q_STRIP = New System.Windows.Forms.Panel()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.TXT_Q_Behind = New Elegant.Ui.TextBox()
        Me.LAB_L21 = New System.Windows.Forms.Label()
        Me.TXT_Q_STRIP = New Elegant.Ui.TextBox()
        Me.LAB_Q4 = New System.Windows.Forms.Label()
        Me.TXT_Q_STRIP_L = New Elegant.Ui.TextBox()
        Me.LAB_L20 = New System.Windows.Forms.Label()
        Me.RB_Q_Strip = New Elegant.Ui.RadioButton()
        Me.PAN_SUR_TRIANGULAR = New System.Windows.Forms.Panel()
        Me.TXT_Qtriang = New Elegant.Ui.TextBox()
        Me.LAB_Q3 = New System.Windows.Forms.Label()
        Me.TXT_LQ_Triang = New Elegant.Ui.TextBox()
        Me.LAB_L13 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.PAN_SUR_TWOSTEP = New System.Windows.Forms.Panel()
        Me.TXT_q1 = New Elegant.Ui.TextBox()
        Me.LAB_Q1 = New System.Windows.Forms.Label()
        Me.TXT_LQ2 = New Elegant.Ui.TextBox()
        Me.LAB_L11 = New System.Windows.Forms.Label()
        Me.TXT_LQ1 = New Elegant.Ui.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.LAB_Q2 = New System.Windows.Forms.Label()
        Me.TXT_q2 = New Elegant.Ui.TextBox()
        Me.LAB_L12 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.RB_Q_doNotUse = New Elegant.Ui.RadioButton()
        Me.RB_Q_triangular = New Elegant.Ui.RadioButton()
        Me.RB_Q_twoStep = New Elegant.Ui.RadioButton()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.EfgGroupBox3 = New System.Windows.Forms.GroupBox()
        Me.CHK_LinkDesignSection = New Elegant.Ui.CheckBox()
        Me.CHK_CreateBaseCase = New Elegant.Ui.CheckBox()
        Me.CBX_SoilCodeCase = New System.Windows.Forms.ComboBox()
        Me.CBX_SoilCode = New System.Windows.Forms.ComboBox()
        Me.LAB_SoilCase = New System.Windows.Forms.Label()
        Me.RB_Code_OneCase = New Elegant.Ui.RadioButton()
        Me.RB_Code_AllinOne = New Elegant.Ui.RadioButton()
        Me.RB_Code_ALLinDS = New Elegant.Ui.RadioButton()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.RB_Code_No = New Elegant.Ui.RadioButton()
        Me.EfgGroupBox4 = New System.Windows.Forms.GroupBox()
        Me.RB_CN_Codes = New Elegant.Ui.RadioButton()
        Me.RB_STR_Italian_08 = New Elegant.Ui.RadioButton()
        Me.RB_STR_LRFD = New Elegant.Ui.RadioButton()
        Me.RB_STR_ASD = New Elegant.Ui.RadioButton()
        Me.RB_STR_Eurocode_2007 = New Elegant.Ui.RadioButton()
        Me.RB_STR_KeepCurrentSettings = New Elegant.Ui.RadioButton()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PIC_Circular = New System.Windows.Forms.PictureBox()
        Me.RB_CircularShaft = New Elegant.Ui.RadioButton()
        Me.CHK_UseRight = New Elegant.Ui.RadioButton()
        Me.CHK_ModelHalf = New Elegant.Ui.RadioButton()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.ImageList111 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList_Structures2 = New System.Windows.Forms.ImageList(Me.components)
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.IMGL_TB_Bench = New System.Windows.Forms.ImageList(Me.components)
        Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        Me.BTN_Previous = New Elegant.Ui.Button()
        Me.BTN_Next = New Elegant.Ui.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.IMGL_Surcharges = New System.Windows.Forms.ImageList(Me.components)
        Me.IMGL_SUR = New System.Windows.Forms.ImageList(Me.components)
        Me.CBX_FHWA_PECK_SOFT_CLAY_GH = New System.Windows.Forms.ComboBox()
        Me.Label97b = New System.Windows.Forms.Label()
        Me.TBC_Wizard.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GRB_Toe.SuspendLayout()
        Me.PAN_ToeFS.SuspendLayout()
        Me.EfgGroupBox5.SuspendLayout()
        Me.EfgGroupBox6.SuspendLayout()
        Me.PAN_FE_FULL.SuspendLayout()
        Me.Panel9.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.PAN_NL.SuspendLayout()
        CType(Me.PIC_NL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PAN_LEM_NL.SuspendLayout()
        CType(Me.PIC_LEM_NL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PAN_LEM_PIC.SuspendLayout()
        CType(Me.PIC_LEM, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GRB_ClassicalMethods.SuspendLayout()
        Me.PAN_AdaptKaKo.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.EfgGroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        CType(Me.PBX_WallType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.GAL_PROB_TYPE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GAL_PROB_TYPE.Popup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.GRB_SUPPORT_DIMENSIONS.SuspendLayout()
        Me.GRB_Angles.SuspendLayout()
        Me.GRB_SUP_SECTIONS.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.GRB_FREE_LENGTH.SuspendLayout()
        Me.PAN_LFIX.SuspendLayout()
        Me.PAN_HORIZONTAL_SPACING.SuspendLayout()
        Me.PAN_GRV_TOP.SuspendLayout()
        Me.PAN_BLOCKS.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.PAN_Hwall2.SuspendLayout()
        Me.PAN_B2.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.PAN_QUAY.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.GRB_StrutOpt.SuspendLayout()
        Me.PAN_HYD_WALERS.SuspendLayout()
        Me.GRB_Temperature.SuspendLayout()
        Me.GRB_2.SuspendLayout()
        Me.PAN_Tiebacks.SuspendLayout()
        Me.TabPageSoils.SuspendLayout()
        Me.PAN_QUAY_SOILS.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        CType(Me.PIC_Draw1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GRB_WallSections.SuspendLayout()
        Me.PAN_RT_WALL.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GRB_Circular.SuspendLayout()
        Me.GRB_Walers.SuspendLayout()
        Me.PAN_CircWalers.SuspendLayout()
        Me.GRB_LinerOptions.SuspendLayout()
        Me.GRB_CapBeam.SuspendLayout()
        Me.GRB_6.SuspendLayout()
        Me.PAN_LB.SuspendLayout()
        CType(Me.PBX_Tie_Setback, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GRB_5.SuspendLayout()
        Me.PAN_FREE_L.SuspendLayout()
        Me.GRB_1.SuspendLayout()
        Me.PAN_SUPPORTS.SuspendLayout()
        CType(Me.PBX_Supports, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PAN_Springs.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.PAN_SUP_STAGES.SuspendLayout()
        Me.GRB_TIERS.SuspendLayout()
        CType(Me.DGV_Tiers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GRB_Segmented.SuspendLayout()
        Me.EFG_SUP2.SuspendLayout()
        CType(Me.DGR, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EFG_SUP1.SuspendLayout()
        Me.PAN_hNextStage.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.GRB_Mooring_Loads.SuspendLayout()
        Me.PAN_MOORING.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PBX_SUR_MODEL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PAN_STRIP_BETA.SuspendLayout()
        CType(Me.PBX_Surcharge, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PAN_Q_STRIP.SuspendLayout()
        Me.PAN_SUR_TRIANGULAR.SuspendLayout()
        Me.PAN_SUR_TWOSTEP.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.EfgGroupBox3.SuspendLayout()
        Me.EfgGroupBox4.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.PIC_Circular, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TBC_Wizard
        '
        Me.TBC_Wizard.Controls.Add(Me.TabPage1)
        Me.TBC_Wizard.Controls.Add(Me.TabPage2)
        Me.TBC_Wizard.Controls.Add(Me.TabPageSoils)
        Me.TBC_Wizard.Controls.Add(Me.TabPage6)
        Me.TBC_Wizard.Controls.Add(Me.TabPage3)
        Me.TBC_Wizard.Controls.Add(Me.TabPage4)
        Me.TBC_Wizard.Controls.Add(Me.TabPage5)
        Me.TBC_Wizard.Controls.Add(Me.TabPage7)
        Me.TBC_Wizard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TBC_Wizard.Location = New System.Drawing.Point(0, 0)
        Me.TBC_Wizard.Name = "TBC_Wizard"
        Me.TBC_Wizard.SelectedIndex = 0
        Me.TBC_Wizard.Size = New System.Drawing.Size(1139, 687)
        Me.TBC_Wizard.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.GRB_Toe)
        Me.TabPage1.Controls.Add(Me.EfgGroupBox6)
        Me.TabPage1.Controls.Add(Me.Label39)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(1131, 661)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "1. Welcome"
        '
        'GRB_Toe
        '
        Me.GRB_Toe.Controls.Add(Me.PAN_ToeFS)
        Me.GRB_Toe.Controls.Add(Me.EfgGroupBox5)
        Me.GRB_Toe.Controls.Add(Me.CHK_Toe_AutoDesign)
        Me.GRB_Toe.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_Toe.Location = New System.Drawing.Point(0, 446)
        Me.GRB_Toe.Name = "GRB_Toe"
        Me.GRB_Toe.Size = New System.Drawing.Size(1131, 215)
        Me.GRB_Toe.TabIndex = ProblemType_TieredWall
        Me.GRB_Toe.TabStop = False
        Me.GRB_Toe.Text = "Optimize wall embedment (only for Limit-Equilibrium and one wall)"
        '
        'PAN_ToeFS
        '
        Me.PAN_ToeFS.Controls.Add(Me.LabelCantFS)
        Me.PAN_ToeFS.Controls.Add(Me.TXT_ToeMinFS_CANT)
        Me.PAN_ToeFS.Controls.Add(Me.Label54)
        Me.PAN_ToeFS.Controls.Add(Me.Label52)
        Me.PAN_ToeFS.Controls.Add(Me.LAB_L19)
        Me.PAN_ToeFS.Controls.Add(Me.RTXT_TOE_DL)
        Me.PAN_ToeFS.Controls.Add(Me.TXT_ToeMinFS)
        Me.PAN_ToeFS.Location = New System.Drawing.Point(7, 43)
        Me.PAN_ToeFS.Name = "PAN_ToeFS"
        Me.PAN_ToeFS.Size = New System.Drawing.Size(476, 86)
        Me.PAN_ToeFS.TabIndex = 6
        Me.PAN_ToeFS.Visible = False
        '
        'LabelCantFS
        '
        Me.LabelCantFS.Location = New System.Drawing.Point(210, 33)
        Me.LabelCantFS.Name = "LabelCantFS"
        Me.LabelCantFS.Size = New System.Drawing.Size(246, ProblemType_TieredWall)
        Me.LabelCantFS.TabIndex = ProblemType_TieredWall
        Me.LabelCantFS.Text = "for cantilever and walls with one support"
        '
        'TXT_ToeMinFS_CANT
        '
        Me.TXT_ToeMinFS_CANT.Id = "490acfa2-4d92-48f4-b4e1-0d09011923f5"
        Me.TXT_ToeMinFS_CANT.LabelText = "Min FS"
        Me.TXT_ToeMinFS_CANT.Location = New System.Drawing.Point(76, 30)
        Me.TXT_ToeMinFS_CANT.Name = "TXT_ToeMinFS_CANT"
        Me.TXT_ToeMinFS_CANT.Size = New System.Drawing.Size(132, 21)
        Me.TXT_ToeMinFS_CANT.TabIndex = ProblemType_SegmentedUnderpin
        Me.TXT_ToeMinFS_CANT.Text = "1.5"
        Me.TXT_ToeMinFS_CANT.TextEditorWidth = 90
        '
        'Label54
        '
        Me.Label54.Location = New System.Drawing.Point(225, 59)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(238, 17)
        Me.Label54.TabIndex = ProblemType_Cantilever
        Me.Label54.Text = "(increment length for wall embedment search)."
        '
        'Label52
        '
        Me.Label52.Location = New System.Drawing.Point(209, 7)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(187, ProblemType_TieredWall)
        Me.Label52.TabIndex = 10
        Me.Label52.Text = "(required wall embedment safety factor)"
        '
        'LAB_L19
        '
        Me.LAB_L19.Location = New System.Drawing.Point(210, 59)
        Me.LAB_L19.Name = "LAB_L19"
        Me.LAB_L19.Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        Me.LAB_L19.TabIndex = 9
        Me.LAB_L19.Text = "ft"
        '
        'RTXT_TOE_DL
        '
        Me.RTXT_TOE_DL.Id = "434d9f06-3f00-4cbe-9dfe-cba9e4e427e9"
        Me.RTXT_TOE_DL.LabelText = "Length incr. DL"
        Me.RTXT_TOE_DL.Location = New System.Drawing.Point(36, 55)
        Me.RTXT_TOE_DL.Name = "RTXT_TOE_DL"
        Me.RTXT_TOE_DL.Size = New System.Drawing.Size(170, 21)
        Me.RTXT_TOE_DL.TabIndex = 5
        Me.RTXT_TOE_DL.Text = "0.5"
        Me.RTXT_TOE_DL.TextEditorWidth = 88
        '
        'TXT_ToeMinFS
        '
        Me.TXT_ToeMinFS.Id = "703a7b45-29c7-4e7f-8dc5-16e2242ddad8"
        Me.TXT_ToeMinFS.LabelText = "Min FS"
        Me.TXT_ToeMinFS.Location = New System.Drawing.Point(76, 5)
        Me.TXT_ToeMinFS.Name = "TXT_ToeMinFS"
        Me.TXT_ToeMinFS.Size = New System.Drawing.Size(132, 21)
        Me.TXT_ToeMinFS.TabIndex = 3
        Me.TXT_ToeMinFS.Text = "1.5"
        Me.TXT_ToeMinFS.TextEditorWidth = 90
        '
        'EfgGroupBox5
        '
        Me.EfgGroupBox5.Controls.Add(Me.Label27)
        Me.EfgGroupBox5.Controls.Add(Me.TXT_DUR)
        Me.EfgGroupBox5.Controls.Add(Me.Label19)
        Me.EfgGroupBox5.Controls.Add(Me.Label7)
        Me.EfgGroupBox5.Controls.Add(Me.DATE_1)
        Me.EfgGroupBox5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox5.Location = New System.Drawing.Point(520, 30)
        Me.EfgGroupBox5.Name = "EfgGroupBox5"
        Me.EfgGroupBox5.Size = New System.Drawing.Size(241, 105)
        Me.EfgGroupBox5.TabIndex = ProblemType_SegmentedUnderpin
        Me.EfgGroupBox5.TabStop = False
        Me.EfgGroupBox5.Text = "2. Dates"
        Me.EfgGroupBox5.Visible = False
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(152, 70)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(22, ProblemType_TieredWall)
        Me.Label27.TabIndex = 5
        Me.Label27.Text = "days"
        '
        'TXT_DUR
        '
        Me.TXT_DUR.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_DUR.Id = "c42478f2-65a7-498b-9e2a-831817ff91ce"
        Me.TXT_DUR.Location = New System.Drawing.Point(82, 66)
        Me.TXT_DUR.Name = "TXT_DUR"
        Me.TXT_DUR.Size = New System.Drawing.Size(66, 21)
        Me.TXT_DUR.TabIndex = 4
        Me.TXT_DUR.Text = "30"
        Me.TXT_DUR.TextEditorWidth = 60
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(6, 70)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(71, ProblemType_TieredWall)
        Me.Label19.TabIndex = 3
        Me.Label19.Text = "Stage Duration"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(7, 20)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(84, ProblemType_TieredWall)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Project Start Date"
        '
        'DATE_1
        '
        Me.DATE_1.CalendarTitleBackColor = System.Drawing.SystemColors.ControlText
        Me.DATE_1.CalendarTitleForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.DATE_1.Location = New System.Drawing.Point(6, 36)
        Me.DATE_1.Name = "DATE_1"
        Me.DATE_1.Size = New System.Drawing.Size(192, 20)
        Me.DATE_1.TabIndex = 2
        '
        'CHK_Toe_AutoDesign
        '
        Me.CHK_Toe_AutoDesign.Id = "c2263bf3-dc63-4531-acba-97d9fcf23369"
        Me.CHK_Toe_AutoDesign.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("CHK_Toe_AutoDesign.LargeImages.Images"), System.Drawing.Image))})
        Me.CHK_Toe_AutoDesign.Location = New System.Drawing.Point(7, ProblemType_QuayWall)
        Me.CHK_Toe_AutoDesign.Name = "CHK_Toe_AutoDesign"
        Me.CHK_Toe_AutoDesign.Size = New System.Drawing.Size(465, 31)
        Me.CHK_Toe_AutoDesign.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("CHK_Toe_AutoDesign.SmallImages.Images"), System.Drawing.Image))})
        Me.CHK_Toe_AutoDesign.TabIndex = 0
        Me.CHK_Toe_AutoDesign.Text = "Optimize wall embedment for safety factors (Conventional Analysis Only)"
        Me.CHK_Toe_AutoDesign.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'EfgGroupBox6
        '
        Me.EfgGroupBox6.Controls.Add(Me.PAN_FE_FULL)
        Me.EfgGroupBox6.Controls.Add(Me.RB_FEM)
        Me.EfgGroupBox6.Controls.Add(Me.GroupBox4)
        Me.EfgGroupBox6.Controls.Add(Me.CHK_ConsiderArching)
        Me.EfgGroupBox6.Controls.Add(Me.PAN_NL)
        Me.EfgGroupBox6.Controls.Add(Me.PAN_LEM_NL)
        Me.EfgGroupBox6.Controls.Add(Me.PAN_LEM_PIC)
        Me.EfgGroupBox6.Controls.Add(Me.GRB_ClassicalMethods)
        Me.EfgGroupBox6.Controls.Add(Me.RB_AnalysisBoth)
        Me.EfgGroupBox6.Controls.Add(Me.RB_Conventional)
        Me.EfgGroupBox6.Controls.Add(Me.RB_Paratie)
        Me.EfgGroupBox6.Controls.Add(Me.LAB_Describe)
        Me.EfgGroupBox6.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EfgGroupBox6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox6.Location = New System.Drawing.Point(0, 32)
        Me.EfgGroupBox6.Name = "EfgGroupBox6"
        Me.EfgGroupBox6.Size = New System.Drawing.Size(1131, 414)
        Me.EfgGroupBox6.TabIndex = ProblemType_Cantilever
        Me.EfgGroupBox6.TabStop = False
        Me.EfgGroupBox6.Text = "1. Analysis Type"
        '
        'PAN_FE_FULL
        '
        Me.PAN_FE_FULL.Controls.Add(Me.Panel9)
        Me.PAN_FE_FULL.Location = New System.Drawing.Point(646, 50)
        Me.PAN_FE_FULL.Name = "PAN_FE_FULL"
        Me.PAN_FE_FULL.Size = New System.Drawing.Size(198, 117)
        Me.PAN_FE_FULL.TabIndex = 38
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.PictureBox1)
        Me.Panel9.Enabled = False
        Me.Panel9.Location = New System.Drawing.Point(0, 3)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(168, 117)
        Me.Panel9.TabIndex = 37
        '
        'PictureBox1
        '
        Me.PictureBox1.Enabled = False
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(6, 4)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(153, 109)
        Me.PictureBox1.TabIndex = 28
        Me.PictureBox1.TabStop = False
        '
        'RB_FEM
        '
        Me.RB_FEM.Id = "3e18e342-a776-457d-b7ae-00d0432006c8"
        Me.RB_FEM.Location = New System.Drawing.Point(646, ProblemType_QuayWallSegmental)
        Me.RB_FEM.Name = "RB_FEM"
        Me.RB_FEM.RadioGroupName = "AnalysisType"
        Me.RB_FEM.Size = New System.Drawing.Size(136, 33)
        Me.RB_FEM.TabIndex = 36
        Me.RB_FEM.Text = "Finite Element Analysis"
        Me.RB_FEM.WordWrap = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.CBX_WaterMethod)
        Me.GroupBox4.Location = New System.Drawing.Point(ProblemType_QuayWall, 308)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(449, 45)
        Me.GroupBox4.TabIndex = 35
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Groundwater analysis options"
        '
        'CBX_WaterMethod
        '
        Me.CBX_WaterMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_WaterMethod.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CBX_WaterMethod.Items.AddRange(New Object() {"Hydrostatic", "One dimensional flow around wall", "Two dimensional flownet analysis"})
        Me.CBX_WaterMethod.Location = New System.Drawing.Point(5, 16)
        Me.CBX_WaterMethod.Name = "CBX_WaterMethod"
        Me.CBX_WaterMethod.Size = New System.Drawing.Size(444, 21)
        Me.CBX_WaterMethod.TabIndex = 3
        '
        'CHK_ConsiderArching
        '
        Me.CHK_ConsiderArching.Checked = True
        Me.CHK_ConsiderArching.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_ConsiderArching.Location = New System.Drawing.Point(479, 165)
        Me.CHK_ConsiderArching.Name = "CHK_ConsiderArching"
        Me.CHK_ConsiderArching.Size = New System.Drawing.Size(165, 35)
        Me.CHK_ConsiderArching.TabIndex = 34
        Me.CHK_ConsiderArching.Text = "Consider arching effects in non-linear analysis"
        Me.CHK_ConsiderArching.UseVisualStyleBackColor = True
        Me.CHK_ConsiderArching.Visible = False
        '
        'PAN_NL
        '
        Me.PAN_NL.Controls.Add(Me.PIC_NL)
        Me.PAN_NL.Enabled = False
        Me.PAN_NL.Location = New System.Drawing.Point(473, 50)
        Me.PAN_NL.Name = "PAN_NL"
        Me.PAN_NL.Size = New System.Drawing.Size(171, 117)
        Me.PAN_NL.TabIndex = 33
        '
        'PIC_NL
        '
        Me.PIC_NL.Enabled = False
        Me.PIC_NL.Image = CType(resources.GetObject("PIC_NL.Image"), System.Drawing.Image)
        Me.PIC_NL.Location = New System.Drawing.Point(6, 4)
        Me.PIC_NL.Name = "PIC_NL"
        Me.PIC_NL.Size = New System.Drawing.Size(153, 109)
        Me.PIC_NL.TabIndex = 28
        Me.PIC_NL.TabStop = False
        '
        'PAN_LEM_NL
        '
        Me.PAN_LEM_NL.Controls.Add(Me.CHK_NL_USE_LEM)
        Me.PAN_LEM_NL.Controls.Add(Me.CHK_CreateLinkedDS)
        Me.PAN_LEM_NL.Controls.Add(Me.PIC_LEM_NL)
        Me.PAN_LEM_NL.Enabled = False
        Me.PAN_LEM_NL.Location = New System.Drawing.Point(169, 49)
        Me.PAN_LEM_NL.Name = "PAN_LEM_NL"
        Me.PAN_LEM_NL.Size = New System.Drawing.Size(297, 151)
        Me.PAN_LEM_NL.TabIndex = 32
        '
        'CHK_NL_USE_LEM
        '
        Me.CHK_NL_USE_LEM.AutoSize = True
        Me.CHK_NL_USE_LEM.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_NL_USE_LEM.Location = New System.Drawing.Point(9, 129)
        Me.CHK_NL_USE_LEM.Name = "CHK_NL_USE_LEM"
        Me.CHK_NL_USE_LEM.Size = New System.Drawing.Size(277, 17)
        Me.CHK_NL_USE_LEM.TabIndex = 32
        Me.CHK_NL_USE_LEM.Text = "Use LEM apparent in NL analysis (not recommended)"
        Me.CHK_NL_USE_LEM.UseVisualStyleBackColor = True
        '
        'CHK_CreateLinkedDS
        '
        Me.CHK_CreateLinkedDS.AutoSize = True
        Me.CHK_CreateLinkedDS.Location = New System.Drawing.Point(9, 110)
        Me.CHK_CreateLinkedDS.Name = "CHK_CreateLinkedDS"
        Me.CHK_CreateLinkedDS.Size = New System.Drawing.Size(259, 17)
        Me.CHK_CreateLinkedDS.TabIndex = 31
        Me.CHK_CreateLinkedDS.Text = "Create 2 design sections for LEM and NL"
        Me.CHK_CreateLinkedDS.UseVisualStyleBackColor = True
        '
        'PIC_LEM_NL
        '
        Me.PIC_LEM_NL.Enabled = False
        Me.PIC_LEM_NL.Image = CType(resources.GetObject("PIC_LEM_NL.Image"), System.Drawing.Image)
        Me.PIC_LEM_NL.Location = New System.Drawing.Point(8, 3)
        Me.PIC_LEM_NL.Name = "PIC_LEM_NL"
        Me.PIC_LEM_NL.Size = New System.Drawing.Size(303, 106)
        Me.PIC_LEM_NL.TabIndex = 30
        Me.PIC_LEM_NL.TabStop = False
        '
        'PAN_LEM_PIC
        '
        Me.PAN_LEM_PIC.Controls.Add(Me.PIC_LEM)
        Me.PAN_LEM_PIC.Enabled = False
        Me.PAN_LEM_PIC.Location = New System.Drawing.Point(4, 48)
        Me.PAN_LEM_PIC.Name = "PAN_LEM_PIC"
        Me.PAN_LEM_PIC.Size = New System.Drawing.Size(163, 117)
        Me.PAN_LEM_PIC.TabIndex = 31
        '
        'PIC_LEM
        '
        Me.PIC_LEM.Enabled = False
        Me.PIC_LEM.Image = CType(resources.GetObject("PIC_LEM.Image"), System.Drawing.Image)
        Me.PIC_LEM.Location = New System.Drawing.Point(5, 2)
        Me.PIC_LEM.Name = "PIC_LEM"
        Me.PIC_LEM.Size = New System.Drawing.Size(153, 109)
        Me.PIC_LEM.TabIndex = 29
        Me.PIC_LEM.TabStop = False
        '
        'GRB_ClassicalMethods
        '
        Me.GRB_ClassicalMethods.Controls.Add(Me.Label97b)
        Me.GRB_ClassicalMethods.Controls.Add(Me.CBX_FHWA_PECK_SOFT_CLAY_GH)
        Me.GRB_ClassicalMethods.Controls.Add(Me.CHK_Ciria_Passive_Softening)
        Me.GRB_ClassicalMethods.Controls.Add(Me.CHK_NetPressure)
        Me.GRB_ClassicalMethods.Controls.Add(Me.CBX_MIN_PRESSURE_TYPE)
        Me.GRB_ClassicalMethods.Controls.Add(Me.PAN_AdaptKaKo)
        Me.GRB_ClassicalMethods.Controls.Add(Me.CBX_LEM_BeamSupportAnalysis)
        Me.GRB_ClassicalMethods.Controls.Add(Me.CBX_Classical)
        Me.GRB_ClassicalMethods.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_ClassicalMethods.Location = New System.Drawing.Point(ProblemType_QuayWall, 200)
        Me.GRB_ClassicalMethods.Name = "GRB_ClassicalMethods"
        Me.GRB_ClassicalMethods.Size = New System.Drawing.Size(802, 105)
        Me.GRB_ClassicalMethods.TabIndex = 27
        Me.GRB_ClassicalMethods.TabStop = False
        Me.GRB_ClassicalMethods.Text = "Limit-equilibrium Pressures for Multiple Supports"
        '
        'CHK_Ciria_Passive_Softening
        '
        Me.CHK_Ciria_Passive_Softening.AutoSize = True
        Me.CHK_Ciria_Passive_Softening.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_Ciria_Passive_Softening.Location = New System.Drawing.Point(8, 88)
        Me.CHK_Ciria_Passive_Softening.Name = "CHK_Ciria_Passive_Softening"
        Me.CHK_Ciria_Passive_Softening.Size = New System.Drawing.Size(212, 17)
        Me.CHK_Ciria_Passive_Softening.TabIndex = 57
        Me.CHK_Ciria_Passive_Softening.Text = "Use CIRIA passive softening clays (UK)"
        Me.CHK_Ciria_Passive_Softening.UseVisualStyleBackColor = True
        '
        'CHK_NetPressure
        '
        Me.CHK_NetPressure.AutoSize = True
        Me.CHK_NetPressure.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_NetPressure.Location = New System.Drawing.Point(8, 68)
        Me.CHK_NetPressure.Name = "CHK_NetPressure"
        Me.CHK_NetPressure.Size = New System.Drawing.Size(249, 17)
        Me.CHK_NetPressure.TabIndex = 56
        Me.CHK_NetPressure.Text = "Use net pressure method for safety factors (UK)"
        Me.CHK_NetPressure.UseVisualStyleBackColor = True
        '
        'CBX_MIN_PRESSURE_TYPE
        '
        Me.CBX_MIN_PRESSURE_TYPE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_MIN_PRESSURE_TYPE.FormattingEnabled = True
        Me.CBX_MIN_PRESSURE_TYPE.Items.AddRange(New Object() {"Do not apply minimum pressures", "Apply minimum Ka and lateral pressure", "Apply minimum factor x Depth", "Apply minimum pressures CIRIA (5z in kPa)", "WMATA min. apparent pressures 25H (psf)", "WMATA min. apparent pressures 29H (psf)", "AASHTO permanent walls, 0.25Ka and 0.035 kcf/ft x depth", "Chicago CTA-2017 (30H in psf above water)"})
        Me.CBX_MIN_PRESSURE_TYPE.Location = New System.Drawing.Point(455, 44)
        Me.CBX_MIN_PRESSURE_TYPE.Name = "CBX_MIN_PRESSURE_TYPE"
        Me.CBX_MIN_PRESSURE_TYPE.Size = New System.Drawing.Size(329, 21)
        Me.CBX_MIN_PRESSURE_TYPE.TabIndex = 55
        '
        'PAN_AdaptKaKo
        '
        Me.PAN_AdaptKaKo.Controls.Add(Me.LAB_AdaptKaKo)
        Me.PAN_AdaptKaKo.Controls.Add(Me.TXT_RatKaKo)
        Me.PAN_AdaptKaKo.Location = New System.Drawing.Point(455, ProblemType_TieredWall)
        Me.PAN_AdaptKaKo.Name = "PAN_AdaptKaKo"
        Me.PAN_AdaptKaKo.Size = New System.Drawing.Size(323, 25)
        Me.PAN_AdaptKaKo.TabIndex = 40
        Me.PAN_AdaptKaKo.Visible = False
        '
        'LAB_AdaptKaKo
        '
        Me.LAB_AdaptKaKo.Location = New System.Drawing.Point(3, 4)
        Me.LAB_AdaptKaKo.Name = "LAB_AdaptKaKo"
        Me.LAB_AdaptKaKo.Size = New System.Drawing.Size(254, 17)
        Me.LAB_AdaptKaKo.TabIndex = 38
        Me.LAB_AdaptKaKo.Text = "m="
        Me.LAB_AdaptKaKo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_RatKaKo
        '
        Me.TXT_RatKaKo.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_RatKaKo.Id = "e67750e6-718a-473e-b6e5-b26bce7add4d"
        Me.TXT_RatKaKo.Location = New System.Drawing.Point(261, 3)
        Me.TXT_RatKaKo.Name = "TXT_RatKaKo"
        Me.TXT_RatKaKo.Size = New System.Drawing.Size(51, 21)
        Me.TXT_RatKaKo.TabIndex = 36
        Me.TXT_RatKaKo.Text = "0.25"
        Me.TXT_RatKaKo.TextEditorWidth = 45
        '
        'CBX_LEM_BeamSupportAnalysis
        '
        Me.CBX_LEM_BeamSupportAnalysis.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_LEM_BeamSupportAnalysis.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CBX_LEM_BeamSupportAnalysis.Items.AddRange(New Object() {"Blum's method (pins at supports, and at zero net load)", "Tributary area method", "Simplified span analysis (FHWA approach)", "Simplified span analysis with negative moments", "California Trenching Manual 2011 (option negative moments)", "California Trenching Manual 2011 (20% negative moments)", "WMATA Adjacent Construction Manual 2015"})
        Me.CBX_LEM_BeamSupportAnalysis.Location = New System.Drawing.Point(5, 43)
        Me.CBX_LEM_BeamSupportAnalysis.Name = "CBX_LEM_BeamSupportAnalysis"
        Me.CBX_LEM_BeamSupportAnalysis.Size = New System.Drawing.Size(444, 21)
        Me.CBX_LEM_BeamSupportAnalysis.TabIndex = 2
        '
        'CBX_Classical
        '
        Me.CBX_Classical.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Classical.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CBX_Classical.Items.AddRange(New Object() {"FHWA (USA)", "Custom Trapezoid (Active x 1.3)", "Peck 1969", "Adaptive pressures (from active or Hexc)", "Apparent between Ka and Ko", "German EAB (From active pressures)", "German EAB (Increased pressures)", "WMATA Adjacent Construction Manual", "New York City DEP (Sewers)", "AASHTO-17, Guide Design Spec. Temp. Bridges, 2nd Ed.", "Chicago CTA-17 Adjacent Construction Manual", "Schabel 1982 (25H in psf)"})
        Me.CBX_Classical.Location = New System.Drawing.Point(4, 16)
        Me.CBX_Classical.Name = "CBX_Classical"
        Me.CBX_Classical.Size = New System.Drawing.Size(445, 21)
        Me.CBX_Classical.TabIndex = 1
        '
        'RB_AnalysisBoth
        '
        Me.RB_AnalysisBoth.Id = "0aa1e7c6-9ae4-4a8d-8505-902605d10f86"
        Me.RB_AnalysisBoth.Location = New System.Drawing.Point(178, ProblemType_TieredWall)
        Me.RB_AnalysisBoth.Name = "RB_AnalysisBoth"
        Me.RB_AnalysisBoth.RadioGroupName = "AnalysisType"
        Me.RB_AnalysisBoth.Size = New System.Drawing.Size(268, 33)
        Me.RB_AnalysisBoth.TabIndex = 2
        Me.RB_AnalysisBoth.Text = "Limit equilibrium analysis + Beam on elastoplastic foundations"
        Me.RB_AnalysisBoth.WordWrap = True
        '
        'RB_Conventional
        '
        Me.RB_Conventional.Id = "162fdfe0-c0ff-44d5-9f57-929dd7f1b407"
        Me.RB_Conventional.Location = New System.Drawing.Point(7, ProblemType_QuayWall)
        Me.RB_Conventional.Name = "RB_Conventional"
        Me.RB_Conventional.RadioGroupName = "AnalysisType"
        Me.RB_Conventional.Size = New System.Drawing.Size(172, 33)
        Me.RB_Conventional.TabIndex = 1
        Me.RB_Conventional.Text = "Conventional Analysis (Rigid Supports)"
        Me.RB_Conventional.WordWrap = True
        '
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
        InitializeComponentPart5()
        InitializeComponentPart6()
    End Sub
End Class
