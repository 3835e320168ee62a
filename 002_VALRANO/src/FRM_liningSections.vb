Imports System.ComponentModel
Imports System.Data.SqlClient
Imports DeepEx2
Imports Networker

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_liningSections
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers attach through Handles clauses. Assigning another control to one of
    ''' these fields moves those handlers to the new instance. Changing a declared type breaks any
    ''' Handles clause on an event the new type does not raise.
    ''' </summary>
    Friend WithEvents Panel11 As Panel
    ''' <summary>
    ''' Declares the controls of a designer-generated Windows form: a list box with buttons beside
    ''' it, two tab controls whose pages hold text boxes, combo boxes, check boxes, labels, panels
    ''' and picture boxes, and a correlation value picker. No code runs here, and every field starts
    ''' as Nothing, so code that reads a control before the form's setup assigns it throws a
    ''' NullReferenceException. Friend access lets any code in the same assembly read or replace
    ''' these controls, not only this class. The fields mix WinForms and Elegant.Ui control types,
    ''' and four Private TabPage fields come after them.
    ''' </summary>
    Friend WithEvents BTNOk As Button
    Friend WithEvents Panel14 As Panel
    ''' <summary>
    ''' BTN_DataBase, BTN_CLONE, RBTN_New1, RBTN_Delete1 and BTN_DataBaseSave are Elegant.Ui
    ''' buttons, while BTNOk and BTNCancel are WinForms buttons, so the form's buttons do not share
    ''' one class.
    ''' </summary>
    Friend WithEvents BTN_DataBase As Elegant.Ui.Button
    Friend WithEvents BTNCancel As Button
    ''' <summary>
    ''' Both pile offset boxes hold their value as a string in Text, so any numeric use needs
    ''' parsing that copes with text that is not a number.
    ''' </summary>
    Friend WithEvents TXT_PileOffset As Elegant.Ui.TextBox
    Friend WithEvents TXT_PileOffsetFactor As Elegant.Ui.TextBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents RBTN_New1 As Elegant.Ui.Button
    ''' <summary>
    ''' LST is a WinForms ListBox, where SelectedIndex is -1 and SelectedItem is Nothing while no
    ''' entry is selected. Setting the selection from code raises SelectedIndexChanged just as a
    ''' user click does, so its handlers must allow for both.
    ''' </summary>
    Friend WithEvents LST As ListBox
    Friend WithEvents BTN_CLONE As Elegant.Ui.Button
    Friend WithEvents RBTN_Delete1 As Elegant.Ui.Button
    Friend WithEvents BTN_DataBaseSave As Elegant.Ui.Button
    Friend WithEvents TXT_LxUnbrace1 As Elegant.Ui.TextBox
    Friend WithEvents TXT_Lb As Elegant.Ui.TextBox
    ''' <summary>
    ''' Removing a TabPage from its TabControl does not dispose it, and the field keeps the page, so
    ''' it can be added back later with its child controls intact.
    ''' </summary>
    Friend WithEvents TabPageLattice As TabPage
    Friend WithEvents TabPageUserRein As TabPage
    Friend WithEvents GRB_SoldierPiles2 As GroupBox
    Friend WithEvents TabPageGen As TabPage
    Friend WithEvents EfgGroupBox4 As GroupBox
    ''' <summary>
    ''' TABCL_sections and TABCL_options are separate TabControls, each with its own SelectedIndex,
    ''' which is -1 while it holds no pages.
    ''' </summary>
    Friend WithEvents TABCL_sections As TabControl
    Friend WithEvents TabPage_ReinforcedConcrete As TabPage
    Friend WithEvents EfgGroupBox6 As GroupBox
    Friend WithEvents GRB_Conc2 As GroupBox
    Friend WithEvents BTN_CONC_Edit As Elegant.Ui.Button
    Friend WithEvents Label41 As Label
    Friend WithEvents PAN_RebarMAT As Panel
    Friend WithEvents BTN_REBARSTEEL_EDIT As Elegant.Ui.Button
    Friend WithEvents Label44 As Label
    Friend WithEvents GroupBox7 As GroupBox
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents Label2 As Label
    Friend WithEvents LBL_dx1 As Label
    Friend WithEvents TabPage4 As TabPage
    Friend WithEvents TabPage5 As TabPage
    Friend WithEvents EfgGroupBox3 As GroupBox
    Friend WithEvents EfgGroupBox2 As GroupBox
    ''' <summary>
    ''' TXT_WallType is a Label despite its prefix, so it takes no typing and its Text is only what
    ''' code last assigned.
    ''' </summary>
    Friend WithEvents TXT_WallType As Label
    Friend WithEvents TABCL_options As TabControl
    Friend WithEvents GRB_SheetPiles1 As GroupBox
    ''' <summary>
    ''' This is an Elegant.Ui.Label, unlike most labels here, which are WinForms Label controls.
    ''' </summary>
    Friend WithEvents Label43 As Elegant.Ui.Label
    Friend WithEvents GRB_DRAW As GroupBox
    ''' <summary>
    ''' Assigning a new Image to a PictureBox replaces the one shown without disposing the old
    ''' bitmap, so code that redraws DrawWindow with fresh images is responsible for freeing the
    ''' previous ones.
    ''' </summary>
    Friend WithEvents DrawWindow As PictureBox
    Friend WithEvents TabPageRib As TabPage
    Friend WithEvents EfgGroupBox8 As GroupBox
    Friend WithEvents TXT_RV_sH As Elegant.Ui.TextBox
    Friend WithEvents TXT_RV_sV As Elegant.Ui.TextBox
    Friend WithEvents TXT_RV_As As Elegant.Ui.TextBox
    ''' <summary>
    ''' CBX_Rv is an Elegant.Ui ComboBox, whereas CBX_Rtop and CBX_Rbot below are WinForms
    ''' ComboBoxes, so these three selectors expose their selection through different classes.
    ''' </summary>
    Friend WithEvents CBX_Rv As Elegant.Ui.ComboBox
    Friend WithEvents Label9 As Label
    Friend WithEvents LBL_dx10 As Label
    Friend WithEvents Label38 As Label
    Friend WithEvents LAB_A6 As Label
    Friend WithEvents LBL_dx11 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label21 As Label
    Friend WithEvents GroupBox11 As GroupBox
    Friend WithEvents Label27 As Label
    Friend WithEvents PAN_SPACING As Panel
    Friend WithEvents BTN_MESH_BOT As Elegant.Ui.Button
    Friend WithEvents BTN_MESH_TOP As Elegant.Ui.Button
    Friend WithEvents LBL_dx9 As Label
    ''' <summary>
    ''' The spacing, cover and area boxes in this block are standard WinForms TextBox and ComboBox
    ''' controls, while most other inputs on the form are Elegant.Ui controls. A helper or handler
    ''' parameter typed for one library will not accept a control from the other.
    ''' </summary>
    Friend WithEvents TXT_Stop As TextBox
    Friend WithEvents Label22 As Label
    Friend WithEvents TXT_Sbot As TextBox
    Friend WithEvents Label45 As Label
    Friend WithEvents LBL_dx8 As Label
    Friend WithEvents TXT_AsBot As TextBox
    Friend WithEvents TXT_AsTop As TextBox
    Friend WithEvents LBL_dx7 As Label
    Friend WithEvents TXT_Ctop As TextBox
    Friend WithEvents Label37 As Label
    ''' <summary>
    ''' CBX_Rtop and CBX_Rbot report SelectedIndex -1 while nothing is chosen. Setting SelectedIndex
    ''' from code raises SelectedIndexChanged, so handlers run while the boxes are being filled as
    ''' well as when the user picks.
    ''' </summary>
    Friend WithEvents CBX_Rtop As ComboBox
    Friend WithEvents LAB_A2 As Label
    Friend WithEvents TXT_Cbot As TextBox
    Friend WithEvents Label28 As Label
    Friend WithEvents LAB_A3 As Label
    Friend WithEvents Label36 As Label
    Friend WithEvents LBL_dx6 As Label
    Friend WithEvents CBX_Rbot As ComboBox
    Friend WithEvents Label29 As Label
    Friend WithEvents Label34 As Label
    Friend WithEvents Label24 As Label
    Friend WithEvents Label25 As Label
    Friend WithEvents Label23 As Label
    Friend WithEvents LBL_dx2 As Label
    Friend WithEvents GRP_sprayin As GroupBox
    Friend WithEvents Panel5 As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents BTN_lattice_EDIT As Elegant.Ui.Button
    Friend WithEvents Label3 As Label
    Friend WithEvents Label5 As Elegant.Ui.Label
    ''' <summary>
    ''' Setting Checked from code raises CheckedChanged just as a click does, so handlers on
    ''' CheckBox2, CheckBox1, CHK_ManSteel and CHK_UseLagging also run while values are loaded into
    ''' the form.
    ''' </summary>
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents CBX_latticeDatabase As Elegant.Ui.ComboBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Label56 As Label
    Friend WithEvents LBL_latticeD3 As Label
    Friend WithEvents LBL_latticed2 As Label
    Friend WithEvents Label42 As Label
    Friend WithEvents TXT_latticeH As Elegant.Ui.TextBox
    Friend WithEvents TXT_latticeB As Elegant.Ui.TextBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents Label19 As Label
    Friend WithEvents Label30 As Label
    Friend WithEvents TXT_LatticeTheta As Elegant.Ui.TextBox
    Friend WithEvents Label31 As Label
    Friend WithEvents LBL_dx12 As Label
    Friend WithEvents LBL_dx13 As Label
    Friend WithEvents Label39 As Label
    Friend WithEvents TXT_latticeYc As Elegant.Ui.TextBox
    Friend WithEvents TXT_latticeS As Elegant.Ui.TextBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents PCB_laticeTr As PictureBox
    Friend WithEvents PCB_laticeRec As PictureBox
    Friend WithEvents GroupBox6 As GroupBox
    Friend WithEvents LBL_dx15 As Label
    Friend WithEvents LBL_dx14 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents LBL_I1 As Label
    Friend WithEvents LBL_I2 As Label
    Friend WithEvents Label15 As Label
    ''' <summary>
    ''' TXT_latticeIxx and TXT_latticeIyy are Elegant.Ui TextBoxes that accept input, while LBL_EA
    ''' and LBL_EI below are Labels that only show text set by code.
    ''' </summary>
    Friend WithEvents TXT_latticeIxx As Elegant.Ui.TextBox
    Friend WithEvents TXT_latticeIyy As Elegant.Ui.TextBox
    ''' <summary>
    ''' CBX_latticeD2 and CBX_latticeD1 are WinForms ComboBoxes, while the other lattice combo boxes
    ''' are Elegant.Ui. Code that treats the lattice combos as one type has to allow for both.
    ''' </summary>
    Friend WithEvents CBX_latticeD2 As ComboBox
    Friend WithEvents CBX_latticeD1 As ComboBox
    Friend WithEvents Label40 As Label
    Friend WithEvents LBL_dx16 As Label
    Friend WithEvents TXT_LatticeD3 As Elegant.Ui.TextBox
    Friend WithEvents LBL_EA As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents LBL_EI As Label
    Friend WithEvents Label47 As Label
    Friend WithEvents TabPage2 As TabPage
    ''' <summary>
    ''' CVP's type comes from the correlationControl namespace rather than from WinForms or
    ''' Elegant.Ui, so its properties and events are those that type defines.
    ''' </summary>
    Friend WithEvents CVP As correlationControl.CorrelationValuePicker
    Friend WithEvents GroupBox8 As GroupBox
    ''' <summary>
    ''' CBX_BEAM_TYPE and CBX_SteelSection are WinForms ComboBoxes, where SelectedItem is Nothing
    ''' while SelectedIndex is -1, so reading a choice before one is made yields Nothing.
    ''' </summary>
    Friend WithEvents CBX_BEAM_TYPE As ComboBox
    Friend WithEvents BTN_RibSTEEL_EDIT As Elegant.Ui.Button
    Friend WithEvents Label1 As Label
    Friend WithEvents CBX_SteelSection As ComboBox
    Friend WithEvents GRB_Steel As GroupBox
    ''' <summary>
    ''' The steel property boxes from TXT_rTSP down to TXT_Dsp are WinForms TextBoxes holding
    ''' strings. Text that is not a number makes Double.Parse throw a FormatException, while
    ''' Double.TryParse returns False instead.
    ''' </summary>
    Friend WithEvents TXT_rTSP As TextBox
    Friend WithEvents Label87 As Label
    Friend WithEvents LAB_D8 As Label
    Friend WithEvents Label89 As Label
    Friend WithEvents LAB_SX4 As Label
    Friend WithEvents TXT_ZyySP As TextBox
    Friend WithEvents LAB_SX3 As Label
    Friend WithEvents TXT_ZxxSP As TextBox
    Friend WithEvents Label92 As Label
    Friend WithEvents Label93 As Label
    Friend WithEvents LAB_Cw As Label
    Friend WithEvents TXT_CwSP As TextBox
    Friend WithEvents LAB_I3 As Label
    Friend WithEvents TXT_JSP As TextBox
    Friend WithEvents Label96 As Label
    Friend WithEvents LAB_WL1 As Label
    Friend WithEvents Label98 As Label
    Friend WithEvents TXT_WSP As TextBox
    Friend WithEvents Label99 As Label
    Friend WithEvents LAB_D5 As Label
    Friend WithEvents TXT_rYSP As TextBox
    Friend WithEvents LAB_D3 As Label
    Friend WithEvents TXT_rXSP As TextBox
    Friend WithEvents Label102 As Label
    ''' <summary>
    ''' BTN_Recalculate is a WinForms Button, unlike the Elegant.Ui buttons used for the database
    ''' and list actions.
    ''' </summary>
    Friend WithEvents BTN_Recalculate As Button
    Friend WithEvents LAB_D7 As Label
    Friend WithEvents TXT_kSP As TextBox
    Friend WithEvents Label20 As Label
    Friend WithEvents LAB_D6 As Label
    Friend WithEvents TXT_TwSP As TextBox
    Friend WithEvents LabelTw As Label
    Friend WithEvents LAB_D4 As Label
    Friend WithEvents TXT_tfSP As TextBox
    Friend WithEvents TXT_tfLab As Label
    Friend WithEvents LAB_D2 As Label
    Friend WithEvents TXT_Bfsp As TextBox
    Friend WithEvents Label26 As Label
    Friend WithEvents Label35 As Label
    Friend WithEvents LAB_SX2 As Label
    Friend WithEvents TXT_SyySP As TextBox
    Friend WithEvents LAB_SX1 As Label
    Friend WithEvents TXT_SxxSP As TextBox
    Friend WithEvents Label48 As Label
    Friend WithEvents Label49 As Label
    Friend WithEvents LAB_I2 As Label
    Friend WithEvents TXT_IyySP As TextBox
    Friend WithEvents LAB_I1 As Label
    Friend WithEvents TXT_IxxSP As TextBox
    Friend WithEvents Label50 As Label
    Friend WithEvents LAB_A1 As Label
    Friend WithEvents TXT_Asp As TextBox
    Friend WithEvents Label51 As Label
    Friend WithEvents LAB_D1 As Label
    Friend WithEvents TXT_Dsp As TextBox
    Friend WithEvents Label52 As Label
    Friend WithEvents CHK_ManSteel As CheckBox
    Friend WithEvents Label53 As Label
    Friend WithEvents Label54 As Label
    Friend WithEvents Label55 As Label
    Friend WithEvents Label57 As Label
    Friend WithEvents TXT_AngleRib As TextBox
    Friend WithEvents Label58 As Label
    Friend WithEvents Label59 As Label
    Friend WithEvents LBL_dx18 As Label
    Friend WithEvents Label61 As Label
    Friend WithEvents GroupBox9 As GroupBox
    ''' <summary>
    ''' TXT_Ls is an Elegant.Ui TextBox, matching TXT_LxUnbrace1 and TXT_Lb rather than the WinForms
    ''' boxes of the steel block.
    ''' </summary>
    Friend WithEvents TXT_Ls As Elegant.Ui.TextBox
    Friend WithEvents LBL_dx3 As Label
    Friend WithEvents GroupBox10 As GroupBox
    ''' <summary>
    ''' ComboBox1 and ComboBox2 are WinForms ComboBoxes, while ComboBox3 and ComboBox4 below are
    ''' Elegant.Ui ComboBoxes, despite the shared naming.
    ''' </summary>
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents ComboBox2 As ComboBox
    Friend WithEvents GroupBox12 As GroupBox
    Friend WithEvents PCBX_rib As PictureBox
    Friend WithEvents Label64 As Label
    Friend WithEvents Label65 As Label
    Friend WithEvents TextBox3 As Elegant.Ui.TextBox
    Friend WithEvents Label66 As Label
    Friend WithEvents TextBox4 As Elegant.Ui.TextBox
    Friend WithEvents Label67 As Label
    Friend WithEvents GroupBox13 As GroupBox
    Friend WithEvents ComboBox3 As Elegant.Ui.ComboBox
    Friend WithEvents ComboBox4 As Elegant.Ui.ComboBox
    Friend WithEvents Label71 As Elegant.Ui.Label
    Friend WithEvents Label72 As Elegant.Ui.Label
    Friend WithEvents Label68 As Label
    Friend WithEvents Label69 As Label
    Friend WithEvents Label70 As Label
    ''' <summary>
    ''' TextBox5 is a WinForms TextBox, while TextBox3, TextBox4, TextBox7 and TextBox8 are
    ''' Elegant.Ui TextBoxes, so the numbered names do not share one type.
    ''' </summary>
    Friend WithEvents TextBox5 As TextBox
    Friend WithEvents LBL_dx4 As Label
    Friend WithEvents Label77 As Label
    Friend WithEvents LBL_dx5 As Label
    Friend WithEvents TextBox7 As Elegant.Ui.TextBox
    Friend WithEvents TextBox8 As Elegant.Ui.TextBox
    Friend WithEvents Label78 As Label
    Friend WithEvents BTN_GenerateEnvelope As Elegant.Ui.Button
    Friend WithEvents Label8 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents GroupBox14 As GroupBox
    Friend WithEvents Label18 As Label
    Friend WithEvents LBL_E1 As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents LBL_I4 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents LBL_A7 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents LBL_dx19 As Label
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents GroupBox19 As GroupBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Button5 As Elegant.Ui.Button
    Friend WithEvents Label94 As Label
    Friend WithEvents GroupBox15 As GroupBox
    Friend WithEvents Label88 As Label
    Friend WithEvents LBL_dx20 As Label
    ''' <summary>
    ''' Setting Enabled or Visible on a Panel applies to every control inside it, so one assignment
    ''' to PNL_Rein_ShearProperties or PAN_LU switches its whole group of inputs.
    ''' </summary>
    Friend WithEvents PNL_Rein_ShearProperties As Panel
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents GRB_UnbracedL As GroupBox
    Friend WithEvents PAN_LU As Panel
    Friend WithEvents LAB_L3 As Label
    Friend WithEvents Label33 As Label
    Friend WithEvents LAB_L2 As Label
    Friend WithEvents Label32 As Label
    Friend WithEvents LAB_L1 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents Label13 As Label
    ''' <summary>
    ''' CBX_LengthRib is a WinForms ComboBox, unlike the Elegant.Ui combo boxes used for the
    ''' material selections.
    ''' </summary>
    Friend WithEvents CBX_LengthRib As ComboBox
    Friend WithEvents GRB_Lagging As GroupBox
    Friend WithEvents Panel3LAG As Panel
    Friend WithEvents Label14 As Label
    Friend WithEvents CBX_MatTimber As ComboBox
    Friend WithEvents LAB_DX1 As Label
    Friend WithEvents Label46 As Label
    Friend WithEvents CHK_UseLagging As CheckBox
    Friend WithEvents Label60 As Label
    Friend WithEvents CBX_LagPos As ComboBox
    ''' <summary>
    ''' The order of declaration here does not set the order in which tab pages appear. That follows
    ''' the order in which they are added to a TabControl's TabPages collection.
    ''' </summary>
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents GroupBox16 As GroupBox
    ''' <summary>
    ''' LBL_EI1 and LBL_EA1 are Labels, so what they show is text set by code, and reading a number
    ''' back from them means parsing that text again.
    ''' </summary>
    Friend WithEvents Label62 As Label
    Friend WithEvents Label63 As Label
    Friend WithEvents LBL_EI1 As Label
    Friend WithEvents LBL_EA1 As Label

    ''' <summary>
    ''' In VB.NET the trailing As TabPage applies to all four names, so each is a TabPage. Unlike
    ''' the controls above, they are not WithEvents, so no Handles clause can bind to their events.
    ''' </summary>
    Dim tabRib, tabLattice, tabUserRein, tabDesign As TabPage

End Class
