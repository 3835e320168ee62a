Partial Class Tunnel_Wizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        GroupBox1 = New GroupBox()
        CBX_tunnelType = New ComboBox()
        GroupBox2 = New GroupBox()
        TAB_tunneltype = New TabControl()
        TabPage1 = New TabPage()
        GroupBox16 = New GroupBox()
        PictureBox2 = New PictureBox()
        GroupBox6 = New GroupBox()
        pic_tbm_side = New PictureBox()
        GroupBox5 = New GroupBox()
        LBL_L3 = New Label()
        TXT_tbm_zc = New TextBox()
        Label14 = New Label()
        LBL_L2 = New Label()
        TAB_tbm = New TabControl()
        TabPage4 = New TabPage()
        Label4 = New Label()
        TXT_TBM1_totalsoilloss = New TextBox()
        Label6 = New Label()
        TabPage5 = New TabPage()
        Label13 = New Label()
        CBX_TBM_TBMlining = New ComboBox()
        LBL_stress1 = New Label()
        TXT_pgrout = New TextBox()
        Label10 = New Label()
        Label7 = New Label()
        TXT_stage2soilloss = New TextBox()
        Label8 = New Label()
        txt_tbm_xc = New TextBox()
        Label3 = New Label()
        Label11 = New Label()
        CBX_TBM_constructionMethod = New ComboBox()
        Label5 = New Label()
        CBX_TBM_startingstage = New ComboBox()
        GroupBox4 = New GroupBox()
        BTN_TBM_EDITSECTION = New Button()
        LBL_L1 = New Label()
        TXT_TBM_radius = New TextBox()
        Label2 = New Label()
        Label1 = New Label()
        CBX_TBM_finallining = New ComboBox()
        TabPage2 = New TabPage()
        TAB_SEM_shape = New TabControl()
        TabPage8 = New TabPage()
        LBL_k5 = New Label()
        TXT_SEM_HS_Ki = New TextBox()
        Label63 = New Label()
        LBL_k4 = New Label()
        TXT_SEM_HS_Kb = New TextBox()
        Label20 = New Label()
        LBL_L13 = New Label()
        TXT_SEM_HS_Hb = New TextBox()
        Label21 = New Label()
        LBL_L12 = New Label()
        TXT_SEM_HS_Wb = New TextBox()
        Label34 = New Label()
        LBL_L11 = New Label()
        TXT_SEM_HS_H = New TextBox()
        Label38 = New Label()
        LBL_L10 = New Label()
        TXT_SEM_HS_W = New TextBox()
        Label41 = New Label()
        TabPage9 = New TabPage()
        DataGridView1 = New DataGridView()
        GroupBox15 = New GroupBox()
        GRB_rockbolt = New GroupBox()
        Label66 = New Label()
        TXT_SEM_Nrb = New TextBox()
        Label67 = New Label()
        LBL_L18 = New Label()
        TXT_SEM_Lrb = New TextBox()
        Label65 = New Label()
        LBL_L17 = New Label()
        TXT_SEM_Srb = New TextBox()
        Label19 = New Label()
        BTN_SEM_editRockboltSection = New Button()
        Label53 = New Label()
        LBL_L19 = New Label()
        CBX_SEM_rockboltsection = New ComboBox()
        Label52 = New Label()
        TXT_SEM_rockboltDepth = New TextBox()
        CHK_useRockbolts = New CheckBox()
        GroupBox14 = New GroupBox()
        GroupBox13 = New GroupBox()
        PCB_SEM_side = New PictureBox()
        GroupBox8 = New GroupBox()
        PCB_SEM_section = New PictureBox()
        GroupBox10 = New GroupBox()
        BTN_SEM_editLiningSection = New Button()
        Label9 = New Label()
        GroupBox9 = New GroupBox()
        TAB_SEM_constructiontype = New TabControl()
        TabPage10 = New TabPage()
        Label15 = New Label()
        Label50 = New Label()
        TXT_SEM_partialDeact = New TextBox()
        Label16 = New Label()
        CBX_SEM_SH_ExcSteps = New ComboBox()
        TAB_SEM_excsteps = New TabControl()
        TabPage6 = New TabPage()
        LBL_k1 = New Label()
        TXT_SEM_Seq_s_k1 = New TextBox()
        TXT_SEM_Seq_s_h1 = New TextBox()
        Label22 = New Label()
        LBL_L14 = New Label()
        Label17 = New Label()
        TabPage7 = New TabPage()
        LBL_K3 = New Label()
        TXT_SEM_Seq_d_k2 = New TextBox()
        TXT_SEM_Seq_d_h2 = New TextBox()
        TXT_SEM_Seq_d_k1 = New TextBox()
        TXT_SEM_Seq_d_h1 = New TextBox()
        Label47 = New Label()
        LBL_L16 = New Label()
        Label49 = New Label()
        LBL_K2 = New Label()
        Label27 = New Label()
        LBL_L15 = New Label()
        Label30 = New Label()
        TabPage13 = New TabPage()
        DataGridView2 = New DataGridView()
        hi = New DataGridViewTextBoxColumn()
        k = New DataGridViewTextBoxColumn()
        TabPage11 = New TabPage()
        TabPage12 = New TabPage()
        TabPage14 = New TabPage()
        CBX_SEM_liningsection = New ComboBox()
        Label44 = New Label()
        CBX_SEM_shape = New ComboBox()
        LBL_L9 = New Label()
        TXT_SEM_zo = New TextBox()
        Label12 = New Label()
        LBL_L8 = New Label()
        TXT_SEM_xo = New TextBox()
        Label23 = New Label()
        Label24 = New Label()
        CBX_SEM_constructiontype = New ComboBox()
        Label25 = New Label()
        CBX_SEM_startingstage = New ComboBox()
        TabPage3 = New TabPage()
        GroupBox17 = New GroupBox()
        PictureBox3 = New PictureBox()
        GroupBox7 = New GroupBox()
        PictureBox1 = New PictureBox()
        GroupBox11 = New GroupBox()
        LBL_stress3 = New Label()
        TXT_HDD_roamPress = New TextBox()
        Label39 = New Label()
        LBL_stress2 = New Label()
        TXT_HDD_pilotPre = New TextBox()
        Label37 = New Label()
        LBL_L7 = New Label()
        TXT_HDD_pilotRadius = New TextBox()
        Label35 = New Label()
        LBL_L6 = New Label()
        TXT_HDD_zc = New TextBox()
        Label32 = New Label()
        LBL_L5 = New Label()
        TXT_HDD_xc = New TextBox()
        Label42 = New Label()
        Label43 = New Label()
        CBX_HDD_startingstage = New ComboBox()
        GroupBox12 = New GroupBox()
        BTN_HDD_editsection = New Button()
        LBL_L4 = New Label()
        TXT_HDD_pipeRadius = New TextBox()
        Label45 = New Label()
        Label46 = New Label()
        CBX_HDD_pipesection = New ComboBox()
        TabPage15 = New TabPage()
        GroupBox18 = New GroupBox()
        PictureBox4 = New PictureBox()
        GroupBox19 = New GroupBox()
        PictureBox5 = New PictureBox()
        GroupBox20 = New GroupBox()
        Label26 = New Label()
        TextBox1 = New TextBox()
        Label28 = New Label()
        Label29 = New Label()
        TabControl1 = New TabControl()
        TabPage16 = New TabPage()
        Label31 = New Label()
        TextBox2 = New TextBox()
        Label33 = New Label()
        TabPage17 = New TabPage()
        Label36 = New Label()
        ComboBox1 = New ComboBox()
        Label40 = New Label()
        TextBox3 = New TextBox()
        Label48 = New Label()
        Label54 = New Label()
        TextBox4 = New TextBox()
        Label55 = New Label()
        TextBox5 = New TextBox()
        Label56 = New Label()
        Label57 = New Label()
        ComboBox2 = New ComboBox()
        Label58 = New Label()
        ComboBox3 = New ComboBox()
        GroupBox21 = New GroupBox()
        Label62 = New Label()
        ComboBox5 = New ComboBox()
        Button1 = New Button()
        Label59 = New Label()
        TextBox6 = New TextBox()
        Label60 = New Label()
        Label61 = New Label()
        ComboBox4 = New ComboBox()
        GroupBox3 = New GroupBox()
        BTNOk = New Button()
        BTNCancel = New Button()
        GroupBox1.SuspendLayout()
        GroupBox2.SuspendLayout()
        TAB_tunneltype.SuspendLayout()
        TabPage1.SuspendLayout()
        GroupBox16.SuspendLayout()
        CType(PictureBox2, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox6.SuspendLayout()
        CType(pic_tbm_side, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox5.SuspendLayout()
        TAB_tbm.SuspendLayout()
        TabPage4.SuspendLayout()
        TabPage5.SuspendLayout()
        GroupBox4.SuspendLayout()
        TabPage2.SuspendLayout()
        TAB_SEM_shape.SuspendLayout()
        TabPage8.SuspendLayout()
        TabPage9.SuspendLayout()
        CType(DataGridView1, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox15.SuspendLayout()
        GRB_rockbolt.SuspendLayout()
        GroupBox14.SuspendLayout()
        GroupBox13.SuspendLayout()
        CType(PCB_SEM_side, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox8.SuspendLayout()
        CType(PCB_SEM_section, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox10.SuspendLayout()
        GroupBox9.SuspendLayout()
        TAB_SEM_constructiontype.SuspendLayout()
        TabPage10.SuspendLayout()
        TAB_SEM_excsteps.SuspendLayout()
        TabPage6.SuspendLayout()
        TabPage7.SuspendLayout()
        TabPage13.SuspendLayout()
        CType(DataGridView2, ComponentModel.ISupportInitialize).BeginInit()
        TabPage3.SuspendLayout()
        GroupBox17.SuspendLayout()
        CType(PictureBox3, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox7.SuspendLayout()
        CType(PictureBox1, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox11.SuspendLayout()
        GroupBox12.SuspendLayout()
        TabPage15.SuspendLayout()
        GroupBox18.SuspendLayout()
        CType(PictureBox4, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox19.SuspendLayout()
        CType(PictureBox5, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox20.SuspendLayout()
        TabControl1.SuspendLayout()
        TabPage16.SuspendLayout()
        TabPage17.SuspendLayout()
        GroupBox21.SuspendLayout()
        GroupBox3.SuspendLayout()
        SuspendLayout()
        ' GroupBox1
        GroupBox1.Controls.Add(CBX_tunnelType)
        GroupBox1.Dock = DockStyle.Top
        GroupBox1.Location = New Point(0, 0)
        GroupBox1.Margin = New Padding(3, 2, 3, 2)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Padding = New Padding(3, 2, 3, 2)
        GroupBox1.Size = New Size(1924, 63)
        GroupBox1.TabIndex = 0
        GroupBox1.TabStop = False
        GroupBox1.Text = "Tunnel Type (excavation method)"
        ' CBX_tunnelType
        CBX_tunnelType.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_tunnelType.FormattingEnabled = True
        CBX_tunnelType.Items.AddRange(New Object() {"Tunnel boring machine (TBM) excavated tunnel", "Sequential Excavation Method (SEM) excavated tunnel", "Horizontal directional drilling pipe installation"})
        CBX_tunnelType.Location = New Point(12, 21)
        CBX_tunnelType.Margin = New Padding(3, 2, 3, 2)
        CBX_tunnelType.Name = "CBX_tunnelType"
        CBX_tunnelType.Size = New Size(395, 24)
        CBX_tunnelType.TabIndex = 56
        ' GroupBox2
        GroupBox2.Controls.Add(TAB_tunneltype)
        GroupBox2.Dock = DockStyle.Fill
        GroupBox2.Location = New Point(0, 63)
        GroupBox2.Margin = New Padding(3, 2, 3, 2)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Padding = New Padding(3, 2, 3, 2)
        GroupBox2.Size = New Size(1924, 723)
        GroupBox2.TabIndex = 1
        GroupBox2.TabStop = False
        GroupBox2.Text = "Tunnel properties"
        ' TAB_tunneltype
        TAB_tunneltype.Controls.Add(TabPage1)
        TAB_tunneltype.Controls.Add(TabPage2)
        TAB_tunneltype.Controls.Add(TabPage3)
        TAB_tunneltype.Controls.Add(TabPage15)
        TAB_tunneltype.Dock = DockStyle.Fill
        TAB_tunneltype.Location = New Point(3, 17)
        TAB_tunneltype.Margin = New Padding(3, 2, 3, 2)
        TAB_tunneltype.Name = "TAB_tunneltype"
        TAB_tunneltype.SelectedIndex = 0
        TAB_tunneltype.Size = New Size(1918, 704)
        TAB_tunneltype.TabIndex = 0
        ' TabPage1
        TabPage1.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage1.Controls.Add(GroupBox16)
        TabPage1.Controls.Add(GroupBox6)
        TabPage1.Controls.Add(GroupBox5)
        TabPage1.Controls.Add(GroupBox4)
        TabPage1.Location = New Point(4, 25)
        TabPage1.Margin = New Padding(3, 2, 3, 2)
        TabPage1.Name = "TabPage1"
        TabPage1.Padding = New Padding(3, 2, 3, 2)
        TabPage1.Size = New Size(1910, 675)
        TabPage1.TabIndex = 0
        TabPage1.Text = "TBM"
        ' GroupBox16
        GroupBox16.Controls.Add(PictureBox2)
        GroupBox16.Dock = DockStyle.Fill
        GroupBox16.Location = New Point(502, 100)
        GroupBox16.Margin = New Padding(3, 2, 3, 2)
        GroupBox16.Name = "GroupBox16"
        GroupBox16.Padding = New Padding(3, 2, 3, 2)
        GroupBox16.Size = New Size(302, 573)
        GroupBox16.TabIndex = 3
        GroupBox16.TabStop = False
        GroupBox16.Text = "Section View"
        ' PictureBox2
        PictureBox2.BackColor = Color.FromArgb(CByte(192), CByte(192), CByte(255))
        PictureBox2.BorderStyle = BorderStyle.FixedSingle
        PictureBox2.Dock = DockStyle.Fill
        PictureBox2.Image = My.Resources.Resources.TBMsection2
        PictureBox2.Location = New Point(3, 17)
        PictureBox2.Margin = New Padding(3, 2, 3, 2)
        PictureBox2.Name = "PictureBox2"
        PictureBox2.Size = New Size(296, 554)
        PictureBox2.SizeMode = PictureBoxSizeMode.Zoom
        PictureBox2.TabIndex = 0
        PictureBox2.TabStop = False
        ' GroupBox6
        GroupBox6.Controls.Add(pic_tbm_side)
        GroupBox6.Dock = DockStyle.Right
        GroupBox6.Location = New Point(804, 100)
        GroupBox6.Margin = New Padding(3, 2, 3, 2)
        GroupBox6.Name = "GroupBox6"
        GroupBox6.Padding = New Padding(3, 2, 3, 2)
        GroupBox6.Size = New Size(1103, 573)
        GroupBox6.TabIndex = 2
        GroupBox6.TabStop = False
        GroupBox6.Text = "Side View"
        ' pic_tbm_side
        pic_tbm_side.BackColor = Color.FromArgb(CByte(192), CByte(192), CByte(255))
        pic_tbm_side.BorderStyle = BorderStyle.FixedSingle
        pic_tbm_side.Dock = DockStyle.Fill
        pic_tbm_side.Image = My.Resources.Resources.TBMtunnelwiz2
        pic_tbm_side.Location = New Point(3, 17)
        pic_tbm_side.Margin = New Padding(3, 2, 3, 2)
        pic_tbm_side.Name = "pic_tbm_side"
        pic_tbm_side.Size = New Size(1097, 554)
        pic_tbm_side.SizeMode = PictureBoxSizeMode.Zoom
        pic_tbm_side.TabIndex = 0
        pic_tbm_side.TabStop = False
        ' GroupBox5
        GroupBox5.Controls.Add(LBL_L3)
        GroupBox5.Controls.Add(TXT_tbm_zc)
        GroupBox5.Controls.Add(Label14)
        GroupBox5.Controls.Add(LBL_L2)
        GroupBox5.Controls.Add(TAB_tbm)
        GroupBox5.Controls.Add(txt_tbm_xc)
        GroupBox5.Controls.Add(Label3)
        GroupBox5.Controls.Add(Label11)
        GroupBox5.Controls.Add(CBX_TBM_constructionMethod)
        GroupBox5.Controls.Add(Label5)
        GroupBox5.Controls.Add(CBX_TBM_startingstage)
        GroupBox5.Dock = DockStyle.Left
        GroupBox5.Location = New Point(3, 100)
        GroupBox5.Margin = New Padding(3, 2, 3, 2)
        GroupBox5.Name = "GroupBox5"
        GroupBox5.Padding = New Padding(3, 2, 3, 2)
        GroupBox5.Size = New Size(499, 573)
        GroupBox5.TabIndex = 1
        GroupBox5.TabStop = False
        GroupBox5.Text = "Construction Properties"
        ' LBL_L3
        LBL_L3.AutoSize = True
        LBL_L3.Location = New Point(155, 68)
        LBL_L3.Name = "LBL_L3"
        LBL_L3.Size = New Size(19, 17)
        LBL_L3.TabIndex = 69
        LBL_L3.Text = "m"
        ' TXT_tbm_zc
        TXT_tbm_zc.Location = New Point(48, 65)
        TXT_tbm_zc.Margin = New Padding(3, 2, 3, 2)
        TXT_tbm_zc.Name = "TXT_tbm_zc"
        TXT_tbm_zc.Size = New Size(100, 22)
        TXT_tbm_zc.TabIndex = 68
        ' Label14
        Label14.AutoSize = True
        Label14.Location = New Point(15, 69)
        Label14.Name = "Label14"
        Label14.Size = New Size(26, 17)
        Label14.TabIndex = 67
        Label14.Text = "zc:"
        ' LBL_L2
        LBL_L2.AutoSize = True
        LBL_L2.Location = New Point(155, 32)
        LBL_L2.Name = "LBL_L2"
        LBL_L2.Size = New Size(19, 17)
        LBL_L2.TabIndex = 66
        LBL_L2.Text = "m"
        ' TAB_tbm
        TAB_tbm.Controls.Add(TabPage4)
        TAB_tbm.Controls.Add(TabPage5)
        TAB_tbm.Dock = DockStyle.Bottom
        TAB_tbm.Location = New Point(3, 343)
        TAB_tbm.Margin = New Padding(3, 2, 3, 2)
        TAB_tbm.Name = "TAB_tbm"
        TAB_tbm.SelectedIndex = 0
        TAB_tbm.Size = New Size(493, 228)
        TAB_tbm.TabIndex = 61
        ' TabPage4
        TabPage4.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage4.Controls.Add(Label4)
        TabPage4.Controls.Add(TXT_TBM1_totalsoilloss)
        TabPage4.Controls.Add(Label6)
        TabPage4.Location = New Point(4, 25)
        TabPage4.Margin = New Padding(3, 2, 3, 2)
        TabPage4.Name = "TabPage4"
        TabPage4.Padding = New Padding(3, 2, 3, 2)
        TabPage4.Size = New Size(485, 199)
        TabPage4.TabIndex = 0
        TabPage4.Text = "TabPage4"
        ' Label4
        Label4.AutoSize = True
        Label4.Location = New Point(216, 18)
        Label4.Name = "Label4"
        Label4.Size = New Size(20, 17)
        Label4.TabIndex = 65
        Label4.Text = "%"
        ' TXT_TBM1_totalsoilloss
        TXT_TBM1_totalsoilloss.Location = New Point(109, 16)
        TXT_TBM1_totalsoilloss.Margin = New Padding(3, 2, 3, 2)
        TXT_TBM1_totalsoilloss.Name = "TXT_TBM1_totalsoilloss"
        TXT_TBM1_totalsoilloss.Size = New Size(100, 22)
        TXT_TBM1_totalsoilloss.TabIndex = 64
        ' Label6
        Label6.AutoSize = True
        Label6.Location = New Point(7, 18)
        Label6.Name = "Label6"
        Label6.Size = New Size(100, 17)
        Label6.TabIndex = 63
        Label6.Text = "Total Soil loss:"
        ' TabPage5
        TabPage5.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage5.Controls.Add(Label13)
        TabPage5.Controls.Add(CBX_TBM_TBMlining)
        TabPage5.Controls.Add(LBL_stress1)
        TabPage5.Controls.Add(TXT_pgrout)
        TabPage5.Controls.Add(Label10)
        TabPage5.Controls.Add(Label7)
        TabPage5.Controls.Add(TXT_stage2soilloss)
        TabPage5.Controls.Add(Label8)
        TabPage5.Location = New Point(4, 25)
        TabPage5.Margin = New Padding(3, 2, 3, 2)
        TabPage5.Name = "TabPage5"
        TabPage5.Padding = New Padding(3, 2, 3, 2)
        TabPage5.Size = New Size(485, 199)
        TabPage5.TabIndex = 1
        TabPage5.Text = "TabPage5"
        ' Label13
        Label13.AutoSize = True
        Label13.Location = New Point(21, 25)
        Label13.Name = "Label13"
        Label13.Size = New Size(92, 17)
        Label13.TabIndex = 76
        Label13.Text = "TBM Section:"
        ' CBX_TBM_TBMlining
        CBX_TBM_TBMlining.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_TBM_TBMlining.FormattingEnabled = True
        CBX_TBM_TBMlining.Location = New Point(163, 21)
        CBX_TBM_TBMlining.Margin = New Padding(3, 2, 3, 2)
        CBX_TBM_TBMlining.Name = "CBX_TBM_TBMlining"
        CBX_TBM_TBMlining.Size = New Size(288, 24)
        CBX_TBM_TBMlining.TabIndex = 75
        ' LBL_stress1
        LBL_stress1.AutoSize = True
        LBL_stress1.Location = New Point(301, 103)
        LBL_stress1.Name = "LBL_stress1"
        LBL_stress1.Size = New Size(33, 17)
        LBL_stress1.TabIndex = 71
        LBL_stress1.Text = "Kpa"
        ' TXT_pgrout
        TXT_pgrout.Location = New Point(195, 101)
        TXT_pgrout.Margin = New Padding(3, 2, 3, 2)
        TXT_pgrout.Name = "TXT_pgrout"
        TXT_pgrout.Size = New Size(100, 22)
        TXT_pgrout.TabIndex = 70
        ' Label10
        Label10.AutoSize = True
        Label10.Location = New Point(21, 106)
        Label10.Name = "Label10"
        Label10.Size = New Size(170, 17)
        Label10.TabIndex = 69
        Label10.Text = "Pgrout grouting pressure:"
        ' Label7
        Label7.AutoSize = True
        Label7.Location = New Point(301, 66)
        Label7.Name = "Label7"
        Label7.Size = New Size(20, 17)
        Label7.TabIndex = 68
        Label7.Text = "%"
        ' TXT_stage2soilloss
        TXT_stage2soilloss.Location = New Point(195, 63)
        TXT_stage2soilloss.Margin = New Padding(3, 2, 3, 2)
        TXT_stage2soilloss.Name = "TXT_stage2soilloss"
        TXT_stage2soilloss.Size = New Size(100, 22)
        TXT_stage2soilloss.TabIndex = 67
        ' Label8
        Label8.AutoSize = True
        Label8.Location = New Point(21, 68)
        Label8.Name = "Label8"
        Label8.Size = New Size(124, 17)
        Label8.TabIndex = 66
        Label8.Text = "stage i+1 soil loss:"
        ' txt_tbm_xc
        txt_tbm_xc.Location = New Point(48, 30)
        txt_tbm_xc.Margin = New Padding(3, 2, 3, 2)
        txt_tbm_xc.Name = "txt_tbm_xc"
        txt_tbm_xc.Size = New Size(100, 22)
        txt_tbm_xc.TabIndex = 65
        ' Label3
        Label3.AutoSize = True
        Label3.Location = New Point(15, 150)
        Label3.Name = "Label3"
        Label3.Size = New Size(136, 17)
        Label3.TabIndex = 60
        Label3.Text = "staged construction:"
        ' Label11
        Label11.AutoSize = True
        Label11.Location = New Point(15, 31)
        Label11.Name = "Label11"
        Label11.Size = New Size(25, 17)
        Label11.TabIndex = 64
        Label11.Text = "xc:"
        ' CBX_TBM_constructionMethod
        CBX_TBM_constructionMethod.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_TBM_constructionMethod.FormattingEnabled = True
        CBX_TBM_constructionMethod.Items.AddRange(New Object() {"2 stage construction (total soil loss, lining installation)", "4 stage construction (TBM,initial soil loss,grouting pressure, lining installation)"})
        CBX_TBM_constructionMethod.Location = New Point(155, 146)
        CBX_TBM_constructionMethod.Margin = New Padding(3, 2, 3, 2)
        CBX_TBM_constructionMethod.Name = "CBX_TBM_constructionMethod"
        CBX_TBM_constructionMethod.Size = New Size(317, 24)
        CBX_TBM_constructionMethod.TabIndex = 59
        ' Label5
        Label5.AutoSize = True
        Label5.Location = New Point(15, 111)
        Label5.Name = "Label5"
        Label5.Size = New Size(111, 17)
        Label5.TabIndex = 58
        Label5.Text = "Starting stage i :"
        ' CBX_TBM_startingstage
        CBX_TBM_startingstage.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_TBM_startingstage.FormattingEnabled = True
        CBX_TBM_startingstage.Location = New Point(155, 108)
        CBX_TBM_startingstage.Margin = New Padding(3, 2, 3, 2)
        CBX_TBM_startingstage.Name = "CBX_TBM_startingstage"
        CBX_TBM_startingstage.Size = New Size(317, 24)
        CBX_TBM_startingstage.TabIndex = 57
        ' GroupBox4
        GroupBox4.Controls.Add(BTN_TBM_EDITSECTION)
        GroupBox4.Controls.Add(LBL_L1)
        GroupBox4.Controls.Add(TXT_TBM_radius)
        GroupBox4.Controls.Add(Label2)
        GroupBox4.Controls.Add(Label1)
        GroupBox4.Controls.Add(CBX_TBM_finallining)
        GroupBox4.Dock = DockStyle.Top
        GroupBox4.Location = New Point(3, 2)
        GroupBox4.Margin = New Padding(3, 2, 3, 2)
        GroupBox4.Name = "GroupBox4"
        GroupBox4.Padding = New Padding(3, 2, 3, 2)
        GroupBox4.Size = New Size(1904, 98)
        GroupBox4.TabIndex = 0
        GroupBox4.TabStop = False
        GroupBox4.Text = "Final Lining properties"
        ' BTN_TBM_EDITSECTION
        BTN_TBM_EDITSECTION.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        BTN_TBM_EDITSECTION.Location = New Point(532, 25)
        BTN_TBM_EDITSECTION.Margin = New Padding(4)
        BTN_TBM_EDITSECTION.Name = "BTN_TBM_EDITSECTION"
        BTN_TBM_EDITSECTION.Size = New Size(133, 26)
        BTN_TBM_EDITSECTION.TabIndex = 63
        BTN_TBM_EDITSECTION.Text = "Edit sections"
        BTN_TBM_EDITSECTION.UseVisualStyleBackColor = False
        ' LBL_L1
        LBL_L1.AutoSize = True
        LBL_L1.Location = New Point(244, 64)
        LBL_L1.Name = "LBL_L1"
        LBL_L1.Size = New Size(19, 17)
        LBL_L1.TabIndex = 62
        LBL_L1.Text = "m"
        ' TXT_TBM_radius
        TXT_TBM_radius.Location = New Point(137, 62)
        TXT_TBM_radius.Margin = New Padding(3, 2, 3, 2)
        TXT_TBM_radius.Name = "TXT_TBM_radius"
        TXT_TBM_radius.Size = New Size(100, 22)
        TXT_TBM_radius.TabIndex = 61
        ' Label2
        Label2.AutoSize = True
        Label2.Location = New Point(15, 64)
        Label2.Name = "Label2"
        Label2.Size = New Size(120, 17)
        Label2.TabIndex = 60
        Label2.Text = "Lining Radius RL:"
        ' Label1
        Label1.AutoSize = True
        Label1.Location = New Point(15, 27)
        Label1.Name = "Label1"
        Label1.Size = New Size(131, 17)
        Label1.TabIndex = 58
        Label1.Text = "Final Lining Section"
        ' CBX_TBM_finallining
        CBX_TBM_finallining.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_TBM_finallining.FormattingEnabled = True
        CBX_TBM_finallining.Location = New Point(155, 25)
        CBX_TBM_finallining.Margin = New Padding(3, 2, 3, 2)
        CBX_TBM_finallining.Name = "CBX_TBM_finallining"
        CBX_TBM_finallining.Size = New Size(357, 24)
        CBX_TBM_finallining.TabIndex = 57
        ' TabPage2
        TabPage2.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage2.Controls.Add(TAB_SEM_shape)
        TabPage2.Controls.Add(GroupBox15)
        TabPage2.Controls.Add(GroupBox14)
        TabPage2.Controls.Add(GroupBox10)
        TabPage2.Location = New Point(4, 25)
        TabPage2.Margin = New Padding(3, 2, 3, 2)
        TabPage2.Name = "TabPage2"
        TabPage2.Padding = New Padding(3, 2, 3, 2)
        TabPage2.Size = New Size(1910, 675)
        TabPage2.TabIndex = 1
        TabPage2.Text = "SEM"
        ' TAB_SEM_shape
        TAB_SEM_shape.Controls.Add(TabPage8)
        TAB_SEM_shape.Controls.Add(TabPage9)
        TAB_SEM_shape.Location = New Point(441, 5)
        TAB_SEM_shape.Margin = New Padding(3, 2, 3, 2)
        TAB_SEM_shape.Name = "TAB_SEM_shape"
        TAB_SEM_shape.SelectedIndex = 0
        TAB_SEM_shape.Size = New Size(427, 167)
        TAB_SEM_shape.TabIndex = 72
        ' TabPage8
        TabPage8.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage8.Controls.Add(LBL_k5)
        TabPage8.Controls.Add(TXT_SEM_HS_Ki)
        TabPage8.Controls.Add(Label63)
        TabPage8.Controls.Add(LBL_k4)
        TabPage8.Controls.Add(TXT_SEM_HS_Kb)
        TabPage8.Controls.Add(Label20)
        TabPage8.Controls.Add(LBL_L13)
        TabPage8.Controls.Add(TXT_SEM_HS_Hb)
        TabPage8.Controls.Add(Label21)
        TabPage8.Controls.Add(LBL_L12)
        TabPage8.Controls.Add(TXT_SEM_HS_Wb)
        TabPage8.Controls.Add(Label34)
        TabPage8.Controls.Add(LBL_L11)
        TabPage8.Controls.Add(TXT_SEM_HS_H)
        TabPage8.Controls.Add(Label38)
        TabPage8.Controls.Add(LBL_L10)
        TabPage8.Controls.Add(TXT_SEM_HS_W)
        TabPage8.Controls.Add(Label41)
        TabPage8.Location = New Point(4, 25)
        TabPage8.Margin = New Padding(3, 2, 3, 2)
        TabPage8.Name = "TabPage8"
        TabPage8.Padding = New Padding(3, 2, 3, 2)
        TabPage8.Size = New Size(419, 138)
        TabPage8.TabIndex = 0
        TabPage8.Text = "HorseShoe"
        ' LBL_k5
        LBL_k5.AutoSize = True
        LBL_k5.Location = New Point(171, 111)
        LBL_k5.Name = "LBL_k5"
        LBL_k5.Size = New Size(19, 17)
        LBL_k5.TabIndex = 96
        LBL_k5.Text = "m"
        ' TXT_SEM_HS_Ki
        TXT_SEM_HS_Ki.Location = New Point(63, 106)
        TXT_SEM_HS_Ki.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_HS_Ki.Name = "TXT_SEM_HS_Ki"
        TXT_SEM_HS_Ki.Size = New Size(100, 22)
        TXT_SEM_HS_Ki.TabIndex = 95
        ' Label63
        Label63.AutoSize = True
        Label63.Location = New Point(20, 110)
        Label63.Name = "Label63"
        Label63.Size = New Size(37, 17)
        Label63.TabIndex = 94
        Label63.Text = "1/Ri:"
        ' LBL_k4
        LBL_k4.AutoSize = True
        LBL_k4.Location = New Point(171, 79)
        LBL_k4.Name = "LBL_k4"
        LBL_k4.Size = New Size(19, 17)
        LBL_k4.TabIndex = 93
        LBL_k4.Text = "m"
        ' TXT_SEM_HS_Kb
        TXT_SEM_HS_Kb.Location = New Point(63, 76)
        TXT_SEM_HS_Kb.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_HS_Kb.Name = "TXT_SEM_HS_Kb"
        TXT_SEM_HS_Kb.Size = New Size(100, 22)
        TXT_SEM_HS_Kb.TabIndex = 92
        ' Label20
        Label20.AutoSize = True
        Label20.Location = New Point(20, 80)
        Label20.Name = "Label20"
        Label20.Size = New Size(42, 17)
        Label20.TabIndex = 91
        Label20.Text = "1/Rb:"
        ' LBL_L13
        LBL_L13.AutoSize = True
        LBL_L13.Location = New Point(356, 48)
        LBL_L13.Name = "LBL_L13"
        LBL_L13.Size = New Size(19, 17)
        LBL_L13.TabIndex = 90
        LBL_L13.Text = "m"
        ' TXT_SEM_HS_Hb
        TXT_SEM_HS_Hb.Location = New Point(248, 46)
        TXT_SEM_HS_Hb.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_HS_Hb.Name = "TXT_SEM_HS_Hb"
        TXT_SEM_HS_Hb.Size = New Size(100, 22)
        TXT_SEM_HS_Hb.TabIndex = 89
        ' Label21
        Label21.AutoSize = True
        Label21.Location = New Point(216, 46)
        Label21.Name = "Label21"
        Label21.Size = New Size(30, 17)
        Label21.TabIndex = 88
        Label21.Text = "Hb:"
        ' LBL_L12
        LBL_L12.AutoSize = True
        LBL_L12.Location = New Point(355, 14)
        LBL_L12.Name = "LBL_L12"
        LBL_L12.Size = New Size(19, 17)
        LBL_L12.TabIndex = 87
        LBL_L12.Text = "m"
        ' TXT_SEM_HS_Wb
        TXT_SEM_HS_Wb.Location = New Point(248, 11)
        TXT_SEM_HS_Wb.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_HS_Wb.Name = "TXT_SEM_HS_Wb"
        TXT_SEM_HS_Wb.Size = New Size(100, 22)
        TXT_SEM_HS_Wb.TabIndex = 86
        ' Label34
        Label34.AutoSize = True
        Label34.Location = New Point(216, 12)
        Label34.Name = "Label34"
        Label34.Size = New Size(33, 17)
        Label34.TabIndex = 85
        Label34.Text = "Wb:"
        ' LBL_L11
        LBL_L11.AutoSize = True
        LBL_L11.Location = New Point(169, 48)
        LBL_L11.Name = "LBL_L11"
        LBL_L11.Size = New Size(19, 17)
        LBL_L11.TabIndex = 84
        LBL_L11.Text = "m"
        ' TXT_SEM_HS_H
        TXT_SEM_HS_H.Location = New Point(63, 46)
        TXT_SEM_HS_H.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_HS_H.Name = "TXT_SEM_HS_H"
        TXT_SEM_HS_H.Size = New Size(100, 22)
        TXT_SEM_HS_H.TabIndex = 83
        ' Label38
        Label38.AutoSize = True
        Label38.Location = New Point(32, 47)
        Label38.Name = "Label38"
        Label38.Size = New Size(29, 17)
        Label38.TabIndex = 82
        Label38.Text = "Hc:"
        ' LBL_L10
        LBL_L10.AutoSize = True
        LBL_L10.Location = New Point(169, 12)
        LBL_L10.Name = "LBL_L10"
        LBL_L10.Size = New Size(19, 17)
        LBL_L10.TabIndex = 81
        LBL_L10.Text = "m"
        ' TXT_SEM_HS_W
        TXT_SEM_HS_W.Location = New Point(63, 7)
        TXT_SEM_HS_W.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_HS_W.Name = "TXT_SEM_HS_W"
        TXT_SEM_HS_W.Size = New Size(100, 22)
        TXT_SEM_HS_W.TabIndex = 80
        ' Label41
        Label41.AutoSize = True
        Label41.Location = New Point(28, 14)
        Label41.Name = "Label41"
        Label41.Size = New Size(25, 17)
        Label41.TabIndex = 79
        Label41.Text = "W:"
        ' TabPage9
        TabPage9.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage9.Controls.Add(DataGridView1)
        TabPage9.Location = New Point(4, 25)
        TabPage9.Margin = New Padding(3, 2, 3, 2)
        TabPage9.Name = "TabPage9"
        TabPage9.Padding = New Padding(3, 2, 3, 2)
        TabPage9.Size = New Size(419, 138)
        TabPage9.TabIndex = 1
        TabPage9.Text = "UserDefined"
        ' DataGridView1
        DataGridView1.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridView1.Dock = DockStyle.Fill
        DataGridView1.Location = New Point(3, 2)
        DataGridView1.Margin = New Padding(4)
        DataGridView1.Name = "DataGridView1"
        DataGridView1.RowHeadersWidth = 51
        DataGridView1.Size = New Size(413, 134)
        DataGridView1.TabIndex = 0
        ' GroupBox15
        GroupBox15.Controls.Add(GRB_rockbolt)
        GroupBox15.Controls.Add(CHK_useRockbolts)
        GroupBox15.Dock = DockStyle.Top
        GroupBox15.Location = New Point(435, 2)
        GroupBox15.Margin = New Padding(4)
        GroupBox15.Name = "GroupBox15"
        GroupBox15.Padding = New Padding(4)
        GroupBox15.Size = New Size(1472, 180)
        GroupBox15.TabIndex = 10
        GroupBox15.TabStop = False
        GroupBox15.Text = "GroupBox15"
        ' GRB_rockbolt
        GRB_rockbolt.Controls.Add(Label66)
        GRB_rockbolt.Controls.Add(TXT_SEM_Nrb)
        GRB_rockbolt.Controls.Add(Label67)
        GRB_rockbolt.Controls.Add(LBL_L18)
        GRB_rockbolt.Controls.Add(TXT_SEM_Lrb)
        GRB_rockbolt.Controls.Add(Label65)
        GRB_rockbolt.Controls.Add(LBL_L17)
        GRB_rockbolt.Controls.Add(TXT_SEM_Srb)
        GRB_rockbolt.Controls.Add(Label19)
        GRB_rockbolt.Controls.Add(BTN_SEM_editRockboltSection)
        GRB_rockbolt.Controls.Add(Label53)
        GRB_rockbolt.Controls.Add(LBL_L19)
        GRB_rockbolt.Controls.Add(CBX_SEM_rockboltsection)
        GRB_rockbolt.Controls.Add(Label52)
        GRB_rockbolt.Controls.Add(TXT_SEM_rockboltDepth)
        GRB_rockbolt.Enabled = False
        GRB_rockbolt.Location = New Point(440, 70)
        GRB_rockbolt.Margin = New Padding(4)
        GRB_rockbolt.Name = "GRB_rockbolt"
        GRB_rockbolt.Padding = New Padding(4)
        GRB_rockbolt.Size = New Size(615, 100)
        GRB_rockbolt.TabIndex = 74
        GRB_rockbolt.TabStop = False
        GRB_rockbolt.Text = "Rock bolts"
        ' Label66
        Label66.AutoSize = True
        Label66.Location = New Point(553, 26)
        Label66.Name = "Label66"
        Label66.Size = New Size(0, 17)
        Label66.TabIndex = 99
        ' TXT_SEM_Nrb
        TXT_SEM_Nrb.Location = New Point(445, 22)
        TXT_SEM_Nrb.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_Nrb.Name = "TXT_SEM_Nrb"
        TXT_SEM_Nrb.Size = New Size(44, 22)
        TXT_SEM_Nrb.TabIndex = 98
        ' Label67
        Label67.AutoSize = True
        Label67.Location = New Point(413, 27)
        Label67.Name = "Label67"
        Label67.Size = New Size(22, 17)
        Label67.TabIndex = 97
        Label67.Text = "N:"
        ' LBL_L18
        LBL_L18.AutoSize = True
        LBL_L18.Location = New Point(497, 58)
        LBL_L18.Name = "LBL_L18"
        LBL_L18.Size = New Size(19, 17)
        LBL_L18.TabIndex = 96
        LBL_L18.Text = "m"
        ' TXT_SEM_Lrb
        TXT_SEM_Lrb.Location = New Point(389, 55)
        TXT_SEM_Lrb.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_Lrb.Name = "TXT_SEM_Lrb"
        TXT_SEM_Lrb.Size = New Size(100, 22)
        TXT_SEM_Lrb.TabIndex = 95
        ' Label65
        Label65.AutoSize = True
        Label65.Location = New Point(357, 59)
        Label65.Name = "Label65"
        Label65.Size = New Size(33, 17)
        Label65.TabIndex = 94
        Label65.Text = "Lrb:"
        ' LBL_L17
        LBL_L17.AutoSize = True
        LBL_L17.Location = New Point(325, 58)
        LBL_L17.Name = "LBL_L17"
        LBL_L17.Size = New Size(19, 17)
        LBL_L17.TabIndex = 93
        LBL_L17.Text = "m"
        ' TXT_SEM_Srb
        TXT_SEM_Srb.Location = New Point(217, 55)
        TXT_SEM_Srb.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_Srb.Name = "TXT_SEM_Srb"
        TXT_SEM_Srb.Size = New Size(100, 22)
        TXT_SEM_Srb.TabIndex = 92
        ' Label19
        Label19.AutoSize = True
        Label19.Location = New Point(185, 59)
        Label19.Name = "Label19"
        Label19.Size = New Size(34, 17)
        Label19.TabIndex = 91
        Label19.Text = "Srb:"
        ' BTN_SEM_editRockboltSection
        BTN_SEM_editRockboltSection.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        BTN_SEM_editRockboltSection.Location = New Point(285, 22)
        BTN_SEM_editRockboltSection.Margin = New Padding(4)
        BTN_SEM_editRockboltSection.Name = "BTN_SEM_editRockboltSection"
        BTN_SEM_editRockboltSection.Size = New Size(116, 26)
        BTN_SEM_editRockboltSection.TabIndex = 73
        BTN_SEM_editRockboltSection.Text = "Edit sections"
        BTN_SEM_editRockboltSection.UseVisualStyleBackColor = False
        ' Label53
        Label53.AutoSize = True
        Label53.Location = New Point(12, 26)
        Label53.Name = "Label53"
        Label53.Size = New Size(116, 17)
        Label53.TabIndex = 72
        Label53.Text = "Rockbolt section:"
        ' LBL_L19
        LBL_L19.AutoSize = True
        LBL_L19.Location = New Point(153, 59)
        LBL_L19.Name = "LBL_L19"
        LBL_L19.Size = New Size(18, 17)
        LBL_L19.TabIndex = 69
        LBL_L19.Text = "° "
        ' CBX_SEM_rockboltsection
        CBX_SEM_rockboltsection.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_SEM_rockboltsection.FormattingEnabled = True
        CBX_SEM_rockboltsection.Items.AddRange(New Object() {"Horse Show Tunnel", "Ellipsoidal"})
        CBX_SEM_rockboltsection.Location = New Point(152, 22)
        CBX_SEM_rockboltsection.Margin = New Padding(3, 2, 3, 2)
        CBX_SEM_rockboltsection.Name = "CBX_SEM_rockboltsection"
        CBX_SEM_rockboltsection.Size = New Size(108, 24)
        CBX_SEM_rockboltsection.TabIndex = 71
        ' Label52
        Label52.AutoSize = True
        Label52.Location = New Point(17, 58)
        Label52.Name = "Label52"
        Label52.Size = New Size(35, 17)
        Label52.TabIndex = 67
        Label52.Text = "Hrb:"
        ' TXT_SEM_rockboltDepth
        TXT_SEM_rockboltDepth.Location = New Point(59, 54)
        TXT_SEM_rockboltDepth.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_rockboltDepth.Name = "TXT_SEM_rockboltDepth"
        TXT_SEM_rockboltDepth.Size = New Size(88, 22)
        TXT_SEM_rockboltDepth.TabIndex = 68
        ' CHK_useRockbolts
        CHK_useRockbolts.AutoSize = True
        CHK_useRockbolts.Location = New Point(445, 33)
        CHK_useRockbolts.Margin = New Padding(4)
        CHK_useRockbolts.Name = "CHK_useRockbolts"
        CHK_useRockbolts.Size = New Size(136, 21)
        CHK_useRockbolts.TabIndex = 0
        CHK_useRockbolts.Text = "Include rockbolts"
        CHK_useRockbolts.UseVisualStyleBackColor = True
        ' GroupBox14
        GroupBox14.Controls.Add(GroupBox13)
        GroupBox14.Controls.Add(GroupBox8)
        GroupBox14.Dock = DockStyle.Bottom
        GroupBox14.Location = New Point(435, 194)
        GroupBox14.Margin = New Padding(4)
        GroupBox14.Name = "GroupBox14"
        GroupBox14.Padding = New Padding(4)
        GroupBox14.Size = New Size(1472, 479)
        GroupBox14.TabIndex = 9
        GroupBox14.TabStop = False
        ' GroupBox13
        GroupBox13.Controls.Add(PCB_SEM_side)
        GroupBox13.Dock = DockStyle.Fill
        GroupBox13.Location = New Point(557, 19)
        GroupBox13.Margin = New Padding(3, 2, 3, 2)
        GroupBox13.Name = "GroupBox13"
        GroupBox13.Padding = New Padding(3, 2, 3, 2)
        GroupBox13.Size = New Size(911, 456)
        GroupBox13.TabIndex = 8
        GroupBox13.TabStop = False
        GroupBox13.Text = "Section View"
        ' PCB_SEM_side
        PCB_SEM_side.BackColor = Color.FromArgb(CByte(192), CByte(192), CByte(255))
        PCB_SEM_side.BorderStyle = BorderStyle.FixedSingle
        PCB_SEM_side.Dock = DockStyle.Fill
        PCB_SEM_side.Location = New Point(3, 17)
        PCB_SEM_side.Margin = New Padding(3, 2, 3, 2)
        PCB_SEM_side.Name = "PCB_SEM_side"
        PCB_SEM_side.Size = New Size(905, 437)
        PCB_SEM_side.TabIndex = 0
        PCB_SEM_side.TabStop = False
        ' GroupBox8
        GroupBox8.Controls.Add(PCB_SEM_section)
        GroupBox8.Dock = DockStyle.Left
        GroupBox8.Location = New Point(4, 19)
        GroupBox8.Margin = New Padding(3, 2, 3, 2)
        GroupBox8.Name = "GroupBox8"
        GroupBox8.Padding = New Padding(3, 2, 3, 2)
        GroupBox8.Size = New Size(553, 456)
        GroupBox8.TabIndex = 7
        GroupBox8.TabStop = False
        GroupBox8.Text = "Section View"
        ' PCB_SEM_section
        PCB_SEM_section.BackColor = Color.FromArgb(CByte(192), CByte(192), CByte(255))
        PCB_SEM_section.BorderStyle = BorderStyle.FixedSingle
        PCB_SEM_section.Dock = DockStyle.Fill
        PCB_SEM_section.Location = New Point(3, 17)
        PCB_SEM_section.Margin = New Padding(3, 2, 3, 2)
        PCB_SEM_section.Name = "PCB_SEM_section"
        PCB_SEM_section.Size = New Size(547, 437)
        PCB_SEM_section.TabIndex = 0
        PCB_SEM_section.TabStop = False
        ' GroupBox10
        GroupBox10.Controls.Add(BTN_SEM_editLiningSection)
        GroupBox10.Controls.Add(Label9)
        GroupBox10.Controls.Add(GroupBox9)
        GroupBox10.Controls.Add(CBX_SEM_liningsection)
        GroupBox10.Controls.Add(Label44)
        GroupBox10.Controls.Add(CBX_SEM_shape)
        GroupBox10.Controls.Add(LBL_L9)
        GroupBox10.Controls.Add(TXT_SEM_zo)
        GroupBox10.Controls.Add(Label12)
        GroupBox10.Controls.Add(LBL_L8)
        GroupBox10.Controls.Add(TXT_SEM_xo)
        GroupBox10.Controls.Add(Label23)
        GroupBox10.Controls.Add(Label24)
        GroupBox10.Controls.Add(CBX_SEM_constructiontype)
        GroupBox10.Controls.Add(Label25)
        GroupBox10.Controls.Add(CBX_SEM_startingstage)
        GroupBox10.Dock = DockStyle.Left
        GroupBox10.Location = New Point(3, 2)
        GroupBox10.Margin = New Padding(3, 2, 3, 2)
        GroupBox10.Name = "GroupBox10"
        GroupBox10.Padding = New Padding(3, 2, 3, 2)
        GroupBox10.Size = New Size(432, 671)
        GroupBox10.TabIndex = 5
        GroupBox10.TabStop = False
        GroupBox10.Text = "Tunnel Properties"
        ' BTN_SEM_editLiningSection
        BTN_SEM_editLiningSection.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        BTN_SEM_editLiningSection.Location = New Point(327, 76)
        BTN_SEM_editLiningSection.Margin = New Padding(4)
        BTN_SEM_editLiningSection.Name = "BTN_SEM_editLiningSection"
        BTN_SEM_editLiningSection.Size = New Size(99, 25)
        BTN_SEM_editLiningSection.TabIndex = 77
        BTN_SEM_editLiningSection.Text = "Edit sections"
        BTN_SEM_editLiningSection.UseVisualStyleBackColor = False
        ' Label9
        Label9.AutoSize = True
        Label9.Location = New Point(12, 79)
        Label9.Name = "Label9"
        Label9.Size = New Size(101, 17)
        Label9.TabIndex = 76
        Label9.Text = "Lining Section:"
        ' GroupBox9
        GroupBox9.Controls.Add(TAB_SEM_constructiontype)
        GroupBox9.Dock = DockStyle.Bottom
        GroupBox9.Location = New Point(3, 285)
        GroupBox9.Margin = New Padding(3, 2, 3, 2)
        GroupBox9.Name = "GroupBox9"
        GroupBox9.Padding = New Padding(3, 2, 3, 2)
        GroupBox9.Size = New Size(426, 384)
        GroupBox9.TabIndex = 6
        GroupBox9.TabStop = False
        GroupBox9.Text = "Construction Properties"
        ' TAB_SEM_constructiontype
        TAB_SEM_constructiontype.Controls.Add(TabPage10)
        TAB_SEM_constructiontype.Controls.Add(TabPage11)
        TAB_SEM_constructiontype.Controls.Add(TabPage12)
        TAB_SEM_constructiontype.Controls.Add(TabPage14)
        TAB_SEM_constructiontype.Dock = DockStyle.Top
        TAB_SEM_constructiontype.Location = New Point(3, 17)
        TAB_SEM_constructiontype.Margin = New Padding(3, 2, 3, 2)
        TAB_SEM_constructiontype.Name = "TAB_SEM_constructiontype"
        TAB_SEM_constructiontype.SelectedIndex = 0
        TAB_SEM_constructiontype.Size = New Size(420, 569)
        TAB_SEM_constructiontype.TabIndex = 62
        ' TabPage10
        TabPage10.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage10.Controls.Add(Label15)
        TabPage10.Controls.Add(Label50)
        TabPage10.Controls.Add(TXT_SEM_partialDeact)
        TabPage10.Controls.Add(Label16)
        TabPage10.Controls.Add(CBX_SEM_SH_ExcSteps)
        TabPage10.Controls.Add(TAB_SEM_excsteps)
        TabPage10.Location = New Point(4, 25)
        TabPage10.Margin = New Padding(3, 2, 3, 2)
        TabPage10.Name = "TabPage10"
        TabPage10.Padding = New Padding(3, 2, 3, 2)
        TabPage10.Size = New Size(412, 540)
        TabPage10.TabIndex = 0
        TabPage10.Text = "sequential horizonta"
        ' Label15
        Label15.AutoSize = True
        Label15.Location = New Point(235, 57)
        Label15.Name = "Label15"
        Label15.Size = New Size(20, 17)
        Label15.TabIndex = 90
        Label15.Text = "%"
        ' Label50
        Label50.AutoSize = True
        Label50.Location = New Point(5, 23)
        Label50.Name = "Label50"
        Label50.Size = New Size(118, 17)
        Label50.TabIndex = 74
        Label50.Text = "Excavation steps:"
        ' TXT_SEM_partialDeact
        TXT_SEM_partialDeact.Location = New Point(180, 53)
        TXT_SEM_partialDeact.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_partialDeact.Name = "TXT_SEM_partialDeact"
        TXT_SEM_partialDeact.Size = New Size(48, 22)
        TXT_SEM_partialDeact.TabIndex = 89
        ' Label16
        Label16.AutoSize = True
        Label16.Location = New Point(15, 57)
        Label16.Name = "Label16"
        Label16.Size = New Size(157, 17)
        Label16.TabIndex = 88
        Label16.Text = "Partial Deactivation PD:"
        ' CBX_SEM_SH_ExcSteps
        CBX_SEM_SH_ExcSteps.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_SEM_SH_ExcSteps.FormattingEnabled = True
        CBX_SEM_SH_ExcSteps.Items.AddRange(New Object() {"0", "1", "2"})
        CBX_SEM_SH_ExcSteps.Location = New Point(132, 20)
        CBX_SEM_SH_ExcSteps.Margin = New Padding(3, 2, 3, 2)
        CBX_SEM_SH_ExcSteps.Name = "CBX_SEM_SH_ExcSteps"
        CBX_SEM_SH_ExcSteps.Size = New Size(124, 24)
        CBX_SEM_SH_ExcSteps.TabIndex = 74
        ' TAB_SEM_excsteps
        TAB_SEM_excsteps.Controls.Add(TabPage6)
        TAB_SEM_excsteps.Controls.Add(TabPage7)
        TAB_SEM_excsteps.Controls.Add(TabPage13)
        TAB_SEM_excsteps.Dock = DockStyle.Bottom
        TAB_SEM_excsteps.Location = New Point(3, 105)
        TAB_SEM_excsteps.Margin = New Padding(3, 2, 3, 2)
        TAB_SEM_excsteps.Name = "TAB_SEM_excsteps"
        TAB_SEM_excsteps.SelectedIndex = 0
        TAB_SEM_excsteps.Size = New Size(406, 433)
        TAB_SEM_excsteps.TabIndex = 75
        ' TabPage6
        TabPage6.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage6.Controls.Add(LBL_k1)
        TabPage6.Controls.Add(TXT_SEM_Seq_s_k1)
        TabPage6.Controls.Add(TXT_SEM_Seq_s_h1)
        TabPage6.Controls.Add(Label22)
        TabPage6.Controls.Add(LBL_L14)
        TabPage6.Controls.Add(Label17)
        TabPage6.Location = New Point(4, 25)
        TabPage6.Margin = New Padding(3, 2, 3, 2)
        TabPage6.Name = "TabPage6"
        TabPage6.Padding = New Padding(3, 2, 3, 2)
        TabPage6.Size = New Size(398, 404)
        TabPage6.TabIndex = 0
        TabPage6.Text = "Single"
        ' LBL_k1
        LBL_k1.AutoSize = True
        LBL_k1.Location = New Point(167, 57)
        LBL_k1.Name = "LBL_k1"
        LBL_k1.Size = New Size(31, 17)
        LBL_k1.TabIndex = 87
        LBL_k1.Text = "1/m"
        LBL_k1.Visible = False
        ' TXT_SEM_Seq_s_k1
        TXT_SEM_Seq_s_k1.Location = New Point(60, 54)
        TXT_SEM_Seq_s_k1.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_Seq_s_k1.Name = "TXT_SEM_Seq_s_k1"
        TXT_SEM_Seq_s_k1.Size = New Size(100, 22)
        TXT_SEM_Seq_s_k1.TabIndex = 86
        TXT_SEM_Seq_s_k1.Visible = False
        ' TXT_SEM_Seq_s_h1
        TXT_SEM_Seq_s_h1.Location = New Point(60, 20)
        TXT_SEM_Seq_s_h1.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_Seq_s_h1.Name = "TXT_SEM_Seq_s_h1"
        TXT_SEM_Seq_s_h1.Size = New Size(100, 22)
        TXT_SEM_Seq_s_h1.TabIndex = 83
        ' Label22
        Label22.AutoSize = True
        Label22.Location = New Point(9, 58)
        Label22.Name = "Label22"
        Label22.Size = New Size(42, 17)
        Label22.TabIndex = 85
        Label22.Text = "1/R1:"
        Label22.Visible = False
        ' LBL_L14
        LBL_L14.AutoSize = True
        LBL_L14.Location = New Point(168, 22)
        LBL_L14.Name = "LBL_L14"
        LBL_L14.Size = New Size(19, 17)
        LBL_L14.TabIndex = 84
        LBL_L14.Text = "m"
        ' Label17
        Label17.AutoSize = True
        Label17.Location = New Point(28, 21)
        Label17.Name = "Label17"
        Label17.Size = New Size(28, 17)
        Label17.TabIndex = 82
        Label17.Text = "h1:"
        ' TabPage7
        TabPage7.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage7.Controls.Add(LBL_K3)
        TabPage7.Controls.Add(TXT_SEM_Seq_d_k2)
        TabPage7.Controls.Add(TXT_SEM_Seq_d_h2)
        TabPage7.Controls.Add(TXT_SEM_Seq_d_k1)
        TabPage7.Controls.Add(TXT_SEM_Seq_d_h1)
        TabPage7.Controls.Add(Label47)
        TabPage7.Controls.Add(LBL_L16)
        TabPage7.Controls.Add(Label49)
        TabPage7.Controls.Add(LBL_K2)
        TabPage7.Controls.Add(Label27)
        TabPage7.Controls.Add(LBL_L15)
        TabPage7.Controls.Add(Label30)
        TabPage7.Location = New Point(4, 25)
        TabPage7.Margin = New Padding(3, 2, 3, 2)
        TabPage7.Name = "TabPage7"
        TabPage7.Padding = New Padding(3, 2, 3, 2)
        TabPage7.Size = New Size(398, 404)
        TabPage7.TabIndex = 1
        TabPage7.Text = "Double"
        ' LBL_K3
        LBL_K3.AutoSize = True
        LBL_K3.Location = New Point(171, 135)
        LBL_K3.Name = "LBL_K3"
        LBL_K3.Size = New Size(31, 17)
        LBL_K3.TabIndex = 99
        LBL_K3.Text = "1/m"
        LBL_K3.Visible = False
        ' TXT_SEM_Seq_d_k2
        TXT_SEM_Seq_d_k2.Location = New Point(64, 133)
        TXT_SEM_Seq_d_k2.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_Seq_d_k2.Name = "TXT_SEM_Seq_d_k2"
        TXT_SEM_Seq_d_k2.Size = New Size(100, 22)
        TXT_SEM_Seq_d_k2.TabIndex = 98
        TXT_SEM_Seq_d_k2.Visible = False
        ' TXT_SEM_Seq_d_h2
        TXT_SEM_Seq_d_h2.Location = New Point(64, 60)
        TXT_SEM_Seq_d_h2.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_Seq_d_h2.Name = "TXT_SEM_Seq_d_h2"
        TXT_SEM_Seq_d_h2.Size = New Size(100, 22)
        TXT_SEM_Seq_d_h2.TabIndex = 95
        ' TXT_SEM_Seq_d_k1
        TXT_SEM_Seq_d_k1.Location = New Point(64, 103)
        TXT_SEM_Seq_d_k1.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_Seq_d_k1.Name = "TXT_SEM_Seq_d_k1"
        TXT_SEM_Seq_d_k1.Size = New Size(100, 22)
        TXT_SEM_Seq_d_k1.TabIndex = 92
        TXT_SEM_Seq_d_k1.Visible = False
        ' TXT_SEM_Seq_d_h1
        TXT_SEM_Seq_d_h1.Location = New Point(67, 20)
        TXT_SEM_Seq_d_h1.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_Seq_d_h1.Name = "TXT_SEM_Seq_d_h1"
        TXT_SEM_Seq_d_h1.Size = New Size(100, 22)
        TXT_SEM_Seq_d_h1.TabIndex = 89
        ' Label47
        Label47.AutoSize = True
        Label47.Location = New Point(13, 137)
        Label47.Name = "Label47"
        Label47.Size = New Size(42, 17)
        Label47.TabIndex = 97
        Label47.Text = "1/R2:"
        Label47.Visible = False
        ' LBL_L16
        LBL_L16.AutoSize = True
        LBL_L16.Location = New Point(171, 63)
        LBL_L16.Name = "LBL_L16"
        LBL_L16.Size = New Size(19, 17)
        LBL_L16.TabIndex = 96
        LBL_L16.Text = "m"
        ' Label49
        Label49.AutoSize = True
        Label49.Location = New Point(13, 62)
        Label49.Name = "Label49"
        Label49.Size = New Size(28, 17)
        Label49.TabIndex = 94
        Label49.Text = "h2:"
        ' LBL_K2
        LBL_K2.AutoSize = True
        LBL_K2.Location = New Point(171, 106)
        LBL_K2.Name = "LBL_K2"
        LBL_K2.Size = New Size(31, 17)
        LBL_K2.TabIndex = 93
        LBL_K2.Text = "1/m"
        LBL_K2.Visible = False
        ' Label27
        Label27.AutoSize = True
        Label27.Location = New Point(13, 107)
        Label27.Name = "Label27"
        Label27.Size = New Size(42, 17)
        Label27.TabIndex = 91
        Label27.Text = "1/R1:"
        Label27.Visible = False
        ' LBL_L15
        LBL_L15.AutoSize = True
        LBL_L15.Location = New Point(173, 22)
        LBL_L15.Name = "LBL_L15"
        LBL_L15.Size = New Size(19, 17)
        LBL_L15.TabIndex = 90
        LBL_L15.Text = "m"
        ' Label30
        Label30.AutoSize = True
        Label30.Location = New Point(13, 21)
        Label30.Name = "Label30"
        Label30.Size = New Size(28, 17)
        Label30.TabIndex = 88
        Label30.Text = "h1:"
        ' TabPage13
        TabPage13.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage13.Controls.Add(DataGridView2)
        TabPage13.Location = New Point(4, 25)
        TabPage13.Margin = New Padding(4)
        TabPage13.Name = "TabPage13"
        TabPage13.Size = New Size(398, 404)
        TabPage13.TabIndex = 3
        TabPage13.Text = "Multiple"
        ' DataGridView2
        DataGridView2.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridView2.Columns.AddRange(New DataGridViewColumn() {hi, k})
        DataGridView2.Dock = DockStyle.Bottom
        DataGridView2.Location = New Point(0, 52)
        DataGridView2.Margin = New Padding(4)
        DataGridView2.Name = "DataGridView2"
        DataGridView2.RowHeadersWidth = 51
        DataGridView2.Size = New Size(398, 352)
        DataGridView2.TabIndex = 0
        ' hi
        hi.HeaderText = "hi(m)"
        hi.MinimumWidth = 6
        hi.Name = "hi"
        hi.Width = 125
        ' k
        k.HeaderText = "curvature (1/m)"
        k.MinimumWidth = 6
        k.Name = "k"
        k.Width = 125
        ' TabPage11
        TabPage11.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage11.Location = New Point(4, 25)
        TabPage11.Margin = New Padding(3, 2, 3, 2)
        TabPage11.Name = "TabPage11"
        TabPage11.Padding = New Padding(3, 2, 3, 2)
        TabPage11.Size = New Size(412, 540)
        TabPage11.TabIndex = 1
        TabPage11.Text = "single sidewall"
        ' TabPage12
        TabPage12.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage12.Location = New Point(4, 25)
        TabPage12.Margin = New Padding(4)
        TabPage12.Name = "TabPage12"
        TabPage12.Size = New Size(412, 540)
        TabPage12.TabIndex = 2
        TabPage12.Text = "double sidewall"
        ' TabPage14
        TabPage14.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage14.Location = New Point(4, 25)
        TabPage14.Margin = New Padding(4)
        TabPage14.Name = "TabPage14"
        TabPage14.Size = New Size(412, 540)
        TabPage14.TabIndex = 3
        TabPage14.Text = "sequential with initial hole"
        ' CBX_SEM_liningsection
        CBX_SEM_liningsection.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_SEM_liningsection.FormattingEnabled = True
        CBX_SEM_liningsection.Location = New Point(145, 76)
        CBX_SEM_liningsection.Margin = New Padding(3, 2, 3, 2)
        CBX_SEM_liningsection.Name = "CBX_SEM_liningsection"
        CBX_SEM_liningsection.Size = New Size(165, 24)
        CBX_SEM_liningsection.TabIndex = 75
        ' Label44
        Label44.AutoSize = True
        Label44.Location = New Point(12, 34)
        Label44.Name = "Label44"
        Label44.Size = New Size(101, 17)
        Label44.TabIndex = 73
        Label44.Text = "Tunnel Shape:"
        ' CBX_SEM_shape
        CBX_SEM_shape.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_SEM_shape.FormattingEnabled = True
        CBX_SEM_shape.Items.AddRange(New Object() {"Horse Shoe Shape"})
        CBX_SEM_shape.Location = New Point(145, 30)
        CBX_SEM_shape.Margin = New Padding(3, 2, 3, 2)
        CBX_SEM_shape.Name = "CBX_SEM_shape"
        CBX_SEM_shape.Size = New Size(251, 24)
        CBX_SEM_shape.TabIndex = 72
        ' LBL_L9
        LBL_L9.AutoSize = True
        LBL_L9.Location = New Point(343, 124)
        LBL_L9.Name = "LBL_L9"
        LBL_L9.Size = New Size(19, 17)
        LBL_L9.TabIndex = 69
        LBL_L9.Text = "m"
        ' TXT_SEM_zo
        TXT_SEM_zo.Location = New Point(236, 121)
        TXT_SEM_zo.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_zo.Name = "TXT_SEM_zo"
        TXT_SEM_zo.Size = New Size(100, 22)
        TXT_SEM_zo.TabIndex = 68
        ' Label12
        Label12.AutoSize = True
        Label12.Location = New Point(203, 126)
        Label12.Name = "Label12"
        Label12.Size = New Size(27, 17)
        Label12.TabIndex = 67
        Label12.Text = "zo:"
        ' LBL_L8
        LBL_L8.AutoSize = True
        LBL_L8.Location = New Point(165, 124)
        LBL_L8.Name = "LBL_L8"
        LBL_L8.Size = New Size(19, 17)
        LBL_L8.TabIndex = 66
        LBL_L8.Text = "m"
        ' TXT_SEM_xo
        TXT_SEM_xo.Location = New Point(59, 122)
        TXT_SEM_xo.Margin = New Padding(3, 2, 3, 2)
        TXT_SEM_xo.Name = "TXT_SEM_xo"
        TXT_SEM_xo.Size = New Size(100, 22)
        TXT_SEM_xo.TabIndex = 65
        ' Label23
        Label23.AutoSize = True
        Label23.Location = New Point(21, 204)
        Label23.Name = "Label23"
        Label23.Size = New Size(120, 17)
        Label23.TabIndex = 60
        Label23.Text = "construction type:"
        Label23.Visible = False
        ' Label24
        Label24.AutoSize = True
        Label24.Location = New Point(27, 122)
        Label24.Name = "Label24"
        Label24.Size = New Size(26, 17)
        Label24.TabIndex = 64
        Label24.Text = "xo:"
        ' CBX_SEM_constructiontype
        CBX_SEM_constructiontype.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_SEM_constructiontype.Enabled = False
        CBX_SEM_constructiontype.FormattingEnabled = True
        CBX_SEM_constructiontype.Items.AddRange(New Object() {"sequential horizontal excavations", "single sidewall drift sequence", "double sidewall drift sequence"})
        CBX_SEM_constructiontype.Location = New Point(161, 199)
        CBX_SEM_constructiontype.Margin = New Padding(3, 2, 3, 2)
        CBX_SEM_constructiontype.Name = "CBX_SEM_constructiontype"
        CBX_SEM_constructiontype.Size = New Size(241, 24)
        CBX_SEM_constructiontype.TabIndex = 59
        CBX_SEM_constructiontype.Visible = False
        ' Label25
        Label25.AutoSize = True
        Label25.Location = New Point(23, 166)
        Label25.Name = "Label25"
        Label25.Size = New Size(100, 17)
        Label25.TabIndex = 58
        Label25.Text = "Starting stage:"
        ' CBX_SEM_startingstage
        CBX_SEM_startingstage.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_SEM_startingstage.FormattingEnabled = True
        CBX_SEM_startingstage.Location = New Point(163, 162)
        CBX_SEM_startingstage.Margin = New Padding(3, 2, 3, 2)
        CBX_SEM_startingstage.Name = "CBX_SEM_startingstage"
        CBX_SEM_startingstage.Size = New Size(241, 24)
        CBX_SEM_startingstage.TabIndex = 57
        ' TabPage3
        TabPage3.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage3.Controls.Add(GroupBox17)
        TabPage3.Controls.Add(GroupBox7)
        TabPage3.Controls.Add(GroupBox11)
        TabPage3.Controls.Add(GroupBox12)
        TabPage3.Location = New Point(4, 25)
        TabPage3.Margin = New Padding(3, 2, 3, 2)
        TabPage3.Name = "TabPage3"
        TabPage3.Size = New Size(1910, 675)
        TabPage3.TabIndex = 2
        TabPage3.Text = "HDD"
        ' GroupBox17
        GroupBox17.Controls.Add(PictureBox3)
        GroupBox17.Dock = DockStyle.Fill
        GroupBox17.Location = New Point(499, 98)
        GroupBox17.Margin = New Padding(3, 2, 3, 2)
        GroupBox17.Name = "GroupBox17"
        GroupBox17.Padding = New Padding(3, 2, 3, 2)
        GroupBox17.Size = New Size(316, 577)
        GroupBox17.TabIndex = 6
        GroupBox17.TabStop = False
        GroupBox17.Text = "Section View"
        ' PictureBox3
        PictureBox3.BackColor = Color.FromArgb(CByte(192), CByte(192), CByte(255))
        PictureBox3.BorderStyle = BorderStyle.FixedSingle
        PictureBox3.Dock = DockStyle.Fill
        PictureBox3.Image = My.Resources.Resources.hddsection
        PictureBox3.Location = New Point(3, 17)
        PictureBox3.Margin = New Padding(3, 2, 3, 2)
        PictureBox3.Name = "PictureBox3"
        PictureBox3.Size = New Size(310, 558)
        PictureBox3.SizeMode = PictureBoxSizeMode.Zoom
        PictureBox3.TabIndex = 0
        PictureBox3.TabStop = False
        ' GroupBox7
        GroupBox7.Controls.Add(PictureBox1)
        GroupBox7.Dock = DockStyle.Right
        GroupBox7.Location = New Point(815, 98)
        GroupBox7.Margin = New Padding(3, 2, 3, 2)
        GroupBox7.Name = "GroupBox7"
        GroupBox7.Padding = New Padding(3, 2, 3, 2)
        GroupBox7.Size = New Size(1095, 577)
        GroupBox7.TabIndex = 5
        GroupBox7.TabStop = False
        GroupBox7.Text = "Side View"
        ' PictureBox1
        PictureBox1.BackColor = Color.FromArgb(CByte(192), CByte(192), CByte(255))
        PictureBox1.BorderStyle = BorderStyle.FixedSingle
        PictureBox1.Dock = DockStyle.Fill
        PictureBox1.Image = My.Resources.Resources.hddside
        PictureBox1.Location = New Point(3, 17)
        PictureBox1.Margin = New Padding(3, 2, 3, 2)
        PictureBox1.Name = "PictureBox1"
        PictureBox1.Size = New Size(1089, 558)
        PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
        PictureBox1.TabIndex = 0
        PictureBox1.TabStop = False
        ' GroupBox11
        GroupBox11.Controls.Add(LBL_stress3)
        GroupBox11.Controls.Add(TXT_HDD_roamPress)
        GroupBox11.Controls.Add(Label39)
        GroupBox11.Controls.Add(LBL_stress2)
        GroupBox11.Controls.Add(TXT_HDD_pilotPre)
        GroupBox11.Controls.Add(Label37)
        GroupBox11.Controls.Add(LBL_L7)
        GroupBox11.Controls.Add(TXT_HDD_pilotRadius)
        GroupBox11.Controls.Add(Label35)
        GroupBox11.Controls.Add(LBL_L6)
        GroupBox11.Controls.Add(TXT_HDD_zc)
        GroupBox11.Controls.Add(Label32)
        GroupBox11.Controls.Add(LBL_L5)
        GroupBox11.Controls.Add(TXT_HDD_xc)
        GroupBox11.Controls.Add(Label42)
        GroupBox11.Controls.Add(Label43)
        GroupBox11.Controls.Add(CBX_HDD_startingstage)
        GroupBox11.Dock = DockStyle.Left
        GroupBox11.Location = New Point(0, 98)
        GroupBox11.Margin = New Padding(3, 2, 3, 2)
        GroupBox11.Name = "GroupBox11"
        GroupBox11.Padding = New Padding(3, 2, 3, 2)
        GroupBox11.Size = New Size(499, 577)
        GroupBox11.TabIndex = 4
        GroupBox11.TabStop = False
        GroupBox11.Text = "Construction Properties"
        ' LBL_stress3
        LBL_stress3.AutoSize = True
        LBL_stress3.Location = New Point(444, 231)
        LBL_stress3.Name = "LBL_stress3"
        LBL_stress3.Size = New Size(33, 17)
        LBL_stress3.TabIndex = 81
        LBL_stress3.Text = "Kpa"
        ' TXT_HDD_roamPress
        TXT_HDD_roamPress.Location = New Point(337, 230)
        TXT_HDD_roamPress.Margin = New Padding(3, 2, 3, 2)
        TXT_HDD_roamPress.Name = "TXT_HDD_roamPress"
        TXT_HDD_roamPress.Size = New Size(100, 22)
        TXT_HDD_roamPress.TabIndex = 80
        ' Label39
        Label39.AutoSize = True
        Label39.Location = New Point(15, 233)
        Label39.Name = "Label39"
        Label39.Size = New Size(310, 17)
        Label39.TabIndex = 79
        Label39.Text = "Reaming stage drilling fluid  pressure Preaming:"
        ' LBL_stress2
        LBL_stress2.AutoSize = True
        LBL_stress2.Location = New Point(444, 199)
        LBL_stress2.Name = "LBL_stress2"
        LBL_stress2.Size = New Size(33, 17)
        LBL_stress2.TabIndex = 75
        LBL_stress2.Text = "Kpa"
        ' TXT_HDD_pilotPre
        TXT_HDD_pilotPre.Location = New Point(337, 198)
        TXT_HDD_pilotPre.Margin = New Padding(3, 2, 3, 2)
        TXT_HDD_pilotPre.Name = "TXT_HDD_pilotPre"
        TXT_HDD_pilotPre.Size = New Size(100, 22)
        TXT_HDD_pilotPre.TabIndex = 74
        ' Label37
        Label37.AutoSize = True
        Label37.Location = New Point(15, 198)
        Label37.Name = "Label37"
        Label37.Size = New Size(283, 17)
        Label37.TabIndex = 73
        Label37.Text = "Pilot hole stage drilling fluid pressure Ppilot:"
        ' LBL_L7
        LBL_L7.AutoSize = True
        LBL_L7.Location = New Point(293, 162)
        LBL_L7.Name = "LBL_L7"
        LBL_L7.Size = New Size(19, 17)
        LBL_L7.TabIndex = 72
        LBL_L7.Text = "m"
        ' TXT_HDD_pilotRadius
        TXT_HDD_pilotRadius.Location = New Point(187, 161)
        TXT_HDD_pilotRadius.Margin = New Padding(3, 2, 3, 2)
        TXT_HDD_pilotRadius.Name = "TXT_HDD_pilotRadius"
        TXT_HDD_pilotRadius.Size = New Size(100, 22)
        TXT_HDD_pilotRadius.TabIndex = 71
        ' Label35
        Label35.AutoSize = True
        Label35.Location = New Point(13, 164)
        Label35.Name = "Label35"
        Label35.Size = New Size(160, 17)
        Label35.TabIndex = 70
        Label35.Text = "Pilot Hole Radius Rpilot:"
        ' LBL_L6
        LBL_L6.AutoSize = True
        LBL_L6.Location = New Point(155, 68)
        LBL_L6.Name = "LBL_L6"
        LBL_L6.Size = New Size(19, 17)
        LBL_L6.TabIndex = 69
        LBL_L6.Text = "m"
        ' TXT_HDD_zc
        TXT_HDD_zc.Location = New Point(48, 65)
        TXT_HDD_zc.Margin = New Padding(3, 2, 3, 2)
        TXT_HDD_zc.Name = "TXT_HDD_zc"
        TXT_HDD_zc.Size = New Size(100, 22)
        TXT_HDD_zc.TabIndex = 68
        ' Label32
        Label32.AutoSize = True
        Label32.Location = New Point(15, 69)
        Label32.Name = "Label32"
        Label32.Size = New Size(26, 17)
        Label32.TabIndex = 67
        Label32.Text = "zc:"
        ' LBL_L5
        LBL_L5.AutoSize = True
        LBL_L5.Location = New Point(155, 32)
        LBL_L5.Name = "LBL_L5"
        LBL_L5.Size = New Size(19, 17)
        LBL_L5.TabIndex = 66
        LBL_L5.Text = "m"
        ' TXT_HDD_xc
        TXT_HDD_xc.Location = New Point(48, 30)
        TXT_HDD_xc.Margin = New Padding(3, 2, 3, 2)
        TXT_HDD_xc.Name = "TXT_HDD_xc"
        TXT_HDD_xc.Size = New Size(100, 22)
        TXT_HDD_xc.TabIndex = 65
        ' Label42
        Label42.AutoSize = True
        Label42.Location = New Point(15, 31)
        Label42.Name = "Label42"
        Label42.Size = New Size(25, 17)
        Label42.TabIndex = 64
        Label42.Text = "xc:"
        ' Label43
        Label43.AutoSize = True
        Label43.Location = New Point(15, 111)
        Label43.Name = "Label43"
        Label43.Size = New Size(111, 17)
        Label43.TabIndex = 58
        Label43.Text = "Starting stage i :"
        ' CBX_HDD_startingstage
        CBX_HDD_startingstage.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_HDD_startingstage.FormattingEnabled = True
        CBX_HDD_startingstage.Location = New Point(155, 108)
        CBX_HDD_startingstage.Margin = New Padding(3, 2, 3, 2)
        CBX_HDD_startingstage.Name = "CBX_HDD_startingstage"
        CBX_HDD_startingstage.Size = New Size(317, 24)
        CBX_HDD_startingstage.TabIndex = 57
        ' GroupBox12
        GroupBox12.Controls.Add(BTN_HDD_editsection)
        GroupBox12.Controls.Add(LBL_L4)
        GroupBox12.Controls.Add(TXT_HDD_pipeRadius)
        GroupBox12.Controls.Add(Label45)
        GroupBox12.Controls.Add(Label46)
        GroupBox12.Controls.Add(CBX_HDD_pipesection)
        GroupBox12.Dock = DockStyle.Top
        GroupBox12.Location = New Point(0, 0)
        GroupBox12.Margin = New Padding(3, 2, 3, 2)
        GroupBox12.Name = "GroupBox12"
        GroupBox12.Padding = New Padding(3, 2, 3, 2)
        GroupBox12.Size = New Size(1910, 98)
        GroupBox12.TabIndex = 3
        GroupBox12.TabStop = False
        GroupBox12.Text = "Pipe Properties"
        ' BTN_HDD_editsection
        BTN_HDD_editsection.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        BTN_HDD_editsection.Location = New Point(472, 25)
        BTN_HDD_editsection.Margin = New Padding(4)
        BTN_HDD_editsection.Name = "BTN_HDD_editsection"
        BTN_HDD_editsection.Size = New Size(133, 26)
        BTN_HDD_editsection.TabIndex = 63
        BTN_HDD_editsection.Text = "Edit sections"
        BTN_HDD_editsection.UseVisualStyleBackColor = False
        ' LBL_L4
        LBL_L4.AutoSize = True
        LBL_L4.Location = New Point(257, 63)
        LBL_L4.Name = "LBL_L4"
        LBL_L4.Size = New Size(19, 17)
        LBL_L4.TabIndex = 62
        LBL_L4.Text = "m"
        ' TXT_HDD_pipeRadius
        TXT_HDD_pipeRadius.Location = New Point(149, 62)
        TXT_HDD_pipeRadius.Margin = New Padding(3, 2, 3, 2)
        TXT_HDD_pipeRadius.Name = "TXT_HDD_pipeRadius"
        TXT_HDD_pipeRadius.Size = New Size(100, 22)
        TXT_HDD_pipeRadius.TabIndex = 61
        ' Label45
        Label45.AutoSize = True
        Label45.Location = New Point(15, 64)
        Label45.Name = "Label45"
        Label45.Size = New Size(129, 17)
        Label45.TabIndex = 60
        Label45.Text = "Pipe Radius Rpipe:"
        ' Label46
        Label46.AutoSize = True
        Label46.Location = New Point(15, 27)
        Label46.Name = "Label46"
        Label46.Size = New Size(87, 17)
        Label46.TabIndex = 58
        Label46.Text = "Pipe Section"
        ' CBX_HDD_pipesection
        CBX_HDD_pipesection.DropDownStyle = ComboBoxStyle.DropDownList
        CBX_HDD_pipesection.FormattingEnabled = True
        CBX_HDD_pipesection.Location = New Point(108, 25)
        CBX_HDD_pipesection.Margin = New Padding(3, 2, 3, 2)
        CBX_HDD_pipesection.Name = "CBX_HDD_pipesection"
        CBX_HDD_pipesection.Size = New Size(357, 24)
        CBX_HDD_pipesection.TabIndex = 57
        ' TabPage15
        TabPage15.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage15.Controls.Add(GroupBox18)
        TabPage15.Controls.Add(GroupBox19)
        TabPage15.Controls.Add(GroupBox20)
        TabPage15.Controls.Add(GroupBox21)
        TabPage15.Location = New Point(4, 25)
        TabPage15.Margin = New Padding(3, 2, 3, 2)
        TabPage15.Name = "TabPage15"
        TabPage15.Padding = New Padding(3, 2, 3, 2)
        TabPage15.Size = New Size(1910, 675)
        TabPage15.TabIndex = 3
        TabPage15.Text = "Culvert"
        ' GroupBox18
        GroupBox18.Controls.Add(PictureBox4)
        GroupBox18.Dock = DockStyle.Fill
        GroupBox18.Location = New Point(502, 130)
        GroupBox18.Margin = New Padding(3, 2, 3, 2)
        GroupBox18.Name = "GroupBox18"
        GroupBox18.Padding = New Padding(3, 2, 3, 2)
        GroupBox18.Size = New Size(461, 543)
        GroupBox18.TabIndex = 7
        GroupBox18.TabStop = False
        GroupBox18.Text = "Section View"
        ' PictureBox4
        PictureBox4.BackColor = Color.FromArgb(CByte(192), CByte(192), CByte(255))
        PictureBox4.BorderStyle = BorderStyle.FixedSingle
        PictureBox4.Dock = DockStyle.Fill
        PictureBox4.Image = My.Resources.Resources.steelplate
        PictureBox4.Location = New Point(3, 17)
        PictureBox4.Margin = New Padding(3, 2, 3, 2)
        PictureBox4.Name = "PictureBox4"
        PictureBox4.Size = New Size(455, 524)
        PictureBox4.SizeMode = PictureBoxSizeMode.Zoom
        PictureBox4.TabIndex = 0
        PictureBox4.TabStop = False
        ' GroupBox19
        GroupBox19.Controls.Add(PictureBox5)
        GroupBox19.Dock = DockStyle.Right
        GroupBox19.Location = New Point(963, 130)
        GroupBox19.Margin = New Padding(3, 2, 3, 2)
        GroupBox19.Name = "GroupBox19"
        GroupBox19.Padding = New Padding(3, 2, 3, 2)
        GroupBox19.Size = New Size(944, 543)
        GroupBox19.TabIndex = 6
        GroupBox19.TabStop = False
        GroupBox19.Text = "Side View"
        ' PictureBox5
        PictureBox5.BackColor = Color.FromArgb(CByte(192), CByte(192), CByte(255))
        PictureBox5.BorderStyle = BorderStyle.FixedSingle
        PictureBox5.Dock = DockStyle.Fill
        PictureBox5.Image = My.Resources.Resources.TBMtunnelwiz2
        PictureBox5.Location = New Point(3, 17)
        PictureBox5.Margin = New Padding(3, 2, 3, 2)
        PictureBox5.Name = "PictureBox5"
        PictureBox5.Size = New Size(938, 524)
        PictureBox5.SizeMode = PictureBoxSizeMode.Zoom
        PictureBox5.TabIndex = 0
        PictureBox5.TabStop = False
        ' GroupBox20
        GroupBox20.Controls.Add(Label26)
        GroupBox20.Controls.Add(TextBox1)
        GroupBox20.Controls.Add(Label28)
        GroupBox20.Controls.Add(Label29)
        GroupBox20.Controls.Add(TabControl1)
        GroupBox20.Controls.Add(TextBox5)
        GroupBox20.Controls.Add(Label56)
        GroupBox20.Controls.Add(Label57)
        GroupBox20.Controls.Add(ComboBox2)
        GroupBox20.Controls.Add(Label58)
        GroupBox20.Controls.Add(ComboBox3)
        GroupBox20.Dock = DockStyle.Left
        GroupBox20.Location = New Point(3, 130)
        GroupBox20.Margin = New Padding(3, 2, 3, 2)
        GroupBox20.Name = "GroupBox20"
        GroupBox20.Padding = New Padding(3, 2, 3, 2)
        GroupBox20.Size = New Size(499, 543)
        GroupBox20.TabIndex = 5
        GroupBox20.TabStop = False
        GroupBox20.Text = "Construction Properties"
        ' Label26
        Label26.AutoSize = True
        Label26.Location = New Point(155, 68)
        Label26.Name = "Label26"
        Label26.Size = New Size(19, 17)
        Label26.TabIndex = 69
        Label26.Text = "m"
        ' TextBox1
        TextBox1.Location = New Point(48, 65)
        TextBox1.Margin = New Padding(3, 2, 3, 2)
        TextBox1.Name = "TextBox1"
        TextBox1.Size = New Size(100, 22)
        TextBox1.TabIndex = 68
        ' Label28
        Label28.AutoSize = True
        Label28.Location = New Point(15, 69)
        Label28.Name = "Label28"
        Label28.Size = New Size(26, 17)
        Label28.TabIndex = 67
        Label28.Text = "zc:"
        ' Label29
        Label29.AutoSize = True
        Label29.Location = New Point(155, 32)
        Label29.Name = "Label29"
        Label29.Size = New Size(19, 17)
        Label29.TabIndex = 66
        Label29.Text = "m"
        ' TabControl1
        TabControl1.Controls.Add(TabPage16)
        TabControl1.Controls.Add(TabPage17)
        TabControl1.Dock = DockStyle.Bottom
        TabControl1.Location = New Point(3, 313)
        TabControl1.Margin = New Padding(3, 2, 3, 2)
        TabControl1.Name = "TabControl1"
        TabControl1.SelectedIndex = 0
        TabControl1.Size = New Size(493, 228)
        TabControl1.TabIndex = 61
        ' TabPage16
        TabPage16.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage16.Controls.Add(Label31)
        TabPage16.Controls.Add(TextBox2)
        TabPage16.Controls.Add(Label33)
        TabPage16.Location = New Point(4, 25)
        TabPage16.Margin = New Padding(3, 2, 3, 2)
        TabPage16.Name = "TabPage16"
        TabPage16.Padding = New Padding(3, 2, 3, 2)
        TabPage16.Size = New Size(485, 199)
        TabPage16.TabIndex = 0
        TabPage16.Text = "TabPage16"
        ' Label31
        Label31.AutoSize = True
        Label31.Location = New Point(216, 18)
        Label31.Name = "Label31"
        Label31.Size = New Size(20, 17)
        Label31.TabIndex = 65
        Label31.Text = "%"
        ' TextBox2
        TextBox2.Location = New Point(109, 16)
        TextBox2.Margin = New Padding(3, 2, 3, 2)
        TextBox2.Name = "TextBox2"
        TextBox2.Size = New Size(100, 22)
        TextBox2.TabIndex = 64
        ' Label33
        Label33.AutoSize = True
        Label33.Location = New Point(7, 18)
        Label33.Name = "Label33"
        Label33.Size = New Size(100, 17)
        Label33.TabIndex = 63
        Label33.Text = "Total Soil loss:"
        ' TabPage17
        TabPage17.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        TabPage17.Controls.Add(Label36)
        TabPage17.Controls.Add(ComboBox1)
        TabPage17.Controls.Add(Label40)
        TabPage17.Controls.Add(TextBox3)
        TabPage17.Controls.Add(Label48)
        TabPage17.Controls.Add(Label54)
        TabPage17.Controls.Add(TextBox4)
        TabPage17.Controls.Add(Label55)
        TabPage17.Location = New Point(4, 25)
        TabPage17.Margin = New Padding(3, 2, 3, 2)
        TabPage17.Name = "TabPage17"
        TabPage17.Padding = New Padding(3, 2, 3, 2)
        TabPage17.Size = New Size(485, 199)
        TabPage17.TabIndex = 1
        TabPage17.Text = "TabPage17"
        ' Label36
        Label36.AutoSize = True
        Label36.Location = New Point(21, 25)
        Label36.Name = "Label36"
        Label36.Size = New Size(92, 17)
        Label36.TabIndex = 76
        Label36.Text = "TBM Section:"
        ' ComboBox1
        ComboBox1.DropDownStyle = ComboBoxStyle.DropDownList
        ComboBox1.FormattingEnabled = True
        ComboBox1.Location = New Point(163, 21)
        ComboBox1.Margin = New Padding(3, 2, 3, 2)
        ComboBox1.Name = "ComboBox1"
        ComboBox1.Size = New Size(288, 24)
        ComboBox1.TabIndex = 75
        ' Label40
        Label40.AutoSize = True
        Label40.Location = New Point(301, 103)
        Label40.Name = "Label40"
        Label40.Size = New Size(33, 17)
        Label40.TabIndex = 71
        Label40.Text = "Kpa"
        ' TextBox3
        TextBox3.Location = New Point(195, 101)
        TextBox3.Margin = New Padding(3, 2, 3, 2)
        TextBox3.Name = "TextBox3"
        TextBox3.Size = New Size(100, 22)
        TextBox3.TabIndex = 70
        ' Label48
        Label48.AutoSize = True
        Label48.Location = New Point(21, 106)
        Label48.Name = "Label48"
        Label48.Size = New Size(170, 17)
        Label48.TabIndex = 69
        Label48.Text = "Pgrout grouting pressure:"
        ' Label54
        Label54.AutoSize = True
        Label54.Location = New Point(301, 66)
        Label54.Name = "Label54"
        Label54.Size = New Size(20, 17)
        Label54.TabIndex = 68
        Label54.Text = "%"
        ' TextBox4
        TextBox4.Location = New Point(195, 63)
        TextBox4.Margin = New Padding(3, 2, 3, 2)
        TextBox4.Name = "TextBox4"
        TextBox4.Size = New Size(100, 22)
        TextBox4.TabIndex = 67
        ' Label55
        Label55.AutoSize = True
        Label55.Location = New Point(21, 68)
        Label55.Name = "Label55"
        Label55.Size = New Size(113, 17)
        Label55.TabIndex = 66
        Label55.Text = "stage 2 soil loss:"
        ' TextBox5
        TextBox5.Location = New Point(48, 30)
        TextBox5.Margin = New Padding(3, 2, 3, 2)
        TextBox5.Name = "TextBox5"
        TextBox5.Size = New Size(100, 22)
        TextBox5.TabIndex = 65
        ' Label56
        Label56.AutoSize = True
        Label56.Location = New Point(15, 150)
        Label56.Name = "Label56"
        Label56.Size = New Size(136, 17)
        Label56.TabIndex = 60
        Label56.Text = "staged construction:"
        ' Label57
        Label57.AutoSize = True
        Label57.Location = New Point(15, 31)
        Label57.Name = "Label57"
        Label57.Size = New Size(25, 17)
        Label57.TabIndex = 64
        Label57.Text = "xc:"
        ' ComboBox2
        ComboBox2.DropDownStyle = ComboBoxStyle.DropDownList
        ComboBox2.FormattingEnabled = True
        ComboBox2.Items.AddRange(New Object() {"2 stage construction (total soil loss, lining installation)", "4 stage construction (TBM,initial soil loss,grouting pressure, lining installation)"})
        ComboBox2.Location = New Point(155, 146)
        ComboBox2.Margin = New Padding(3, 2, 3, 2)
        ComboBox2.Name = "ComboBox2"
        ComboBox2.Size = New Size(317, 24)
        ComboBox2.TabIndex = 59
        ' Label58
        Label58.AutoSize = True
        Label58.Location = New Point(15, 111)
        Label58.Name = "Label58"
        Label58.Size = New Size(111, 17)
        Label58.TabIndex = 58
        Label58.Text = "Starting stage i :"
        ' ComboBox3
        ComboBox3.DropDownStyle = ComboBoxStyle.DropDownList
        ComboBox3.FormattingEnabled = True
        ComboBox3.Location = New Point(155, 108)
        ComboBox3.Margin = New Padding(3, 2, 3, 2)
        ComboBox3.Name = "ComboBox3"
        ComboBox3.Size = New Size(317, 24)
        ComboBox3.TabIndex = 57
        ' GroupBox21
        GroupBox21.Controls.Add(Label62)
        GroupBox21.Controls.Add(ComboBox5)
        GroupBox21.Controls.Add(Button1)
        GroupBox21.Controls.Add(Label59)
        GroupBox21.Controls.Add(TextBox6)
        GroupBox21.Controls.Add(Label60)
        GroupBox21.Controls.Add(Label61)
        GroupBox21.Controls.Add(ComboBox4)
        GroupBox21.Dock = DockStyle.Top
        GroupBox21.Location = New Point(3, 2)
        GroupBox21.Margin = New Padding(3, 2, 3, 2)
        GroupBox21.Name = "GroupBox21"
        GroupBox21.Padding = New Padding(3, 2, 3, 2)
        GroupBox21.Size = New Size(1904, 128)
        GroupBox21.TabIndex = 4
        GroupBox21.TabStop = False
        GroupBox21.Text = "Final Lining properties"
        ' Label62
        Label62.AutoSize = True
        Label62.Location = New Point(87, 18)
        Label62.Name = "Label62"
        Label62.Size = New Size(53, 17)
        Label62.TabIndex = 65
        Label62.Text = "Shape:"
        ' ComboBox5
        ComboBox5.DropDownStyle = ComboBoxStyle.DropDownList
        ComboBox5.FormattingEnabled = True
        ComboBox5.Items.AddRange(New Object() {"Multiple cell Culvert"})
        ComboBox5.Location = New Point(152, 16)
        ComboBox5.Margin = New Padding(3, 2, 3, 2)
        ComboBox5.Name = "ComboBox5"
        ComboBox5.Size = New Size(357, 24)
        ComboBox5.TabIndex = 64
        ' Button1
        Button1.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        Button1.Location = New Point(529, 52)
        Button1.Margin = New Padding(4)
        Button1.Name = "Button1"
        Button1.Size = New Size(133, 26)
        Button1.TabIndex = 63
        Button1.Text = "Edit sections"
        Button1.UseVisualStyleBackColor = False
        ' Label59
        Label59.AutoSize = True
        Label59.Location = New Point(221, 91)
        Label59.Name = "Label59"
        Label59.Size = New Size(19, 17)
        Label59.TabIndex = 62
        Label59.Text = "m"
        ' TextBox6
        TextBox6.Location = New Point(115, 89)
        TextBox6.Margin = New Padding(3, 2, 3, 2)
        TextBox6.Name = "TextBox6"
        TextBox6.Size = New Size(100, 22)
        TextBox6.TabIndex = 61
        ' Label60
        Label60.AutoSize = True
        Label60.Location = New Point(12, 91)
        Label60.Name = "Label60"
        Label60.Size = New Size(98, 17)
        Label60.TabIndex = 60
        Label60.Text = "Lining Radius:"
        ' Label61
        Label61.AutoSize = True
        Label61.Location = New Point(12, 54)
        Label61.Name = "Label61"
        Label61.Size = New Size(131, 17)
        Label61.TabIndex = 58
        Label61.Text = "Final Lining Section"
        ' ComboBox4
        ComboBox4.DropDownStyle = ComboBoxStyle.DropDownList
        ComboBox4.FormattingEnabled = True
        ComboBox4.Location = New Point(152, 52)
        ComboBox4.Margin = New Padding(3, 2, 3, 2)
        ComboBox4.Name = "ComboBox4"
        ComboBox4.Size = New Size(357, 24)
        ComboBox4.TabIndex = 57
        ' GroupBox3
        GroupBox3.Controls.Add(BTNOk)
        GroupBox3.Controls.Add(BTNCancel)
        GroupBox3.Dock = DockStyle.Bottom
        GroupBox3.Location = New Point(0, 786)
        GroupBox3.Margin = New Padding(3, 2, 3, 2)
        GroupBox3.Name = "GroupBox3"
        GroupBox3.Padding = New Padding(3, 2, 3, 2)
        GroupBox3.Size = New Size(1924, 50)
        GroupBox3.TabIndex = 2
        GroupBox3.TabStop = False
        ' BTNOk
        BTNOk.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        BTNOk.Dock = DockStyle.Right
        BTNOk.Location = New Point(1721, 17)
        BTNOk.Margin = New Padding(4)
        BTNOk.Name = "BTNOk"
        BTNOk.Size = New Size(100, 31)
        BTNOk.TabIndex = 47
        BTNOk.Text = "Add"
        BTNOk.UseVisualStyleBackColor = False
        ' BTNCancel
        BTNCancel.BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        BTNCancel.Dock = DockStyle.Right
        BTNCancel.Location = New Point(1821, 17)
        BTNCancel.Margin = New Padding(4)
        BTNCancel.Name = "BTNCancel"
        BTNCancel.Size = New Size(100, 31)
        BTNCancel.TabIndex = 48
        BTNCancel.Text = "Cancel"
        BTNCancel.UseVisualStyleBackColor = False
        ' Tunnel_Wizard
        AutoScaleDimensions = New SizeF(8F, 16F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.FromArgb(CByte(213), CByte(228), CByte(242))
        ClientSize = New Size(1924, 836)
        Controls.Add(GroupBox2)
        Controls.Add(GroupBox3)
        Controls.Add(GroupBox1)
        FormBorderStyle = FormBorderStyle.FixedSingle
        Margin = New Padding(3, 2, 3, 2)
        MaximizeBox = False
        MinimizeBox = False
        Name = "Tunnel_Wizard"
        ShowIcon = False
        Text = "Tunnel Wizard"
        GroupBox1.ResumeLayout(False)
        GroupBox2.ResumeLayout(False)
        TAB_tunneltype.ResumeLayout(False)
        TabPage1.ResumeLayout(False)
        GroupBox16.ResumeLayout(False)
        CType(PictureBox2, ComponentModel.ISupportInitialize).EndInit()
        GroupBox6.ResumeLayout(False)
        CType(pic_tbm_side, ComponentModel.ISupportInitialize).EndInit()
        GroupBox5.ResumeLayout(False)
        GroupBox5.PerformLayout()
        TAB_tbm.ResumeLayout(False)
        TabPage4.ResumeLayout(False)
        TabPage4.PerformLayout()
        TabPage5.ResumeLayout(False)
        TabPage5.PerformLayout()
        GroupBox4.ResumeLayout(False)
        GroupBox4.PerformLayout()
        TabPage2.ResumeLayout(False)
        TAB_SEM_shape.ResumeLayout(False)
        TabPage8.ResumeLayout(False)
        TabPage8.PerformLayout()
        TabPage9.ResumeLayout(False)
        CType(DataGridView1, ComponentModel.ISupportInitialize).EndInit()
        GroupBox15.ResumeLayout(False)
        GroupBox15.PerformLayout()
        GRB_rockbolt.ResumeLayout(False)
        GRB_rockbolt.PerformLayout()
        GroupBox14.ResumeLayout(False)
        GroupBox13.ResumeLayout(False)
        CType(PCB_SEM_side, ComponentModel.ISupportInitialize).EndInit()
        GroupBox8.ResumeLayout(False)
        CType(PCB_SEM_section, ComponentModel.ISupportInitialize).EndInit()
        GroupBox10.ResumeLayout(False)
        GroupBox10.PerformLayout()
        GroupBox9.ResumeLayout(False)
        TAB_SEM_constructiontype.ResumeLayout(False)
        TabPage10.ResumeLayout(False)
        TabPage10.PerformLayout()
        TAB_SEM_excsteps.ResumeLayout(False)
        TabPage6.ResumeLayout(False)
        TabPage6.PerformLayout()
        TabPage7.ResumeLayout(False)
        TabPage7.PerformLayout()
        TabPage13.ResumeLayout(False)
        CType(DataGridView2, ComponentModel.ISupportInitialize).EndInit()
        TabPage3.ResumeLayout(False)
        GroupBox17.ResumeLayout(False)
        CType(PictureBox3, ComponentModel.ISupportInitialize).EndInit()
        GroupBox7.ResumeLayout(False)
        CType(PictureBox1, ComponentModel.ISupportInitialize).EndInit()
        GroupBox11.ResumeLayout(False)
        GroupBox11.PerformLayout()
        GroupBox12.ResumeLayout(False)
        GroupBox12.PerformLayout()
        TabPage15.ResumeLayout(False)
        GroupBox18.ResumeLayout(False)
        CType(PictureBox4, ComponentModel.ISupportInitialize).EndInit()
        GroupBox19.ResumeLayout(False)
        CType(PictureBox5, ComponentModel.ISupportInitialize).EndInit()
        GroupBox20.ResumeLayout(False)
        GroupBox20.PerformLayout()
        TabControl1.ResumeLayout(False)
        TabPage16.ResumeLayout(False)
        TabPage16.PerformLayout()
        TabPage17.ResumeLayout(False)
        TabPage17.PerformLayout()
        GroupBox21.ResumeLayout(False)
        GroupBox21.PerformLayout()
        GroupBox3.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

End Class
