' Declares the state of a Windows Forms wizard dialog: a few private and public scalar fields, a
' fixed set of integer problem-type codes, and the controls that make up its tab pages, grids,
' option groups, panels and input boxes. The class is Partial, so these declarations combine at
' compile time with every other Partial FRM_Wizard declaration into one Form type, and any member
' of that type can read these fields. The controls are declared WithEvents, so methods marked
' Handles on a field receive its events, and those handlers move to a new control whenever the
' field is assigned one. Public members can be read and written from outside the form, while the
' Dim and Private fields are visible only inside the class. The Imports bring the shared members
' of Directory and Math into scope without qualification, along with the public members of the
' listed project modules.
Imports System.Windows.Forms
Imports System.IO.Directory
Imports System.Math
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_GEN
Imports VALRANO.MOD_GEN_PARAMETERS
Imports VALRANO.MOD_Walls
Imports VALRANO.MODELER


Public Partial Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A class-level Dim is Private, so only members of FRM_Wizard can set this flag; it starts
    ''' False until one of them assigns it.
    ''' </summary>
    Dim GetValues As Boolean
    ''' <summary>
    ''' A private Integer that starts at 0. Like GetValues, it can change only through code inside
    ''' the class, because nothing outside can reach it.
    ''' </summary>
    Dim MyUnitSystem0 As Integer

    ''' <summary>
    ''' Starts as Nothing. Bitmap implements IDisposable, so pointing this field at a new image does
    ''' not by itself release the GDI+ resources held by the earlier one.
    ''' </summary>
    Private bmpGEN As Bitmap
    ''' <summary>
    ''' A public String that starts as Nothing rather than an empty string. In VB, Nothing = "" and
    ''' Len(Nothing) treat it as empty, but calling an instance method on it throws
    ''' NullReferenceException.
    ''' </summary>
    Public TextSoilsDescribe As String

    ''' <summary>
    ''' A plain public field that defaults to False. Setting it from outside the form raises no
    ''' event and refreshes nothing; the value just waits until a member of the class reads it.
    ''' </summary>
    Public EraseExistSoils As Boolean
    ''' <summary>
    ''' Problem-type codes. Const members are implicitly Shared, so they can be used as
    ''' FRM_Wizard.ProblemType_... without a form instance. The values are fixed at compile time,
    ''' and callers compare against these names rather than literal numbers.
    ''' </summary>
    Public Const ProblemType_TiebacksOneWall As Integer = 0
    Public Const ProblemType_TiebacksTwoWalls As Integer = 1
    Public Const ProblemType_StrutsTwoWalls As Integer = 2
    Public Const ProblemType_RakersOneWall As Integer = 3
    ''' <summary>
    ''' Numbering skips from 3 to 5, so no name here has the value 4. A loop from 0 to 16 therefore
    ''' meets integers that are not declared problem types.
    ''' </summary>
    Public Const ProblemType_DeadManWall As Integer = 5
    Public Const ProblemType_BinTypeWall As Integer = 6
    ''' <summary>
    ''' Values jump from 6 to 11, leaving 7 through 10 without a name among these constants.
    ''' </summary>
    Public Const ProblemType_Cantilever As Integer = 11
    Public Const ProblemType_SegmentedUnderpin As Integer = 12
    Public Const ProblemType_TieredWall As Integer = 13
    ''' <summary>
    ''' The three quay-wall codes are consecutive. A test such as Case 14 To 16 matches exactly
    ''' QuayWall, QuayWallSegmental and QuayWallSegmentalSlantedBase, and no other constant declared
    ''' here.
    ''' </summary>
    Public Const ProblemType_QuayWall As Integer = 14
    Public Const ProblemType_QuayWallSegmental As Integer = 15
    Public Const ProblemType_QuayWallSegmentalSlantedBase As Integer = 16

    ''' <summary>
    ''' Unqualified Label resolves to System.Windows.Forms.Label through the import, while fields
    ''' such as Label1 name Elegant.Ui.Label explicitly. The two are different classes, so a
    ''' variable typed as one cannot hold the other.
    ''' </summary>
    Friend WithEvents Label30 As Label
    Friend WithEvents LAB_L16 As Label
    Friend WithEvents DGR As DataGridView
    Friend WithEvents Label34 As Label
    Friend WithEvents TabPage7 As TabPage
    Friend WithEvents LAB_SoilCase As Label
    Friend WithEvents Label31 As Label
    Friend WithEvents Label33 As Label
    Friend WithEvents Label32 As Label
    Friend WithEvents Label35 As Label
    Friend WithEvents Label36 As Label
    Friend WithEvents Label1 As Elegant.Ui.Label
    Friend WithEvents Label39 As Elegant.Ui.Label
    Friend WithEvents EfgGroupBox5 As GroupBox
    Friend WithEvents EfgGroupBox6 As GroupBox
    Friend WithEvents RB_Paratie As Elegant.Ui.RadioButton
    Friend WithEvents Label7 As Elegant.Ui.Label
    Friend WithEvents RB_AnalysisBoth As Elegant.Ui.RadioButton
    Friend WithEvents RB_Conventional As Elegant.Ui.RadioButton
    Friend WithEvents Label27 As Elegant.Ui.Label
    ''' <summary>
    ''' Like every TXT_ field, this is a text box. Any numeric quantity typed into it is available
    ''' only as a string, which has to be parsed before arithmetic.
    ''' </summary>
    Friend WithEvents TXT_DUR As Elegant.Ui.TextBox
    Friend WithEvents Label19 As Elegant.Ui.Label
    Friend WithEvents EfgGroupBox1 As GroupBox
    Friend WithEvents TXT_B As Elegant.Ui.TextBox
    Friend WithEvents TXT_Hwall As Elegant.Ui.TextBox
    Friend WithEvents TXT_D As Elegant.Ui.TextBox
    Friend WithEvents Label42 As Elegant.Ui.Label
    Friend WithEvents Label41 As Elegant.Ui.Label
    Friend WithEvents Label40 As Elegant.Ui.Label
    Friend WithEvents LAB_L3 As Elegant.Ui.Label
    Friend WithEvents LAB_L2 As Elegant.Ui.Label
    Friend WithEvents LAB_L1 As Elegant.Ui.Label
    Friend WithEvents Label3 As Elegant.Ui.Label
    Friend WithEvents Label2 As Elegant.Ui.Label
    Friend WithEvents LAB_L14 As Elegant.Ui.Label
    Friend WithEvents LAB_L4 As Elegant.Ui.Label
    Friend WithEvents TXT_GWT As Elegant.Ui.TextBox
    Friend WithEvents TXT_Top As Elegant.Ui.TextBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents RB_SheetPile As Elegant.Ui.RadioButton
    Friend WithEvents RB_SoldierPile As Elegant.Ui.RadioButton
    Friend WithEvents RB_DiaphragmWall As Elegant.Ui.RadioButton
    Friend WithEvents RB_TangentPile As Elegant.Ui.RadioButton
    Friend WithEvents RB_SecantPile As Elegant.Ui.RadioButton
    Friend WithEvents RB_Custom As Elegant.Ui.RadioButton
    Friend WithEvents RB_RT_Wall As Elegant.Ui.RadioButton
    Friend WithEvents RB_SPTCWall As Elegant.Ui.RadioButton
    Friend WithEvents GroupBox6 As GroupBox
    Friend WithEvents BTN_Edit_RT_Wall As Elegant.Ui.Button
    Friend WithEvents Label59 As Elegant.Ui.Label
    Friend WithEvents Label43 As Elegant.Ui.Label
    Friend WithEvents FormFrameSkinner1 As Elegant.Ui.FormFrameSkinner
    Friend WithEvents Label38 As Elegant.Ui.Label
    Friend WithEvents Label20 As Elegant.Ui.Label
    Friend WithEvents Label8 As Elegant.Ui.Label
    Friend WithEvents Label6 As Elegant.Ui.Label
    Friend WithEvents TXT_Dwall As Elegant.Ui.TextBox
    Friend WithEvents LAB_L6 As Elegant.Ui.Label
    Friend WithEvents LAB_L7 As Elegant.Ui.Label
    Friend WithEvents LAB_L15 As Elegant.Ui.Label
    Friend WithEvents Label37 As Elegant.Ui.Label
    Friend WithEvents TXT_Sact As Elegant.Ui.TextBox
    Friend WithEvents TXT_Spas As Elegant.Ui.TextBox
    Friend WithEvents TXT_Swall As Elegant.Ui.TextBox
    Friend WithEvents Label21 As Elegant.Ui.Label
    Friend WithEvents Label28 As Elegant.Ui.Label
    Friend WithEvents TXT_AngleB As Elegant.Ui.TextBox
    Friend WithEvents TXT_Angle As Elegant.Ui.TextBox
    Friend WithEvents TXT_S As Elegant.Ui.TextBox
    Friend WithEvents Label10 As Elegant.Ui.Label
    Friend WithEvents CHK_RakersToSamePoint As Elegant.Ui.CheckBox
    Friend WithEvents TXT_Lfix As Elegant.Ui.TextBox
    Friend WithEvents LAB_Lxif As Elegant.Ui.Label
    Friend WithEvents TXT_Lb As Elegant.Ui.TextBox
    Friend WithEvents LAB_Setback As Elegant.Ui.Label
    Friend WithEvents Label5 As Elegant.Ui.Label
    Friend WithEvents LAB_SP1 As Elegant.Ui.Label
    Friend WithEvents TXT_K As Elegant.Ui.TextBox
    Friend WithEvents TXT_TBdesign As Elegant.Ui.TextBox
    Friend WithEvents CHK_TB_EST As Elegant.Ui.CheckBox
    Friend WithEvents CHK_NewSupportSections As Elegant.Ui.CheckBox
    Friend WithEvents CHK_IncludePrestressTiebacks As Elegant.Ui.CheckBox
    Friend WithEvents CHK_TBModelAsWires As Elegant.Ui.CheckBox
    Friend WithEvents TXT_TBprestress As Elegant.Ui.TextBox
    Friend WithEvents Label9 As Elegant.Ui.Label
    Friend WithEvents RB_SUP_EL2 As Elegant.Ui.RadioButton
    Friend WithEvents RB_SUP_EL1 As Elegant.Ui.RadioButton
    Friend WithEvents Label12 As Elegant.Ui.Label
    Friend WithEvents EFG_SUP1 As GroupBox
    Friend WithEvents CHK_EquallySpace As Elegant.Ui.CheckBox
    Friend WithEvents TXT_Nsupports As Elegant.Ui.TextBox
    Friend WithEvents TXT_CantD As Elegant.Ui.TextBox
    Friend WithEvents Label13 As Elegant.Ui.Label
    Friend WithEvents CHK_IncludeZeroLevel As Elegant.Ui.CheckBox
    Friend WithEvents LAB_L5 As Elegant.Ui.Label
    Friend WithEvents TXT_D1 As Elegant.Ui.TextBox
    Friend WithEvents Label16 As Elegant.Ui.Label
    Friend WithEvents LAB_L8 As Elegant.Ui.Label
    Friend WithEvents Label14 As Label
    Friend WithEvents TXT_h As Elegant.Ui.TextBox
    Friend WithEvents Label18 As Elegant.Ui.Label
    Friend WithEvents LAB_L9 As Elegant.Ui.Label
    Friend WithEvents TXT_h2 As Elegant.Ui.TextBox
    Friend WithEvents Label22 As Elegant.Ui.Label
    Friend WithEvents Label24 As Elegant.Ui.Label
    Friend WithEvents LAB_L10 As Elegant.Ui.Label
    Friend WithEvents EFG_SUP2 As GroupBox
    Friend WithEvents TXT_h2B As Elegant.Ui.TextBox
    Friend WithEvents CHK_Springs As Elegant.Ui.CheckBox
    Friend WithEvents RB_Q_twoStep As Elegant.Ui.RadioButton
    Friend WithEvents RB_Q_doNotUse As Elegant.Ui.RadioButton
    Friend WithEvents RB_Q_triangular As Elegant.Ui.RadioButton
    Friend WithEvents TXT_q2 As Elegant.Ui.TextBox
    Friend WithEvents TXT_q1 As Elegant.Ui.TextBox
    Friend WithEvents TXT_Qtriang As Elegant.Ui.TextBox
    Friend WithEvents TXT_LQ1 As Elegant.Ui.TextBox
    Friend WithEvents TXT_LQ_Triang As Elegant.Ui.TextBox
    Friend WithEvents TXT_LQ2 As Elegant.Ui.TextBox
    Friend WithEvents EfgGroupBox4 As GroupBox
    Friend WithEvents RB_STR_LRFD As Elegant.Ui.RadioButton
    Friend WithEvents RB_STR_ASD As Elegant.Ui.RadioButton
    Friend WithEvents RB_STR_Eurocode_2007 As Elegant.Ui.RadioButton
    Friend WithEvents RB_STR_KeepCurrentSettings As Elegant.Ui.RadioButton
    Friend WithEvents EfgGroupBox3 As GroupBox
    Friend WithEvents RB_Code_OneCase As Elegant.Ui.RadioButton
    Friend WithEvents RB_Code_AllinOne As Elegant.Ui.RadioButton
    Friend WithEvents RB_Code_ALLinDS As Elegant.Ui.RadioButton
    Friend WithEvents RB_Code_No As Elegant.Ui.RadioButton
    Friend WithEvents CHK_LinkDesignSection As Elegant.Ui.CheckBox
    Friend WithEvents CHK_CreateBaseCase As Elegant.Ui.CheckBox
    ''' <summary>
    ''' For a ComboBox, SelectedIndex is -1 while nothing is chosen. Code that uses the index to
    ''' pick from a list must allow for that value.
    ''' </summary>
    Friend WithEvents CBX_SoilCodeCase As ComboBox
    Friend WithEvents CBX_SoilCode As ComboBox
    Friend WithEvents BTN_Next As Elegant.Ui.Button
    Friend WithEvents BTN_Previous As Elegant.Ui.Button
    Friend WithEvents RB_STR_Italian_08 As Elegant.Ui.RadioButton
    Friend WithEvents GRB_ClassicalMethods As GroupBox
    Friend WithEvents CBX_Classical As ComboBox
    Friend WithEvents GRB_WallSections As GroupBox
    Friend WithEvents CBX_WallSections As ComboBox
    ''' <summary>
    ''' Unlike the CHK_ fields typed Elegant.Ui.CheckBox, this one is a
    ''' System.Windows.Forms.CheckBox, as are CHK_Ciria_Passive_Softening, CHK_NetPressure,
    ''' CHK_MOORING_IGNORE and CHK_NL_USE_LEM. Code that walks the controls looking for check boxes
    ''' by type has to test for both classes.
    ''' </summary>
    Friend WithEvents CHK_UseExistingWall As CheckBox
    Friend WithEvents CBX_TiebackFreeLength As ComboBox
    Friend WithEvents LAB_TBFR As Label
    Friend WithEvents RB_Cantilever As Elegant.Ui.RadioButton
    ''' <summary>
    ''' A text-box column keeps each cell's Value as Object. Unless the column's ValueType is set,
    ''' an edited cell comes back as a String and needs conversion before numeric use.
    ''' </summary>
    Friend WithEvents COL_D As DataGridViewTextBoxColumn
    Friend WithEvents COL_Hexc As DataGridViewTextBoxColumn
    Friend WithEvents COL_ELEV As DataGridViewTextBoxColumn
    Friend WithEvents PictureBox3 As PictureBox
    Friend WithEvents Label46 As Label
    Friend WithEvents Label45 As Label
    ''' <summary>
    ''' Despite the CHK prefix, this field and CHK_UseRight are declared as radio buttons. Code has
    ''' to use the radio-button type's members for them, not check-box members.
    ''' </summary>
    Friend WithEvents CHK_ModelHalf As Elegant.Ui.RadioButton
    Friend WithEvents CHK_UseRight As Elegant.Ui.RadioButton
    ''' <summary>
    ''' A panel groups controls, so a whole block can be hidden or disabled through one property on
    ''' the panel. A WinForms child control reports Enabled as False while its parent is disabled,
    ''' even if its own setting is True.
    ''' </summary>
    Friend WithEvents PAN_Tiebacks As Panel
    Friend WithEvents PAN_Springs As Panel
    Friend WithEvents PAN_hNextStage As Panel
    Friend WithEvents LAB_Describe As Label
    Friend WithEvents GRB_Toe As GroupBox
    Friend WithEvents PAN_ToeFS As Panel
    ''' <summary>
    ''' Despite the RTXT prefix, this is the same Elegant.Ui.TextBox type as the TXT_ fields, not a
    ''' rich text box.
    ''' </summary>
    Friend WithEvents RTXT_TOE_DL As Elegant.Ui.TextBox
    Friend WithEvents TXT_ToeMinFS As Elegant.Ui.TextBox
    Friend WithEvents CHK_Toe_AutoDesign As Elegant.Ui.CheckBox
    Friend WithEvents LAB_L19 As Elegant.Ui.Label
    Friend WithEvents PIC_Circular As PictureBox
    Friend WithEvents RB_CircularShaft As Elegant.Ui.RadioButton
    Friend WithEvents GRB_Circular As GroupBox
    Friend WithEvents RB_FEM As Elegant.Ui.RadioButton
    Friend WithEvents CBX_StrutType As ComboBox
    Friend WithEvents RB_SegmentedWall As Elegant.Ui.RadioButton
    Friend WithEvents GRB_Segmented As GroupBox
    Friend WithEvents LAB_L45 As Elegant.Ui.Label
    Friend WithEvents TXT_SEG_Embed As Elegant.Ui.TextBox
    Friend WithEvents Label71 As Elegant.Ui.Label
    Friend WithEvents LAB_L44 As Elegant.Ui.Label
    Friend WithEvents TXT_SEG_Dtie As Elegant.Ui.TextBox
    Friend WithEvents Label70 As Elegant.Ui.Label
    Friend WithEvents LAB_L43 As Elegant.Ui.Label
    Friend WithEvents TXT_Seg_Di As Elegant.Ui.TextBox
    Friend WithEvents Label69 As Elegant.Ui.Label
    Friend WithEvents GRB_TIERS As GroupBox
    Friend WithEvents Label68 As Label
    Friend WithEvents TXT_h2c As Elegant.Ui.TextBox
    Friend WithEvents LAB_L46 As Label
    Friend WithEvents Label73 As Label
    ''' <summary>
    ''' Rows added by the user through a DataGridView can include the trailing new-row placeholder.
    ''' Loops over Rows that read cell values have to skip it when AllowUserToAddRows is on.
    ''' </summary>
    Friend WithEvents DGV_Tiers As DataGridView
    Friend WithEvents COL_DexcTIER As DataGridViewTextBoxColumn
    Friend WithEvents COL_WALL_TOE As DataGridViewTextBoxColumn
    Friend WithEvents COL_xOffset As DataGridViewTextBoxColumn
    Friend WithEvents COL_1stTB As DataGridViewTextBoxColumn
    Friend WithEvents COL_VSPACE As DataGridViewTextBoxColumn
    Friend WithEvents BTN_TIERS_AUTO_GEN As Elegant.Ui.Button
    Friend WithEvents BTN_AddTier As Elegant.Ui.Button
    Friend WithEvents RB_TIERED As Elegant.Ui.RadioButton
    ''' <summary>
    ''' The same panel rule applies here: hiding or disabling this container affects every control
    ''' placed inside it, without touching each child.
    ''' </summary>
    Friend WithEvents PAN_SUP_STAGES As Panel
    Friend WithEvents CHK_Ciria_Passive_Softening As CheckBox
    Friend WithEvents CHK_NetPressure As CheckBox
    Friend WithEvents PAN_QUAY As Panel
    Friend WithEvents Label82 As Elegant.Ui.Label
    Friend WithEvents LAB_L65 As Elegant.Ui.Label
    Friend WithEvents TXT_BASE_GROUND_EL As Elegant.Ui.TextBox
    Friend WithEvents Label75 As Elegant.Ui.Label
    Friend WithEvents TXT_m4 As Elegant.Ui.TextBox
    Friend WithEvents Label79 As Elegant.Ui.Label
    Friend WithEvents TXT_m3 As Elegant.Ui.TextBox
    Friend WithEvents Label80 As Elegant.Ui.Label
    Friend WithEvents TXT_m2 As Elegant.Ui.TextBox
    Friend WithEvents Label81 As Elegant.Ui.Label
    Friend WithEvents TXT_m1 As Elegant.Ui.TextBox
    Friend WithEvents Label78 As Elegant.Ui.Label
    Friend WithEvents LAB_L64 As Elegant.Ui.Label
    Friend WithEvents TXT_L4 As Elegant.Ui.TextBox
    Friend WithEvents Label77 As Elegant.Ui.Label
    Friend WithEvents LAB_L62 As Elegant.Ui.Label
    Friend WithEvents TXT_L3 As Elegant.Ui.TextBox
    Friend WithEvents Label76 As Elegant.Ui.Label
    Friend WithEvents LAB_L61 As Elegant.Ui.Label
    Friend WithEvents TXT_L2 As Elegant.Ui.TextBox
    Friend WithEvents Label74 As Elegant.Ui.Label
    Friend WithEvents LAB_L63 As Elegant.Ui.Label
    Friend WithEvents TXT_L1 As Elegant.Ui.TextBox
    Friend WithEvents Label72 As Elegant.Ui.Label
    Friend WithEvents LAB_L60 As Elegant.Ui.Label
    Friend WithEvents TXT_h1 As Elegant.Ui.TextBox
    Friend WithEvents PAN_RT_WALL As Panel
    Friend WithEvents CBX_RT_WALL As ComboBox
    Friend WithEvents PAN_QUAY_SOILS As Panel
    Friend WithEvents Label87 As Label
    Friend WithEvents Label86 As Label
    Friend WithEvents Label85 As Label
    Friend WithEvents CBX_NATURAL_SOIL As ComboBox
    Friend WithEvents CBX_BASE_SOIL As ComboBox
    Friend WithEvents CBX_RELIEF_SOIL As ComboBox
    Friend WithEvents CBX_FILL As ComboBox
    Friend WithEvents Label84 As Label
    Friend WithEvents Label83 As Label
    Friend WithEvents Label88 As Label
    Friend WithEvents GRB_Mooring_Loads As GroupBox
    Friend WithEvents LAB_WL3 As Label
    Friend WithEvents LAB_WL2 As Label
    Friend WithEvents LAB_WL1 As Label
    Friend WithEvents Label91 As Label
    Friend WithEvents Label90 As Label
    Friend WithEvents Label89 As Label
    Friend WithEvents TXT_Mooring_Load_EQK As Elegant.Ui.TextBox
    Friend WithEvents TXT_Mooring_Load_HighWave As Elegant.Ui.TextBox
    Friend WithEvents TXT_Mooring_Load_Normal As Elegant.Ui.TextBox
    Friend WithEvents CHK_MOORING_IGNORE As CheckBox
    Friend WithEvents PAN_MOORING As Panel
    Friend WithEvents Label92 As Elegant.Ui.Label
    Friend WithEvents LAB_L66 As Elegant.Ui.Label
    Friend WithEvents TXT_TIDAL As Elegant.Ui.TextBox
    Friend WithEvents BTN_QUAY_SELECT_ADD_TYP As Elegant.Ui.Button
    Friend WithEvents PAN_BLOCKS As Panel
    Friend WithEvents Label93 As Elegant.Ui.Label
    Friend WithEvents LAB_L70 As Elegant.Ui.Label
    Friend WithEvents TXT_BlockH As Elegant.Ui.TextBox
    Friend WithEvents Label95 As Elegant.Ui.Label
    Friend WithEvents LAB_L72 As Elegant.Ui.Label
    Friend WithEvents TXT_BlockOffset As Elegant.Ui.TextBox
    Friend WithEvents Label94 As Elegant.Ui.Label
    Friend WithEvents LAB_L71 As Elegant.Ui.Label
    Friend WithEvents TXT_BlockWidth As Elegant.Ui.TextBox
    Friend WithEvents PAN_GRV_TOP As Panel
    Friend WithEvents Label96 As Elegant.Ui.Label
    Friend WithEvents LAB_L73 As Elegant.Ui.Label
    Friend WithEvents TXT_BLOCK_TOP As Elegant.Ui.TextBox
    Friend WithEvents PAN_FE_FULL As Panel
    Friend WithEvents Panel10 As Panel
    Friend WithEvents Panel11_DES As Panel
    Friend WithEvents CHK_NL_USE_LEM As CheckBox
    Friend WithEvents Label97b As Label
    ''' <summary>
    ''' The fully qualified type is the same ComboBox class as the unqualified CBX_ fields above.
    ''' The spelling differs, but the behaviour does not.
    ''' </summary>
    Friend WithEvents CBX_FHWA_PECK_SOFT_CLAY_GH As System.Windows.Forms.ComboBox

    ''' <summary>
    ''' A public Integer that starts at 0. Being a field rather than a property, writes to it from
    ''' outside the form are neither validated nor announced to the form.
    ''' </summary>
    Public nSectionCur As Integer


#Region " WINDOWS FORM DESIGNER GENERATED CODE "

    ''' <summary>
    ''' The designer's component container. Once assigned, disposing it disposes every component
    ''' added to it, such as an ImageList constructed with this container as its argument.
    ''' </summary>
    Private components As System.ComponentModel.IContainer


#End Region

    ''' <summary>
    ''' The declaration order of these TabPage fields, and of TabPage7 declared earlier, has no
    ''' effect on page order. Pages appear in the order of the owning TabControl's TabPages
    ''' collection.
    ''' </summary>
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Separate combo boxes for sheet piles and soldier piles each keep their own selection.
    ''' Switching which one is visible does not reset the hidden one's SelectedIndex.
    ''' </summary>
    Friend WithEvents CBX_SheetPile1 As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_SoldierPile1 As System.Windows.Forms.ComboBox
    Friend WithEvents PBX_WallType As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GRB_2 As System.Windows.Forms.GroupBox
    Friend WithEvents CBX_Index As System.Windows.Forms.ComboBox
    Friend WithEvents GRB_1 As System.Windows.Forms.GroupBox
    Friend WithEvents PBX_Supports As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' An ImageList hands out images by index or key at its single ImageSize. Source pictures of
    ''' another size are scaled when added, so every image in one list shares the same dimensions.
    ''' </summary>
    Friend WithEvents ImageList111 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList_Structures2 As System.Windows.Forms.ImageList
    Friend WithEvents GRB_6 As System.Windows.Forms.GroupBox
    Friend WithEvents GRB_5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    ''' <summary>
    ''' Declared Public, unlike the other controls, so it is reachable from outside the assembly.
    ''' WithEvents lets Handles clauses attach to its RecreateHandle or Disposed events.
    ''' </summary>
    Public WithEvents IMGL_TB_Bench As ImageList
End Class
