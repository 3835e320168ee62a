Partial Class FRM_liningSections
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_liningSections))
        Panel11 = New System.Windows.Forms.Panel()
        BTNOk = New System.Windows.Forms.Button()
        Panel14 = New System.Windows.Forms.Panel()
        BTN_DataBaseSave = New Elegant.Ui.Button()
        BTN_DataBase = New Elegant.Ui.Button()
        BTNCancel = New System.Windows.Forms.Button()
        TXT_PileOffset = New Elegant.Ui.TextBox()
        TXT_PileOffsetFactor = New Elegant.Ui.TextBox()
        GroupBox3 = New System.Windows.Forms.GroupBox()
        RBTN_New1 = New Elegant.Ui.Button()
        LST = New System.Windows.Forms.ListBox()
        BTN_CLONE = New Elegant.Ui.Button()
        RBTN_Delete1 = New Elegant.Ui.Button()
        TXT_LxUnbrace1 = New Elegant.Ui.TextBox()
        TXT_Lb = New Elegant.Ui.TextBox()
        TabPageLattice = New System.Windows.Forms.TabPage()
        GroupBox2 = New System.Windows.Forms.GroupBox()
        LBL_dx16 = New System.Windows.Forms.Label()
        TXT_LatticeD3 = New Elegant.Ui.TextBox()
        LBL_dx15 = New System.Windows.Forms.Label()
        LBL_dx14 = New System.Windows.Forms.Label()
        Label6 = New System.Windows.Forms.Label()
        LBL_I1 = New System.Windows.Forms.Label()
        LBL_I2 = New System.Windows.Forms.Label()
        Label15 = New System.Windows.Forms.Label()
        TXT_latticeIxx = New Elegant.Ui.TextBox()
        TXT_latticeIyy = New Elegant.Ui.TextBox()
        CBX_latticeD2 = New System.Windows.Forms.ComboBox()
        CBX_latticeD1 = New System.Windows.Forms.ComboBox()
        Label56 = New System.Windows.Forms.Label()
        LBL_latticeD3 = New System.Windows.Forms.Label()
        Label40 = New System.Windows.Forms.Label()
        LBL_latticed2 = New System.Windows.Forms.Label()
        Label42 = New System.Windows.Forms.Label()
        TXT_latticeH = New Elegant.Ui.TextBox()
        TXT_latticeB = New Elegant.Ui.TextBox()
        GroupBox6 = New System.Windows.Forms.GroupBox()
        GroupBox1 = New System.Windows.Forms.GroupBox()
        PCB_laticeTr = New System.Windows.Forms.PictureBox()
        PCB_laticeRec = New System.Windows.Forms.PictureBox()
        GRB_SheetPiles1 = New System.Windows.Forms.GroupBox()
        CBX_latticeDatabase = New Elegant.Ui.ComboBox()
        GroupBox4 = New System.Windows.Forms.GroupBox()
        Label19 = New System.Windows.Forms.Label()
        Label30 = New System.Windows.Forms.Label()
        TXT_LatticeTheta = New Elegant.Ui.TextBox()
        Label31 = New System.Windows.Forms.Label()
        LBL_dx12 = New System.Windows.Forms.Label()
        LBL_dx13 = New System.Windows.Forms.Label()
        Label39 = New System.Windows.Forms.Label()
        TXT_latticeYc = New Elegant.Ui.TextBox()
        TXT_latticeS = New Elegant.Ui.TextBox()
        CBX_latticeType = New Elegant.Ui.ComboBox()
        Panel2 = New System.Windows.Forms.Panel()
        BTN_lattice_EDIT = New Elegant.Ui.Button()
        Label3 = New System.Windows.Forms.Label()
        CBX_latticeMat = New Elegant.Ui.ComboBox()
        Label5 = New Elegant.Ui.Label()
        Label43 = New Elegant.Ui.Label()
        CheckBox2 = New System.Windows.Forms.CheckBox()
        TabPageUserRein = New System.Windows.Forms.TabPage()
        GRB_SoldierPiles2 = New System.Windows.Forms.GroupBox()
        Panel5 = New System.Windows.Forms.Panel()
        TabPageGen = New System.Windows.Forms.TabPage()
        EfgGroupBox4 = New System.Windows.Forms.GroupBox()
        GRB_DRAW = New System.Windows.Forms.GroupBox()
        DrawWindow = New System.Windows.Forms.PictureBox()
        TABCL_sections = New System.Windows.Forms.TabControl()
        TabPage_ReinforcedConcrete = New System.Windows.Forms.TabPage()
        GroupBox9 = New System.Windows.Forms.GroupBox()
        Label4 = New System.Windows.Forms.Label()
        Label47 = New System.Windows.Forms.Label()
        TXT_EAlining = New Elegant.Ui.TextBox()
        LBL_EI = New System.Windows.Forms.Label()
        LBL_EA = New System.Windows.Forms.Label()
        TXT_EIlining = New Elegant.Ui.TextBox()
        EfgGroupBox6 = New System.Windows.Forms.GroupBox()
        GRB_Conc2 = New System.Windows.Forms.GroupBox()
        PAN_RebarMAT = New System.Windows.Forms.Panel()
        BTN_CONC_Edit = New Elegant.Ui.Button()
        BTN_REBARSTEEL_EDIT = New Elegant.Ui.Button()
        Label41 = New System.Windows.Forms.Label()
        CBX_ConcMat = New Elegant.Ui.ComboBox()
        Label44 = New System.Windows.Forms.Label()
        CBX_RebarMat = New Elegant.Ui.ComboBox()
        GroupBox7 = New System.Windows.Forms.GroupBox()
        EfgGroupBox8 = New System.Windows.Forms.GroupBox()
        PNL_Rein_ShearProperties = New System.Windows.Forms.Panel()
        TXT_RV_sV = New Elegant.Ui.TextBox()
        TXT_RV_sH = New Elegant.Ui.TextBox()
        Label21 = New System.Windows.Forms.Label()
        Label10 = New System.Windows.Forms.Label()
        TXT_RV_As = New Elegant.Ui.TextBox()
        LBL_dx11 = New System.Windows.Forms.Label()
        CBX_Rv = New Elegant.Ui.ComboBox()
        LAB_A6 = New System.Windows.Forms.Label()
        Label9 = New System.Windows.Forms.Label()
        Label38 = New System.Windows.Forms.Label()
        LBL_dx10 = New System.Windows.Forms.Label()
        CheckBox1 = New System.Windows.Forms.CheckBox()
        GroupBox11 = New System.Windows.Forms.GroupBox()
        Label27 = New System.Windows.Forms.Label()
        PAN_SPACING = New System.Windows.Forms.Panel()
        BTN_MESH_BOT = New Elegant.Ui.Button()
        BTN_MESH_TOP = New Elegant.Ui.Button()
        LBL_dx9 = New System.Windows.Forms.Label()
        TXT_Stop = New System.Windows.Forms.TextBox()
        Label22 = New System.Windows.Forms.Label()
        TXT_Sbot = New System.Windows.Forms.TextBox()
        Label45 = New System.Windows.Forms.Label()
        LBL_dx8 = New System.Windows.Forms.Label()
        TXT_AsBot = New System.Windows.Forms.TextBox()
        TXT_AsTop = New System.Windows.Forms.TextBox()
        LBL_dx7 = New System.Windows.Forms.Label()
        Label23 = New System.Windows.Forms.Label()
        TXT_Ctop = New System.Windows.Forms.TextBox()
        Label37 = New System.Windows.Forms.Label()
        CBX_Rtop = New System.Windows.Forms.ComboBox()
        LAB_A2 = New System.Windows.Forms.Label()
        TXT_Cbot = New System.Windows.Forms.TextBox()
        Label28 = New System.Windows.Forms.Label()
        LAB_A3 = New System.Windows.Forms.Label()
        Label36 = New System.Windows.Forms.Label()
        LBL_dx6 = New System.Windows.Forms.Label()
        CBX_Rbot = New System.Windows.Forms.ComboBox()
        Label29 = New System.Windows.Forms.Label()
        Label34 = New System.Windows.Forms.Label()
        Label24 = New System.Windows.Forms.Label()
        Label25 = New System.Windows.Forms.Label()
        GroupBox5 = New System.Windows.Forms.GroupBox()
        GroupBox10 = New System.Windows.Forms.GroupBox()
        GroupBox13 = New System.Windows.Forms.GroupBox()
        ComboBox3 = New Elegant.Ui.ComboBox()
        ComboBox4 = New Elegant.Ui.ComboBox()
        LBL_dx4 = New System.Windows.Forms.Label()
        Label71 = New Elegant.Ui.Label()
        Label72 = New Elegant.Ui.Label()
        Label77 = New System.Windows.Forms.Label()
        LBL_dx5 = New System.Windows.Forms.Label()
        TextBox7 = New Elegant.Ui.TextBox()
        TextBox8 = New Elegant.Ui.TextBox()
        Label78 = New System.Windows.Forms.Label()
        Label68 = New System.Windows.Forms.Label()
        Label69 = New System.Windows.Forms.Label()
        Label64 = New System.Windows.Forms.Label()
        ComboBox1 = New System.Windows.Forms.ComboBox()
        Label70 = New System.Windows.Forms.Label()
        Label65 = New System.Windows.Forms.Label()
        TextBox5 = New System.Windows.Forms.TextBox()
        TextBox3 = New Elegant.Ui.TextBox()
        ComboBox2 = New System.Windows.Forms.ComboBox()
        Label66 = New System.Windows.Forms.Label()
        TextBox4 = New Elegant.Ui.TextBox()
        Label67 = New System.Windows.Forms.Label()
        GRP_sprayin = New System.Windows.Forms.GroupBox()
        Label8 = New System.Windows.Forms.Label()
        Label7 = New System.Windows.Forms.Label()
        TXT_Ls = New Elegant.Ui.TextBox()
        LBL_dx3 = New System.Windows.Forms.Label()
        TXT_Ws = New Elegant.Ui.TextBox()
        LBL_dx2 = New System.Windows.Forms.Label()
        TXT_wc = New Elegant.Ui.TextBox()
        Label2 = New System.Windows.Forms.Label()
        LBL_dx1 = New System.Windows.Forms.Label()
        TabPage4 = New System.Windows.Forms.TabPage()
        TabPage3 = New System.Windows.Forms.TabPage()
        GroupBox19 = New System.Windows.Forms.GroupBox()
        Panel1 = New System.Windows.Forms.Panel()
        Button5 = New Elegant.Ui.Button()
        Label94 = New System.Windows.Forms.Label()
        CBX_plateSteelMat = New Elegant.Ui.ComboBox()
        GroupBox15 = New System.Windows.Forms.GroupBox()
        TXT_tp = New Elegant.Ui.TextBox()
        Label88 = New System.Windows.Forms.Label()
        LBL_dx20 = New System.Windows.Forms.Label()
        TabPage5 = New System.Windows.Forms.TabPage()
        GroupBox14 = New System.Windows.Forms.GroupBox()
        Label18 = New System.Windows.Forms.Label()
        TXT_user_E = New Elegant.Ui.TextBox()
        LBL_E1 = New System.Windows.Forms.Label()
        Label16 = New System.Windows.Forms.Label()
        TXT_user_I = New Elegant.Ui.TextBox()
        LBL_I4 = New System.Windows.Forms.Label()
        Label12 = New System.Windows.Forms.Label()
        TXT_user_A = New Elegant.Ui.TextBox()
        LBL_A7 = New System.Windows.Forms.Label()
        Label11 = New System.Windows.Forms.Label()
        TXT_user_Th = New Elegant.Ui.TextBox()
        LBL_dx19 = New System.Windows.Forms.Label()
        TabPage1 = New System.Windows.Forms.TabPage()
        GroupBox16 = New System.Windows.Forms.GroupBox()
        Label62 = New System.Windows.Forms.Label()
        Label63 = New System.Windows.Forms.Label()
        TXT_rib_EAlining = New Elegant.Ui.TextBox()
        LBL_EI1 = New System.Windows.Forms.Label()
        LBL_EA1 = New System.Windows.Forms.Label()
        TXT_rib_EIlining = New Elegant.Ui.TextBox()
        EfgGroupBox3 = New System.Windows.Forms.GroupBox()
        TXT_Name = New Elegant.Ui.TextBox()
        EfgGroupBox2 = New System.Windows.Forms.GroupBox()
        GAL_Linings = New Elegant.Ui.Gallery()
        TXT_WallType = New System.Windows.Forms.Label()
        TABCL_options = New System.Windows.Forms.TabControl()
        TabPageRib = New System.Windows.Forms.TabPage()
        GRB_Steel = New System.Windows.Forms.GroupBox()
        TXT_rTSP = New System.Windows.Forms.TextBox()
        Label87 = New System.Windows.Forms.Label()
        LAB_D8 = New System.Windows.Forms.Label()
        Label89 = New System.Windows.Forms.Label()
        LAB_SX4 = New System.Windows.Forms.Label()
        TXT_ZyySP = New System.Windows.Forms.TextBox()
        LAB_SX3 = New System.Windows.Forms.Label()
        TXT_ZxxSP = New System.Windows.Forms.TextBox()
        Label92 = New System.Windows.Forms.Label()
        Label93 = New System.Windows.Forms.Label()
        LAB_Cw = New System.Windows.Forms.Label()
        TXT_CwSP = New System.Windows.Forms.TextBox()
        LAB_I3 = New System.Windows.Forms.Label()
        TXT_JSP = New System.Windows.Forms.TextBox()
        Label96 = New System.Windows.Forms.Label()
        LAB_WL1 = New System.Windows.Forms.Label()
        Label98 = New System.Windows.Forms.Label()
        TXT_WSP = New System.Windows.Forms.TextBox()
        Label99 = New System.Windows.Forms.Label()
        LAB_D5 = New System.Windows.Forms.Label()
        TXT_rYSP = New System.Windows.Forms.TextBox()
        LAB_D3 = New System.Windows.Forms.Label()
        TXT_rXSP = New System.Windows.Forms.TextBox()
        Label102 = New System.Windows.Forms.Label()
        BTN_Recalculate = New System.Windows.Forms.Button()
        LAB_D7 = New System.Windows.Forms.Label()
        TXT_kSP = New System.Windows.Forms.TextBox()
        Label20 = New System.Windows.Forms.Label()
        LAB_D6 = New System.Windows.Forms.Label()
        TXT_TwSP = New System.Windows.Forms.TextBox()
        LabelTw = New System.Windows.Forms.Label()
        LAB_D4 = New System.Windows.Forms.Label()
        TXT_tfSP = New System.Windows.Forms.TextBox()
        TXT_tfLab = New System.Windows.Forms.Label()
        LAB_D2 = New System.Windows.Forms.Label()
        TXT_Bfsp = New System.Windows.Forms.TextBox()
        Label26 = New System.Windows.Forms.Label()
        Label35 = New System.Windows.Forms.Label()
        LAB_SX2 = New System.Windows.Forms.Label()
        TXT_SyySP = New System.Windows.Forms.TextBox()
        LAB_SX1 = New System.Windows.Forms.Label()
        TXT_SxxSP = New System.Windows.Forms.TextBox()
        Label48 = New System.Windows.Forms.Label()
        Label49 = New System.Windows.Forms.Label()
        LAB_I2 = New System.Windows.Forms.Label()
        TXT_IyySP = New System.Windows.Forms.TextBox()
        LAB_I1 = New System.Windows.Forms.Label()
        TXT_IxxSP = New System.Windows.Forms.TextBox()
        Label50 = New System.Windows.Forms.Label()
        LAB_A1 = New System.Windows.Forms.Label()
        TXT_Asp = New System.Windows.Forms.TextBox()
        Label51 = New System.Windows.Forms.Label()
        LAB_D1 = New System.Windows.Forms.Label()
        TXT_Dsp = New System.Windows.Forms.TextBox()
        Label52 = New System.Windows.Forms.Label()
        GroupBox8 = New System.Windows.Forms.GroupBox()
        GRB_Lagging = New System.Windows.Forms.GroupBox()
        Panel3LAG = New System.Windows.Forms.Panel()
        Label60 = New System.Windows.Forms.Label()
        CBX_LagPos = New System.Windows.Forms.ComboBox()
        Label14 = New System.Windows.Forms.Label()
        CBX_MatTimber = New System.Windows.Forms.ComboBox()
        LAB_DX1 = New System.Windows.Forms.Label()
        Label46 = New System.Windows.Forms.Label()
        TXT_Tlagging = New Elegant.Ui.TextBox()
        CHK_UseLagging = New System.Windows.Forms.CheckBox()
        GRB_UnbracedL = New System.Windows.Forms.GroupBox()
        PAN_LU = New System.Windows.Forms.Panel()
        LAB_L3 = New System.Windows.Forms.Label()
        Label33 = New System.Windows.Forms.Label()
        TXT_Luy = New Elegant.Ui.TextBox()
        LAB_L2 = New System.Windows.Forms.Label()
        Label32 = New System.Windows.Forms.Label()
        TXT_Lux = New Elegant.Ui.TextBox()
        LAB_L1 = New System.Windows.Forms.Label()
        Label17 = New System.Windows.Forms.Label()
        TXT_Lub = New Elegant.Ui.TextBox()
        Label13 = New System.Windows.Forms.Label()
        CBX_LengthRib = New System.Windows.Forms.ComboBox()
        GroupBox12 = New System.Windows.Forms.GroupBox()
        PCBX_rib = New System.Windows.Forms.PictureBox()
        LBL_dx18 = New System.Windows.Forms.Label()
        Label61 = New System.Windows.Forms.Label()
        TXT_RibS = New Elegant.Ui.TextBox()
        Label58 = New System.Windows.Forms.Label()
        Label59 = New System.Windows.Forms.Label()
        TXT_ribYc = New Elegant.Ui.TextBox()
        CHK_ManSteel = New System.Windows.Forms.CheckBox()
        Label53 = New System.Windows.Forms.Label()
        Label54 = New System.Windows.Forms.Label()
        Label55 = New System.Windows.Forms.Label()
        Label57 = New System.Windows.Forms.Label()
        TXT_AngleRib = New System.Windows.Forms.TextBox()
        CBX_BEAM_TYPE = New System.Windows.Forms.ComboBox()
        BTN_RibSTEEL_EDIT = New Elegant.Ui.Button()
        Label1 = New System.Windows.Forms.Label()
        CBX_ribMat = New Elegant.Ui.ComboBox()
        CBX_SteelSection = New System.Windows.Forms.ComboBox()
        TabPage2 = New System.Windows.Forms.TabPage()
        BTN_GenerateEnvelope = New Elegant.Ui.Button()
        CVP = New correlationControl.CorrelationValuePicker()
        Panel11.SuspendLayout()
        GroupBox3.SuspendLayout()
        TabPageLattice.SuspendLayout()
        GroupBox2.SuspendLayout()
        GroupBox6.SuspendLayout()
        GroupBox1.SuspendLayout()
        CType(PCB_laticeTr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PCB_laticeRec, System.ComponentModel.ISupportInitialize).BeginInit()
        GRB_SheetPiles1.SuspendLayout()
        GroupBox4.SuspendLayout()
        Panel2.SuspendLayout()
        TabPageUserRein.SuspendLayout()
        TabPageGen.SuspendLayout()
        EfgGroupBox4.SuspendLayout()
        GRB_DRAW.SuspendLayout()
        CType(DrawWindow, System.ComponentModel.ISupportInitialize).BeginInit()
        TABCL_sections.SuspendLayout()
        TabPage_ReinforcedConcrete.SuspendLayout()
        GroupBox9.SuspendLayout()
        EfgGroupBox6.SuspendLayout()
        GRB_Conc2.SuspendLayout()
        PAN_RebarMAT.SuspendLayout()
        GroupBox7.SuspendLayout()
        EfgGroupBox8.SuspendLayout()
        PNL_Rein_ShearProperties.SuspendLayout()
        GroupBox11.SuspendLayout()
        PAN_SPACING.SuspendLayout()
        GroupBox5.SuspendLayout()
        GroupBox10.SuspendLayout()
        GroupBox13.SuspendLayout()
        GRP_sprayin.SuspendLayout()
        TabPage3.SuspendLayout()
        GroupBox19.SuspendLayout()
        Panel1.SuspendLayout()
        GroupBox15.SuspendLayout()
        TabPage5.SuspendLayout()
        GroupBox14.SuspendLayout()
        TabPage1.SuspendLayout()
        GroupBox16.SuspendLayout()
        EfgGroupBox3.SuspendLayout()
        EfgGroupBox2.SuspendLayout()
        CType(GAL_Linings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GAL_Linings.Popup, System.ComponentModel.ISupportInitialize).BeginInit()
        TABCL_options.SuspendLayout()
        TabPageRib.SuspendLayout()
        GRB_Steel.SuspendLayout()
        GroupBox8.SuspendLayout()
        GRB_Lagging.SuspendLayout()
        Panel3LAG.SuspendLayout()
        GRB_UnbracedL.SuspendLayout()
        PAN_LU.SuspendLayout()
        GroupBox12.SuspendLayout()
        CType(PCBX_rib, System.ComponentModel.ISupportInitialize).BeginInit()
        TabPage2.SuspendLayout()
        SuspendLayout()
        ' 
        ' Panel11
        ' 
        Panel11.Controls.Add(BTNOk)
        Panel11.Controls.Add(Panel14)
        Panel11.Controls.Add(BTN_DataBaseSave)
        Panel11.Controls.Add(BTN_DataBase)
        Panel11.Controls.Add(BTNCancel)
        Panel11.Dock = DockStyle.Bottom
        Panel11.Location = New Point(152, 845)
        Panel11.Margin = New Padding(4)
        Panel11.Name = "Panel11"
        Panel11.Size = New Size(1439, 33)
        Panel11.TabIndex = 77
        ' 
        ' BTNOk
        ' 
        BTNOk.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        BTNOk.Dock = DockStyle.Right
        BTNOk.Location = New Point(1196, 0)
        BTNOk.Margin = New Padding(4)
        BTNOk.Name = "BTNOk"
        BTNOk.Size = New Size(101, 33)
        BTNOk.TabIndex = 40
        BTNOk.Text = "OK"
        BTNOk.UseVisualStyleBackColor = False
        ' 
        ' Panel14
        ' 
        Panel14.Dock = DockStyle.Right
        Panel14.Location = New Point(1297, 0)
        Panel14.Margin = New Padding(4)
        Panel14.Name = "Panel14"
        Panel14.Size = New Size(41, 33)
        Panel14.TabIndex = 74
        ' 
        ' BTN_DataBaseSave
        ' 
        BTN_DataBaseSave.Enabled = False
        BTN_DataBaseSave.Id = "e9339ef4-0bf6-451a-9518-c5054e4b0952"
        BTN_DataBaseSave.ImageAlign = ContentAlignment.MiddleLeft
        BTN_DataBaseSave.Location = New Point(599, 1)
        BTN_DataBaseSave.Name = "BTN_DataBaseSave"
        BTN_DataBaseSave.Size = New Size(149, 33)
        BTN_DataBaseSave.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_DataBaseSave.SmallImages.Images"), System.Drawing.Image))})
        BTN_DataBaseSave.TabIndex = 73
        BTN_DataBaseSave.Text = "Database"
        ' 
        ' BTN_DataBase
        ' 
        BTN_DataBase.Enabled = False
        BTN_DataBase.Id = "aa6d078b-db9b-4a5e-bcc1-efe0a56dca52"
        BTN_DataBase.ImageAlign = ContentAlignment.MiddleLeft
        BTN_DataBase.Location = New Point(439, 1)
        BTN_DataBase.Name = "BTN_DataBase"
        BTN_DataBase.Size = New Size(149, 33)
        BTN_DataBase.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_DataBase.SmallImages.Images"), System.Drawing.Image))})
        BTN_DataBase.TabIndex = 72
        BTN_DataBase.Text = "Database"
        ' 
        ' BTNCancel
        ' 
        BTNCancel.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        BTNCancel.Dock = DockStyle.Right
        BTNCancel.Location = New Point(1338, 0)
        BTNCancel.Margin = New Padding(4)
        BTNCancel.Name = "BTNCancel"
        BTNCancel.Size = New Size(101, 33)
        BTNCancel.TabIndex = 41
        BTNCancel.Text = "Cancel"
        BTNCancel.UseVisualStyleBackColor = False
        ' 
        ' TXT_PileOffset
        ' 
        TXT_PileOffset.BackColor = SystemColors.Window
        TXT_PileOffset.Id = "cef8f9cc-e362-4332-898d-69d5bfc0fd49"
        TXT_PileOffset.Location = New Point(397, 14)
        TXT_PileOffset.Name = "TXT_PileOffset"
        TXT_PileOffset.Size = New Size(51, 0)
        TXT_PileOffset.TabIndex = 43
        TXT_PileOffset.TextEditorWidth = 46
        ' 
        ' TXT_PileOffsetFactor
        ' 
        TXT_PileOffsetFactor.BackColor = SystemColors.Window
        TXT_PileOffsetFactor.Id = "0d67827e-18d1-43bf-95c4-2b95ced26e30"
        TXT_PileOffsetFactor.Location = New Point(397, 38)
        TXT_PileOffsetFactor.Name = "TXT_PileOffsetFactor"
        TXT_PileOffsetFactor.Size = New Size(51, 0)
        TXT_PileOffsetFactor.TabIndex = 46
        TXT_PileOffsetFactor.TextEditorWidth = 46
        ' 
        ' GroupBox3
        ' 
        GroupBox3.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        GroupBox3.Controls.Add(RBTN_New1)
        GroupBox3.Controls.Add(LST)
        GroupBox3.Controls.Add(BTN_CLONE)
        GroupBox3.Controls.Add(RBTN_Delete1)
        GroupBox3.Dock = DockStyle.Left
        GroupBox3.Location = New Point(0, 0)
        GroupBox3.Margin = New Padding(8, 7, 8, 7)
        GroupBox3.Name = "GroupBox3"
        GroupBox3.Padding = New Padding(8, 7, 8, 7)
        GroupBox3.Size = New Size(152, 878)
        GroupBox3.TabIndex = 83
        GroupBox3.TabStop = False
        GroupBox3.Text = "Lining sections"
        ' 
        ' RBTN_New1
        ' 
        RBTN_New1.Dock = DockStyle.Bottom
        RBTN_New1.Id = "2afe81aa-ea03-442b-9c78-67e51af9d4bc"
        RBTN_New1.Location = New Point(8, 739)
        RBTN_New1.Name = "RBTN_New1"
        RBTN_New1.Size = New Size(136, 42)
        RBTN_New1.TabIndex = 6
        RBTN_New1.Text = "Add New Section"
        RBTN_New1.WordWrap = True
        ' 
        ' LST
        ' 
        LST.Dock = DockStyle.Fill
        LST.ItemHeight = 16
        LST.Location = New Point(8, 22)
        LST.Margin = New Padding(8, 7, 8, 7)
        LST.Name = "LST"
        LST.Size = New Size(136, 759)
        LST.TabIndex = 5
        ' 
        ' BTN_CLONE
        ' 
        BTN_CLONE.Dock = DockStyle.Bottom
        BTN_CLONE.Id = "2228c292-a252-42e8-b313-6d9075aacd64"
        BTN_CLONE.Location = New Point(8, 781)
        BTN_CLONE.Name = "BTN_CLONE"
        BTN_CLONE.Size = New Size(136, 42)
        BTN_CLONE.TabIndex = 8
        BTN_CLONE.Text = "Clone section"
        BTN_CLONE.WordWrap = True
        ' 
        ' RBTN_Delete1
        ' 
        RBTN_Delete1.Dock = DockStyle.Bottom
        RBTN_Delete1.Id = "0b76d4cf-5f04-4ffc-b346-457161f4f332"
        RBTN_Delete1.Location = New Point(8, 823)
        RBTN_Delete1.Name = "RBTN_Delete1"
        RBTN_Delete1.Size = New Size(136, 48)
        RBTN_Delete1.TabIndex = 7
        RBTN_Delete1.Text = "Delete Selected Section"
        RBTN_Delete1.WordWrap = True
        ' 
        ' TXT_LxUnbrace1
        ' 
        TXT_LxUnbrace1.BackColor = SystemColors.Window
        TXT_LxUnbrace1.Id = "c6a249b6-4cfa-4225-9b2a-db9863dc1022"
        TXT_LxUnbrace1.Location = New Point(158, 51)
        TXT_LxUnbrace1.Name = "TXT_LxUnbrace1"
        TXT_LxUnbrace1.Size = New Size(55, 0)
        TXT_LxUnbrace1.TabIndex = 46
        TXT_LxUnbrace1.Text = "0"
        TXT_LxUnbrace1.TextEditorWidth = 48
        ' 
        ' TXT_Lb
        ' 
        TXT_Lb.BackColor = SystemColors.Window
        TXT_Lb.Id = "bc5dd4c7-321f-470f-aa13-325355558d96"
        TXT_Lb.Location = New Point(158, 20)
        TXT_Lb.Name = "TXT_Lb"
        TXT_Lb.Size = New Size(55, 0)
        TXT_Lb.TabIndex = 11
        TXT_Lb.Text = "0"
        TXT_Lb.TextEditorWidth = 48
        ' 
        ' TabPageLattice
        ' 
        TabPageLattice.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPageLattice.Controls.Add(GroupBox2)
        TabPageLattice.Controls.Add(GroupBox6)
        TabPageLattice.Location = New Point(4, 25)
        TabPageLattice.Margin = New Padding(4)
        TabPageLattice.Name = "TabPageLattice"
        TabPageLattice.Size = New Size(1431, 849)
        TabPageLattice.TabIndex = 2
        TabPageLattice.Text = "B. Steel Lattice Beams"
        ' 
        ' GroupBox2
        ' 
        GroupBox2.Controls.Add(LBL_dx16)
        GroupBox2.Controls.Add(TXT_LatticeD3)
        GroupBox2.Controls.Add(LBL_dx15)
        GroupBox2.Controls.Add(LBL_dx14)
        GroupBox2.Controls.Add(Label6)
        GroupBox2.Controls.Add(LBL_I1)
        GroupBox2.Controls.Add(LBL_I2)
        GroupBox2.Controls.Add(Label15)
        GroupBox2.Controls.Add(TXT_latticeIxx)
        GroupBox2.Controls.Add(TXT_latticeIyy)
        GroupBox2.Controls.Add(CBX_latticeD2)
        GroupBox2.Controls.Add(CBX_latticeD1)
        GroupBox2.Controls.Add(Label56)
        GroupBox2.Controls.Add(LBL_latticeD3)
        GroupBox2.Controls.Add(Label40)
        GroupBox2.Controls.Add(LBL_latticed2)
        GroupBox2.Controls.Add(Label42)
        GroupBox2.Controls.Add(TXT_latticeH)
        GroupBox2.Controls.Add(TXT_latticeB)
        GroupBox2.Dock = DockStyle.Top
        GroupBox2.Enabled = False
        GroupBox2.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GroupBox2.Location = New Point(0, 401)
        GroupBox2.Margin = New Padding(4)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Padding = New Padding(4)
        GroupBox2.Size = New Size(1431, 320)
        GroupBox2.TabIndex = 138
        GroupBox2.TabStop = False
        GroupBox2.Text = "Lattice Girder Properties"
        ' 
        ' LBL_dx16
        ' 
        LBL_dx16.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        LBL_dx16.Location = New Point(280, 112)
        LBL_dx16.Margin = New Padding(4, 0, 4, 0)
        LBL_dx16.Name = "LBL_dx16"
        LBL_dx16.Size = New Size(51, 22)
        LBL_dx16.TabIndex = 151
        LBL_dx16.Text = "in"
        ' 
        ' TXT_LatticeD3
        ' 
        TXT_LatticeD3.BackColor = SystemColors.Window
        TXT_LatticeD3.Id = "23b69445-3879-4afa-8611-6d6c9bb85241"
        TXT_LatticeD3.Location = New Point(211, 107)
        TXT_LatticeD3.Name = "TXT_LatticeD3"
        TXT_LatticeD3.Size = New Size(64, 24)
        TXT_LatticeD3.TabIndex = 150
        TXT_LatticeD3.Text = "0"
        TXT_LatticeD3.TextEditorWidth = 43
        ' 
        ' LBL_dx15
        ' 
        LBL_dx15.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        LBL_dx15.Location = New Point(136, 71)
        LBL_dx15.Margin = New Padding(4, 0, 4, 0)
        LBL_dx15.Name = "LBL_dx15"
        LBL_dx15.Size = New Size(32, 20)
        LBL_dx15.TabIndex = 149
        LBL_dx15.Text = "in"
        ' 
        ' LBL_dx14
        ' 
        LBL_dx14.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        LBL_dx14.Location = New Point(136, 47)
        LBL_dx14.Margin = New Padding(4, 0, 4, 0)
        LBL_dx14.Name = "LBL_dx14"
        LBL_dx14.Size = New Size(32, 20)
        LBL_dx14.TabIndex = 148
        LBL_dx14.Text = "in"
        ' 
        ' Label6
        ' 
        Label6.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        Label6.Location = New Point(181, 46)
        Label6.Margin = New Padding(4, 0, 4, 0)
        Label6.Name = "Label6"
        Label6.Size = New Size(32, 20)
        Label6.TabIndex = 142
        Label6.Text = "Ixx"
        Label6.TextAlign = ContentAlignment.TopRight
        ' 
        ' LBL_I1
        ' 
        LBL_I1.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        LBL_I1.Location = New Point(277, 46)
        LBL_I1.Margin = New Padding(4, 0, 4, 0)
        LBL_I1.Name = "LBL_I1"
        LBL_I1.Size = New Size(53, 22)
        LBL_I1.TabIndex = 143
        LBL_I1.Text = "in^4"
        ' 
        ' LBL_I2
        ' 
        LBL_I2.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        LBL_I2.Location = New Point(277, 75)
        LBL_I2.Margin = New Padding(4, 0, 4, 0)
        LBL_I2.Name = "LBL_I2"
        LBL_I2.Size = New Size(53, 20)
        LBL_I2.TabIndex = 145
        LBL_I2.Text = "in^4"
        ' 
        ' Label15
        ' 
        Label15.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        Label15.Location = New Point(180, 75)
        Label15.Margin = New Padding(4, 0, 4, 0)
        Label15.Name = "Label15"
        Label15.Size = New Size(33, 20)
        Label15.TabIndex = 144
        Label15.Text = "Iyy"
        Label15.TextAlign = ContentAlignment.TopRight
        ' 
        ' TXT_latticeIxx
        ' 
        TXT_latticeIxx.BackColor = SystemColors.Window
        TXT_latticeIxx.Id = "65695d26-db60-4cb3-a563-a81a31d6045e"
        TXT_latticeIxx.Location = New Point(213, 41)
        TXT_latticeIxx.Name = "TXT_latticeIxx"
        TXT_latticeIxx.Size = New Size(64, 24)
        TXT_latticeIxx.TabIndex = 146
        TXT_latticeIxx.Text = "0"
        TXT_latticeIxx.TextEditorWidth = 43
        ' 
        ' TXT_latticeIyy
        ' 
        TXT_latticeIyy.BackColor = SystemColors.Window
        TXT_latticeIyy.Id = "51c0231e-ff47-4fbb-9eb7-06d947fee778"
        TXT_latticeIyy.Location = New Point(213, 70)
        TXT_latticeIyy.Name = "TXT_latticeIyy"
        TXT_latticeIyy.Size = New Size(64, 24)
        TXT_latticeIyy.TabIndex = 147
        TXT_latticeIyy.Text = "0"
        TXT_latticeIyy.TextEditorWidth = 43
        ' 
        ' CBX_latticeD2
        ' 
        CBX_latticeD2.BackColor = Color.FromArgb(CByte(255), CByte(255), CByte(192))
        CBX_latticeD2.Location = New Point(67, 142)
        CBX_latticeD2.Margin = New Padding(4)
        CBX_latticeD2.Name = "CBX_latticeD2"
        CBX_latticeD2.Size = New Size(73, 24)
        CBX_latticeD2.TabIndex = 141
        ' 
        ' CBX_latticeD1
        ' 
        CBX_latticeD1.BackColor = Color.FromArgb(CByte(255), CByte(255), CByte(192))
        CBX_latticeD1.Location = New Point(67, 108)
        CBX_latticeD1.Margin = New Padding(4)
        CBX_latticeD1.Name = "CBX_latticeD1"
        CBX_latticeD1.Size = New Size(73, 24)
        CBX_latticeD1.TabIndex = 139
        ' 
        ' Label56
        ' 
        Label56.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        Label56.Location = New Point(35, 47)
        Label56.Margin = New Padding(4, 0, 4, 0)
        Label56.Name = "Label56"
        Label56.Size = New Size(32, 20)
        Label56.TabIndex = 1
        Label56.Text = "H"
        Label56.TextAlign = ContentAlignment.TopRight
        ' 
        ' LBL_latticeD3
        ' 
        LBL_latticeD3.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        LBL_latticeD3.Location = New Point(173, 112)
        LBL_latticeD3.Margin = New Padding(4, 0, 4, 0)
        LBL_latticeD3.Name = "LBL_latticeD3"
        LBL_latticeD3.Size = New Size(29, 20)
        LBL_latticeD3.TabIndex = 135
        LBL_latticeD3.Text = "d3"
        LBL_latticeD3.TextAlign = ContentAlignment.TopRight
        ' 
        ' Label40
        ' 
        Label40.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        Label40.Location = New Point(29, 112)
        Label40.Margin = New Padding(4, 0, 4, 0)
        Label40.Name = "Label40"
        Label40.Size = New Size(29, 20)
        Label40.TabIndex = 30
        Label40.Text = "d1"
        Label40.TextAlign = ContentAlignment.TopRight
        ' 
        ' LBL_latticed2
        ' 
        LBL_latticed2.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        LBL_latticed2.Location = New Point(29, 145)
        LBL_latticed2.Margin = New Padding(4, 0, 4, 0)
        LBL_latticed2.Name = "LBL_latticed2"
        LBL_latticed2.Size = New Size(29, 20)
        LBL_latticed2.TabIndex = 132
        LBL_latticed2.Text = "d2"
        LBL_latticed2.TextAlign = ContentAlignment.TopRight
        ' 
        ' Label42
        ' 
        Label42.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        Label42.Location = New Point(33, 76)
        Label42.Margin = New Padding(4, 0, 4, 0)
        Label42.Name = "Label42"
        Label42.Size = New Size(33, 20)
        Label42.TabIndex = 27
        Label42.Text = "B"
        Label42.TextAlign = ContentAlignment.TopRight
        ' 
        ' TXT_latticeH
        ' 
        TXT_latticeH.BackColor = SystemColors.Window
        TXT_latticeH.Id = "c0580a6b-8558-40d9-887b-00f332f49ea6"
        TXT_latticeH.Location = New Point(67, 42)
        TXT_latticeH.Name = "TXT_latticeH"
        TXT_latticeH.Size = New Size(64, 24)
        TXT_latticeH.TabIndex = 116
        TXT_latticeH.Text = "0"
        TXT_latticeH.TextEditorWidth = 43
        ' 
        ' TXT_latticeB
        ' 
        TXT_latticeB.BackColor = SystemColors.Window
        TXT_latticeB.Id = "efcf7dac-485e-480d-a158-5ebc66c3bfee"
        TXT_latticeB.Location = New Point(67, 71)
        TXT_latticeB.Name = "TXT_latticeB"
        TXT_latticeB.Size = New Size(64, 24)
        TXT_latticeB.TabIndex = 117
        TXT_latticeB.Text = "0"
        TXT_latticeB.TextEditorWidth = 43
        ' 
        ' GroupBox6
        ' 
        GroupBox6.Controls.Add(GroupBox1)
        GroupBox6.Controls.Add(GRB_SheetPiles1)
        GroupBox6.Dock = DockStyle.Top
        GroupBox6.Location = New Point(0, 0)
        GroupBox6.Margin = New Padding(4)
        GroupBox6.Name = "GroupBox6"
        GroupBox6.Padding = New Padding(4)
        GroupBox6.Size = New Size(1431, 401)
        GroupBox6.TabIndex = 138
        GroupBox6.TabStop = False
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(PCB_laticeTr)
        GroupBox1.Controls.Add(PCB_laticeRec)
        GroupBox1.Dock = DockStyle.Fill
        GroupBox1.Location = New Point(784, 19)
        GroupBox1.Margin = New Padding(4)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Padding = New Padding(4)
        GroupBox1.Size = New Size(643, 378)
        GroupBox1.TabIndex = 137
        GroupBox1.TabStop = False
        ' 
        ' PCB_laticeTr
        ' 
        PCB_laticeTr.BackColor = Color.White
        PCB_laticeTr.Image = My.Resources.Resources.lati2
        PCB_laticeTr.Location = New Point(131, 34)
        PCB_laticeTr.Margin = New Padding(4)
        PCB_laticeTr.Name = "PCB_laticeTr"
        PCB_laticeTr.Size = New Size(367, 298)
        PCB_laticeTr.SizeMode = PictureBoxSizeMode.StretchImage
        PCB_laticeTr.TabIndex = 131
        PCB_laticeTr.TabStop = False
        ' 
        ' PCB_laticeRec
        ' 
        PCB_laticeRec.BackColor = Color.White
        PCB_laticeRec.Image = My.Resources.Resources.lati1
        PCB_laticeRec.Location = New Point(131, 33)
        PCB_laticeRec.Margin = New Padding(4)
        PCB_laticeRec.Name = "PCB_laticeRec"
        PCB_laticeRec.Size = New Size(367, 298)
        PCB_laticeRec.SizeMode = PictureBoxSizeMode.StretchImage
        PCB_laticeRec.TabIndex = 130
        PCB_laticeRec.TabStop = False
        ' 
        ' GRB_SheetPiles1
        ' 
        GRB_SheetPiles1.Controls.Add(CBX_latticeDatabase)
        GRB_SheetPiles1.Controls.Add(GroupBox4)
        GRB_SheetPiles1.Controls.Add(CBX_latticeType)
        GRB_SheetPiles1.Controls.Add(Panel2)
        GRB_SheetPiles1.Controls.Add(Label5)
        GRB_SheetPiles1.Controls.Add(Label43)
        GRB_SheetPiles1.Controls.Add(CheckBox2)
        GRB_SheetPiles1.Dock = DockStyle.Left
        GRB_SheetPiles1.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GRB_SheetPiles1.Location = New Point(4, 19)
        GRB_SheetPiles1.Margin = New Padding(4)
        GRB_SheetPiles1.Name = "GRB_SheetPiles1"
        GRB_SheetPiles1.Padding = New Padding(4)
        GRB_SheetPiles1.Size = New Size(780, 378)
        GRB_SheetPiles1.TabIndex = 0
        GRB_SheetPiles1.TabStop = False
        GRB_SheetPiles1.Text = "1. Section Designation (from database)"
        ' 
        ' CBX_latticeDatabase
        ' 
        CBX_latticeDatabase.BackColor = SystemColors.Window
        CBX_latticeDatabase.Editable = False
        CBX_latticeDatabase.FormattingEnabled = False
        CBX_latticeDatabase.Id = "a5683d3e-f7bf-4462-b2d5-1ccf501de404"
        CBX_latticeDatabase.Items.AddRange(New Object() {"3 bar type", "4 bar type"})
        CBX_latticeDatabase.Location = New Point(103, 70)
        CBX_latticeDatabase.Name = "CBX_latticeDatabase"
        CBX_latticeDatabase.Size = New Size(296, 24)
        CBX_latticeDatabase.TabIndex = 139
        CBX_latticeDatabase.TextEditorWidth = 203
        ' 
        ' GroupBox4
        ' 
        GroupBox4.Controls.Add(Label19)
        GroupBox4.Controls.Add(Label30)
        GroupBox4.Controls.Add(TXT_LatticeTheta)
        GroupBox4.Controls.Add(Label31)
        GroupBox4.Controls.Add(LBL_dx12)
        GroupBox4.Controls.Add(LBL_dx13)
        GroupBox4.Controls.Add(Label39)
        GroupBox4.Controls.Add(TXT_latticeYc)
        GroupBox4.Controls.Add(TXT_latticeS)
        GroupBox4.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GroupBox4.Location = New Point(4, 223)
        GroupBox4.Margin = New Padding(4)
        GroupBox4.Name = "GroupBox4"
        GroupBox4.Padding = New Padding(4)
        GroupBox4.Size = New Size(764, 151)
        GroupBox4.TabIndex = 139
        GroupBox4.TabStop = False
        GroupBox4.Text = "2. Location of Lattice beam"
        ' 
        ' Label19
        ' 
        Label19.Location = New Point(165, 105)
        Label19.Margin = New Padding(4, 0, 4, 0)
        Label19.Name = "Label19"
        Label19.Size = New Size(41, 20)
        Label19.TabIndex = 144
        Label19.Text = "θ rotation"
        Label19.TextAlign = ContentAlignment.TopRight
        ' 
        ' Label30
        ' 
        Label30.Location = New Point(328, 105)
        Label30.Margin = New Padding(4, 0, 4, 0)
        Label30.Name = "Label30"
        Label30.Size = New Size(85, 20)
        Label30.TabIndex = 145
        Label30.Text = "degrees"
        ' 
        ' TXT_LatticeTheta
        ' 
        TXT_LatticeTheta.BackColor = SystemColors.Window
        TXT_LatticeTheta.Enabled = False
        TXT_LatticeTheta.Id = "c9e76dfb-6140-4fd9-82ec-e4d73eca7192"
        TXT_LatticeTheta.Location = New Point(259, 100)
        TXT_LatticeTheta.Name = "TXT_LatticeTheta"
        TXT_LatticeTheta.Size = New Size(64, 24)
        TXT_LatticeTheta.TabIndex = 146
        TXT_LatticeTheta.Text = "0"
        TXT_LatticeTheta.TextEditorWidth = 43
        ' 
        ' Label31
        ' 
        Label31.Location = New Point(8, 30)
        Label31.Margin = New Padding(4, 0, 4, 0)
        Label31.Name = "Label31"
        Label31.Size = New Size(212, 26)
        Label31.TabIndex = 138
        Label31.Text = "yc (distance from top of lining)"
        Label31.TextAlign = ContentAlignment.TopRight
        ' 
        ' LBL_dx12
        ' 
        LBL_dx12.Location = New Point(328, 30)
        LBL_dx12.Margin = New Padding(4, 0, 4, 0)
        LBL_dx12.Name = "LBL_dx12"
        LBL_dx12.Size = New Size(31, 20)
        LBL_dx12.TabIndex = 139
        LBL_dx12.Text = "in"
        ' 
        ' LBL_dx13
        ' 
        LBL_dx13.Location = New Point(328, 68)
        LBL_dx13.Margin = New Padding(4, 0, 4, 0)
        LBL_dx13.Name = "LBL_dx13"
        LBL_dx13.Size = New Size(31, 20)
        LBL_dx13.TabIndex = 141
        LBL_dx13.Text = "in"
        ' 
        ' Label39
        ' 
        Label39.Location = New Point(33, 69)
        Label39.Margin = New Padding(4, 0, 4, 0)
        Label39.Name = "Label39"
        Label39.Size = New Size(173, 20)
        Label39.TabIndex = 140
        Label39.Text = "S (lattice beam spacing)"
        Label39.TextAlign = ContentAlignment.TopRight
        ' 
        ' TXT_latticeYc
        ' 
        TXT_latticeYc.BackColor = SystemColors.Window
        TXT_latticeYc.Id = "86fde63d-3f24-49da-85bc-7f8be02880ef"
        TXT_latticeYc.Location = New Point(259, 26)
        TXT_latticeYc.Name = "TXT_latticeYc"
        TXT_latticeYc.Size = New Size(64, 24)
        TXT_latticeYc.TabIndex = 142
        TXT_latticeYc.Text = "0"
        TXT_latticeYc.TextEditorWidth = 43
        ' 
        ' TXT_latticeS
        ' 
        TXT_latticeS.BackColor = SystemColors.Window
        TXT_latticeS.Id = "67d2d444-8122-48d8-bc23-8513ede9c586"
        TXT_latticeS.Location = New Point(259, 63)
        TXT_latticeS.Name = "TXT_latticeS"
        TXT_latticeS.Size = New Size(64, 24)
        TXT_latticeS.TabIndex = 143
        TXT_latticeS.Text = "0"
        TXT_latticeS.TextEditorWidth = 43
        ' 
        ' CBX_latticeType
        ' 
        CBX_latticeType.BackColor = SystemColors.Window
        CBX_latticeType.Editable = False
        CBX_latticeType.FormattingEnabled = False
        CBX_latticeType.Id = "d231a963-cbd4-4fcd-8bd1-410a441a3901"
        CBX_latticeType.Items.AddRange(New Object() {"3 bar type", "4 bar type"})
        CBX_latticeType.Location = New Point(103, 33)
        CBX_latticeType.Name = "CBX_latticeType"
        CBX_latticeType.Size = New Size(296, 24)
        CBX_latticeType.TabIndex = 138
        CBX_latticeType.TextEditorWidth = 203
        ' 
        ' Panel2
        ' 
        Panel2.Controls.Add(BTN_lattice_EDIT)
        Panel2.Controls.Add(Label3)
        Panel2.Controls.Add(CBX_latticeMat)
        Panel2.Location = New Point(13, 114)
        Panel2.Margin = New Padding(4)
        Panel2.Name = "Panel2"
        Panel2.Size = New Size(385, 50)
        Panel2.TabIndex = 136
        ' 
        ' BTN_lattice_EDIT
        ' 
        BTN_lattice_EDIT.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        BTN_lattice_EDIT.Id = "d3a2f058-2343-49be-9939-040f430a90b4"
        BTN_lattice_EDIT.Location = New Point(168, 20)
        BTN_lattice_EDIT.Name = "BTN_lattice_EDIT"
        BTN_lattice_EDIT.Size = New Size(61, 26)
        BTN_lattice_EDIT.TabIndex = 30
        BTN_lattice_EDIT.Tag = "2"
        BTN_lattice_EDIT.Text = "Edit"
        BTN_lattice_EDIT.WordWrap = True
        ' 
        ' Label3
        ' 
        Label3.Location = New Point(4, 4)
        Label3.Margin = New Padding(4, 0, 4, 0)
        Label3.Name = "Label3"
        Label3.Size = New Size(160, 16)
        Label3.TabIndex = 28
        Label3.Text = "Lattice beam steel mat."
        ' 
        ' CBX_latticeMat
        ' 
        CBX_latticeMat.BackColor = SystemColors.Window
        CBX_latticeMat.Editable = False
        CBX_latticeMat.FormattingEnabled = False
        CBX_latticeMat.Id = "c37f08fa-e954-4d24-b00f-779b1e617a95"
        CBX_latticeMat.Location = New Point(4, 20)
        CBX_latticeMat.Name = "CBX_latticeMat"
        CBX_latticeMat.Size = New Size(160, 24)
        CBX_latticeMat.TabIndex = 29
        CBX_latticeMat.TextEditorWidth = 101
        ' 
        ' Label5
        ' 
        Label5.Location = New Point(13, 75)
        Label5.Name = "Label5"
        Label5.Size = New Size(72, 25)
        Label5.TabIndex = 33
        Label5.Text = "Section"
        ' 
        ' Label43
        ' 
        Label43.Location = New Point(13, 34)
        Label43.Name = "Label43"
        Label43.Size = New Size(99, 25)
        Label43.TabIndex = 0
        Label43.Text = "Section type"
        ' 
        ' CheckBox2
        ' 
        CheckBox2.AutoSize = True
        CheckBox2.Enabled = False
        CheckBox2.Location = New Point(463, 144)
        CheckBox2.Margin = New Padding(4)
        CheckBox2.Name = "CheckBox2"
        CheckBox2.Size = New Size(182, 21)
        CheckBox2.TabIndex = 137
        CheckBox2.Text = "Edit properties manually"
        CheckBox2.UseVisualStyleBackColor = True
        ' 
        ' TabPageUserRein
        ' 
        TabPageUserRein.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPageUserRein.Controls.Add(GRB_SoldierPiles2)
        TabPageUserRein.Controls.Add(Panel5)
        TabPageUserRein.Location = New Point(4, 25)
        TabPageUserRein.Margin = New Padding(4)
        TabPageUserRein.Name = "TabPageUserRein"
        TabPageUserRein.Padding = New Padding(4)
        TabPageUserRein.Size = New Size(1431, 849)
        TabPageUserRein.TabIndex = 1
        TabPageUserRein.Text = "C.User defined Reinforcement"
        TabPageUserRein.UseVisualStyleBackColor = True
        ' 
        ' GRB_SoldierPiles2
        ' 
        GRB_SoldierPiles2.Dock = DockStyle.Top
        GRB_SoldierPiles2.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GRB_SoldierPiles2.Location = New Point(4, 4)
        GRB_SoldierPiles2.Margin = New Padding(4)
        GRB_SoldierPiles2.Name = "GRB_SoldierPiles2"
        GRB_SoldierPiles2.Padding = New Padding(4)
        GRB_SoldierPiles2.Size = New Size(1423, 142)
        GRB_SoldierPiles2.TabIndex = 0
        GRB_SoldierPiles2.TabStop = False
        GRB_SoldierPiles2.Text = "1. General - Steel Beam Section"
        ' 
        ' Panel5
        ' 
        Panel5.Dock = DockStyle.Fill
        Panel5.Location = New Point(4, 4)
        Panel5.Margin = New Padding(4)
        Panel5.Name = "Panel5"
        Panel5.Size = New Size(1423, 841)
        Panel5.TabIndex = 3
        ' 
        ' TabPageGen
        ' 
        TabPageGen.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPageGen.Controls.Add(EfgGroupBox4)
        TabPageGen.Controls.Add(EfgGroupBox3)
        TabPageGen.Controls.Add(EfgGroupBox2)
        TabPageGen.Location = New Point(4, 25)
        TabPageGen.Margin = New Padding(4)
        TabPageGen.Name = "TabPageGen"
        TabPageGen.Padding = New Padding(4)
        TabPageGen.Size = New Size(1431, 849)
        TabPageGen.TabIndex = 0
        TabPageGen.Text = "A. Lining Type"
        ' 
        ' EfgGroupBox4
        ' 
        EfgGroupBox4.Controls.Add(GRB_DRAW)
        EfgGroupBox4.Controls.Add(TABCL_sections)
        EfgGroupBox4.Dock = DockStyle.Top
        EfgGroupBox4.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        EfgGroupBox4.Location = New Point(256, 57)
        EfgGroupBox4.Margin = New Padding(4)
        EfgGroupBox4.Name = "EfgGroupBox4"
        EfgGroupBox4.Padding = New Padding(4)
        EfgGroupBox4.Size = New Size(1171, 741)
        EfgGroupBox4.TabIndex = 2
        EfgGroupBox4.TabStop = False
        ' 
        ' GRB_DRAW
        ' 
        GRB_DRAW.Controls.Add(DrawWindow)
        GRB_DRAW.Dock = DockStyle.Right
        GRB_DRAW.Location = New Point(756, 19)
        GRB_DRAW.Margin = New Padding(4)
        GRB_DRAW.Name = "GRB_DRAW"
        GRB_DRAW.Padding = New Padding(4)
        GRB_DRAW.Size = New Size(411, 718)
        GRB_DRAW.TabIndex = 74
        GRB_DRAW.TabStop = False
        GRB_DRAW.Text = "Section drawing"
        ' 
        ' DrawWindow
        ' 
        DrawWindow.BackColor = Color.FromArgb(CByte(192), CByte(192), CByte(255))
        DrawWindow.BorderStyle = BorderStyle.FixedSingle
        DrawWindow.Dock = DockStyle.Fill
        DrawWindow.Location = New Point(4, 19)
        DrawWindow.Margin = New Padding(4)
        DrawWindow.Name = "DrawWindow"
        DrawWindow.Size = New Size(403, 695)
        DrawWindow.TabIndex = 3
        DrawWindow.TabStop = False
        ' 
        ' TABCL_sections
        ' 
        TABCL_sections.Controls.Add(TabPage_ReinforcedConcrete)
        TABCL_sections.Controls.Add(TabPage4)
        TABCL_sections.Controls.Add(TabPage3)
        TABCL_sections.Controls.Add(TabPage5)
        TABCL_sections.Controls.Add(TabPage1)
        TABCL_sections.Dock = DockStyle.Fill
        TABCL_sections.Location = New Point(4, 19)
        TABCL_sections.Margin = New Padding(4)
        TABCL_sections.Name = "TABCL_sections"
        TABCL_sections.SelectedIndex = 0
        TABCL_sections.Size = New Size(1163, 718)
        TABCL_sections.TabIndex = 0
        ' 
        ' TabPage_ReinforcedConcrete
        ' 
        TabPage_ReinforcedConcrete.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage_ReinforcedConcrete.Controls.Add(GroupBox9)
        TabPage_ReinforcedConcrete.Controls.Add(EfgGroupBox6)
        TabPage_ReinforcedConcrete.Controls.Add(GroupBox7)
        TabPage_ReinforcedConcrete.Controls.Add(GroupBox5)
        TabPage_ReinforcedConcrete.Location = New Point(4, 25)
        TabPage_ReinforcedConcrete.Margin = New Padding(4)
        TabPage_ReinforcedConcrete.Name = "TabPage_ReinforcedConcrete"
        TabPage_ReinforcedConcrete.Padding = New Padding(4)
        TabPage_ReinforcedConcrete.Size = New Size(1155, 689)
        TabPage_ReinforcedConcrete.TabIndex = 0
        TabPage_ReinforcedConcrete.Text = "ReinforcedConcrete"
        ' 
        ' GroupBox9
        ' 
        GroupBox9.Controls.Add(Label4)
        GroupBox9.Controls.Add(Label47)
        GroupBox9.Controls.Add(TXT_EAlining)
        GroupBox9.Controls.Add(LBL_EI)
        GroupBox9.Controls.Add(LBL_EA)
        GroupBox9.Controls.Add(TXT_EIlining)
        GroupBox9.Dock = DockStyle.Top
        GroupBox9.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GroupBox9.Location = New Point(4, 583)
        GroupBox9.Margin = New Padding(4)
        GroupBox9.Name = "GroupBox9"
        GroupBox9.Padding = New Padding(4)
        GroupBox9.Size = New Size(1147, 59)
        GroupBox9.TabIndex = 154
        GroupBox9.TabStop = False
        GroupBox9.Text = "7. Lining Section Properties"
        ' 
        ' Label4
        ' 
        Label4.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        Label4.Location = New Point(17, 21)
        Label4.Margin = New Padding(4, 0, 4, 0)
        Label4.Name = "Label4"
        Label4.Size = New Size(161, 20)
        Label4.TabIndex = 117
        Label4.Text = "section overall EA"
        Label4.TextAlign = ContentAlignment.TopRight
        ' 
        ' Label47
        ' 
        Label47.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        Label47.Location = New Point(332, 21)
        Label47.Margin = New Padding(4, 0, 4, 0)
        Label47.Name = "Label47"
        Label47.Size = New Size(161, 20)
        Label47.TabIndex = 153
        Label47.Text = "section overall EI"
        Label47.TextAlign = ContentAlignment.TopRight
        ' 
        ' TXT_EAlining
        ' 
        TXT_EAlining.BackColor = SystemColors.Window
        TXT_EAlining.Enabled = False
        TXT_EAlining.Id = "630d2260-e3d6-4167-93b3-4e9ae5e55095"
        TXT_EAlining.Location = New Point(195, 16)
        TXT_EAlining.Name = "TXT_EAlining"
        TXT_EAlining.Size = New Size(93, 24)
        TXT_EAlining.TabIndex = 118
        TXT_EAlining.Text = "0"
        TXT_EAlining.TextEditorWidth = 64
        ' 
        ' LBL_EI
        ' 
        LBL_EI.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        LBL_EI.Location = New Point(608, 20)
        LBL_EI.Margin = New Padding(4, 0, 4, 0)
        LBL_EI.Name = "LBL_EI"
        LBL_EI.Size = New Size(77, 20)
        LBL_EI.TabIndex = 152
        LBL_EI.Text = "in"
        ' 
        ' LBL_EA
        ' 
        LBL_EA.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        LBL_EA.Location = New Point(293, 21)
        LBL_EA.Margin = New Padding(4, 0, 4, 0)
        LBL_EA.Name = "LBL_EA"
        LBL_EA.Size = New Size(59, 18)
        LBL_EA.TabIndex = 149
        LBL_EA.Text = "in"
        ' 
        ' TXT_EIlining
        ' 
        TXT_EIlining.BackColor = SystemColors.Window
        TXT_EIlining.Enabled = False
        TXT_EIlining.Id = "42f5375a-ee33-45b4-8451-b7f8780cc9dd"
        TXT_EIlining.Location = New Point(509, 15)
        TXT_EIlining.Name = "TXT_EIlining"
        TXT_EIlining.Size = New Size(93, 24)
        TXT_EIlining.TabIndex = 151
        TXT_EIlining.Text = "0"
        TXT_EIlining.TextEditorWidth = 64
        ' 
        ' EfgGroupBox6
        ' 
        EfgGroupBox6.Controls.Add(GRB_Conc2)
        EfgGroupBox6.Dock = DockStyle.Top
        EfgGroupBox6.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        EfgGroupBox6.Location = New Point(4, 476)
        EfgGroupBox6.Margin = New Padding(4)
        EfgGroupBox6.Name = "EfgGroupBox6"
        EfgGroupBox6.Padding = New Padding(4)
        EfgGroupBox6.Size = New Size(1147, 107)
        EfgGroupBox6.TabIndex = 5
        EfgGroupBox6.TabStop = False
        EfgGroupBox6.Text = "6. Structural Materials"
        ' 
        ' GRB_Conc2
        ' 
        GRB_Conc2.Controls.Add(PAN_RebarMAT)
        GRB_Conc2.Dock = DockStyle.Top
        GRB_Conc2.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GRB_Conc2.Location = New Point(4, 19)
        GRB_Conc2.Margin = New Padding(4)
        GRB_Conc2.Name = "GRB_Conc2"
        GRB_Conc2.Padding = New Padding(4)
        GRB_Conc2.Size = New Size(1139, 82)
        GRB_Conc2.TabIndex = 7
        GRB_Conc2.TabStop = False
        GRB_Conc2.Text = "Concrete - Rebar Materials"
        ' 
        ' PAN_RebarMAT
        ' 
        PAN_RebarMAT.Controls.Add(BTN_CONC_Edit)
        PAN_RebarMAT.Controls.Add(BTN_REBARSTEEL_EDIT)
        PAN_RebarMAT.Controls.Add(Label41)
        PAN_RebarMAT.Controls.Add(CBX_ConcMat)
        PAN_RebarMAT.Controls.Add(Label44)
        PAN_RebarMAT.Controls.Add(CBX_RebarMat)
        PAN_RebarMAT.Dock = DockStyle.Top
        PAN_RebarMAT.Location = New Point(4, 19)
        PAN_RebarMAT.Margin = New Padding(4)
        PAN_RebarMAT.Name = "PAN_RebarMAT"
        PAN_RebarMAT.Size = New Size(1131, 50)
        PAN_RebarMAT.TabIndex = 30
        ' 
        ' BTN_CONC_Edit
        ' 
        BTN_CONC_Edit.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        BTN_CONC_Edit.Id = "538a392b-c1c7-48cf-99a4-04ae01b5aa24"
        BTN_CONC_Edit.Location = New Point(423, 20)
        BTN_CONC_Edit.Name = "BTN_CONC_Edit"
        BTN_CONC_Edit.Size = New Size(61, 26)
        BTN_CONC_Edit.TabIndex = 28
        BTN_CONC_Edit.Tag = "1"
        BTN_CONC_Edit.Text = "Edit"
        BTN_CONC_Edit.WordWrap = True
        ' 
        ' BTN_REBARSTEEL_EDIT
        ' 
        BTN_REBARSTEEL_EDIT.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        BTN_REBARSTEEL_EDIT.Id = "f2632e60-bfc6-4d88-9138-2e942097f74e"
        BTN_REBARSTEEL_EDIT.Location = New Point(168, 20)
        BTN_REBARSTEEL_EDIT.Name = "BTN_REBARSTEEL_EDIT"
        BTN_REBARSTEEL_EDIT.Size = New Size(61, 26)
        BTN_REBARSTEEL_EDIT.TabIndex = 30
        BTN_REBARSTEEL_EDIT.Tag = "0"
        BTN_REBARSTEEL_EDIT.Text = "Edit"
        BTN_REBARSTEEL_EDIT.WordWrap = True
        ' 
        ' Label41
        ' 
        Label41.Location = New Point(259, 4)
        Label41.Margin = New Padding(4, 0, 4, 0)
        Label41.Name = "Label41"
        Label41.Size = New Size(160, 16)
        Label41.TabIndex = 27
        Label41.Text = "Concrete mat."
        ' 
        ' CBX_ConcMat
        ' 
        CBX_ConcMat.BackColor = SystemColors.Window
        CBX_ConcMat.Editable = False
        CBX_ConcMat.FormattingEnabled = False
        CBX_ConcMat.Id = "935e8309-305a-47c3-998b-6dcb4e769243"
        CBX_ConcMat.Location = New Point(259, 20)
        CBX_ConcMat.Name = "CBX_ConcMat"
        CBX_ConcMat.Size = New Size(160, 24)
        CBX_ConcMat.TabIndex = 23
        CBX_ConcMat.TextEditorWidth = 101
        ' 
        ' Label44
        ' 
        Label44.Location = New Point(4, 4)
        Label44.Margin = New Padding(4, 0, 4, 0)
        Label44.Name = "Label44"
        Label44.Size = New Size(160, 16)
        Label44.TabIndex = 28
        Label44.Text = "Rebar steel mat."
        ' 
        ' CBX_RebarMat
        ' 
        CBX_RebarMat.BackColor = SystemColors.Window
        CBX_RebarMat.Editable = False
        CBX_RebarMat.FormattingEnabled = False
        CBX_RebarMat.Id = "6109fd55-8748-4300-b27d-6a364421d06d"
        CBX_RebarMat.Location = New Point(4, 20)
        CBX_RebarMat.Name = "CBX_RebarMat"
        CBX_RebarMat.Size = New Size(160, 24)
        CBX_RebarMat.TabIndex = 29
        CBX_RebarMat.TextEditorWidth = 101
        ' 
        ' GroupBox7
        ' 
        GroupBox7.AutoSize = True
        GroupBox7.AutoSizeMode = AutoSizeMode.GrowAndShrink
        GroupBox7.Controls.Add(EfgGroupBox8)
        GroupBox7.Controls.Add(GroupBox11)
        GroupBox7.Dock = DockStyle.Top
        GroupBox7.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GroupBox7.Location = New Point(4, 198)
        GroupBox7.Margin = New Padding(4)
        GroupBox7.Name = "GroupBox7"
        GroupBox7.Padding = New Padding(4)
        GroupBox7.Size = New Size(1147, 278)
        GroupBox7.TabIndex = 75
        GroupBox7.TabStop = False
        ' 
        ' EfgGroupBox8
        ' 
        EfgGroupBox8.Controls.Add(PNL_Rein_ShearProperties)
        EfgGroupBox8.Controls.Add(CheckBox1)
        EfgGroupBox8.Dock = DockStyle.Top
        EfgGroupBox8.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        EfgGroupBox8.Location = New Point(4, 185)
        EfgGroupBox8.Margin = New Padding(4)
        EfgGroupBox8.Name = "EfgGroupBox8"
        EfgGroupBox8.Padding = New Padding(4)
        EfgGroupBox8.Size = New Size(1139, 89)
        EfgGroupBox8.TabIndex = 50
        EfgGroupBox8.TabStop = False
        EfgGroupBox8.Text = "5. Shear Reinforcement"
        ' 
        ' PNL_Rein_ShearProperties
        ' 
        PNL_Rein_ShearProperties.Controls.Add(TXT_RV_sV)
        PNL_Rein_ShearProperties.Controls.Add(TXT_RV_sH)
        PNL_Rein_ShearProperties.Controls.Add(Label21)
        PNL_Rein_ShearProperties.Controls.Add(Label10)
        PNL_Rein_ShearProperties.Controls.Add(TXT_RV_As)
        PNL_Rein_ShearProperties.Controls.Add(LBL_dx11)
        PNL_Rein_ShearProperties.Controls.Add(CBX_Rv)
        PNL_Rein_ShearProperties.Controls.Add(LAB_A6)
        PNL_Rein_ShearProperties.Controls.Add(Label9)
        PNL_Rein_ShearProperties.Controls.Add(Label38)
        PNL_Rein_ShearProperties.Controls.Add(LBL_dx10)
        PNL_Rein_ShearProperties.Enabled = False
        PNL_Rein_ShearProperties.Location = New Point(151, 23)
        PNL_Rein_ShearProperties.Margin = New Padding(4)
        PNL_Rein_ShearProperties.Name = "PNL_Rein_ShearProperties"
        PNL_Rein_ShearProperties.Size = New Size(517, 53)
        PNL_Rein_ShearProperties.TabIndex = 76
        ' 
        ' TXT_RV_sV
        ' 
        TXT_RV_sV.BackColor = SystemColors.Window
        TXT_RV_sV.Id = "1ee5e865-0464-406f-a026-b9c2fc84b35e"
        TXT_RV_sV.Location = New Point(328, 12)
        TXT_RV_sV.Name = "TXT_RV_sV"
        TXT_RV_sV.ScreenTip.Caption = "Longitudinal  Spacing"
        TXT_RV_sV.ScreenTip.Text = "Longitudinal spacing of  shear reinforcement (along x model axis)"
        TXT_RV_sV.Size = New Size(53, 24)
        TXT_RV_sV.TabIndex = 84
        TXT_RV_sV.Text = "6"
        TXT_RV_sV.TextEditorWidth = 34
        ' 
        ' TXT_RV_sH
        ' 
        TXT_RV_sH.BackColor = SystemColors.Window
        TXT_RV_sH.Id = "54c86197-e10e-4ff5-bc79-0a88701df373"
        TXT_RV_sH.Location = New Point(445, 12)
        TXT_RV_sH.Name = "TXT_RV_sH"
        TXT_RV_sH.ScreenTip.Caption = "Horizontal Spacing"
        TXT_RV_sH.ScreenTip.Text = "Horizontal shear reinforcement in out of plane direction (Y axis)"
        TXT_RV_sH.Size = New Size(53, 24)
        TXT_RV_sH.TabIndex = 85
        TXT_RV_sH.Text = "12"
        TXT_RV_sH.TextEditorWidth = 34
        ' 
        ' Label21
        ' 
        Label21.Location = New Point(125, 9)
        Label21.Margin = New Padding(4, 0, 4, 0)
        Label21.Name = "Label21"
        Label21.Size = New Size(53, 32)
        Label21.TabIndex = 70
        Label21.Text = "= As"
        Label21.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label10
        ' 
        Label10.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label10.Location = New Point(285, 17)
        Label10.Margin = New Padding(4, 0, 4, 0)
        Label10.Name = "Label10"
        Label10.Size = New Size(43, 31)
        Label10.TabIndex = 74
        Label10.Text = "sX"
        Label10.TextAlign = ContentAlignment.TopRight
        ' 
        ' TXT_RV_As
        ' 
        TXT_RV_As.BackColor = SystemColors.Window
        TXT_RV_As.Id = "8196b6fc-eafe-450a-9a61-c7d69b055a54"
        TXT_RV_As.Location = New Point(181, 12)
        TXT_RV_As.Name = "TXT_RV_As"
        TXT_RV_As.Size = New Size(64, 24)
        TXT_RV_As.TabIndex = 83
        TXT_RV_As.Text = "0"
        TXT_RV_As.TextEditorWidth = 42
        ' 
        ' LBL_dx11
        ' 
        LBL_dx11.Location = New Point(499, 17)
        LBL_dx11.Margin = New Padding(4, 0, 4, 0)
        LBL_dx11.Name = "LBL_dx11"
        LBL_dx11.Size = New Size(28, 31)
        LBL_dx11.TabIndex = 79
        LBL_dx11.Text = "in"
        ' 
        ' CBX_Rv
        ' 
        CBX_Rv.BackColor = SystemColors.Window
        CBX_Rv.FormattingEnabled = False
        CBX_Rv.Id = "f0aab5b7-b267-40df-8a19-a07c3c827209"
        CBX_Rv.Location = New Point(57, 12)
        CBX_Rv.Name = "CBX_Rv"
        CBX_Rv.Size = New Size(68, 24)
        CBX_Rv.TabIndex = 82
        CBX_Rv.TextEditorWidth = 32
        ' 
        ' LAB_A6
        ' 
        LAB_A6.Location = New Point(245, 17)
        LAB_A6.Margin = New Padding(4, 0, 4, 0)
        LAB_A6.Name = "LAB_A6"
        LAB_A6.Size = New Size(43, 31)
        LAB_A6.TabIndex = 72
        LAB_A6.Text = "in^2"
        ' 
        ' Label9
        ' 
        Label9.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label9.Location = New Point(4, 4)
        Label9.Margin = New Padding(4, 0, 4, 0)
        Label9.Name = "Label9"
        Label9.Size = New Size(49, 43)
        Label9.TabIndex = 69
        Label9.Text = "Bar#"
        Label9.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label38
        ' 
        Label38.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label38.Location = New Point(404, 17)
        Label38.Margin = New Padding(4, 0, 4, 0)
        Label38.Name = "Label38"
        Label38.Size = New Size(43, 31)
        Label38.TabIndex = 77
        Label38.Text = "sY"
        Label38.TextAlign = ContentAlignment.TopRight
        ' 
        ' LBL_dx10
        ' 
        LBL_dx10.Location = New Point(383, 17)
        LBL_dx10.Margin = New Padding(4, 0, 4, 0)
        LBL_dx10.Name = "LBL_dx10"
        LBL_dx10.Size = New Size(32, 31)
        LBL_dx10.TabIndex = 76
        LBL_dx10.Text = "in"
        ' 
        ' CheckBox1
        ' 
        CheckBox1.AutoSize = True
        CheckBox1.Enabled = False
        CheckBox1.Location = New Point(8, 37)
        CheckBox1.Margin = New Padding(4)
        CheckBox1.Name = "CheckBox1"
        CheckBox1.Size = New Size(134, 21)
        CheckBox1.TabIndex = 86
        CheckBox1.Text = "Use Shear Rein."
        CheckBox1.UseVisualStyleBackColor = True
        ' 
        ' GroupBox11
        ' 
        GroupBox11.Controls.Add(Label27)
        GroupBox11.Controls.Add(PAN_SPACING)
        GroupBox11.Controls.Add(TXT_AsBot)
        GroupBox11.Controls.Add(TXT_AsTop)
        GroupBox11.Controls.Add(LBL_dx7)
        GroupBox11.Controls.Add(Label23)
        GroupBox11.Controls.Add(TXT_Ctop)
        GroupBox11.Controls.Add(Label37)
        GroupBox11.Controls.Add(CBX_Rtop)
        GroupBox11.Controls.Add(LAB_A2)
        GroupBox11.Controls.Add(TXT_Cbot)
        GroupBox11.Controls.Add(Label28)
        GroupBox11.Controls.Add(LAB_A3)
        GroupBox11.Controls.Add(Label36)
        GroupBox11.Controls.Add(LBL_dx6)
        GroupBox11.Controls.Add(CBX_Rbot)
        GroupBox11.Controls.Add(Label29)
        GroupBox11.Controls.Add(Label34)
        GroupBox11.Controls.Add(Label24)
        GroupBox11.Controls.Add(Label25)
        GroupBox11.Dock = DockStyle.Top
        GroupBox11.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GroupBox11.Location = New Point(4, 19)
        GroupBox11.Margin = New Padding(4)
        GroupBox11.Name = "GroupBox11"
        GroupBox11.Padding = New Padding(4)
        GroupBox11.Size = New Size(1139, 166)
        GroupBox11.TabIndex = 49
        GroupBox11.TabStop = False
        GroupBox11.Text = "4. Longitudinal Slab Reinforcement"
        ' 
        ' Label27
        ' 
        Label27.Location = New Point(25, 82)
        Label27.Margin = New Padding(4, 0, 4, 0)
        Label27.Name = "Label27"
        Label27.Size = New Size(269, 22)
        Label27.TabIndex = 48
        Label27.Text = "Bottom Rebars"
        Label27.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' PAN_SPACING
        ' 
        PAN_SPACING.Controls.Add(BTN_MESH_BOT)
        PAN_SPACING.Controls.Add(BTN_MESH_TOP)
        PAN_SPACING.Controls.Add(LBL_dx9)
        PAN_SPACING.Controls.Add(TXT_Stop)
        PAN_SPACING.Controls.Add(Label22)
        PAN_SPACING.Controls.Add(TXT_Sbot)
        PAN_SPACING.Controls.Add(Label45)
        PAN_SPACING.Controls.Add(LBL_dx8)
        PAN_SPACING.Location = New Point(452, 32)
        PAN_SPACING.Margin = New Padding(4)
        PAN_SPACING.Name = "PAN_SPACING"
        PAN_SPACING.Size = New Size(179, 112)
        PAN_SPACING.TabIndex = 60
        ' 
        ' BTN_MESH_BOT
        ' 
        BTN_MESH_BOT.Id = "887e8e5c-7583-4f80-ad66-6531ea029a15"
        BTN_MESH_BOT.Location = New Point(113, 70)
        BTN_MESH_BOT.Name = "BTN_MESH_BOT"
        BTN_MESH_BOT.Size = New Size(27, 25)
        BTN_MESH_BOT.TabIndex = 75
        BTN_MESH_BOT.Text = ">"
        ' 
        ' BTN_MESH_TOP
        ' 
        BTN_MESH_TOP.Id = "f9e5ee57-1aeb-4567-ab3b-0405747686b4"
        BTN_MESH_TOP.Location = New Point(113, 21)
        BTN_MESH_TOP.Name = "BTN_MESH_TOP"
        BTN_MESH_TOP.Size = New Size(27, 25)
        BTN_MESH_TOP.TabIndex = 74
        BTN_MESH_TOP.Text = ">"
        ' 
        ' LBL_dx9
        ' 
        LBL_dx9.Location = New Point(83, 73)
        LBL_dx9.Margin = New Padding(4, 0, 4, 0)
        LBL_dx9.Name = "LBL_dx9"
        LBL_dx9.Size = New Size(43, 20)
        LBL_dx9.TabIndex = 11
        LBL_dx9.Text = "in"
        ' 
        ' TXT_Stop
        ' 
        TXT_Stop.BackColor = Color.FromArgb(CByte(255), CByte(255), CByte(192))
        TXT_Stop.Location = New Point(16, 23)
        TXT_Stop.Margin = New Padding(4)
        TXT_Stop.Name = "TXT_Stop"
        TXT_Stop.Size = New Size(63, 22)
        TXT_Stop.TabIndex = 8
        ' 
        ' Label22
        ' 
        Label22.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label22.Location = New Point(3, 1)
        Label22.Margin = New Padding(4, 0, 4, 0)
        Label22.Name = "Label22"
        Label22.Size = New Size(132, 21)
        Label22.TabIndex = 6
        Label22.Text = "Spacing top"
        Label22.TextAlign = ContentAlignment.BottomLeft
        ' 
        ' TXT_Sbot
        ' 
        TXT_Sbot.BackColor = Color.FromArgb(CByte(255), CByte(255), CByte(192))
        TXT_Sbot.Location = New Point(15, 71)
        TXT_Sbot.Margin = New Padding(4)
        TXT_Sbot.Name = "TXT_Sbot"
        TXT_Sbot.Size = New Size(63, 22)
        TXT_Sbot.TabIndex = 9
        ' 
        ' Label45
        ' 
        Label45.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label45.Location = New Point(4, 44)
        Label45.Margin = New Padding(4, 0, 4, 0)
        Label45.Name = "Label45"
        Label45.Size = New Size(105, 22)
        Label45.TabIndex = 7
        Label45.Text = "Spacing bot"
        Label45.TextAlign = ContentAlignment.BottomCenter
        ' 
        ' LBL_dx8
        ' 
        LBL_dx8.Location = New Point(83, 25)
        LBL_dx8.Margin = New Padding(4, 0, 4, 0)
        LBL_dx8.Name = "LBL_dx8"
        LBL_dx8.Size = New Size(43, 20)
        LBL_dx8.TabIndex = 10
        LBL_dx8.Text = "in"
        ' 
        ' TXT_AsBot
        ' 
        TXT_AsBot.Enabled = False
        TXT_AsBot.Location = New Point(231, 105)
        TXT_AsBot.Margin = New Padding(4)
        TXT_AsBot.Name = "TXT_AsBot"
        TXT_AsBot.Size = New Size(63, 22)
        TXT_AsBot.TabIndex = 55
        TXT_AsBot.Text = "0"
        ' 
        ' TXT_AsTop
        ' 
        TXT_AsTop.Enabled = False
        TXT_AsTop.Location = New Point(231, 54)
        TXT_AsTop.Margin = New Padding(4)
        TXT_AsTop.Name = "TXT_AsTop"
        TXT_AsTop.Size = New Size(63, 22)
        TXT_AsTop.TabIndex = 53
        TXT_AsTop.Text = "0"
        ' 
        ' LBL_dx7
        ' 
        LBL_dx7.Location = New Point(423, 108)
        LBL_dx7.Margin = New Padding(4, 0, 4, 0)
        LBL_dx7.Name = "LBL_dx7"
        LBL_dx7.Size = New Size(43, 20)
        LBL_dx7.TabIndex = 5
        LBL_dx7.Text = "in"
        ' 
        ' Label23
        ' 
        Label23.Location = New Point(23, 32)
        Label23.Margin = New Padding(4, 0, 4, 0)
        Label23.Name = "Label23"
        Label23.Size = New Size(160, 20)
        Label23.TabIndex = 44
        Label23.Text = "Top Rebars"
        Label23.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' TXT_Ctop
        ' 
        TXT_Ctop.BackColor = Color.FromArgb(CByte(255), CByte(255), CByte(192))
        TXT_Ctop.Location = New Point(356, 55)
        TXT_Ctop.Margin = New Padding(4)
        TXT_Ctop.Name = "TXT_Ctop"
        TXT_Ctop.Size = New Size(63, 22)
        TXT_Ctop.TabIndex = 2
        ' 
        ' Label37
        ' 
        Label37.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label37.Location = New Point(316, 34)
        Label37.Margin = New Padding(4, 0, 4, 0)
        Label37.Name = "Label37"
        Label37.Size = New Size(132, 21)
        Label37.TabIndex = 0
        Label37.Text = "yc top"
        Label37.TextAlign = ContentAlignment.BottomCenter
        ' 
        ' CBX_Rtop
        ' 
        CBX_Rtop.BackColor = Color.FromArgb(CByte(255), CByte(255), CByte(192))
        CBX_Rtop.Location = New Point(79, 54)
        CBX_Rtop.Margin = New Padding(4)
        CBX_Rtop.Name = "CBX_Rtop"
        CBX_Rtop.Size = New Size(73, 24)
        CBX_Rtop.TabIndex = 43
        ' 
        ' LAB_A2
        ' 
        LAB_A2.Location = New Point(295, 55)
        LAB_A2.Margin = New Padding(4, 0, 4, 0)
        LAB_A2.Name = "LAB_A2"
        LAB_A2.Size = New Size(53, 23)
        LAB_A2.TabIndex = 54
        LAB_A2.Text = "in^2"
        ' 
        ' TXT_Cbot
        ' 
        TXT_Cbot.BackColor = Color.FromArgb(CByte(255), CByte(255), CByte(192))
        TXT_Cbot.Location = New Point(356, 105)
        TXT_Cbot.Margin = New Padding(4)
        TXT_Cbot.Name = "TXT_Cbot"
        TXT_Cbot.Size = New Size(63, 22)
        TXT_Cbot.TabIndex = 3
        ' 
        ' Label28
        ' 
        Label28.Location = New Point(153, 49)
        Label28.Margin = New Padding(4, 0, 4, 0)
        Label28.Name = "Label28"
        Label28.Size = New Size(75, 34)
        Label28.TabIndex = 51
        Label28.Text = "= AsTop"
        Label28.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' LAB_A3
        ' 
        LAB_A3.Location = New Point(295, 105)
        LAB_A3.Margin = New Padding(4, 0, 4, 0)
        LAB_A3.Name = "LAB_A3"
        LAB_A3.Size = New Size(53, 20)
        LAB_A3.TabIndex = 56
        LAB_A3.Text = "in^2"
        ' 
        ' Label36
        ' 
        Label36.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label36.Location = New Point(317, 81)
        Label36.Margin = New Padding(4, 0, 4, 0)
        Label36.Name = "Label36"
        Label36.Size = New Size(131, 22)
        Label36.TabIndex = 1
        Label36.Text = "yc bot"
        Label36.TextAlign = ContentAlignment.BottomCenter
        ' 
        ' LBL_dx6
        ' 
        LBL_dx6.Location = New Point(420, 55)
        LBL_dx6.Margin = New Padding(4, 0, 4, 0)
        LBL_dx6.Name = "LBL_dx6"
        LBL_dx6.Size = New Size(43, 20)
        LBL_dx6.TabIndex = 4
        LBL_dx6.Text = "in"
        ' 
        ' CBX_Rbot
        ' 
        CBX_Rbot.BackColor = Color.FromArgb(CByte(255), CByte(255), CByte(192))
        CBX_Rbot.Location = New Point(79, 105)
        CBX_Rbot.Margin = New Padding(4)
        CBX_Rbot.Name = "CBX_Rbot"
        CBX_Rbot.Size = New Size(73, 24)
        CBX_Rbot.TabIndex = 47
        ' 
        ' Label29
        ' 
        Label29.Location = New Point(155, 98)
        Label29.Margin = New Padding(4, 0, 4, 0)
        Label29.Name = "Label29"
        Label29.Size = New Size(75, 34)
        Label29.TabIndex = 52
        Label29.Text = "= AsBot"
        Label29.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label34
        ' 
        Label34.Location = New Point(5, 140)
        Label34.Margin = New Padding(4, 0, 4, 0)
        Label34.Name = "Label34"
        Label34.Size = New Size(588, 23)
        Label34.TabIndex = 59
        Label34.Text = "Metric Bars Type D10 in mm, US bars indicated with # sign"
        ' 
        ' Label24
        ' 
        Label24.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label24.Location = New Point(13, 49)
        Label24.Margin = New Padding(4, 0, 4, 0)
        Label24.Name = "Label24"
        Label24.Size = New Size(65, 36)
        Label24.TabIndex = 46
        Label24.Text = "Bars #"
        Label24.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label25
        ' 
        Label25.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        Label25.Location = New Point(9, 95)
        Label25.Margin = New Padding(4, 0, 4, 0)
        Label25.Name = "Label25"
        Label25.Size = New Size(69, 49)
        Label25.TabIndex = 50
        Label25.Text = "Bars #"
        Label25.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' GroupBox5
        ' 
        GroupBox5.Controls.Add(GroupBox10)
        GroupBox5.Controls.Add(GRP_sprayin)
        GroupBox5.Controls.Add(TXT_wc)
        GroupBox5.Controls.Add(Label2)
        GroupBox5.Controls.Add(LBL_dx1)
        GroupBox5.Dock = DockStyle.Top
        GroupBox5.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GroupBox5.Location = New Point(4, 4)
        GroupBox5.Margin = New Padding(4)
        GroupBox5.Name = "GroupBox5"
        GroupBox5.Padding = New Padding(4)
        GroupBox5.Size = New Size(1147, 194)
        GroupBox5.TabIndex = 6
        GroupBox5.TabStop = False
        GroupBox5.Text = "3. General Section Data"
        ' 
        ' GroupBox10
        ' 
        GroupBox10.Controls.Add(GroupBox13)
        GroupBox10.Controls.Add(Label68)
        GroupBox10.Controls.Add(Label69)
        GroupBox10.Controls.Add(Label64)
        GroupBox10.Controls.Add(ComboBox1)
        GroupBox10.Controls.Add(Label70)
        GroupBox10.Controls.Add(Label65)
        GroupBox10.Controls.Add(TextBox5)
        GroupBox10.Controls.Add(TextBox3)
        GroupBox10.Controls.Add(ComboBox2)
        GroupBox10.Controls.Add(Label66)
        GroupBox10.Controls.Add(TextBox4)
        GroupBox10.Controls.Add(Label67)
        GroupBox10.Location = New Point(349, 23)
        GroupBox10.Margin = New Padding(4)
        GroupBox10.Name = "GroupBox10"
        GroupBox10.Padding = New Padding(4)
        GroupBox10.Size = New Size(323, 164)
        GroupBox10.TabIndex = 126
        GroupBox10.TabStop = False
        GroupBox10.Text = "Rib properties"
        GroupBox10.Visible = False
        ' 
        ' GroupBox13
        ' 
        GroupBox13.Controls.Add(ComboBox3)
        GroupBox13.Controls.Add(ComboBox4)
        GroupBox13.Controls.Add(LBL_dx4)
        GroupBox13.Controls.Add(Label71)
        GroupBox13.Controls.Add(Label72)
        GroupBox13.Controls.Add(Label77)
        GroupBox13.Controls.Add(LBL_dx5)
        GroupBox13.Controls.Add(TextBox7)
        GroupBox13.Controls.Add(TextBox8)
        GroupBox13.Controls.Add(Label78)
        GroupBox13.Location = New Point(0, 0)
        GroupBox13.Margin = New Padding(4)
        GroupBox13.Name = "GroupBox13"
        GroupBox13.Padding = New Padding(4)
        GroupBox13.Size = New Size(323, 164)
        GroupBox13.TabIndex = 159
        GroupBox13.TabStop = False
        GroupBox13.Text = "Lattice Girder properties"
        GroupBox13.Visible = False
        ' 
        ' ComboBox3
        ' 
        ComboBox3.BackColor = SystemColors.Window
        ComboBox3.Editable = False
        ComboBox3.FormattingEnabled = False
        ComboBox3.Id = "98a81794-f8a9-403e-a7a1-5fb35902f9d9"
        ComboBox3.Items.AddRange(New Object() {"3 bar type", "4 bar type"})
        ComboBox3.Location = New Point(99, 58)
        ComboBox3.Name = "ComboBox3"
        ComboBox3.Size = New Size(219, 24)
        ComboBox3.TabIndex = 143
        ComboBox3.TextEditorWidth = 145
        ' 
        ' ComboBox4
        ' 
        ComboBox4.BackColor = SystemColors.Window
        ComboBox4.Editable = False
        ComboBox4.FormattingEnabled = False
        ComboBox4.Id = "eb399097-c339-4f83-ad72-200a3337b061"
        ComboBox4.Items.AddRange(New Object() {"3 bar type", "4 bar type"})
        ComboBox4.Location = New Point(99, 25)
        ComboBox4.Name = "ComboBox4"
        ComboBox4.Size = New Size(219, 24)
        ComboBox4.TabIndex = 142
        ComboBox4.TextEditorWidth = 145
        ' 
        ' LBL_dx4
        ' 
        LBL_dx4.Location = New Point(135, 103)
        LBL_dx4.Margin = New Padding(4, 0, 4, 0)
        LBL_dx4.Name = "LBL_dx4"
        LBL_dx4.Size = New Size(31, 20)
        LBL_dx4.TabIndex = 163
        LBL_dx4.Text = "in"
        ' 
        ' Label71
        ' 
        Label71.Location = New Point(35, 60)
        Label71.Name = "Label71"
        Label71.Size = New Size(60, 25)
        Label71.TabIndex = 141
        Label71.Text = "Section"
        ' 
        ' Label72
        ' 
        Label72.Location = New Point(19, 31)
        Label72.Name = "Label72"
        Label72.Size = New Size(99, 25)
        Label72.TabIndex = 140
        Label72.Text = "Section type"
        ' 
        ' Label77
        ' 
        Label77.Location = New Point(16, 103)
        Label77.Margin = New Padding(4, 0, 4, 0)
        Label77.Name = "Label77"
        Label77.Size = New Size(41, 20)
        Label77.TabIndex = 162
        Label77.Text = "Srib"
        Label77.TextAlign = ContentAlignment.TopRight
        ' 
        ' LBL_dx5
        ' 
        LBL_dx5.Location = New Point(283, 103)
        LBL_dx5.Margin = New Padding(4, 0, 4, 0)
        LBL_dx5.Name = "LBL_dx5"
        LBL_dx5.Size = New Size(31, 20)
        LBL_dx5.TabIndex = 160
        LBL_dx5.Text = "in"
        ' 
        ' TextBox7
        ' 
        TextBox7.BackColor = SystemColors.Window
        TextBox7.Id = "ee055d6d-cff7-40e9-9d78-d84456109cd0"
        TextBox7.Location = New Point(65, 98)
        TextBox7.Name = "TextBox7"
        TextBox7.Size = New Size(64, 24)
        TextBox7.TabIndex = 164
        TextBox7.Text = "0"
        TextBox7.TextEditorWidth = 43
        ' 
        ' TextBox8
        ' 
        TextBox8.BackColor = SystemColors.Window
        TextBox8.Id = "731bfed9-c242-46ea-9ff2-35ff07fde48e"
        TextBox8.Location = New Point(213, 100)
        TextBox8.Name = "TextBox8"
        TextBox8.Size = New Size(64, 24)
        TextBox8.TabIndex = 161
        TextBox8.Text = "0"
        TextBox8.TextEditorWidth = 43
        ' 
        ' Label78
        ' 
        Label78.Location = New Point(169, 105)
        Label78.Margin = New Padding(4, 0, 4, 0)
        Label78.Name = "Label78"
        Label78.Size = New Size(39, 26)
        Label78.TabIndex = 159
        Label78.Text = "yc"
        Label78.TextAlign = ContentAlignment.TopRight
        ' 
        ' Label68
        ' 
        Label68.Location = New Point(29, 111)
        Label68.Margin = New Padding(4, 0, 4, 0)
        Label68.Name = "Label68"
        Label68.Size = New Size(132, 22)
        Label68.TabIndex = 158
        Label68.Text = "Rotation angle"
        Label68.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label69
        ' 
        Label69.Location = New Point(244, 112)
        Label69.Margin = New Padding(4, 0, 4, 0)
        Label69.Name = "Label69"
        Label69.Size = New Size(43, 30)
        Label69.TabIndex = 157
        Label69.Text = "deg"
        Label69.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' Label64
        ' 
        Label64.Location = New Point(131, 84)
        Label64.Margin = New Padding(4, 0, 4, 0)
        Label64.Name = "Label64"
        Label64.Size = New Size(31, 20)
        Label64.TabIndex = 153
        Label64.Text = "in"
        ' 
        ' ComboBox1
        ' 
        ComboBox1.DropDownStyle = ComboBoxStyle.DropDownList
        ComboBox1.FormattingEnabled = True
        ComboBox1.Items.AddRange(New Object() {"H or W beam", "Pipes", "Rectangular Hollow", "Channels"})
        ComboBox1.Location = New Point(107, 11)
        ComboBox1.Margin = New Padding(4)
        ComboBox1.Name = "ComboBox1"
        ComboBox1.Size = New Size(183, 24)
        ComboBox1.TabIndex = 16
        ' 
        ' Label70
        ' 
        Label70.Font = New Font("Symbol", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(2))
        Label70.Location = New Point(169, 113)
        Label70.Margin = New Padding(4, 0, 4, 0)
        Label70.Name = "Label70"
        Label70.Size = New Size(21, 30)
        Label70.TabIndex = 156
        Label70.Text = "b"
        ' 
        ' Label65
        ' 
        Label65.Location = New Point(12, 84)
        Label65.Margin = New Padding(4, 0, 4, 0)
        Label65.Name = "Label65"
        Label65.Size = New Size(41, 20)
        Label65.TabIndex = 152
        Label65.Text = "Srib"
        Label65.TextAlign = ContentAlignment.TopRight
        ' 
        ' TextBox5
        ' 
        TextBox5.Location = New Point(191, 112)
        TextBox5.Margin = New Padding(4)
        TextBox5.Name = "TextBox5"
        TextBox5.Size = New Size(52, 22)
        TextBox5.TabIndex = 155
        TextBox5.Text = "90"
        ' 
        ' TextBox3
        ' 
        TextBox3.BackColor = SystemColors.Window
        TextBox3.Id = "e29805b1-b6f8-4c3a-805f-b684fc369c61"
        TextBox3.Location = New Point(61, 79)
        TextBox3.Name = "TextBox3"
        TextBox3.Size = New Size(64, 24)
        TextBox3.TabIndex = 154
        TextBox3.Text = "0"
        TextBox3.TextEditorWidth = 43
        ' 
        ' ComboBox2
        ' 
        ComboBox2.Location = New Point(107, 44)
        ComboBox2.Margin = New Padding(4)
        ComboBox2.Name = "ComboBox2"
        ComboBox2.Size = New Size(183, 24)
        ComboBox2.TabIndex = 15
        ComboBox2.Text = "Enter Section"
        ' 
        ' Label66
        ' 
        Label66.Location = New Point(-4, 85)
        Label66.Margin = New Padding(4, 0, 4, 0)
        Label66.Name = "Label66"
        Label66.Size = New Size(208, 26)
        Label66.TabIndex = 149
        Label66.Text = "yc"
        Label66.TextAlign = ContentAlignment.TopRight
        ' 
        ' TextBox4
        ' 
        TextBox4.BackColor = SystemColors.Window
        TextBox4.Id = "237d4085-078f-4c66-a42c-ad682df46da7"
        TextBox4.Location = New Point(209, 80)
        TextBox4.Name = "TextBox4"
        TextBox4.Size = New Size(64, 24)
        TextBox4.TabIndex = 151
        TextBox4.Text = "0"
        TextBox4.TextEditorWidth = 43
        ' 
        ' Label67
        ' 
        Label67.Location = New Point(279, 84)
        Label67.Margin = New Padding(4, 0, 4, 0)
        Label67.Name = "Label67"
        Label67.Size = New Size(31, 20)
        Label67.TabIndex = 150
        Label67.Text = "in"
        ' 
        ' GRP_sprayin
        ' 
        GRP_sprayin.Controls.Add(Label8)
        GRP_sprayin.Controls.Add(Label7)
        GRP_sprayin.Controls.Add(TXT_Ls)
        GRP_sprayin.Controls.Add(LBL_dx3)
        GRP_sprayin.Controls.Add(TXT_Ws)
        GRP_sprayin.Controls.Add(LBL_dx2)
        GRP_sprayin.Location = New Point(8, 58)
        GRP_sprayin.Margin = New Padding(4)
        GRP_sprayin.Name = "GRP_sprayin"
        GRP_sprayin.Padding = New Padding(4)
        GRP_sprayin.Size = New Size(323, 89)
        GRP_sprayin.TabIndex = 123
        GRP_sprayin.TabStop = False
        GRP_sprayin.Text = "SprayIn"
        ' 
        ' Label8
        ' 
        Label8.Location = New Point(8, 53)
        Label8.Margin = New Padding(4, 0, 4, 0)
        Label8.Name = "Label8"
        Label8.Size = New Size(159, 27)
        Label8.TabIndex = 127
        Label8.Text = "Sprayin Spacing Ls"
        Label8.TextAlign = ContentAlignment.TopRight
        ' 
        ' Label7
        ' 
        Label7.Location = New Point(8, 18)
        Label7.Margin = New Padding(4, 0, 4, 0)
        Label7.Name = "Label7"
        Label7.Size = New Size(161, 27)
        Label7.TabIndex = 126
        Label7.Text = "Sprayin Thickness Ws"
        Label7.TextAlign = ContentAlignment.TopRight
        ' 
        ' TXT_Ls
        ' 
        TXT_Ls.BackColor = SystemColors.Window
        TXT_Ls.Id = "9dcfee93-960d-4328-886b-69e62dc36432"
        TXT_Ls.Location = New Point(173, 49)
        TXT_Ls.Name = "TXT_Ls"
        TXT_Ls.Size = New Size(64, 24)
        TXT_Ls.TabIndex = 125
        TXT_Ls.Text = "0"
        TXT_Ls.TextEditorWidth = 43
        ' 
        ' LBL_dx3
        ' 
        LBL_dx3.Location = New Point(237, 54)
        LBL_dx3.Margin = New Padding(4, 0, 4, 0)
        LBL_dx3.Name = "LBL_dx3"
        LBL_dx3.Size = New Size(31, 20)
        LBL_dx3.TabIndex = 124
        LBL_dx3.Text = "in"
        ' 
        ' TXT_Ws
        ' 
        TXT_Ws.BackColor = SystemColors.Window
        TXT_Ws.Id = "7f2beb2f-5314-4fd3-a8f7-3f1dc0e376ff"
        TXT_Ws.Location = New Point(173, 15)
        TXT_Ws.Name = "TXT_Ws"
        TXT_Ws.Size = New Size(64, 24)
        TXT_Ws.TabIndex = 122
        TXT_Ws.Text = "0"
        TXT_Ws.TextEditorWidth = 43
        ' 
        ' LBL_dx2
        ' 
        LBL_dx2.Location = New Point(237, 18)
        LBL_dx2.Margin = New Padding(4, 0, 4, 0)
        LBL_dx2.Name = "LBL_dx2"
        LBL_dx2.Size = New Size(31, 20)
        LBL_dx2.TabIndex = 121
        LBL_dx2.Text = "in"
        ' 
        ' TXT_wc
        ' 
        TXT_wc.BackColor = SystemColors.Window
        TXT_wc.Id = "2282db27-0d3e-4505-991c-bb3d1d1eadf3"
        TXT_wc.Location = New Point(181, 23)
        TXT_wc.Name = "TXT_wc"
        TXT_wc.Size = New Size(64, 24)
        TXT_wc.TabIndex = 119
        TXT_wc.Text = "0"
        TXT_wc.TextEditorWidth = 43
        ' 
        ' Label2
        ' 
        Label2.Location = New Point(9, 28)
        Label2.Margin = New Padding(4, 0, 4, 0)
        Label2.Name = "Label2"
        Label2.Size = New Size(167, 27)
        Label2.TabIndex = 117
        Label2.Text = "Concrete Thickness Wc"
        Label2.TextAlign = ContentAlignment.TopRight
        ' 
        ' LBL_dx1
        ' 
        LBL_dx1.Location = New Point(245, 28)
        LBL_dx1.Margin = New Padding(4, 0, 4, 0)
        LBL_dx1.Name = "LBL_dx1"
        LBL_dx1.Size = New Size(31, 20)
        LBL_dx1.TabIndex = 118
        LBL_dx1.Text = "in"
        ' 
        ' TabPage4
        ' 
        TabPage4.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage4.Location = New Point(4, 25)
        TabPage4.Margin = New Padding(4)
        TabPage4.Name = "TabPage4"
        TabPage4.Size = New Size(1155, 689)
        TabPage4.TabIndex = 3
        TabPage4.Text = "precast concrete"
        ' 
        ' TabPage3
        ' 
        TabPage3.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage3.Controls.Add(GroupBox19)
        TabPage3.Controls.Add(GroupBox15)
        TabPage3.Location = New Point(4, 25)
        TabPage3.Margin = New Padding(4)
        TabPage3.Name = "TabPage3"
        TabPage3.Size = New Size(1155, 689)
        TabPage3.TabIndex = 5
        TabPage3.Text = "SteelPlate"
        ' 
        ' GroupBox19
        ' 
        GroupBox19.Controls.Add(Panel1)
        GroupBox19.Dock = DockStyle.Top
        GroupBox19.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GroupBox19.Location = New Point(0, 86)
        GroupBox19.Margin = New Padding(4)
        GroupBox19.Name = "GroupBox19"
        GroupBox19.Padding = New Padding(4)
        GroupBox19.Size = New Size(1155, 84)
        GroupBox19.TabIndex = 8
        GroupBox19.TabStop = False
        GroupBox19.Text = "4. Structural Materials"
        ' 
        ' Panel1
        ' 
        Panel1.Controls.Add(Button5)
        Panel1.Controls.Add(Label94)
        Panel1.Controls.Add(CBX_plateSteelMat)
        Panel1.Dock = DockStyle.Top
        Panel1.Location = New Point(4, 19)
        Panel1.Margin = New Padding(4)
        Panel1.Name = "Panel1"
        Panel1.Size = New Size(1147, 50)
        Panel1.TabIndex = 31
        ' 
        ' Button5
        ' 
        Button5.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        Button5.Id = "ed20840e-8112-4132-a926-b4407cb68f18"
        Button5.Location = New Point(168, 20)
        Button5.Name = "Button5"
        Button5.Size = New Size(61, 26)
        Button5.TabIndex = 30
        Button5.Tag = "2"
        Button5.Text = "Edit"
        Button5.WordWrap = True
        ' 
        ' Label94
        ' 
        Label94.Location = New Point(4, 4)
        Label94.Margin = New Padding(4, 0, 4, 0)
        Label94.Name = "Label94"
        Label94.Size = New Size(160, 16)
        Label94.TabIndex = 28
        Label94.Text = "plate steel mat."
        ' 
        ' CBX_plateSteelMat
        ' 
        CBX_plateSteelMat.BackColor = SystemColors.Window
        CBX_plateSteelMat.Editable = False
        CBX_plateSteelMat.FormattingEnabled = False
        CBX_plateSteelMat.Id = "9325371e-2042-4ec4-af77-0936b7bd6537"
        CBX_plateSteelMat.Location = New Point(4, 20)
        CBX_plateSteelMat.Name = "CBX_plateSteelMat"
        CBX_plateSteelMat.Size = New Size(160, 24)
        CBX_plateSteelMat.TabIndex = 29
        CBX_plateSteelMat.TextEditorWidth = 101
        ' 
        ' GroupBox15
        ' 
        GroupBox15.Controls.Add(TXT_tp)
        GroupBox15.Controls.Add(Label88)
        GroupBox15.Controls.Add(LBL_dx20)
        GroupBox15.Dock = DockStyle.Top
        GroupBox15.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GroupBox15.Location = New Point(0, 0)
        GroupBox15.Margin = New Padding(4)
        GroupBox15.Name = "GroupBox15"
        GroupBox15.Padding = New Padding(4)
        GroupBox15.Size = New Size(1155, 86)
        GroupBox15.TabIndex = 7
        GroupBox15.TabStop = False
        GroupBox15.Text = "3. General Section Data"
        ' 
        ' TXT_tp
        ' 
        TXT_tp.BackColor = SystemColors.Window
        TXT_tp.Id = "4b37e026-1023-433e-8487-a32398e70e18"
        TXT_tp.Location = New Point(181, 23)
        TXT_tp.Name = "TXT_tp"
        TXT_tp.Size = New Size(64, 24)
        TXT_tp.TabIndex = 119
        TXT_tp.Text = "0"
        TXT_tp.TextEditorWidth = 43
        ' 
        ' Label88
        ' 
        Label88.Location = New Point(9, 28)
        Label88.Margin = New Padding(4, 0, 4, 0)
        Label88.Name = "Label88"
        Label88.Size = New Size(167, 27)
        Label88.TabIndex = 117
        Label88.Text = "Plate Thickness tp"
        Label88.TextAlign = ContentAlignment.TopRight
        ' 
        ' LBL_dx20
        ' 
        LBL_dx20.Location = New Point(245, 28)
        LBL_dx20.Margin = New Padding(4, 0, 4, 0)
        LBL_dx20.Name = "LBL_dx20"
        LBL_dx20.Size = New Size(31, 20)
        LBL_dx20.TabIndex = 118
        LBL_dx20.Text = "in"
        ' 
        ' TabPage5
        ' 
        TabPage5.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage5.Controls.Add(GroupBox14)
        TabPage5.Location = New Point(4, 25)
        TabPage5.Margin = New Padding(4)
        TabPage5.Name = "TabPage5"
        TabPage5.Size = New Size(1155, 689)
        TabPage5.TabIndex = 4
        TabPage5.Text = "user defined"
        ' 
        ' GroupBox14
        ' 
        GroupBox14.Controls.Add(Label18)
        GroupBox14.Controls.Add(TXT_user_E)
        GroupBox14.Controls.Add(LBL_E1)
        GroupBox14.Controls.Add(Label16)
        GroupBox14.Controls.Add(TXT_user_I)
        GroupBox14.Controls.Add(LBL_I4)
        GroupBox14.Controls.Add(Label12)
        GroupBox14.Controls.Add(TXT_user_A)
        GroupBox14.Controls.Add(LBL_A7)
        GroupBox14.Controls.Add(Label11)
        GroupBox14.Controls.Add(TXT_user_Th)
        GroupBox14.Controls.Add(LBL_dx19)
        GroupBox14.Dock = DockStyle.Top
        GroupBox14.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GroupBox14.Location = New Point(0, 0)
        GroupBox14.Margin = New Padding(4)
        GroupBox14.Name = "GroupBox14"
        GroupBox14.Padding = New Padding(4)
        GroupBox14.Size = New Size(1155, 174)
        GroupBox14.TabIndex = 155
        GroupBox14.TabStop = False
        GroupBox14.Text = "7. Lining Section Properties"
        ' 
        ' Label18
        ' 
        Label18.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        Label18.Location = New Point(20, 142)
        Label18.Margin = New Padding(4, 0, 4, 0)
        Label18.Name = "Label18"
        Label18.Size = New Size(161, 20)
        Label18.TabIndex = 156
        Label18.Text = "Young Modulus E:"
        Label18.TextAlign = ContentAlignment.TopRight
        ' 
        ' TXT_user_E
        ' 
        TXT_user_E.BackColor = SystemColors.Window
        TXT_user_E.Id = "9f74b665-1634-440d-b8ab-89f9adb5eb78"
        TXT_user_E.Location = New Point(197, 137)
        TXT_user_E.Name = "TXT_user_E"
        TXT_user_E.Size = New Size(93, 24)
        TXT_user_E.TabIndex = 157
        TXT_user_E.Text = "0"
        TXT_user_E.TextEditorWidth = 64
        ' 
        ' LBL_E1
        ' 
        LBL_E1.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        LBL_E1.Location = New Point(296, 142)
        LBL_E1.Margin = New Padding(4, 0, 4, 0)
        LBL_E1.Name = "LBL_E1"
        LBL_E1.Size = New Size(115, 21)
        LBL_E1.TabIndex = 158
        LBL_E1.Text = "in"
        ' 
        ' Label16
        ' 
        Label16.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        Label16.Location = New Point(20, 102)
        Label16.Margin = New Padding(4, 0, 4, 0)
        Label16.Name = "Label16"
        Label16.Size = New Size(161, 20)
        Label16.TabIndex = 153
        Label16.Text = "Moment of Inertia I:"
        Label16.TextAlign = ContentAlignment.TopRight
        ' 
        ' TXT_user_I
        ' 
        TXT_user_I.BackColor = SystemColors.Window
        TXT_user_I.Id = "5e83a26a-4478-4fc8-a2a0-1b7a45908fca"
        TXT_user_I.Location = New Point(197, 97)
        TXT_user_I.Name = "TXT_user_I"
        TXT_user_I.Size = New Size(93, 24)
        TXT_user_I.TabIndex = 154
        TXT_user_I.Text = "0"
        TXT_user_I.TextEditorWidth = 64
        ' 
        ' LBL_I4
        ' 
        LBL_I4.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        LBL_I4.Location = New Point(296, 102)
        LBL_I4.Margin = New Padding(4, 0, 4, 0)
        LBL_I4.Name = "LBL_I4"
        LBL_I4.Size = New Size(115, 21)
        LBL_I4.TabIndex = 155
        LBL_I4.Text = "in"
        ' 
        ' Label12
        ' 
        Label12.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        Label12.Location = New Point(20, 68)
        Label12.Margin = New Padding(4, 0, 4, 0)
        Label12.Name = "Label12"
        Label12.Size = New Size(161, 20)
        Label12.TabIndex = 150
        Label12.Text = " Area A:"
        Label12.TextAlign = ContentAlignment.TopRight
        ' 
        ' TXT_user_A
        ' 
        TXT_user_A.BackColor = SystemColors.Window
        TXT_user_A.Id = "7b0db31f-76b9-4b06-a0f4-a351de1456f4"
        TXT_user_A.Location = New Point(197, 63)
        TXT_user_A.Name = "TXT_user_A"
        TXT_user_A.Size = New Size(93, 24)
        TXT_user_A.TabIndex = 151
        TXT_user_A.Text = "0"
        TXT_user_A.TextEditorWidth = 64
        ' 
        ' LBL_A7
        ' 
        LBL_A7.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        LBL_A7.Location = New Point(296, 68)
        LBL_A7.Margin = New Padding(4, 0, 4, 0)
        LBL_A7.Name = "LBL_A7"
        LBL_A7.Size = New Size(115, 20)
        LBL_A7.TabIndex = 152
        LBL_A7.Text = "in"
        ' 
        ' Label11
        ' 
        Label11.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        Label11.Location = New Point(20, 32)
        Label11.Margin = New Padding(4, 0, 4, 0)
        Label11.Name = "Label11"
        Label11.Size = New Size(161, 20)
        Label11.TabIndex = 117
        Label11.Text = "Section Thickness th:"
        Label11.TextAlign = ContentAlignment.TopRight
        ' 
        ' TXT_user_Th
        ' 
        TXT_user_Th.BackColor = SystemColors.Window
        TXT_user_Th.Id = "d69ff965-3592-4921-be28-a2aae19b4d4d"
        TXT_user_Th.Location = New Point(197, 27)
        TXT_user_Th.Name = "TXT_user_Th"
        TXT_user_Th.Size = New Size(93, 24)
        TXT_user_Th.TabIndex = 118
        TXT_user_Th.Text = "0"
        TXT_user_Th.TextEditorWidth = 64
        ' 
        ' LBL_dx19
        ' 
        LBL_dx19.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        LBL_dx19.Location = New Point(296, 32)
        LBL_dx19.Margin = New Padding(4, 0, 4, 0)
        LBL_dx19.Name = "LBL_dx19"
        LBL_dx19.Size = New Size(115, 21)
        LBL_dx19.TabIndex = 149
        LBL_dx19.Text = "in"
        ' 
        ' TabPage1
        ' 
        TabPage1.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage1.Controls.Add(GroupBox16)
        TabPage1.Location = New Point(4, 25)
        TabPage1.Name = "TabPage1"
        TabPage1.Padding = New Padding(3)
        TabPage1.Size = New Size(1155, 689)
        TabPage1.TabIndex = 6
        TabPage1.Text = "TabPage1"
        ' 
        ' GroupBox16
        ' 
        GroupBox16.Controls.Add(Label62)
        GroupBox16.Controls.Add(Label63)
        GroupBox16.Controls.Add(TXT_rib_EAlining)
        GroupBox16.Controls.Add(LBL_EI1)
        GroupBox16.Controls.Add(LBL_EA1)
        GroupBox16.Controls.Add(TXT_rib_EIlining)
        GroupBox16.Dock = DockStyle.Top
        GroupBox16.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        GroupBox16.Location = New Point(3, 3)
        GroupBox16.Margin = New Padding(4)
        GroupBox16.Name = "GroupBox16"
        GroupBox16.Padding = New Padding(4)
        GroupBox16.Size = New Size(1149, 59)
        GroupBox16.TabIndex = 155
        GroupBox16.TabStop = False
        GroupBox16.Text = " Lining Section Properties"
        ' 
        ' Label62
        ' 
        Label62.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        Label62.Location = New Point(17, 21)
        Label62.Margin = New Padding(4, 0, 4, 0)
        Label62.Name = "Label62"
        Label62.Size = New Size(161, 20)
        Label62.TabIndex = 117
        Label62.Text = "section overall EA"
        Label62.TextAlign = ContentAlignment.TopRight
        ' 
        ' Label63
        ' 
        Label63.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        Label63.Location = New Point(332, 21)
        Label63.Margin = New Padding(4, 0, 4, 0)
        Label63.Name = "Label63"
        Label63.Size = New Size(161, 20)
        Label63.TabIndex = 153
        Label63.Text = "section overall EI"
        Label63.TextAlign = ContentAlignment.TopRight
        ' 
        ' TXT_rib_EAlining
        ' 
        TXT_rib_EAlining.BackColor = SystemColors.Window
        TXT_rib_EAlining.Enabled = False
        TXT_rib_EAlining.Id = "8f2f49ed-efcb-4e69-a247-0def34251bb5"
        TXT_rib_EAlining.Location = New Point(195, 16)
        TXT_rib_EAlining.Name = "TXT_rib_EAlining"
        TXT_rib_EAlining.Size = New Size(93, 24)
        TXT_rib_EAlining.TabIndex = 118
        TXT_rib_EAlining.Text = "0"
        TXT_rib_EAlining.TextEditorWidth = 64
        ' 
        ' LBL_EI1
        ' 
        LBL_EI1.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        LBL_EI1.Location = New Point(608, 20)
        LBL_EI1.Margin = New Padding(4, 0, 4, 0)
        LBL_EI1.Name = "LBL_EI1"
        LBL_EI1.Size = New Size(77, 20)
        LBL_EI1.TabIndex = 152
        LBL_EI1.Text = "in"
        ' 
        ' LBL_EA1
        ' 
        LBL_EA1.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        LBL_EA1.Location = New Point(293, 21)
        LBL_EA1.Margin = New Padding(4, 0, 4, 0)
        LBL_EA1.Name = "LBL_EA1"
        LBL_EA1.Size = New Size(59, 18)
        LBL_EA1.TabIndex = 149
        LBL_EA1.Text = "in"
        ' 
        ' TXT_rib_EIlining
        ' 
        TXT_rib_EIlining.BackColor = SystemColors.Window
        TXT_rib_EIlining.Enabled = False
        TXT_rib_EIlining.Id = "1a06a2bf-80de-444e-93a7-8b4c2292fad4"
        TXT_rib_EIlining.Location = New Point(509, 15)
        TXT_rib_EIlining.Name = "TXT_rib_EIlining"
        TXT_rib_EIlining.Size = New Size(93, 24)
        TXT_rib_EIlining.TabIndex = 151
        TXT_rib_EIlining.Text = "0"
        TXT_rib_EIlining.TextEditorWidth = 64
        ' 
        ' EfgGroupBox3
        ' 
        EfgGroupBox3.Controls.Add(TXT_Name)
        EfgGroupBox3.Dock = DockStyle.Top
        EfgGroupBox3.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        EfgGroupBox3.Location = New Point(256, 4)
        EfgGroupBox3.Margin = New Padding(4)
        EfgGroupBox3.Name = "EfgGroupBox3"
        EfgGroupBox3.Padding = New Padding(4)
        EfgGroupBox3.Size = New Size(1171, 53)
        EfgGroupBox3.TabIndex = 1
        EfgGroupBox3.TabStop = False
        EfgGroupBox3.Text = "2.Lining section Name"
        ' 
        ' TXT_Name
        ' 
        TXT_Name.BackColor = SystemColors.Window
        TXT_Name.Id = "cf52f851-3b89-4b01-9e52-0c77320497a9"
        TXT_Name.Location = New Point(9, 20)
        TXT_Name.Name = "TXT_Name"
        TXT_Name.Size = New Size(484, 24)
        TXT_Name.TabIndex = 0
        TXT_Name.TextEditorWidth = 357
        ' 
        ' EfgGroupBox2
        ' 
        EfgGroupBox2.Controls.Add(GAL_Linings)
        EfgGroupBox2.Controls.Add(TXT_WallType)
        EfgGroupBox2.Dock = DockStyle.Left
        EfgGroupBox2.ForeColor = Color.FromArgb(CByte(21), CByte(66), CByte(139))
        EfgGroupBox2.Location = New Point(4, 4)
        EfgGroupBox2.Margin = New Padding(4)
        EfgGroupBox2.Name = "EfgGroupBox2"
        EfgGroupBox2.Padding = New Padding(4)
        EfgGroupBox2.Size = New Size(252, 841)
        EfgGroupBox2.TabIndex = 0
        EfgGroupBox2.TabStop = False
        EfgGroupBox2.Text = "1. Lining section type"
        ' 
        ' GAL_Linings
        ' 
        GAL_Linings.AutoScrollMinSize = New Size(0, 0)
        GAL_Linings.Dock = DockStyle.Fill
        GAL_Linings.Id = "2c735277-4b54-469a-990c-88023a6111b2"
        GAL_Linings.ItemCategories.AddRange(New Elegant.Ui.GalleryItemCategory() {New Elegant.Ui.GalleryItemCategory("liningType_0", "reinforced concrete", True, False, "select a reinforced shotcrete type:", Nothing), New Elegant.Ui.GalleryItemCategory("liningType_1", "reinforced concrete with lattice girders", True, False, "Select a sheet pile wall", Nothing), New Elegant.Ui.GalleryItemCategory("liningType_2", "reinforced concrete with steel ribs", True, False, "Select from available secant pile walls", Nothing), New Elegant.Ui.GalleryItemCategory("liningType_3", "precast concrete", False, False, "Select from available precast sections", Nothing), New Elegant.Ui.GalleryItemCategory("liningType_SteelPlate", "Steel Plate", True, False, Nothing, Nothing), New Elegant.Ui.GalleryItemCategory("liningType_5", "Steel Rib", True, False, "Steel rib with or without lagging", Nothing), New Elegant.Ui.GalleryItemCategory("liningType_4", "user defined ", True, False, "Select from available diaphragm wall", Nothing)})
        GAL_Linings.ItemHeight = 100
        GAL_Linings.Items.AddRange(New Object() {New Elegant.Ui.GalleryItem(My.Resources.Resources.shotcrete1, Nothing, "concrete with wire mesh", "liningType_0"), New Elegant.Ui.GalleryItem(My.Resources.Resources.latice2, Nothing, "concrete with latice beams ( spray in) ", "liningType_1"), New Elegant.Ui.GalleryItem(My.Resources.Resources.latice1, Nothing, "concrete with latice beams", "liningType_1"), New Elegant.Ui.GalleryItem(My.Resources.Resources.ribs21, Nothing, "concrete with ribs A", "liningType_2"), New Elegant.Ui.GalleryItem(My.Resources.Resources.ribs1, Nothing, "concrete with ribs B", "liningType_2"), New Elegant.Ui.GalleryItem(Nothing, Nothing, "precastConcrete", "liningType_3"), New Elegant.Ui.GalleryItem(CType(resources.GetObject("GAL_Linings.Items"), System.Drawing.Image), Nothing, "user defined section", "liningType_4"), New Elegant.Ui.GalleryItem(CType(resources.GetObject("GAL_Linings.Items1"), System.Drawing.Image), Nothing, "Steel Plate", "liningType_SteelPlate"), New Elegant.Ui.GalleryItem(CType(resources.GetObject("GAL_Linings.Items2"), System.Drawing.Image), Nothing, "Steel rib and lagging", "liningType_5")})
        GAL_Linings.ItemWidth = 170
        GAL_Linings.Location = New Point(4, 53)
        GAL_Linings.MaximumItemsInRowCount = 3
        GAL_Linings.MinimumItemsInRowCount = 1
        GAL_Linings.Name = "GAL_Linings"
        GAL_Linings.Popup.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GAL_Linings.Popup.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        GAL_Linings.Popup.PlacementMode = Elegant.Ui.PopupPlacementMode.LeftOrRight
        GAL_Linings.Popup.Size = New Size(100, 100)
        GAL_Linings.PopupResizeMode = Elegant.Ui.GalleryPopupResizeMode.Stretched
        GAL_Linings.Size = New Size(244, 784)
        GAL_Linings.TabIndex = 50
        GAL_Linings.Text = "Gallery1"
        ' 
        ' TXT_WallType
        ' 
        TXT_WallType.Dock = DockStyle.Top
        TXT_WallType.Location = New Point(4, 19)
        TXT_WallType.Margin = New Padding(4, 0, 4, 0)
        TXT_WallType.Name = "TXT_WallType"
        TXT_WallType.Size = New Size(244, 34)
        TXT_WallType.TabIndex = 51
        ' 
        ' TABCL_options
        ' 
        TABCL_options.Controls.Add(TabPageGen)
        TABCL_options.Controls.Add(TabPageLattice)
        TABCL_options.Controls.Add(TabPageRib)
        TABCL_options.Controls.Add(TabPageUserRein)
        TABCL_options.Controls.Add(TabPage2)
        TABCL_options.Dock = DockStyle.Fill
        TABCL_options.Location = New Point(152, 0)
        TABCL_options.Margin = New Padding(4)
        TABCL_options.Name = "TABCL_options"
        TABCL_options.SelectedIndex = 0
        TABCL_options.Size = New Size(1439, 878)
        TABCL_options.TabIndex = 76
        ' 
        ' TabPageRib
        ' 
        TabPageRib.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPageRib.Controls.Add(GRB_Steel)
        TabPageRib.Controls.Add(GroupBox8)
        TabPageRib.Location = New Point(4, 25)
        TabPageRib.Margin = New Padding(4)
        TabPageRib.Name = "TabPageRib"
        TabPageRib.Padding = New Padding(4)
        TabPageRib.Size = New Size(1431, 849)
        TabPageRib.TabIndex = 3
        TabPageRib.Text = "B. Steel Ribs"
        ' 
        ' GRB_Steel
        ' 
        GRB_Steel.Controls.Add(TXT_rTSP)
        GRB_Steel.Controls.Add(Label87)
        GRB_Steel.Controls.Add(LAB_D8)
        GRB_Steel.Controls.Add(Label89)
        GRB_Steel.Controls.Add(LAB_SX4)
        GRB_Steel.Controls.Add(TXT_ZyySP)
        GRB_Steel.Controls.Add(LAB_SX3)
        GRB_Steel.Controls.Add(TXT_ZxxSP)
        GRB_Steel.Controls.Add(Label92)
        GRB_Steel.Controls.Add(Label93)
        GRB_Steel.Controls.Add(LAB_Cw)
        GRB_Steel.Controls.Add(TXT_CwSP)
        GRB_Steel.Controls.Add(LAB_I3)
        GRB_Steel.Controls.Add(TXT_JSP)
        GRB_Steel.Controls.Add(Label96)
        GRB_Steel.Controls.Add(LAB_WL1)
        GRB_Steel.Controls.Add(Label98)
        GRB_Steel.Controls.Add(TXT_WSP)
        GRB_Steel.Controls.Add(Label99)
        GRB_Steel.Controls.Add(LAB_D5)
        GRB_Steel.Controls.Add(TXT_rYSP)
        GRB_Steel.Controls.Add(LAB_D3)
        GRB_Steel.Controls.Add(TXT_rXSP)
        GRB_Steel.Controls.Add(Label102)
        GRB_Steel.Controls.Add(BTN_Recalculate)
        GRB_Steel.Controls.Add(LAB_D7)
        GRB_Steel.Controls.Add(TXT_kSP)
        GRB_Steel.Controls.Add(Label20)
        GRB_Steel.Controls.Add(LAB_D6)
        GRB_Steel.Controls.Add(TXT_TwSP)
        GRB_Steel.Controls.Add(LabelTw)
        GRB_Steel.Controls.Add(LAB_D4)
        GRB_Steel.Controls.Add(TXT_tfSP)
        GRB_Steel.Controls.Add(TXT_tfLab)
        GRB_Steel.Controls.Add(LAB_D2)
        GRB_Steel.Controls.Add(TXT_Bfsp)
        GRB_Steel.Controls.Add(Label26)
        GRB_Steel.Controls.Add(Label35)
        GRB_Steel.Controls.Add(LAB_SX2)
        GRB_Steel.Controls.Add(TXT_SyySP)
        GRB_Steel.Controls.Add(LAB_SX1)
        GRB_Steel.Controls.Add(TXT_SxxSP)
        GRB_Steel.Controls.Add(Label48)
        GRB_Steel.Controls.Add(Label49)
        GRB_Steel.Controls.Add(LAB_I2)
        GRB_Steel.Controls.Add(TXT_IyySP)
        GRB_Steel.Controls.Add(LAB_I1)
        GRB_Steel.Controls.Add(TXT_IxxSP)
        GRB_Steel.Controls.Add(Label50)
        GRB_Steel.Controls.Add(LAB_A1)
        GRB_Steel.Controls.Add(TXT_Asp)
        GRB_Steel.Controls.Add(Label51)
        GRB_Steel.Controls.Add(LAB_D1)
        GRB_Steel.Controls.Add(TXT_Dsp)
        GRB_Steel.Controls.Add(Label52)
        GRB_Steel.Dock = DockStyle.Fill
        GRB_Steel.Enabled = False
        GRB_Steel.Location = New Point(4, 564)
        GRB_Steel.Margin = New Padding(4)
        GRB_Steel.Name = "GRB_Steel"
        GRB_Steel.Padding = New Padding(4)
        GRB_Steel.Size = New Size(1423, 281)
        GRB_Steel.TabIndex = 72
        GRB_Steel.TabStop = False
        GRB_Steel.Text = "Section Properties"
        ' 
        ' TXT_rTSP
        ' 
        TXT_rTSP.Location = New Point(349, 108)
        TXT_rTSP.Margin = New Padding(4)
        TXT_rTSP.Name = "TXT_rTSP"
        TXT_rTSP.Size = New Size(63, 22)
        TXT_rTSP.TabIndex = 117
        TXT_rTSP.Text = "0"
        ' 
        ' Label87
        ' 
        Label87.Location = New Point(317, 108)
        Label87.Margin = New Padding(4, 0, 4, 0)
        Label87.Name = "Label87"
        Label87.Size = New Size(32, 20)
        Label87.TabIndex = 116
        Label87.Text = "rT"
        Label87.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' LAB_D8
        ' 
        LAB_D8.Location = New Point(413, 108)
        LAB_D8.Margin = New Padding(4, 0, 4, 0)
        LAB_D8.Name = "LAB_D8"
        LAB_D8.Size = New Size(43, 20)
        LAB_D8.TabIndex = 115
        LAB_D8.Text = "in"
        ' 
        ' Label89
        ' 
        Label89.Location = New Point(164, 167)
        Label89.Margin = New Padding(4, 0, 4, 0)
        Label89.Name = "Label89"
        Label89.Size = New Size(32, 20)
        Label89.TabIndex = 114
        Label89.Text = "Zyy"
        Label89.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' LAB_SX4
        ' 
        LAB_SX4.Location = New Point(260, 167)
        LAB_SX4.Margin = New Padding(4, 0, 4, 0)
        LAB_SX4.Name = "LAB_SX4"
        LAB_SX4.Size = New Size(53, 20)
        LAB_SX4.TabIndex = 113
        LAB_SX4.Text = "in^3"
        ' 
        ' TXT_ZyySP
        ' 
        TXT_ZyySP.Location = New Point(196, 167)
        TXT_ZyySP.Margin = New Padding(4)
        TXT_ZyySP.Name = "TXT_ZyySP"
        TXT_ZyySP.Size = New Size(63, 22)
        TXT_ZyySP.TabIndex = 112
        TXT_ZyySP.Text = "0"
        ' 
        ' LAB_SX3
        ' 
        LAB_SX3.Location = New Point(107, 167)
        LAB_SX3.Margin = New Padding(4, 0, 4, 0)
        LAB_SX3.Name = "LAB_SX3"
        LAB_SX3.Size = New Size(43, 20)
        LAB_SX3.TabIndex = 111
        LAB_SX3.Text = "in^3"
        ' 
        ' TXT_ZxxSP
        ' 
        TXT_ZxxSP.Location = New Point(43, 167)
        TXT_ZxxSP.Margin = New Padding(4)
        TXT_ZxxSP.Name = "TXT_ZxxSP"
        TXT_ZxxSP.Size = New Size(63, 22)
        TXT_ZxxSP.TabIndex = 110
        TXT_ZxxSP.Text = "0"
        ' 
        ' Label92
        ' 
        Label92.Location = New Point(11, 167)
        Label92.Margin = New Padding(4, 0, 4, 0)
        Label92.Name = "Label92"
        Label92.Size = New Size(32, 20)
        Label92.TabIndex = 109
        Label92.Text = "Zxx"
        Label92.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label93
        ' 
        Label93.Location = New Point(317, 79)
        Label93.Margin = New Padding(4, 0, 4, 0)
        Label93.Name = "Label93"
        Label93.Size = New Size(32, 20)
        Label93.TabIndex = 108
        Label93.Text = "Cw"
        Label93.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' LAB_Cw
        ' 
        LAB_Cw.Location = New Point(413, 79)
        LAB_Cw.Margin = New Padding(4, 0, 4, 0)
        LAB_Cw.Name = "LAB_Cw"
        LAB_Cw.Size = New Size(43, 20)
        LAB_Cw.TabIndex = 107
        LAB_Cw.Text = "in^6"
        ' 
        ' TXT_CwSP
        ' 
        TXT_CwSP.Location = New Point(349, 79)
        TXT_CwSP.Margin = New Padding(4)
        TXT_CwSP.Name = "TXT_CwSP"
        TXT_CwSP.Size = New Size(63, 22)
        TXT_CwSP.TabIndex = 106
        TXT_CwSP.Text = "0"
        ' 
        ' LAB_I3
        ' 
        LAB_I3.Location = New Point(413, 167)
        LAB_I3.Margin = New Padding(4, 0, 4, 0)
        LAB_I3.Name = "LAB_I3"
        LAB_I3.Size = New Size(53, 20)
        LAB_I3.TabIndex = 105
        LAB_I3.Text = "in^4"
        ' 
        ' TXT_JSP
        ' 
        TXT_JSP.Location = New Point(349, 167)
        TXT_JSP.Margin = New Padding(4)
        TXT_JSP.Name = "TXT_JSP"
        TXT_JSP.Size = New Size(63, 22)
        TXT_JSP.TabIndex = 104
        TXT_JSP.Text = "0"
        ' 
        ' Label96
        ' 
        Label96.Location = New Point(317, 167)
        Label96.Margin = New Padding(4, 0, 4, 0)
        Label96.Name = "Label96"
        Label96.Size = New Size(32, 20)
        Label96.TabIndex = 103
        Label96.Text = "J"
        Label96.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' LAB_WL1
        ' 
        LAB_WL1.Location = New Point(413, 138)
        LAB_WL1.Margin = New Padding(4, 0, 4, 0)
        LAB_WL1.Name = "LAB_WL1"
        LAB_WL1.Size = New Size(53, 20)
        LAB_WL1.TabIndex = 102
        LAB_WL1.Text = "plf"
        ' 
        ' Label98
        ' 
        Label98.Location = New Point(328, 138)
        Label98.Margin = New Padding(4, 0, 4, 0)
        Label98.Name = "Label98"
        Label98.Size = New Size(21, 20)
        Label98.TabIndex = 101
        Label98.Text = "W"
        Label98.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' TXT_WSP
        ' 
        TXT_WSP.Location = New Point(349, 138)
        TXT_WSP.Margin = New Padding(4)
        TXT_WSP.Name = "TXT_WSP"
        TXT_WSP.Size = New Size(63, 22)
        TXT_WSP.TabIndex = 100
        TXT_WSP.Text = "0"
        ' 
        ' Label99
        ' 
        Label99.Location = New Point(164, 138)
        Label99.Margin = New Padding(4, 0, 4, 0)
        Label99.Name = "Label99"
        Label99.Size = New Size(32, 20)
        Label99.TabIndex = 99
        Label99.Text = "ry"
        Label99.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' LAB_D5
        ' 
        LAB_D5.Location = New Point(260, 138)
        LAB_D5.Margin = New Padding(4, 0, 4, 0)
        LAB_D5.Name = "LAB_D5"
        LAB_D5.Size = New Size(43, 20)
        LAB_D5.TabIndex = 98
        LAB_D5.Text = "in"
        ' 
        ' TXT_rYSP
        ' 
        TXT_rYSP.Location = New Point(196, 138)
        TXT_rYSP.Margin = New Padding(4)
        TXT_rYSP.Name = "TXT_rYSP"
        TXT_rYSP.Size = New Size(63, 22)
        TXT_rYSP.TabIndex = 97
        TXT_rYSP.Text = "0"
        ' 
        ' LAB_D3
        ' 
        LAB_D3.Location = New Point(107, 138)
        LAB_D3.Margin = New Padding(4, 0, 4, 0)
        LAB_D3.Name = "LAB_D3"
        LAB_D3.Size = New Size(43, 20)
        LAB_D3.TabIndex = 96
        LAB_D3.Text = "in"
        ' 
        ' TXT_rXSP
        ' 
        TXT_rXSP.Location = New Point(43, 138)
        TXT_rXSP.Margin = New Padding(4)
        TXT_rXSP.Name = "TXT_rXSP"
        TXT_rXSP.Size = New Size(63, 22)
        TXT_rXSP.TabIndex = 95
        TXT_rXSP.Text = "0"
        ' 
        ' Label102
        ' 
        Label102.Location = New Point(11, 138)
        Label102.Margin = New Padding(4, 0, 4, 0)
        Label102.Name = "Label102"
        Label102.Size = New Size(32, 20)
        Label102.TabIndex = 94
        Label102.Text = "rx"
        Label102.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' BTN_Recalculate
        ' 
        BTN_Recalculate.Location = New Point(484, 167)
        BTN_Recalculate.Margin = New Padding(4)
        BTN_Recalculate.Name = "BTN_Recalculate"
        BTN_Recalculate.Size = New Size(96, 39)
        BTN_Recalculate.TabIndex = 39
        BTN_Recalculate.Text = "Recalculate Properties"
        ' 
        ' LAB_D7
        ' 
        LAB_D7.Location = New Point(413, 49)
        LAB_D7.Margin = New Padding(4, 0, 4, 0)
        LAB_D7.Name = "LAB_D7"
        LAB_D7.Size = New Size(32, 20)
        LAB_D7.TabIndex = 38
        LAB_D7.Text = "in"
        ' 
        ' TXT_kSP
        ' 
        TXT_kSP.Location = New Point(349, 49)
        TXT_kSP.Margin = New Padding(4)
        TXT_kSP.Name = "TXT_kSP"
        TXT_kSP.Size = New Size(63, 22)
        TXT_kSP.TabIndex = 37
        TXT_kSP.Text = "0"
        ' 
        ' Label20
        ' 
        Label20.Location = New Point(328, 49)
        Label20.Margin = New Padding(4, 0, 4, 0)
        Label20.Name = "Label20"
        Label20.Size = New Size(21, 20)
        Label20.TabIndex = 36
        Label20.Text = "k"
        Label20.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' LAB_D6
        ' 
        LAB_D6.Location = New Point(413, 20)
        LAB_D6.Margin = New Padding(4, 0, 4, 0)
        LAB_D6.Name = "LAB_D6"
        LAB_D6.Size = New Size(32, 20)
        LAB_D6.TabIndex = 35
        LAB_D6.Text = "in"
        ' 
        ' TXT_TwSP
        ' 
        TXT_TwSP.Location = New Point(349, 20)
        TXT_TwSP.Margin = New Padding(4)
        TXT_TwSP.Name = "TXT_TwSP"
        TXT_TwSP.Size = New Size(63, 22)
        TXT_TwSP.TabIndex = 34
        TXT_TwSP.Text = "0"
        ' 
        ' LabelTw
        ' 
        LabelTw.Location = New Point(328, 20)
        LabelTw.Margin = New Padding(4, 0, 4, 0)
        LabelTw.Name = "LabelTw"
        LabelTw.Size = New Size(21, 20)
        LabelTw.TabIndex = 33
        LabelTw.Text = "tw"
        LabelTw.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' LAB_D4
        ' 
        LAB_D4.Location = New Point(260, 49)
        LAB_D4.Margin = New Padding(4, 0, 4, 0)
        LAB_D4.Name = "LAB_D4"
        LAB_D4.Size = New Size(43, 20)
        LAB_D4.TabIndex = 32
        LAB_D4.Text = "in"
        ' 
        ' TXT_tfSP
        ' 
        TXT_tfSP.Location = New Point(196, 49)
        TXT_tfSP.Margin = New Padding(4)
        TXT_tfSP.Name = "TXT_tfSP"
        TXT_tfSP.Size = New Size(63, 22)
        TXT_tfSP.TabIndex = 31
        TXT_tfSP.Text = "0"
        ' 
        ' TXT_tfLab
        ' 
        TXT_tfLab.Location = New Point(175, 49)
        TXT_tfLab.Margin = New Padding(4, 0, 4, 0)
        TXT_tfLab.Name = "TXT_tfLab"
        TXT_tfLab.Size = New Size(21, 20)
        TXT_tfLab.TabIndex = 30
        TXT_tfLab.Text = "tf"
        TXT_tfLab.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' LAB_D2
        ' 
        LAB_D2.Location = New Point(107, 49)
        LAB_D2.Margin = New Padding(4, 0, 4, 0)
        LAB_D2.Name = "LAB_D2"
        LAB_D2.Size = New Size(43, 20)
        LAB_D2.TabIndex = 29
        LAB_D2.Text = "in"
        ' 
        ' TXT_Bfsp
        ' 
        TXT_Bfsp.Location = New Point(43, 49)
        TXT_Bfsp.Margin = New Padding(4)
        TXT_Bfsp.Name = "TXT_Bfsp"
        TXT_Bfsp.Size = New Size(63, 22)
        TXT_Bfsp.TabIndex = 28
        TXT_Bfsp.Text = "0"
        ' 
        ' Label26
        ' 
        Label26.Location = New Point(11, 49)
        Label26.Margin = New Padding(4, 0, 4, 0)
        Label26.Name = "Label26"
        Label26.Size = New Size(32, 20)
        Label26.TabIndex = 27
        Label26.Text = "bf"
        Label26.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label35
        ' 
        Label35.Location = New Point(164, 108)
        Label35.Margin = New Padding(4, 0, 4, 0)
        Label35.Name = "Label35"
        Label35.Size = New Size(32, 20)
        Label35.TabIndex = 26
        Label35.Text = "Syy"
        Label35.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' LAB_SX2
        ' 
        LAB_SX2.Location = New Point(260, 108)
        LAB_SX2.Margin = New Padding(4, 0, 4, 0)
        LAB_SX2.Name = "LAB_SX2"
        LAB_SX2.Size = New Size(43, 20)
        LAB_SX2.TabIndex = 25
        LAB_SX2.Text = "in^3"
        ' 
        ' TXT_SyySP
        ' 
        TXT_SyySP.Location = New Point(196, 108)
        TXT_SyySP.Margin = New Padding(4)
        TXT_SyySP.Name = "TXT_SyySP"
        TXT_SyySP.Size = New Size(63, 22)
        TXT_SyySP.TabIndex = 24
        TXT_SyySP.Text = "0"
        ' 
        ' LAB_SX1
        ' 
        LAB_SX1.Location = New Point(107, 108)
        LAB_SX1.Margin = New Padding(4, 0, 4, 0)
        LAB_SX1.Name = "LAB_SX1"
        LAB_SX1.Size = New Size(43, 20)
        LAB_SX1.TabIndex = 23
        LAB_SX1.Text = "in^3"
        ' 
        ' TXT_SxxSP
        ' 
        TXT_SxxSP.Location = New Point(43, 108)
        TXT_SxxSP.Margin = New Padding(4)
        TXT_SxxSP.Name = "TXT_SxxSP"
        TXT_SxxSP.Size = New Size(63, 22)
        TXT_SxxSP.TabIndex = 22
        TXT_SxxSP.Text = "0"
        ' 
        ' Label48
        ' 
        Label48.Location = New Point(11, 108)
        Label48.Margin = New Padding(4, 0, 4, 0)
        Label48.Name = "Label48"
        Label48.Size = New Size(32, 20)
        Label48.TabIndex = 21
        Label48.Text = "Sxx"
        Label48.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label49
        ' 
        Label49.Location = New Point(164, 79)
        Label49.Margin = New Padding(4, 0, 4, 0)
        Label49.Name = "Label49"
        Label49.Size = New Size(32, 20)
        Label49.TabIndex = 20
        Label49.Text = "Iyy"
        Label49.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' LAB_I2
        ' 
        LAB_I2.Location = New Point(260, 79)
        LAB_I2.Margin = New Padding(4, 0, 4, 0)
        LAB_I2.Name = "LAB_I2"
        LAB_I2.Size = New Size(43, 20)
        LAB_I2.TabIndex = 19
        LAB_I2.Text = "in^4"
        ' 
        ' TXT_IyySP
        ' 
        TXT_IyySP.Location = New Point(196, 79)
        TXT_IyySP.Margin = New Padding(4)
        TXT_IyySP.Name = "TXT_IyySP"
        TXT_IyySP.Size = New Size(63, 22)
        TXT_IyySP.TabIndex = 18
        TXT_IyySP.Text = "0"
        ' 
        ' LAB_I1
        ' 
        LAB_I1.Location = New Point(107, 79)
        LAB_I1.Margin = New Padding(4, 0, 4, 0)
        LAB_I1.Name = "LAB_I1"
        LAB_I1.Size = New Size(43, 20)
        LAB_I1.TabIndex = 17
        LAB_I1.Text = "in^4"
        ' 
        ' TXT_IxxSP
        ' 
        TXT_IxxSP.Location = New Point(43, 79)
        TXT_IxxSP.Margin = New Padding(4)
        TXT_IxxSP.Name = "TXT_IxxSP"
        TXT_IxxSP.Size = New Size(63, 22)
        TXT_IxxSP.TabIndex = 16
        TXT_IxxSP.Text = "0"
        ' 
        ' Label50
        ' 
        Label50.Location = New Point(11, 79)
        Label50.Margin = New Padding(4, 0, 4, 0)
        Label50.Name = "Label50"
        Label50.Size = New Size(32, 20)
        Label50.TabIndex = 15
        Label50.Text = "Ixx"
        Label50.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' LAB_A1
        ' 
        LAB_A1.Location = New Point(260, 20)
        LAB_A1.Margin = New Padding(4, 0, 4, 0)
        LAB_A1.Name = "LAB_A1"
        LAB_A1.Size = New Size(43, 20)
        LAB_A1.TabIndex = 14
        LAB_A1.Text = "in^2"
        ' 
        ' TXT_Asp
        ' 
        TXT_Asp.Location = New Point(196, 20)
        TXT_Asp.Margin = New Padding(4)
        TXT_Asp.Name = "TXT_Asp"
        TXT_Asp.Size = New Size(63, 22)
        TXT_Asp.TabIndex = 13
        TXT_Asp.Text = "0"
        ' 
        ' Label51
        ' 
        Label51.Location = New Point(175, 20)
        Label51.Margin = New Padding(4, 0, 4, 0)
        Label51.Name = "Label51"
        Label51.Size = New Size(21, 20)
        Label51.TabIndex = 12
        Label51.Text = "A"
        Label51.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' LAB_D1
        ' 
        LAB_D1.Location = New Point(107, 20)
        LAB_D1.Margin = New Padding(4, 0, 4, 0)
        LAB_D1.Name = "LAB_D1"
        LAB_D1.Size = New Size(32, 20)
        LAB_D1.TabIndex = 4
        LAB_D1.Text = "in"
        ' 
        ' TXT_Dsp
        ' 
        TXT_Dsp.Location = New Point(43, 20)
        TXT_Dsp.Margin = New Padding(4)
        TXT_Dsp.Name = "TXT_Dsp"
        TXT_Dsp.Size = New Size(63, 22)
        TXT_Dsp.TabIndex = 2
        TXT_Dsp.Text = "0"
        ' 
        ' Label52
        ' 
        Label52.Location = New Point(11, 20)
        Label52.Margin = New Padding(4, 0, 4, 0)
        Label52.Name = "Label52"
        Label52.Size = New Size(32, 20)
        Label52.TabIndex = 1
        Label52.Text = "D"
        Label52.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' GroupBox8
        ' 
        GroupBox8.Controls.Add(GRB_Lagging)
        GroupBox8.Controls.Add(GRB_UnbracedL)
        GroupBox8.Controls.Add(GroupBox12)
        GroupBox8.Controls.Add(LBL_dx18)
        GroupBox8.Controls.Add(Label61)
        GroupBox8.Controls.Add(TXT_RibS)
        GroupBox8.Controls.Add(Label58)
        GroupBox8.Controls.Add(Label59)
        GroupBox8.Controls.Add(TXT_ribYc)
        GroupBox8.Controls.Add(CHK_ManSteel)
        GroupBox8.Controls.Add(Label53)
        GroupBox8.Controls.Add(Label54)
        GroupBox8.Controls.Add(Label55)
        GroupBox8.Controls.Add(Label57)
        GroupBox8.Controls.Add(TXT_AngleRib)
        GroupBox8.Controls.Add(CBX_BEAM_TYPE)
        GroupBox8.Controls.Add(BTN_RibSTEEL_EDIT)
        GroupBox8.Controls.Add(Label1)
        GroupBox8.Controls.Add(CBX_ribMat)
        GroupBox8.Controls.Add(CBX_SteelSection)
        GroupBox8.Dock = DockStyle.Top
        GroupBox8.Location = New Point(4, 4)
        GroupBox8.Margin = New Padding(4)
        GroupBox8.Name = "GroupBox8"
        GroupBox8.Padding = New Padding(4)
        GroupBox8.Size = New Size(1423, 560)
        GroupBox8.TabIndex = 71
        GroupBox8.TabStop = False
        GroupBox8.Text = "1. Type"
        ' 
        ' GRB_Lagging
        ' 
        GRB_Lagging.Controls.Add(Panel3LAG)
        GRB_Lagging.Controls.Add(CHK_UseLagging)
        GRB_Lagging.Location = New Point(4, 374)
        GRB_Lagging.Margin = New Padding(4)
        GRB_Lagging.Name = "GRB_Lagging"
        GRB_Lagging.Padding = New Padding(4)
        GRB_Lagging.Size = New Size(569, 150)
        GRB_Lagging.TabIndex = 151
        GRB_Lagging.TabStop = False
        GRB_Lagging.Text = "Timber Lagging"
        GRB_Lagging.Visible = False
        ' 
        ' Panel3LAG
        ' 
        Panel3LAG.Controls.Add(Label60)
        Panel3LAG.Controls.Add(CBX_LagPos)
        Panel3LAG.Controls.Add(Label14)
        Panel3LAG.Controls.Add(CBX_MatTimber)
        Panel3LAG.Controls.Add(LAB_DX1)
        Panel3LAG.Controls.Add(Label46)
        Panel3LAG.Controls.Add(TXT_Tlagging)
        Panel3LAG.Dock = DockStyle.Bottom
        Panel3LAG.Location = New Point(4, 54)
        Panel3LAG.Margin = New Padding(4)
        Panel3LAG.Name = "Panel3LAG"
        Panel3LAG.Size = New Size(561, 92)
        Panel3LAG.TabIndex = 1
        Panel3LAG.Visible = False
        ' 
        ' Label60
        ' 
        Label60.Location = New Point(44, 66)
        Label60.Margin = New Padding(4, 0, 4, 0)
        Label60.Name = "Label60"
        Label60.Size = New Size(173, 20)
        Label60.TabIndex = 161
        Label60.Text = "Position"
        Label60.TextAlign = ContentAlignment.TopRight
        ' 
        ' CBX_LagPos
        ' 
        CBX_LagPos.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_LagPos.FormattingEnabled = True
        CBX_LagPos.Items.AddRange(New Object() {"Outside flange (near ground)", "Inside outer flange", "Inside inner flange"})
        CBX_LagPos.Location = New Point(221, 63)
        CBX_LagPos.Margin = New Padding(4)
        CBX_LagPos.Name = "CBX_LagPos"
        CBX_LagPos.Size = New Size(319, 24)
        CBX_LagPos.TabIndex = 160
        ' 
        ' Label14
        ' 
        Label14.Location = New Point(44, 33)
        Label14.Margin = New Padding(4, 0, 4, 0)
        Label14.Name = "Label14"
        Label14.Size = New Size(173, 20)
        Label14.TabIndex = 159
        Label14.Text = "Material"
        Label14.TextAlign = ContentAlignment.TopRight
        ' 
        ' CBX_MatTimber
        ' 
        CBX_MatTimber.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_MatTimber.FormattingEnabled = True
        CBX_MatTimber.Location = New Point(221, 30)
        CBX_MatTimber.Margin = New Padding(4)
        CBX_MatTimber.Name = "CBX_MatTimber"
        CBX_MatTimber.Size = New Size(319, 24)
        CBX_MatTimber.TabIndex = 158
        ' 
        ' LAB_DX1
        ' 
        LAB_DX1.Location = New Point(291, 5)
        LAB_DX1.Margin = New Padding(4, 0, 4, 0)
        LAB_DX1.Name = "LAB_DX1"
        LAB_DX1.Size = New Size(31, 20)
        LAB_DX1.TabIndex = 156
        LAB_DX1.Text = "in"
        ' 
        ' Label46
        ' 
        Label46.Location = New Point(40, 5)
        Label46.Margin = New Padding(4, 0, 4, 0)
        Label46.Name = "Label46"
        Label46.Size = New Size(173, 20)
        Label46.TabIndex = 155
        Label46.Text = "Thickness"
        Label46.TextAlign = ContentAlignment.TopRight
        ' 
        ' TXT_Tlagging
        ' 
        TXT_Tlagging.BackColor = SystemColors.Window
        TXT_Tlagging.Id = "d9a18d04-03ae-4296-be8e-743a7fdb407d"
        TXT_Tlagging.Location = New Point(221, 0)
        TXT_Tlagging.Name = "TXT_Tlagging"
        TXT_Tlagging.Size = New Size(64, 24)
        TXT_Tlagging.TabIndex = 157
        TXT_Tlagging.Text = "0"
        TXT_Tlagging.TextEditorWidth = 43
        ' 
        ' CHK_UseLagging
        ' 
        CHK_UseLagging.AutoSize = True
        CHK_UseLagging.Location = New Point(13, 26)
        CHK_UseLagging.Margin = New Padding(4)
        CHK_UseLagging.Name = "CHK_UseLagging"
        CHK_UseLagging.Size = New Size(148, 21)
        CHK_UseLagging.TabIndex = 0
        CHK_UseLagging.Text = "Use timber lagging"
        CHK_UseLagging.UseVisualStyleBackColor = True
        ' 
        ' GRB_UnbracedL
        ' 
        GRB_UnbracedL.Controls.Add(PAN_LU)
        GRB_UnbracedL.Controls.Add(LAB_L1)
        GRB_UnbracedL.Controls.Add(Label17)
        GRB_UnbracedL.Controls.Add(TXT_Lub)
        GRB_UnbracedL.Controls.Add(Label13)
        GRB_UnbracedL.Controls.Add(CBX_LengthRib)
        GRB_UnbracedL.Location = New Point(3, 218)
        GRB_UnbracedL.Margin = New Padding(4)
        GRB_UnbracedL.Name = "GRB_UnbracedL"
        GRB_UnbracedL.Padding = New Padding(4)
        GRB_UnbracedL.Size = New Size(573, 149)
        GRB_UnbracedL.TabIndex = 150
        GRB_UnbracedL.TabStop = False
        GRB_UnbracedL.Text = "Unbraced Length Options"
        GRB_UnbracedL.Visible = False
        ' 
        ' PAN_LU
        ' 
        PAN_LU.Controls.Add(LAB_L3)
        PAN_LU.Controls.Add(Label33)
        PAN_LU.Controls.Add(TXT_Luy)
        PAN_LU.Controls.Add(LAB_L2)
        PAN_LU.Controls.Add(Label32)
        PAN_LU.Controls.Add(TXT_Lux)
        PAN_LU.Location = New Point(8, 57)
        PAN_LU.Margin = New Padding(4)
        PAN_LU.Name = "PAN_LU"
        PAN_LU.Size = New Size(540, 52)
        PAN_LU.TabIndex = 152
        PAN_LU.Visible = False
        ' 
        ' LAB_L3
        ' 
        LAB_L3.Location = New Point(291, 31)
        LAB_L3.Margin = New Padding(4, 0, 4, 0)
        LAB_L3.Name = "LAB_L3"
        LAB_L3.Size = New Size(31, 20)
        LAB_L3.TabIndex = 156
        LAB_L3.Text = "in"
        ' 
        ' Label33
        ' 
        Label33.Location = New Point(40, 31)
        Label33.Margin = New Padding(4, 0, 4, 0)
        Label33.Name = "Label33"
        Label33.Size = New Size(173, 20)
        Label33.TabIndex = 155
        Label33.Text = "L uy"
        Label33.TextAlign = ContentAlignment.TopRight
        ' 
        ' TXT_Luy
        ' 
        TXT_Luy.BackColor = SystemColors.Window
        TXT_Luy.Id = "a5098907-8816-4ae1-a061-8b3506d3f086"
        TXT_Luy.Location = New Point(221, 26)
        TXT_Luy.Name = "TXT_Luy"
        TXT_Luy.Size = New Size(64, 24)
        TXT_Luy.TabIndex = 157
        TXT_Luy.Text = "0"
        TXT_Luy.TextEditorWidth = 43
        ' 
        ' LAB_L2
        ' 
        LAB_L2.Location = New Point(291, 5)
        LAB_L2.Margin = New Padding(4, 0, 4, 0)
        LAB_L2.Name = "LAB_L2"
        LAB_L2.Size = New Size(31, 20)
        LAB_L2.TabIndex = 153
        LAB_L2.Text = "in"
        ' 
        ' Label32
        ' 
        Label32.Location = New Point(40, 5)
        Label32.Margin = New Padding(4, 0, 4, 0)
        Label32.Name = "Label32"
        Label32.Size = New Size(173, 20)
        Label32.TabIndex = 152
        Label32.Text = "L ux"
        Label32.TextAlign = ContentAlignment.TopRight
        ' 
        ' TXT_Lux
        ' 
        TXT_Lux.BackColor = SystemColors.Window
        TXT_Lux.Id = "722f98ae-ebdc-45d1-b8d8-a545e62cf2c4"
        TXT_Lux.Location = New Point(221, 0)
        TXT_Lux.Name = "TXT_Lux"
        TXT_Lux.Size = New Size(64, 24)
        TXT_Lux.TabIndex = 154
        TXT_Lux.Text = "0"
        TXT_Lux.TextEditorWidth = 43
        ' 
        ' LAB_L1
        ' 
        LAB_L1.Location = New Point(299, 116)
        LAB_L1.Margin = New Padding(4, 0, 4, 0)
        LAB_L1.Name = "LAB_L1"
        LAB_L1.Size = New Size(31, 20)
        LAB_L1.TabIndex = 150
        LAB_L1.Text = "in"
        ' 
        ' Label17
        ' 
        Label17.Location = New Point(48, 116)
        Label17.Margin = New Padding(4, 0, 4, 0)
        Label17.Name = "Label17"
        Label17.Size = New Size(173, 20)
        Label17.TabIndex = 149
        Label17.Text = "L buckling"
        Label17.TextAlign = ContentAlignment.TopRight
        ' 
        ' TXT_Lub
        ' 
        TXT_Lub.BackColor = SystemColors.Window
        TXT_Lub.Id = "7336213b-2c38-4bbb-9145-97ad31fe6d99"
        TXT_Lub.Location = New Point(229, 111)
        TXT_Lub.Name = "TXT_Lub"
        TXT_Lub.Size = New Size(64, 24)
        TXT_Lub.TabIndex = 151
        TXT_Lub.Text = "0"
        TXT_Lub.TextEditorWidth = 43
        ' 
        ' Label13
        ' 
        Label13.Location = New Point(52, 27)
        Label13.Margin = New Padding(4, 0, 4, 0)
        Label13.Name = "Label13"
        Label13.Size = New Size(173, 20)
        Label13.TabIndex = 147
        Label13.Text = "Unbraced Length"
        Label13.TextAlign = ContentAlignment.TopRight
        ' 
        ' CBX_LengthRib
        ' 
        CBX_LengthRib.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_LengthRib.FormattingEnabled = True
        CBX_LengthRib.Items.AddRange(New Object() {"Automatic determination", "User defined"})
        CBX_LengthRib.Location = New Point(229, 23)
        CBX_LengthRib.Margin = New Padding(4)
        CBX_LengthRib.Name = "CBX_LengthRib"
        CBX_LengthRib.Size = New Size(319, 24)
        CBX_LengthRib.TabIndex = 15
        ' 
        ' GroupBox12
        ' 
        GroupBox12.Controls.Add(PCBX_rib)
        GroupBox12.Location = New Point(577, 11)
        GroupBox12.Margin = New Padding(4)
        GroupBox12.Name = "GroupBox12"
        GroupBox12.Padding = New Padding(4)
        GroupBox12.Size = New Size(411, 292)
        GroupBox12.TabIndex = 149
        GroupBox12.TabStop = False
        GroupBox12.Text = "Section drawing"
        GroupBox12.Visible = False
        ' 
        ' PCBX_rib
        ' 
        PCBX_rib.BackColor = Color.FromArgb(CByte(192), CByte(192), CByte(255))
        PCBX_rib.BorderStyle = BorderStyle.FixedSingle
        PCBX_rib.Dock = DockStyle.Fill
        PCBX_rib.Location = New Point(4, 19)
        PCBX_rib.Margin = New Padding(4)
        PCBX_rib.Name = "PCBX_rib"
        PCBX_rib.Size = New Size(403, 269)
        PCBX_rib.TabIndex = 3
        PCBX_rib.TabStop = False
        ' 
        ' LBL_dx18
        ' 
        LBL_dx18.Location = New Point(304, 193)
        LBL_dx18.Margin = New Padding(4, 0, 4, 0)
        LBL_dx18.Name = "LBL_dx18"
        LBL_dx18.Size = New Size(31, 20)
        LBL_dx18.TabIndex = 147
        LBL_dx18.Text = "in"
        ' 
        ' Label61
        ' 
        Label61.Location = New Point(53, 193)
        Label61.Margin = New Padding(4, 0, 4, 0)
        Label61.Name = "Label61"
        Label61.Size = New Size(173, 20)
        Label61.TabIndex = 146
        Label61.Text = "S (beam spacing)"
        Label61.TextAlign = ContentAlignment.TopRight
        ' 
        ' TXT_RibS
        ' 
        TXT_RibS.BackColor = SystemColors.Window
        TXT_RibS.Id = "b44947d5-28ec-4621-944d-2c7641c1ee43"
        TXT_RibS.Location = New Point(235, 188)
        TXT_RibS.Name = "TXT_RibS"
        TXT_RibS.Size = New Size(64, 24)
        TXT_RibS.TabIndex = 148
        TXT_RibS.Text = "0"
        TXT_RibS.TextEditorWidth = 43
        ' 
        ' Label58
        ' 
        Label58.Location = New Point(21, 155)
        Label58.Margin = New Padding(4, 0, 4, 0)
        Label58.Name = "Label58"
        Label58.Size = New Size(208, 26)
        Label58.TabIndex = 143
        Label58.Text = "yc (distance from soil side)"
        Label58.TextAlign = ContentAlignment.TopRight
        ' 
        ' Label59
        ' 
        Label59.Location = New Point(304, 154)
        Label59.Margin = New Padding(4, 0, 4, 0)
        Label59.Name = "Label59"
        Label59.Size = New Size(31, 20)
        Label59.TabIndex = 144
        Label59.Text = "in"
        ' 
        ' TXT_ribYc
        ' 
        TXT_ribYc.BackColor = SystemColors.Window
        TXT_ribYc.Id = "b3da410e-c455-4a02-ab13-9e83b9e45507"
        TXT_ribYc.Location = New Point(235, 150)
        TXT_ribYc.Name = "TXT_ribYc"
        TXT_ribYc.Size = New Size(64, 24)
        TXT_ribYc.TabIndex = 145
        TXT_ribYc.Text = "0"
        TXT_ribYc.TextEditorWidth = 43
        ' 
        ' CHK_ManSteel
        ' 
        CHK_ManSteel.AutoSize = True
        CHK_ManSteel.Enabled = False
        CHK_ManSteel.Location = New Point(15, 532)
        CHK_ManSteel.Margin = New Padding(4)
        CHK_ManSteel.Name = "CHK_ManSteel"
        CHK_ManSteel.Size = New Size(342, 21)
        CHK_ManSteel.TabIndex = 71
        CHK_ManSteel.Text = "Enable manual change of steel section properties"
        CHK_ManSteel.UseVisualStyleBackColor = True
        ' 
        ' Label53
        ' 
        Label53.Location = New Point(311, 113)
        Label53.Margin = New Padding(4, 0, 4, 0)
        Label53.Name = "Label53"
        Label53.Size = New Size(239, 22)
        Label53.TabIndex = 70
        Label53.Text = "(Member Weak axis from vertical)"
        ' 
        ' Label54
        ' 
        Label54.Location = New Point(17, 110)
        Label54.Margin = New Padding(4, 0, 4, 0)
        Label54.Name = "Label54"
        Label54.Size = New Size(132, 22)
        Label54.TabIndex = 69
        Label54.Text = "Rotation angle"
        Label54.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label55
        ' 
        Label55.Location = New Point(232, 111)
        Label55.Margin = New Padding(4, 0, 4, 0)
        Label55.Name = "Label55"
        Label55.Size = New Size(43, 30)
        Label55.TabIndex = 68
        Label55.Text = "deg"
        Label55.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' Label57
        ' 
        Label57.Font = New Font("Symbol", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(2))
        Label57.Location = New Point(157, 112)
        Label57.Margin = New Padding(4, 0, 4, 0)
        Label57.Name = "Label57"
        Label57.Size = New Size(21, 30)
        Label57.TabIndex = 67
        Label57.Text = "b"
        ' 
        ' TXT_AngleRib
        ' 
        TXT_AngleRib.Location = New Point(179, 111)
        TXT_AngleRib.Margin = New Padding(4)
        TXT_AngleRib.Name = "TXT_AngleRib"
        TXT_AngleRib.Size = New Size(52, 22)
        TXT_AngleRib.TabIndex = 66
        TXT_AngleRib.Text = "90"
        ' 
        ' CBX_BEAM_TYPE
        ' 
        CBX_BEAM_TYPE.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_BEAM_TYPE.FormattingEnabled = True
        CBX_BEAM_TYPE.Items.AddRange(New Object() {"H or W beam", "Pipes", "Rectangular Hollow", "Channels"})
        CBX_BEAM_TYPE.Location = New Point(21, 23)
        CBX_BEAM_TYPE.Margin = New Padding(4)
        CBX_BEAM_TYPE.Name = "CBX_BEAM_TYPE"
        CBX_BEAM_TYPE.Size = New Size(183, 24)
        CBX_BEAM_TYPE.TabIndex = 14
        ' 
        ' BTN_RibSTEEL_EDIT
        ' 
        BTN_RibSTEEL_EDIT.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        BTN_RibSTEEL_EDIT.Id = "b83873ad-ac83-4adc-b926-d57eeef26539"
        BTN_RibSTEEL_EDIT.Location = New Point(288, 58)
        BTN_RibSTEEL_EDIT.Name = "BTN_RibSTEEL_EDIT"
        BTN_RibSTEEL_EDIT.Size = New Size(61, 26)
        BTN_RibSTEEL_EDIT.TabIndex = 30
        BTN_RibSTEEL_EDIT.Tag = "3"
        BTN_RibSTEEL_EDIT.Text = "Edit"
        BTN_RibSTEEL_EDIT.WordWrap = True
        ' 
        ' Label1
        ' 
        Label1.Location = New Point(11, 63)
        Label1.Margin = New Padding(4, 0, 4, 0)
        Label1.Name = "Label1"
        Label1.Size = New Size(99, 21)
        Label1.TabIndex = 28
        Label1.Text = "Rib steel mat."
        ' 
        ' CBX_ribMat
        ' 
        CBX_ribMat.BackColor = SystemColors.Window
        CBX_ribMat.Editable = False
        CBX_ribMat.FormattingEnabled = False
        CBX_ribMat.Id = "2b6c8297-bf01-40d8-a456-a9e9bf9f96e6"
        CBX_ribMat.Location = New Point(115, 58)
        CBX_ribMat.Name = "CBX_ribMat"
        CBX_ribMat.Size = New Size(160, 24)
        CBX_ribMat.TabIndex = 29
        CBX_ribMat.TextEditorWidth = 101
        ' 
        ' CBX_SteelSection
        ' 
        CBX_SteelSection.Location = New Point(235, 23)
        CBX_SteelSection.Margin = New Padding(4)
        CBX_SteelSection.Name = "CBX_SteelSection"
        CBX_SteelSection.Size = New Size(177, 24)
        CBX_SteelSection.TabIndex = 10
        CBX_SteelSection.Text = "Enter Section"
        ' 
        ' TabPage2
        ' 
        TabPage2.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage2.Controls.Add(BTN_GenerateEnvelope)
        TabPage2.Controls.Add(CVP)
        TabPage2.Location = New Point(4, 25)
        TabPage2.Margin = New Padding(4)
        TabPage2.Name = "TabPage2"
        TabPage2.Padding = New Padding(4)
        TabPage2.Size = New Size(1431, 849)
        TabPage2.TabIndex = 4
        TabPage2.Text = "D. Section M-N envelope"
        ' 
        ' BTN_GenerateEnvelope
        ' 
        BTN_GenerateEnvelope.Id = "bbf5c8a0-e181-4871-8861-5fee27dd7078"
        BTN_GenerateEnvelope.ImageAlign = ContentAlignment.MiddleLeft
        BTN_GenerateEnvelope.Location = New Point(31, 688)
        BTN_GenerateEnvelope.Name = "BTN_GenerateEnvelope"
        BTN_GenerateEnvelope.Size = New Size(369, 33)
        BTN_GenerateEnvelope.TabIndex = 73
        BTN_GenerateEnvelope.Text = "Generate Envelope"
        ' 
        ' CVP
        ' 
        CVP.CurveSelectorVisible = False
        CVP.Dock = DockStyle.Top
        CVP.GraphTitle = "Combined Moment-Axial Load Envelope"
        CVP.Location = New Point(4, 4)
        CVP.Margin = New Padding(5)
        CVP.MinimumSize = New Size(400, 246)
        CVP.Name = "CVP"
        CVP.Size = New Size(1423, 729)
        CVP.SymbolSize = 5
        CVP.TabIndex = 2
        CVP.titleReadOnly = True
        CVP.XAxisTitle = "Moment"
        CVP.YAxisTitle = "Axial Load"
        ' 
        ' FRM_liningSections
        ' 
        AutoScaleDimensions = New SizeF(8F, 16F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        ClientSize = New Size(1591, 878)
        Controls.Add(Panel11)
        Controls.Add(TABCL_options)
        Controls.Add(GroupBox3)
        FormBorderStyle = FormBorderStyle.FixedDialog
        Margin = New Padding(4)
        MaximizeBox = False
        MinimizeBox = False
        Name = "FRM_liningSections"
        ShowIcon = False
        ShowInTaskbar = False
        Text = "Lining Sections"
        Panel11.ResumeLayout(False)
        GroupBox3.ResumeLayout(False)
        TabPageLattice.ResumeLayout(False)
        GroupBox2.ResumeLayout(False)
        GroupBox2.PerformLayout()
        GroupBox6.ResumeLayout(False)
        GroupBox1.ResumeLayout(False)
        CType(PCB_laticeTr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PCB_laticeRec, System.ComponentModel.ISupportInitialize).EndInit()
        GRB_SheetPiles1.ResumeLayout(False)
        GRB_SheetPiles1.PerformLayout()
        GroupBox4.ResumeLayout(False)
        GroupBox4.PerformLayout()
        Panel2.ResumeLayout(False)
        Panel2.PerformLayout()
        TabPageUserRein.ResumeLayout(False)
        TabPageGen.ResumeLayout(False)
        EfgGroupBox4.ResumeLayout(False)
        GRB_DRAW.ResumeLayout(False)
        CType(DrawWindow, System.ComponentModel.ISupportInitialize).EndInit()
        TABCL_sections.ResumeLayout(False)
        TabPage_ReinforcedConcrete.ResumeLayout(False)
        TabPage_ReinforcedConcrete.PerformLayout()
        GroupBox9.ResumeLayout(False)
        GroupBox9.PerformLayout()
        EfgGroupBox6.ResumeLayout(False)
        GRB_Conc2.ResumeLayout(False)
        PAN_RebarMAT.ResumeLayout(False)
        PAN_RebarMAT.PerformLayout()
        GroupBox7.ResumeLayout(False)
        EfgGroupBox8.ResumeLayout(False)
        EfgGroupBox8.PerformLayout()
        PNL_Rein_ShearProperties.ResumeLayout(False)
        PNL_Rein_ShearProperties.PerformLayout()
        GroupBox11.ResumeLayout(False)
        GroupBox11.PerformLayout()
        PAN_SPACING.ResumeLayout(False)
        PAN_SPACING.PerformLayout()
        GroupBox5.ResumeLayout(False)
        GroupBox5.PerformLayout()
        GroupBox10.ResumeLayout(False)
        GroupBox10.PerformLayout()
        GroupBox13.ResumeLayout(False)
        GroupBox13.PerformLayout()
        GRP_sprayin.ResumeLayout(False)
        GRP_sprayin.PerformLayout()
        TabPage3.ResumeLayout(False)
        GroupBox19.ResumeLayout(False)
        Panel1.ResumeLayout(False)
        Panel1.PerformLayout()
        GroupBox15.ResumeLayout(False)
        GroupBox15.PerformLayout()
        TabPage5.ResumeLayout(False)
        GroupBox14.ResumeLayout(False)
        GroupBox14.PerformLayout()
        TabPage1.ResumeLayout(False)
        GroupBox16.ResumeLayout(False)
        GroupBox16.PerformLayout()
        EfgGroupBox3.ResumeLayout(False)
        EfgGroupBox3.PerformLayout()
        EfgGroupBox2.ResumeLayout(False)
        CType(GAL_Linings.Popup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GAL_Linings, System.ComponentModel.ISupportInitialize).EndInit()
        TABCL_options.ResumeLayout(False)
        TabPageRib.ResumeLayout(False)
        GRB_Steel.ResumeLayout(False)
        GRB_Steel.PerformLayout()
        GroupBox8.ResumeLayout(False)
        GroupBox8.PerformLayout()
        GRB_Lagging.ResumeLayout(False)
        GRB_Lagging.PerformLayout()
        Panel3LAG.ResumeLayout(False)
        Panel3LAG.PerformLayout()
        GRB_UnbracedL.ResumeLayout(False)
        GRB_UnbracedL.PerformLayout()
        PAN_LU.ResumeLayout(False)
        PAN_LU.PerformLayout()
        GroupBox12.ResumeLayout(False)
        CType(PCBX_rib, System.ComponentModel.ISupportInitialize).EndInit()
        TabPage2.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

End Class
