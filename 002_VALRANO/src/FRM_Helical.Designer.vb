Partial Class FRM_Helical
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Helical))
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.LST_Tiebacks = New System.Windows.Forms.ListBox()
        Me.RBTN_New1 = New Elegant.Ui.Button()
        Me.RBTN_Delete1 = New Elegant.Ui.Button()
        Me.BTN_Magnum = New Elegant.Ui.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Panel_PlateTable = New Elegant.Ui.Panel()
        Me.DGV_Plates = New System.Windows.Forms.DataGridView()
        Me.COL_Dh = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_S = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_TH = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_AEFF = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Qs = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.BTN_DelPlate = New Elegant.Ui.Button()
        Me.BTN_AddPlate = New Elegant.Ui.Button()
        Me.Panel_Plate_Single = New Elegant.Ui.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LAB_L1 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TXT_S = New System.Windows.Forms.TextBox()
        Me.TXT_Aeffect = New System.Windows.Forms.TextBox()
        Me.LAB_L2 = New System.Windows.Forms.Label()
        Me.TXT_Dhelix = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.LAB_A1 = New System.Windows.Forms.Label()
        Me.LAB_D6 = New System.Windows.Forms.Label()
        Me.TXT_Qs = New System.Windows.Forms.TextBox()
        Me.TXT_Pitch = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.LAB_D5 = New System.Windows.Forms.Label()
        Me.TXT_Th = New System.Windows.Forms.TextBox()
        Me.Panel1 = New Elegant.Ui.Panel()
        Me.CHK_UseDifferentPlates = New System.Windows.Forms.CheckBox()
        Me.TXT_Nhelix = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.TXT_InitialOffset = New System.Windows.Forms.TextBox()
        Me.LAB_L4 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.LAB_F11 = New System.Windows.Forms.Label()
        Me.TXT_Qut = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TXT_Dgrout = New System.Windows.Forms.TextBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.LAB_D4 = New System.Windows.Forms.Label()
        Me.CHK_IsGrouted = New System.Windows.Forms.CheckBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TXT_Qshaft = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TXT_Telastic = New System.Windows.Forms.TextBox()
        Me.LAB_M2 = New System.Windows.Forms.Label()
        Me.LAB_M1 = New System.Windows.Forms.Label()
        Me.TXT_Tplastic = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.LAB_Sx3 = New System.Windows.Forms.Label()
        Me.TXT_Zxx = New System.Windows.Forms.TextBox()
        Me.D_Zxx = New System.Windows.Forms.Label()
        Me.D_j = New System.Windows.Forms.Label()
        Me.TXT_J = New System.Windows.Forms.TextBox()
        Me.LAB_I3 = New System.Windows.Forms.Label()
        Me.D_rx = New System.Windows.Forms.Label()
        Me.TXT_rX = New System.Windows.Forms.TextBox()
        Me.LAB_D3 = New System.Windows.Forms.Label()
        Me.D_Ixx = New System.Windows.Forms.Label()
        Me.TXT_Ixx = New System.Windows.Forms.TextBox()
        Me.LAB_Sx1 = New System.Windows.Forms.Label()
        Me.LAB_I1 = New System.Windows.Forms.Label()
        Me.TXT_Sxx = New System.Windows.Forms.TextBox()
        Me.D_Sxx = New System.Windows.Forms.Label()
        Me.TXT_Tp = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LAB_D2 = New System.Windows.Forms.Label()
        Me.TXT_Dp = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.LAB_D1 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.LAB_E2 = New System.Windows.Forms.Label()
        Me.LAB_Fc1 = New System.Windows.Forms.Label()
        Me.LAB_Fc2 = New System.Windows.Forms.Label()
        Me.TXT_Apipe = New System.Windows.Forms.TextBox()
        Me.CBX_Fu = New System.Windows.Forms.ComboBox()
        Me.CBX_fy = New System.Windows.Forms.ComboBox()
        Me.TXT_Efree = New System.Windows.Forms.TextBox()
        Me.LAB_A2 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TXT_WEB = New System.Windows.Forms.TextBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.TXT_TEL = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.TXT_MAN = New System.Windows.Forms.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.EfgGroupBox_ShearResistance = New System.Windows.Forms.GroupBox()
        Me.GRB_Shaft = New System.Windows.Forms.GroupBox()
        Me.EfgGroupBox10 = New System.Windows.Forms.GroupBox()
        Me.TXT_Cdens = New System.Windows.Forms.TextBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.CHK_Cdens = New System.Windows.Forms.CheckBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.CHK_UseAdhesion = New System.Windows.Forms.CheckBox()
        Me.TXT_Ca2 = New System.Windows.Forms.TextBox()
        Me.TXT_Clim2 = New System.Windows.Forms.TextBox()
        Me.TXT_Clim1 = New System.Windows.Forms.TextBox()
        Me.LAB_COH = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.TXT_Ca1 = New System.Windows.Forms.TextBox()
        Me.LAB_S3 = New System.Windows.Forms.Label()
        Me.EfgGroupBox9 = New System.Windows.Forms.GroupBox()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.TXT_DFRC = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TXT_DFRP = New System.Windows.Forms.TextBox()
        Me.EfgGroupBox7 = New System.Windows.Forms.GroupBox()
        Me.CHK_UseSoilBonds = New System.Windows.Forms.CheckBox()
        Me.LAB_Bond = New System.Windows.Forms.Label()
        Me.CHK_Pressure = New System.Windows.Forms.CheckBox()
        Me.TXT_Pressure = New System.Windows.Forms.TextBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.CHK_IncludeShaftFriction = New System.Windows.Forms.CheckBox()
        Me.TXT_SVElimit = New System.Windows.Forms.TextBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.LAB_S2 = New System.Windows.Forms.Label()
        Me.CHK_UseLimitSVE = New System.Windows.Forms.CheckBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.GRB_Torque = New System.Windows.Forms.GroupBox()
        Me.BTN_KT_EST = New Elegant.Ui.Button()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.TXT_Kt = New System.Windows.Forms.TextBox()
        Me.TXT_TorqueRating = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.EfgGroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.RB_Method_Torque = New System.Windows.Forms.RadioButton()
        Me.RB_Method_Resistance = New System.Windows.Forms.RadioButton()
        Me.TXT_FSgeotech = New System.Windows.Forms.TextBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TXT_Emod = New System.Windows.Forms.TextBox()
        Me.EfgGroupBox13 = New System.Windows.Forms.GroupBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.CHK_UserGeoCap = New System.Windows.Forms.CheckBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.LAB_F2 = New System.Windows.Forms.Label()
        Me.LAB_F1 = New System.Windows.Forms.Label()
        Me.TXT_FallGeo = New System.Windows.Forms.TextBox()
        Me.TXT_FmaxGeo = New System.Windows.Forms.TextBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.BTN_FreeColor = New System.Windows.Forms.Button()
        Me.BTN_FixColor = New System.Windows.Forms.Button()
        Me.EfgGroupBox11 = New System.Windows.Forms.GroupBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.TXT_Allfactor = New System.Windows.Forms.TextBox()
        Me.EfgGroupBox15 = New System.Windows.Forms.GroupBox()
        Me.CHK_UseWire = New System.Windows.Forms.CheckBox()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        Me.CNTM_Kt = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.InchKt10ftToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InchKt9ft30mToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InchKt8ft26mToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InchKt7ft23mToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NCClayKt10ft33mToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OCClayKt12ftToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SensitiveClayKt10ftToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SandsKt12ft396mToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.Panel_PlateTable.SuspendLayout()
        CType(Me.DGV_Plates, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.Panel_Plate_Single.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.EfgGroupBox_ShearResistance.SuspendLayout()
        Me.GRB_Shaft.SuspendLayout()
        Me.EfgGroupBox10.SuspendLayout()
        Me.EfgGroupBox9.SuspendLayout()
        Me.EfgGroupBox7.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GRB_Torque.SuspendLayout()
        Me.EfgGroupBox5.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.EfgGroupBox13.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.EfgGroupBox11.SuspendLayout()
        Me.EfgGroupBox15.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CNTM_Kt.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Panel3.Controls.Add(Me.BTNCancel)
        Me.Panel3.Controls.Add(Me.BTNOk)
        Me.Panel3.Controls.Add(Me.GroupBox1)
        Me.Panel3.Controls.Add(Me.TabControl1)
        Me.Panel3.Controls.Add(Me.EfgGroupBox15)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(741, 543)
        Me.Panel3.TabIndex = 52
        '
        'BTNCancel
        '
        Me.BTNCancel.Id = "192be411-9d48-4a97-8387-b04ef8175f07"
        Me.BTNCancel.Location = New System.Drawing.Point(657, 503)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(71, 23)
        Me.BTNCancel.TabIndex = 51
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Id = "fd75827d-925c-42c5-9279-cf6ddac23702"
        Me.BTNOk.Location = New System.Drawing.Point(573, 503)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(69, 23)
        Me.BTNOk.TabIndex = 50
        Me.BTNOk.Text = "OK"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Panel2)
        Me.GroupBox1.Controls.Add(Me.RBTN_New1)
        Me.GroupBox1.Controls.Add(Me.RBTN_Delete1)
        Me.GroupBox1.Controls.Add(Me.BTN_Magnum)
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(195, 478)
        Me.GroupBox1.TabIndex = 43
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Helical sections"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.LST_Tiebacks)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(3, 16)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(189, 330)
        Me.Panel2.TabIndex = 21
        '
        'LST_Tiebacks
        '
        Me.LST_Tiebacks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LST_Tiebacks.FormattingEnabled = True
        Me.LST_Tiebacks.Location = New System.Drawing.Point(0, 0)
        Me.LST_Tiebacks.Name = "LST_Tiebacks"
        Me.LST_Tiebacks.Size = New System.Drawing.Size(189, 330)
        Me.LST_Tiebacks.TabIndex = 17
        '
        'RBTN_New1
        '
        Me.RBTN_New1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_New1.Id = "a3c52003-8cd3-4306-be8a-bb5a8a33e956"
        Me.RBTN_New1.Location = New System.Drawing.Point(3, 346)
        Me.RBTN_New1.Name = "RBTN_New1"
        Me.RBTN_New1.Size = New System.Drawing.Size(189, 43)
        Me.RBTN_New1.TabIndex = 19
        Me.RBTN_New1.Text = "Add new helical section"
        Me.RBTN_New1.WordWrap = True
        '
        'RBTN_Delete1
        '
        Me.RBTN_Delete1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_Delete1.Id = "39ba7509-34df-442e-a44d-a06b5ba1f8fd"
        Me.RBTN_Delete1.Location = New System.Drawing.Point(3, 389)
        Me.RBTN_Delete1.Name = "RBTN_Delete1"
        Me.RBTN_Delete1.Size = New System.Drawing.Size(189, 43)
        Me.RBTN_Delete1.TabIndex = 20
        Me.RBTN_Delete1.Text = "Delete selected helical section"
        Me.RBTN_Delete1.WordWrap = True
        '
        'BTN_Magnum
        '
        Me.BTN_Magnum.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_Magnum.Id = "5a4937ec-4bb9-43d2-ac68-b1267abae7ef"
        Me.BTN_Magnum.InformativenessMinimumLevel = "Elegant.Ui.ButtonInformativenessLevel:LargeImage"
        Me.BTN_Magnum.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_Magnum.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_Magnum.Location = New System.Drawing.Point(3, 432)
        Me.BTN_Magnum.Name = "BTN_Magnum"
        Me.BTN_Magnum.Size = New System.Drawing.Size(189, 43)
        Me.BTN_Magnum.TabIndex = 22
        Me.BTN_Magnum.WordWrap = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(200, 3)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(538, 478)
        Me.TabControl1.TabIndex = 16
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.GroupBox4)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(530, 452)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "A. General"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Panel_PlateTable)
        Me.GroupBox4.Controls.Add(Me.Panel_Plate_Single)
        Me.GroupBox4.Controls.Add(Me.Panel1)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox4.Location = New System.Drawing.Point(3, 259)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(524, 190)
        Me.GroupBox4.TabIndex = 46
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "3. Helix dimensions and properties"
        '
        'Panel_PlateTable
        '
        Me.Panel_PlateTable.Controls.Add(Me.DGV_Plates)
        Me.Panel_PlateTable.Controls.Add(Me.Panel4)
        Me.Panel_PlateTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_PlateTable.Id = "4dba11d3-e13e-4e39-9e38-23c8db83d4bb"
        Me.Panel_PlateTable.Location = New System.Drawing.Point(3, 90)
        Me.Panel_PlateTable.Name = "Panel_PlateTable"
        Me.Panel_PlateTable.Size = New System.Drawing.Size(518, 97)
        Me.Panel_PlateTable.TabIndex = 118
        Me.Panel_PlateTable.Text = "Panel4"
        '
        'DGV_Plates
        '
        Me.DGV_Plates.AllowUserToAddRows = False
        Me.DGV_Plates.AllowUserToDeleteRows = False
        Me.DGV_Plates.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Plates.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_Dh, Me.COL_S, Me.COL_TH, Me.COL_AEFF, Me.COL_Qs})
        Me.DGV_Plates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_Plates.Location = New System.Drawing.Point(0, 0)
        Me.DGV_Plates.Name = "DGV_Plates"
        Me.DGV_Plates.RowHeadersWidth = 50
        Me.DGV_Plates.Size = New System.Drawing.Size(518, 69)
        Me.DGV_Plates.TabIndex = 0
        '
        'COL_Dh
        '
        Me.COL_Dh.HeaderText = "Diameter"
        Me.COL_Dh.Name = "COL_Dh"
        Me.COL_Dh.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_Dh.Width = 90
        '
        'COL_S
        '
        Me.COL_S.HeaderText = "Spacing"
        Me.COL_S.Name = "COL_S"
        Me.COL_S.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_S.Width = 90
        '
        'COL_TH
        '
        Me.COL_TH.HeaderText = "Thick"
        Me.COL_TH.Name = "COL_TH"
        Me.COL_TH.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_TH.Width = 90
        '
        'COL_AEFF
        '
        Me.COL_AEFF.HeaderText = "Effective Area"
        Me.COL_AEFF.Name = "COL_AEFF"
        Me.COL_AEFF.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_AEFF.Width = 90
        '
        'COL_Qs
        '
        Me.COL_Qs.HeaderText = "Ult. Capacity"
        Me.COL_Qs.Name = "COL_Qs"
        Me.COL_Qs.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_Qs.Width = 90
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.BTN_DelPlate)
        Me.Panel4.Controls.Add(Me.BTN_AddPlate)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Location = New System.Drawing.Point(0, 69)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(518, 28)
        Me.Panel4.TabIndex = 1
        '
        'BTN_DelPlate
        '
        Me.BTN_DelPlate.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTN_DelPlate.Id = "ddde6e4d-54f8-4323-b005-6cec475d56b6"
        Me.BTN_DelPlate.Location = New System.Drawing.Point(274, 0)
        Me.BTN_DelPlate.Name = "BTN_DelPlate"
        Me.BTN_DelPlate.Size = New System.Drawing.Size(244, 28)
        Me.BTN_DelPlate.TabIndex = 52
        Me.BTN_DelPlate.Text = "Delete selected plate"
        Me.BTN_DelPlate.WordWrap = True
        '
        'BTN_AddPlate
        '
        Me.BTN_AddPlate.Dock = System.Windows.Forms.DockStyle.Left
        Me.BTN_AddPlate.Id = "76b19f82-7960-4145-abd8-fb4a121320e0"
        Me.BTN_AddPlate.Location = New System.Drawing.Point(0, 0)
        Me.BTN_AddPlate.Name = "BTN_AddPlate"
        Me.BTN_AddPlate.Size = New System.Drawing.Size(221, 28)
        Me.BTN_AddPlate.TabIndex = 51
        Me.BTN_AddPlate.Text = "Add a new plate"
        Me.BTN_AddPlate.WordWrap = True
        '
        'Panel_Plate_Single
        '
        Me.Panel_Plate_Single.Controls.Add(Me.Label3)
        Me.Panel_Plate_Single.Controls.Add(Me.LAB_L1)
        Me.Panel_Plate_Single.Controls.Add(Me.Label23)
        Me.Panel_Plate_Single.Controls.Add(Me.Label26)
        Me.Panel_Plate_Single.Controls.Add(Me.Label15)
        Me.Panel_Plate_Single.Controls.Add(Me.TXT_S)
        Me.Panel_Plate_Single.Controls.Add(Me.TXT_Aeffect)
        Me.Panel_Plate_Single.Controls.Add(Me.LAB_L2)
        Me.Panel_Plate_Single.Controls.Add(Me.TXT_Dhelix)
        Me.Panel_Plate_Single.Controls.Add(Me.Label19)
        Me.Panel_Plate_Single.Controls.Add(Me.LAB_A1)
        Me.Panel_Plate_Single.Controls.Add(Me.LAB_D6)
        Me.Panel_Plate_Single.Controls.Add(Me.TXT_Qs)
        Me.Panel_Plate_Single.Controls.Add(Me.TXT_Pitch)
        Me.Panel_Plate_Single.Controls.Add(Me.Label24)
        Me.Panel_Plate_Single.Controls.Add(Me.Label5)
        Me.Panel_Plate_Single.Controls.Add(Me.Label16)
        Me.Panel_Plate_Single.Controls.Add(Me.LAB_D5)
        Me.Panel_Plate_Single.Controls.Add(Me.TXT_Th)
        Me.Panel_Plate_Single.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel_Plate_Single.Id = "dc211713-3bcb-4c8a-a7cf-fd879770e4c3"
        Me.Panel_Plate_Single.Location = New System.Drawing.Point(3, 66)
        Me.Panel_Plate_Single.Name = "Panel_Plate_Single"
        Me.Panel_Plate_Single.Size = New System.Drawing.Size(518, 24)
        Me.Panel_Plate_Single.TabIndex = 117
        Me.Panel_Plate_Single.Text = "Panel4"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(3, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(82, 19)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Helix diameter"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L1
        '
        Me.LAB_L1.Location = New System.Drawing.Point(150, 12)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(24, 16)
        Me.LAB_L1.TabIndex = 4
        Me.LAB_L1.Text = "in"
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(464, 65)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(48, 19)
        Me.Label23.TabIndex = 104
        Me.Label23.Text = "kip"
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(3, 36)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(82, 19)
        Me.Label26.TabIndex = 106
        Me.Label26.Text = "Helix spacing"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(189, 6)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(80, 26)
        Me.Label15.TabIndex = 12
        Me.Label15.Text = "Effective helix area Ah"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_S
        '
        Me.TXT_S.Location = New System.Drawing.Point(91, 35)
        Me.TXT_S.Name = "TXT_S"
        Me.TXT_S.Size = New System.Drawing.Size(55, 20)
        Me.TXT_S.TabIndex = 107
        '
        'TXT_Aeffect
        '
        Me.TXT_Aeffect.Location = New System.Drawing.Point(274, 8)
        Me.TXT_Aeffect.Name = "TXT_Aeffect"
        Me.TXT_Aeffect.Size = New System.Drawing.Size(55, 20)
        Me.TXT_Aeffect.TabIndex = 13
        '
        'LAB_L2
        '
        Me.LAB_L2.Location = New System.Drawing.Point(150, 39)
        Me.LAB_L2.Name = "LAB_L2"
        Me.LAB_L2.Size = New System.Drawing.Size(24, 16)
        Me.LAB_L2.TabIndex = 108
        Me.LAB_L2.Text = "in"
        '
        'TXT_Dhelix
        '
        Me.TXT_Dhelix.Location = New System.Drawing.Point(91, 8)
        Me.TXT_Dhelix.Name = "TXT_Dhelix"
        Me.TXT_Dhelix.Size = New System.Drawing.Size(55, 20)
        Me.TXT_Dhelix.TabIndex = 2
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(370, 28)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(142, 27)
        Me.Label19.TabIndex = 105
        Me.Label19.Text = "Ultimate tension capacity" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "For one helix"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'LAB_A1
        '
        Me.LAB_A1.Location = New System.Drawing.Point(333, 11)
        Me.LAB_A1.Name = "LAB_A1"
        Me.LAB_A1.Size = New System.Drawing.Size(32, 16)
        Me.LAB_A1.TabIndex = 14
        Me.LAB_A1.Text = "in^2"
        '
        'LAB_D6
        '
        Me.LAB_D6.Location = New System.Drawing.Point(333, 40)
        Me.LAB_D6.Name = "LAB_D6"
        Me.LAB_D6.Size = New System.Drawing.Size(24, 16)
        Me.LAB_D6.TabIndex = 17
        Me.LAB_D6.Text = "in"
        '
        'TXT_Qs
        '
        Me.TXT_Qs.Location = New System.Drawing.Point(409, 63)
        Me.TXT_Qs.Name = "TXT_Qs"
        Me.TXT_Qs.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Qs.TabIndex = 103
        '
        'TXT_Pitch
        '
        Me.TXT_Pitch.Location = New System.Drawing.Point(274, 36)
        Me.TXT_Pitch.Name = "TXT_Pitch"
        Me.TXT_Pitch.Size = New System.Drawing.Size(55, 20)
        Me.TXT_Pitch.TabIndex = 16
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(386, 10)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(77, 18)
        Me.Label24.TabIndex = 102
        Me.Label24.Text = "Qhelix"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(186, 37)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(82, 19)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "Helix pitch"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(1, 62)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(82, 19)
        Me.Label16.TabIndex = 18
        Me.Label16.Text = "Helix thickness"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_D5
        '
        Me.LAB_D5.Location = New System.Drawing.Point(148, 65)
        Me.LAB_D5.Name = "LAB_D5"
        Me.LAB_D5.Size = New System.Drawing.Size(24, 16)
        Me.LAB_D5.TabIndex = 20
        Me.LAB_D5.Text = "in"
        '
        'TXT_Th
        '
        Me.TXT_Th.Location = New System.Drawing.Point(89, 61)
        Me.TXT_Th.Name = "TXT_Th"
        Me.TXT_Th.Size = New System.Drawing.Size(55, 20)
        Me.TXT_Th.TabIndex = 19
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CHK_UseDifferentPlates)
        Me.Panel1.Controls.Add(Me.TXT_Nhelix)
        Me.Panel1.Controls.Add(Me.Label34)
        Me.Panel1.Controls.Add(Me.Label31)
        Me.Panel1.Controls.Add(Me.TXT_InitialOffset)
        Me.Panel1.Controls.Add(Me.LAB_L4)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Id = "36080607-e854-4cd1-ac4c-bd8ec8368f4d"
        Me.Panel1.Location = New System.Drawing.Point(3, 16)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(518, 50)
        Me.Panel1.TabIndex = 116
        Me.Panel1.Text = "Panel1"
        '
        'CHK_UseDifferentPlates
        '
        Me.CHK_UseDifferentPlates.AutoSize = True
        Me.CHK_UseDifferentPlates.Location = New System.Drawing.Point(268, 29)
        Me.CHK_UseDifferentPlates.Name = "CHK_UseDifferentPlates"
        Me.CHK_UseDifferentPlates.Size = New System.Drawing.Size(138, 17)
        Me.CHK_UseDifferentPlates.TabIndex = 116
        Me.CHK_UseDifferentPlates.Text = "Use different size plates"
        Me.CHK_UseDifferentPlates.UseVisualStyleBackColor = True
        '
        'TXT_Nhelix
        '
        Me.TXT_Nhelix.Location = New System.Drawing.Point(244, 7)
        Me.TXT_Nhelix.Name = "TXT_Nhelix"
        Me.TXT_Nhelix.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Nhelix.TabIndex = 110
        '
        'Label34
        '
        Me.Label34.Location = New System.Drawing.Point(310, 6)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(82, 19)
        Me.Label34.TabIndex = 113
        Me.Label34.Text = "End offset"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label31
        '
        Me.Label31.Location = New System.Drawing.Point(6, 1)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(234, 27)
        Me.Label31.TabIndex = 112
        Me.Label31.Text = "Number of helix plates" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(recommend 1 to 6)"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_InitialOffset
        '
        Me.TXT_InitialOffset.Location = New System.Drawing.Point(409, 5)
        Me.TXT_InitialOffset.Name = "TXT_InitialOffset"
        Me.TXT_InitialOffset.Size = New System.Drawing.Size(49, 20)
        Me.TXT_InitialOffset.TabIndex = 114
        '
        'LAB_L4
        '
        Me.LAB_L4.Location = New System.Drawing.Point(459, 9)
        Me.LAB_L4.Name = "LAB_L4"
        Me.LAB_L4.Size = New System.Drawing.Size(24, 16)
        Me.LAB_L4.TabIndex = 115
        Me.LAB_L4.Text = "in"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.LAB_F11)
        Me.GroupBox3.Controls.Add(Me.TXT_Qut)
        Me.GroupBox3.Controls.Add(Me.Label18)
        Me.GroupBox3.Controls.Add(Me.TXT_Dgrout)
        Me.GroupBox3.Controls.Add(Me.Label52)
        Me.GroupBox3.Controls.Add(Me.LAB_D4)
        Me.GroupBox3.Controls.Add(Me.CHK_IsGrouted)
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.TXT_Qshaft)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.TXT_Telastic)
        Me.GroupBox3.Controls.Add(Me.LAB_M2)
        Me.GroupBox3.Controls.Add(Me.LAB_M1)
        Me.GroupBox3.Controls.Add(Me.TXT_Tplastic)
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.LAB_Sx3)
        Me.GroupBox3.Controls.Add(Me.TXT_Zxx)
        Me.GroupBox3.Controls.Add(Me.D_Zxx)
        Me.GroupBox3.Controls.Add(Me.D_j)
        Me.GroupBox3.Controls.Add(Me.TXT_J)
        Me.GroupBox3.Controls.Add(Me.LAB_I3)
        Me.GroupBox3.Controls.Add(Me.D_rx)
        Me.GroupBox3.Controls.Add(Me.TXT_rX)
        Me.GroupBox3.Controls.Add(Me.LAB_D3)
        Me.GroupBox3.Controls.Add(Me.D_Ixx)
        Me.GroupBox3.Controls.Add(Me.TXT_Ixx)
        Me.GroupBox3.Controls.Add(Me.LAB_Sx1)
        Me.GroupBox3.Controls.Add(Me.LAB_I1)
        Me.GroupBox3.Controls.Add(Me.TXT_Sxx)
        Me.GroupBox3.Controls.Add(Me.D_Sxx)
        Me.GroupBox3.Controls.Add(Me.TXT_Tp)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.LAB_D2)
        Me.GroupBox3.Controls.Add(Me.TXT_Dp)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.LAB_D1)
        Me.GroupBox3.Controls.Add(Me.Label46)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.Label20)
        Me.GroupBox3.Controls.Add(Me.LAB_E2)
        Me.GroupBox3.Controls.Add(Me.LAB_Fc1)
        Me.GroupBox3.Controls.Add(Me.LAB_Fc2)
        Me.GroupBox3.Controls.Add(Me.TXT_Apipe)
        Me.GroupBox3.Controls.Add(Me.CBX_Fu)
        Me.GroupBox3.Controls.Add(Me.CBX_fy)
        Me.GroupBox3.Controls.Add(Me.TXT_Efree)
        Me.GroupBox3.Controls.Add(Me.LAB_A2)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox3.Location = New System.Drawing.Point(3, 65)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(524, 194)
        Me.GroupBox3.TabIndex = 45
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "2. Shaft-pipe dimensions and properties"
        '
        'LAB_F11
        '
        Me.LAB_F11.Location = New System.Drawing.Point(461, 170)
        Me.LAB_F11.Name = "LAB_F11"
        Me.LAB_F11.Size = New System.Drawing.Size(48, 17)
        Me.LAB_F11.TabIndex = 111
        Me.LAB_F11.Text = "kip"
        '
        'TXT_Qut
        '
        Me.TXT_Qut.Location = New System.Drawing.Point(413, 168)
        Me.TXT_Qut.Name = "TXT_Qut"
        Me.TXT_Qut.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Qut.TabIndex = 110
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(336, 169)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(77, 18)
        Me.Label18.TabIndex = 109
        Me.Label18.Text = "Qultimate"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Dgrout
        '
        Me.TXT_Dgrout.Location = New System.Drawing.Point(94, 149)
        Me.TXT_Dgrout.Name = "TXT_Dgrout"
        Me.TXT_Dgrout.Size = New System.Drawing.Size(55, 20)
        Me.TXT_Dgrout.TabIndex = 108
        '
        'Label52
        '
        Me.Label52.Location = New System.Drawing.Point(16, 145)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(72, 29)
        Me.Label52.TabIndex = 107
        Me.Label52.Text = "Grouted diameter"
        Me.Label52.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_D4
        '
        Me.LAB_D4.Location = New System.Drawing.Point(153, 152)
        Me.LAB_D4.Name = "LAB_D4"
        Me.LAB_D4.Size = New System.Drawing.Size(32, 14)
        Me.LAB_D4.TabIndex = 106
        Me.LAB_D4.Text = "in"
        '
        'CHK_IsGrouted
        '
        Me.CHK_IsGrouted.AutoSize = True
        Me.CHK_IsGrouted.Location = New System.Drawing.Point(19, 126)
        Me.CHK_IsGrouted.Name = "CHK_IsGrouted"
        Me.CHK_IsGrouted.Size = New System.Drawing.Size(147, 17)
        Me.CHK_IsGrouted.TabIndex = 105
        Me.CHK_IsGrouted.Text = "Shaft is grouted externally"
        Me.CHK_IsGrouted.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(361, 126)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(148, 20)
        Me.Label14.TabIndex = 101
        Me.Label14.Text = "Tensile shaft capacity"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(461, 147)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(48, 17)
        Me.Label10.TabIndex = 100
        Me.Label10.Text = "kip"
        '
        'TXT_Qshaft
        '
        Me.TXT_Qshaft.Location = New System.Drawing.Point(413, 145)
        Me.TXT_Qshaft.Name = "TXT_Qshaft"
        Me.TXT_Qshaft.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Qshaft.TabIndex = 99
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(336, 146)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(77, 18)
        Me.Label12.TabIndex = 98
        Me.Label12.Text = "Qyield"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(346, 64)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(67, 16)
        Me.Label8.TabIndex = 92
        Me.Label8.Text = "Telastic"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Telastic
        '
        Me.TXT_Telastic.Location = New System.Drawing.Point(413, 64)
        Me.TXT_Telastic.Name = "TXT_Telastic"
        Me.TXT_Telastic.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Telastic.TabIndex = 93
        '
        'LAB_M2
        '
        Me.LAB_M2.Location = New System.Drawing.Point(461, 88)
        Me.LAB_M2.Name = "LAB_M2"
        Me.LAB_M2.Size = New System.Drawing.Size(51, 19)
        Me.LAB_M2.TabIndex = 97
        Me.LAB_M2.Text = "in^3"
        '
        'LAB_M1
        '
        Me.LAB_M1.Location = New System.Drawing.Point(461, 64)
        Me.LAB_M1.Name = "LAB_M1"
        Me.LAB_M1.Size = New System.Drawing.Size(40, 16)
        Me.LAB_M1.TabIndex = 94
        Me.LAB_M1.Text = "in^4"
        '
        'TXT_Tplastic
        '
        Me.TXT_Tplastic.Location = New System.Drawing.Point(413, 88)
        Me.TXT_Tplastic.Name = "TXT_Tplastic"
        Me.TXT_Tplastic.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Tplastic.TabIndex = 96
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(336, 89)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(77, 18)
        Me.Label13.TabIndex = 95
        Me.Label13.Text = "Tplastic"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(360, 46)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(143, 12)
        Me.Label7.TabIndex = 91
        Me.Label7.Text = "Torsional pipe capacity"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'LAB_Sx3
        '
        Me.LAB_Sx3.Location = New System.Drawing.Point(295, 96)
        Me.LAB_Sx3.Name = "LAB_Sx3"
        Me.LAB_Sx3.Size = New System.Drawing.Size(40, 16)
        Me.LAB_Sx3.TabIndex = 90
        Me.LAB_Sx3.Text = "in^3"
        '
        'TXT_Zxx
        '
        Me.TXT_Zxx.Location = New System.Drawing.Point(247, 96)
        Me.TXT_Zxx.Name = "TXT_Zxx"
        Me.TXT_Zxx.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Zxx.TabIndex = 89
        '
        'D_Zxx
        '
        Me.D_Zxx.Location = New System.Drawing.Point(213, 96)
        Me.D_Zxx.Name = "D_Zxx"
        Me.D_Zxx.Size = New System.Drawing.Size(34, 20)
        Me.D_Zxx.TabIndex = 88
        Me.D_Zxx.Text = "Zxx"
        Me.D_Zxx.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'D_j
        '
        Me.D_j.Location = New System.Drawing.Point(223, 122)
        Me.D_j.Name = "D_j"
        Me.D_j.Size = New System.Drawing.Size(24, 16)
        Me.D_j.TabIndex = 85
        Me.D_j.Text = "J"
        Me.D_j.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_J
        '
        Me.TXT_J.Location = New System.Drawing.Point(247, 122)
        Me.TXT_J.Name = "TXT_J"
        Me.TXT_J.Size = New System.Drawing.Size(48, 20)
        Me.TXT_J.TabIndex = 86
        '
        'LAB_I3
        '
        Me.LAB_I3.Location = New System.Drawing.Point(295, 122)
        Me.LAB_I3.Name = "LAB_I3"
        Me.LAB_I3.Size = New System.Drawing.Size(32, 16)
        Me.LAB_I3.TabIndex = 87
        Me.LAB_I3.Text = "in^4"
        '
        'D_rx
        '
        Me.D_rx.Location = New System.Drawing.Point(221, 147)
        Me.D_rx.Name = "D_rx"
        Me.D_rx.Size = New System.Drawing.Size(24, 16)
        Me.D_rx.TabIndex = 76
        Me.D_rx.Text = "rx"
        Me.D_rx.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_rX
        '
        Me.TXT_rX.Location = New System.Drawing.Point(248, 146)
        Me.TXT_rX.Name = "TXT_rX"
        Me.TXT_rX.Size = New System.Drawing.Size(48, 20)
        Me.TXT_rX.TabIndex = 77
        '
        'LAB_D3
        '
        Me.LAB_D3.Location = New System.Drawing.Point(296, 146)
        Me.LAB_D3.Name = "LAB_D3"
        Me.LAB_D3.Size = New System.Drawing.Size(49, 16)
        Me.LAB_D3.TabIndex = 78
        Me.LAB_D3.Text = "in"
        '
        'D_Ixx
        '
        Me.D_Ixx.Location = New System.Drawing.Point(223, 44)
        Me.D_Ixx.Name = "D_Ixx"
        Me.D_Ixx.Size = New System.Drawing.Size(24, 16)
        Me.D_Ixx.TabIndex = 70
        Me.D_Ixx.Text = "Ixx"
        Me.D_Ixx.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Ixx
        '
        Me.TXT_Ixx.Location = New System.Drawing.Point(247, 44)
        Me.TXT_Ixx.Name = "TXT_Ixx"
        Me.TXT_Ixx.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Ixx.TabIndex = 71
        '
        'LAB_Sx1
        '
        Me.LAB_Sx1.Location = New System.Drawing.Point(295, 68)
        Me.LAB_Sx1.Name = "LAB_Sx1"
        Me.LAB_Sx1.Size = New System.Drawing.Size(32, 16)
        Me.LAB_Sx1.TabIndex = 75
        Me.LAB_Sx1.Text = "in^3"
        '
        'LAB_I1
        '
        Me.LAB_I1.Location = New System.Drawing.Point(295, 44)
        Me.LAB_I1.Name = "LAB_I1"
        Me.LAB_I1.Size = New System.Drawing.Size(40, 16)
        Me.LAB_I1.TabIndex = 72
        Me.LAB_I1.Text = "in^4"
        '
        'TXT_Sxx
        '
        Me.TXT_Sxx.Location = New System.Drawing.Point(247, 68)
        Me.TXT_Sxx.Name = "TXT_Sxx"
        Me.TXT_Sxx.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Sxx.TabIndex = 74
        '
        'D_Sxx
        '
        Me.D_Sxx.Location = New System.Drawing.Point(214, 69)
        Me.D_Sxx.Name = "D_Sxx"
        Me.D_Sxx.Size = New System.Drawing.Size(33, 18)
        Me.D_Sxx.TabIndex = 73
        Me.D_Sxx.Text = "Sxx"
        Me.D_Sxx.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Tp
        '
        Me.TXT_Tp.Location = New System.Drawing.Point(94, 67)
        Me.TXT_Tp.Name = "TXT_Tp"
        Me.TXT_Tp.Size = New System.Drawing.Size(55, 20)
        Me.TXT_Tp.TabIndex = 54
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 68)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 16)
        Me.Label2.TabIndex = 53
        Me.Label2.Text = "Thickness"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_D2
        '
        Me.LAB_D2.Location = New System.Drawing.Point(153, 70)
        Me.LAB_D2.Name = "LAB_D2"
        Me.LAB_D2.Size = New System.Drawing.Size(32, 14)
        Me.LAB_D2.TabIndex = 52
        Me.LAB_D2.Text = "in"
        '
        'TXT_Dp
        '
        Me.TXT_Dp.Location = New System.Drawing.Point(94, 41)
        Me.TXT_Dp.Name = "TXT_Dp"
        Me.TXT_Dp.Size = New System.Drawing.Size(55, 20)
        Me.TXT_Dp.TabIndex = 51
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(396, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(13, 16)
        Me.Label1.TabIndex = 50
        Me.Label1.Text = "E"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(16, 42)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(72, 16)
        Me.Label17.TabIndex = 16
        Me.Label17.Text = "Diameter"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_D1
        '
        Me.LAB_D1.Location = New System.Drawing.Point(153, 44)
        Me.LAB_D1.Name = "LAB_D1"
        Me.LAB_D1.Size = New System.Drawing.Size(32, 14)
        Me.LAB_D1.TabIndex = 15
        Me.LAB_D1.Text = "in"
        '
        'Label46
        '
        Me.Label46.Location = New System.Drawing.Point(231, 16)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(16, 16)
        Me.Label46.TabIndex = 8
        Me.Label46.Text = "fu"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(78, 16)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(16, 16)
        Me.Label11.TabIndex = 8
        Me.Label11.Text = "fy"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(3, 97)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(88, 18)
        Me.Label20.TabIndex = 19
        Me.Label20.Text = "Area Apipe"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_E2
        '
        Me.LAB_E2.Location = New System.Drawing.Point(461, 16)
        Me.LAB_E2.Name = "LAB_E2"
        Me.LAB_E2.Size = New System.Drawing.Size(32, 16)
        Me.LAB_E2.TabIndex = 14
        Me.LAB_E2.Text = "ksi"
        '
        'LAB_Fc1
        '
        Me.LAB_Fc1.Location = New System.Drawing.Point(313, 16)
        Me.LAB_Fc1.Name = "LAB_Fc1"
        Me.LAB_Fc1.Size = New System.Drawing.Size(39, 16)
        Me.LAB_Fc1.TabIndex = 10
        Me.LAB_Fc1.Text = "ksi"
        '
        'LAB_Fc2
        '
        Me.LAB_Fc2.Location = New System.Drawing.Point(160, 16)
        Me.LAB_Fc2.Name = "LAB_Fc2"
        Me.LAB_Fc2.Size = New System.Drawing.Size(39, 16)
        Me.LAB_Fc2.TabIndex = 10
        Me.LAB_Fc2.Text = "ksi"
        '
        'TXT_Apipe
        '
        Me.TXT_Apipe.Location = New System.Drawing.Point(94, 95)
        Me.TXT_Apipe.Name = "TXT_Apipe"
        Me.TXT_Apipe.Size = New System.Drawing.Size(53, 20)
        Me.TXT_Apipe.TabIndex = 20
        '
        'CBX_Fu
        '
        Me.CBX_Fu.Items.AddRange(New Object() {"60", "75", "120", "150", "270"})
        Me.CBX_Fu.Location = New System.Drawing.Point(247, 16)
        Me.CBX_Fu.Name = "CBX_Fu"
        Me.CBX_Fu.Size = New System.Drawing.Size(64, 21)
        Me.CBX_Fu.TabIndex = 22
        Me.CBX_Fu.Text = "270"
        '
        'CBX_fy
        '
        Me.CBX_fy.Items.AddRange(New Object() {"60", "75", "120", "150", "270"})
        Me.CBX_fy.Location = New System.Drawing.Point(94, 16)
        Me.CBX_fy.Name = "CBX_fy"
        Me.CBX_fy.Size = New System.Drawing.Size(64, 21)
        Me.CBX_fy.TabIndex = 22
        Me.CBX_fy.Text = "270"
        '
        'TXT_Efree
        '
        Me.TXT_Efree.Location = New System.Drawing.Point(413, 15)
        Me.TXT_Efree.Name = "TXT_Efree"
        Me.TXT_Efree.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Efree.TabIndex = 13
        '
        'LAB_A2
        '
        Me.LAB_A2.Location = New System.Drawing.Point(153, 95)
        Me.LAB_A2.Name = "LAB_A2"
        Me.LAB_A2.Size = New System.Drawing.Size(32, 16)
        Me.LAB_A2.TabIndex = 21
        Me.LAB_A2.Text = "in^2"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TXT_WEB)
        Me.GroupBox2.Controls.Add(Me.Label36)
        Me.GroupBox2.Controls.Add(Me.TXT_TEL)
        Me.GroupBox2.Controls.Add(Me.Label27)
        Me.GroupBox2.Controls.Add(Me.TXT_MAN)
        Me.GroupBox2.Controls.Add(Me.Label35)
        Me.GroupBox2.Controls.Add(Me.TXT_Name)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox2.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(524, 62)
        Me.GroupBox2.TabIndex = 44
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "1. Name"
        '
        'TXT_WEB
        '
        Me.TXT_WEB.Location = New System.Drawing.Point(330, 37)
        Me.TXT_WEB.Name = "TXT_WEB"
        Me.TXT_WEB.Size = New System.Drawing.Size(172, 20)
        Me.TXT_WEB.TabIndex = 60
        '
        'Label36
        '
        Me.Label36.Location = New System.Drawing.Point(246, 40)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(80, 16)
        Me.Label36.TabIndex = 59
        Me.Label36.Text = "web"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_TEL
        '
        Me.TXT_TEL.Location = New System.Drawing.Point(82, 36)
        Me.TXT_TEL.Name = "TXT_TEL"
        Me.TXT_TEL.Size = New System.Drawing.Size(152, 20)
        Me.TXT_TEL.TabIndex = 58
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(6, 38)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(72, 16)
        Me.Label27.TabIndex = 57
        Me.Label27.Text = "Tel:"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_MAN
        '
        Me.TXT_MAN.Location = New System.Drawing.Point(329, 14)
        Me.TXT_MAN.Name = "TXT_MAN"
        Me.TXT_MAN.Size = New System.Drawing.Size(172, 20)
        Me.TXT_MAN.TabIndex = 56
        '
        'Label35
        '
        Me.Label35.Location = New System.Drawing.Point(234, 17)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(94, 17)
        Me.Label35.TabIndex = 55
        Me.Label35.Text = "Manufacturer"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Name
        '
        Me.TXT_Name.Location = New System.Drawing.Point(6, 14)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(228, 20)
        Me.TXT_Name.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage2.Controls.Add(Me.EfgGroupBox_ShearResistance)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(530, 452)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "B. Geotechnical capacity options"
        '
        'EfgGroupBox_ShearResistance
        '
        Me.EfgGroupBox_ShearResistance.Controls.Add(Me.GRB_Shaft)
        Me.EfgGroupBox_ShearResistance.Controls.Add(Me.GRB_Torque)
        Me.EfgGroupBox_ShearResistance.Controls.Add(Me.EfgGroupBox5)
        Me.EfgGroupBox_ShearResistance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EfgGroupBox_ShearResistance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox_ShearResistance.Location = New System.Drawing.Point(3, 3)
        Me.EfgGroupBox_ShearResistance.Name = "EfgGroupBox_ShearResistance"
        Me.EfgGroupBox_ShearResistance.Size = New System.Drawing.Size(524, 446)
        Me.EfgGroupBox_ShearResistance.TabIndex = 46
        Me.EfgGroupBox_ShearResistance.TabStop = False
        Me.EfgGroupBox_ShearResistance.Text = "3. Estimate geotechnical capacity"
        '
        'GRB_Shaft
        '
        Me.GRB_Shaft.Controls.Add(Me.EfgGroupBox10)
        Me.GRB_Shaft.Controls.Add(Me.EfgGroupBox9)
        Me.GRB_Shaft.Controls.Add(Me.EfgGroupBox7)
        Me.GRB_Shaft.Controls.Add(Me.GroupBox8)
        Me.GRB_Shaft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_Shaft.Location = New System.Drawing.Point(220, 51)
        Me.GRB_Shaft.Name = "GRB_Shaft"
        Me.GRB_Shaft.Size = New System.Drawing.Size(301, 392)
        Me.GRB_Shaft.TabIndex = 50
        Me.GRB_Shaft.TabStop = False
        Me.GRB_Shaft.Text = "B. Individual bearing resistance method"
        '
        'EfgGroupBox10
        '
        Me.EfgGroupBox10.Controls.Add(Me.TXT_Cdens)
        Me.EfgGroupBox10.Controls.Add(Me.Label40)
        Me.EfgGroupBox10.Controls.Add(Me.Label33)
        Me.EfgGroupBox10.Controls.Add(Me.CHK_Cdens)
        Me.EfgGroupBox10.Controls.Add(Me.Label32)
        Me.EfgGroupBox10.Controls.Add(Me.CHK_UseAdhesion)
        Me.EfgGroupBox10.Controls.Add(Me.TXT_Ca2)
        Me.EfgGroupBox10.Controls.Add(Me.TXT_Clim2)
        Me.EfgGroupBox10.Controls.Add(Me.TXT_Clim1)
        Me.EfgGroupBox10.Controls.Add(Me.LAB_COH)
        Me.EfgGroupBox10.Controls.Add(Me.Label30)
        Me.EfgGroupBox10.Controls.Add(Me.TXT_Ca1)
        Me.EfgGroupBox10.Controls.Add(Me.LAB_S3)
        Me.EfgGroupBox10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EfgGroupBox10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox10.Location = New System.Drawing.Point(3, 230)
        Me.EfgGroupBox10.Name = "EfgGroupBox10"
        Me.EfgGroupBox10.Size = New System.Drawing.Size(295, 159)
        Me.EfgGroupBox10.TabIndex = 48
        Me.EfgGroupBox10.TabStop = False
        Me.EfgGroupBox10.Text = "3.B. Cohesional Shear Resistance"
        '
        'TXT_Cdens
        '
        Me.TXT_Cdens.Location = New System.Drawing.Point(188, 14)
        Me.TXT_Cdens.Name = "TXT_Cdens"
        Me.TXT_Cdens.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Cdens.TabIndex = 12
        Me.TXT_Cdens.Text = "1"
        '
        'Label40
        '
        Me.Label40.Location = New System.Drawing.Point(238, 19)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(24, 16)
        Me.Label40.TabIndex = 11
        Me.Label40.Text = "%"
        '
        'Label33
        '
        Me.Label33.Location = New System.Drawing.Point(78, 93)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(48, 16)
        Me.Label33.TabIndex = 10
        Me.Label33.Text = "for c>="
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_Cdens
        '
        Me.CHK_Cdens.Location = New System.Drawing.Point(10, 15)
        Me.CHK_Cdens.Name = "CHK_Cdens"
        Me.CHK_Cdens.Size = New System.Drawing.Size(172, 20)
        Me.CHK_Cdens.TabIndex = 0
        Me.CHK_Cdens.Text = "Use factor on c' or Su"
        '
        'Label32
        '
        Me.Label32.Location = New System.Drawing.Point(70, 69)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(48, 16)
        Me.Label32.TabIndex = 9
        Me.Label32.Text = "c=0 to"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_UseAdhesion
        '
        Me.CHK_UseAdhesion.Location = New System.Drawing.Point(10, 36)
        Me.CHK_UseAdhesion.Name = "CHK_UseAdhesion"
        Me.CHK_UseAdhesion.Size = New System.Drawing.Size(99, 33)
        Me.CHK_UseAdhesion.TabIndex = 3
        Me.CHK_UseAdhesion.Text = "Use Adhesion Factors"
        '
        'TXT_Ca2
        '
        Me.TXT_Ca2.Location = New System.Drawing.Point(188, 93)
        Me.TXT_Ca2.Name = "TXT_Ca2"
        Me.TXT_Ca2.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Ca2.TabIndex = 8
        Me.TXT_Ca2.Text = ".5"
        '
        'TXT_Clim2
        '
        Me.TXT_Clim2.Location = New System.Drawing.Point(126, 93)
        Me.TXT_Clim2.Name = "TXT_Clim2"
        Me.TXT_Clim2.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Clim2.TabIndex = 7
        Me.TXT_Clim2.Text = "2"
        '
        'TXT_Clim1
        '
        Me.TXT_Clim1.Location = New System.Drawing.Point(126, 69)
        Me.TXT_Clim1.Name = "TXT_Clim1"
        Me.TXT_Clim1.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Clim1.TabIndex = 5
        Me.TXT_Clim1.Text = "1"
        '
        'LAB_COH
        '
        Me.LAB_COH.Location = New System.Drawing.Point(115, 33)
        Me.LAB_COH.Name = "LAB_COH"
        Me.LAB_COH.Size = New System.Drawing.Size(62, 21)
        Me.LAB_COH.TabIndex = 4
        Me.LAB_COH.Tag = "Cohesion"
        Me.LAB_COH.Text = "Cohesion "
        Me.LAB_COH.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(180, 37)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(56, 32)
        Me.Label30.TabIndex = 2
        Me.Label30.Text = "Adhesion Factor"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TXT_Ca1
        '
        Me.TXT_Ca1.Location = New System.Drawing.Point(188, 69)
        Me.TXT_Ca1.Name = "TXT_Ca1"
        Me.TXT_Ca1.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Ca1.TabIndex = 6
        Me.TXT_Ca1.Text = ".8"
        '
        'LAB_S3
        '
        Me.LAB_S3.Location = New System.Drawing.Point(132, 51)
        Me.LAB_S3.Name = "LAB_S3"
        Me.LAB_S3.Size = New System.Drawing.Size(40, 18)
        Me.LAB_S3.TabIndex = 44
        Me.LAB_S3.Text = "psi"
        '
        'EfgGroupBox9
        '
        Me.EfgGroupBox9.Controls.Add(Me.Label49)
        Me.EfgGroupBox9.Controls.Add(Me.Label50)
        Me.EfgGroupBox9.Controls.Add(Me.Label51)
        Me.EfgGroupBox9.Controls.Add(Me.Label47)
        Me.EfgGroupBox9.Controls.Add(Me.Label48)
        Me.EfgGroupBox9.Controls.Add(Me.TXT_DFRC)
        Me.EfgGroupBox9.Controls.Add(Me.Label4)
        Me.EfgGroupBox9.Controls.Add(Me.TXT_DFRP)
        Me.EfgGroupBox9.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox9.Location = New System.Drawing.Point(3, 149)
        Me.EfgGroupBox9.Name = "EfgGroupBox9"
        Me.EfgGroupBox9.Size = New System.Drawing.Size(295, 81)
        Me.EfgGroupBox9.TabIndex = 47
        Me.EfgGroupBox9.TabStop = False
        Me.EfgGroupBox9.Text = "3.A. Frictional Shear Resistance"
        '
        'Label49
        '
        Me.Label49.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label49.Location = New System.Drawing.Point(95, 37)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(20, 16)
        Me.Label49.TabIndex = 47
        Me.Label49.Text = "d"
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label50
        '
        Me.Label50.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label50.Location = New System.Drawing.Point(97, 40)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(85, 16)
        Me.Label50.TabIndex = 48
        Me.Label50.Text = "on concrete"
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label51
        '
        Me.Label51.Location = New System.Drawing.Point(240, 40)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(24, 16)
        Me.Label51.TabIndex = 46
        Me.Label51.Text = "%"
        '
        'Label47
        '
        Me.Label47.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label47.Location = New System.Drawing.Point(95, 15)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(18, 16)
        Me.Label47.TabIndex = 44
        Me.Label47.Text = "d"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label48
        '
        Me.Label48.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label48.Location = New System.Drawing.Point(119, 15)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(63, 18)
        Me.Label48.TabIndex = 45
        Me.Label48.Text = "on steel"
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_DFRC
        '
        Me.TXT_DFRC.Location = New System.Drawing.Point(188, 36)
        Me.TXT_DFRC.Name = "TXT_DFRC"
        Me.TXT_DFRC.Size = New System.Drawing.Size(48, 20)
        Me.TXT_DFRC.TabIndex = 1
        Me.TXT_DFRC.Text = "1"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(240, 17)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(24, 16)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "%"
        '
        'TXT_DFRP
        '
        Me.TXT_DFRP.Location = New System.Drawing.Point(188, 14)
        Me.TXT_DFRP.Name = "TXT_DFRP"
        Me.TXT_DFRP.Size = New System.Drawing.Size(48, 20)
        Me.TXT_DFRP.TabIndex = 1
        Me.TXT_DFRP.Text = "1"
        '
        'EfgGroupBox7
        '
        Me.EfgGroupBox7.Controls.Add(Me.CHK_UseSoilBonds)
        Me.EfgGroupBox7.Controls.Add(Me.LAB_Bond)
        Me.EfgGroupBox7.Controls.Add(Me.CHK_Pressure)
        Me.EfgGroupBox7.Controls.Add(Me.TXT_Pressure)
        Me.EfgGroupBox7.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox7.Location = New System.Drawing.Point(3, 87)
        Me.EfgGroupBox7.Name = "EfgGroupBox7"
        Me.EfgGroupBox7.Size = New System.Drawing.Size(295, 62)
        Me.EfgGroupBox7.TabIndex = 45
        Me.EfgGroupBox7.TabStop = False
        Me.EfgGroupBox7.Text = "2. Use soil-concrete bond strength"
        '
        'CHK_UseSoilBonds
        '
        Me.CHK_UseSoilBonds.Location = New System.Drawing.Point(9, 15)
        Me.CHK_UseSoilBonds.Name = "CHK_UseSoilBonds"
        Me.CHK_UseSoilBonds.Size = New System.Drawing.Size(238, 20)
        Me.CHK_UseSoilBonds.TabIndex = 9
        Me.CHK_UseSoilBonds.Text = "Use general soil bond values"
        '
        'LAB_Bond
        '
        Me.LAB_Bond.Location = New System.Drawing.Point(238, 38)
        Me.LAB_Bond.Name = "LAB_Bond"
        Me.LAB_Bond.Size = New System.Drawing.Size(24, 16)
        Me.LAB_Bond.TabIndex = 8
        Me.LAB_Bond.Text = "psi"
        '
        'CHK_Pressure
        '
        Me.CHK_Pressure.Location = New System.Drawing.Point(9, 37)
        Me.CHK_Pressure.Name = "CHK_Pressure"
        Me.CHK_Pressure.Size = New System.Drawing.Size(142, 16)
        Me.CHK_Pressure.TabIndex = 0
        Me.CHK_Pressure.Text = "Use user ultimate bond"
        '
        'TXT_Pressure
        '
        Me.TXT_Pressure.Enabled = False
        Me.TXT_Pressure.Location = New System.Drawing.Point(188, 35)
        Me.TXT_Pressure.Name = "TXT_Pressure"
        Me.TXT_Pressure.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Pressure.TabIndex = 3
        Me.TXT_Pressure.Text = "10"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.CHK_IncludeShaftFriction)
        Me.GroupBox8.Controls.Add(Me.TXT_SVElimit)
        Me.GroupBox8.Controls.Add(Me.Label43)
        Me.GroupBox8.Controls.Add(Me.LAB_S2)
        Me.GroupBox8.Controls.Add(Me.CHK_UseLimitSVE)
        Me.GroupBox8.Controls.Add(Me.Label45)
        Me.GroupBox8.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox8.Location = New System.Drawing.Point(3, 16)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(295, 71)
        Me.GroupBox8.TabIndex = 49
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "1. Include shaft resistance (on fixed length)"
        '
        'CHK_IncludeShaftFriction
        '
        Me.CHK_IncludeShaftFriction.AutoSize = True
        Me.CHK_IncludeShaftFriction.Location = New System.Drawing.Point(9, 13)
        Me.CHK_IncludeShaftFriction.Name = "CHK_IncludeShaftFriction"
        Me.CHK_IncludeShaftFriction.Size = New System.Drawing.Size(138, 17)
        Me.CHK_IncludeShaftFriction.TabIndex = 0
        Me.CHK_IncludeShaftFriction.Text = "Include shaft resistance"
        Me.CHK_IncludeShaftFriction.UseVisualStyleBackColor = True
        '
        'TXT_SVElimit
        '
        Me.TXT_SVElimit.Enabled = False
        Me.TXT_SVElimit.Location = New System.Drawing.Point(188, 42)
        Me.TXT_SVElimit.Name = "TXT_SVElimit"
        Me.TXT_SVElimit.Size = New System.Drawing.Size(48, 20)
        Me.TXT_SVElimit.TabIndex = 3
        Me.TXT_SVElimit.Text = "1"
        '
        'Label43
        '
        Me.Label43.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label43.Location = New System.Drawing.Point(127, 42)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(20, 16)
        Me.Label43.TabIndex = 41
        Me.Label43.Text = "s"
        Me.Label43.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_S2
        '
        Me.LAB_S2.Location = New System.Drawing.Point(240, 44)
        Me.LAB_S2.Name = "LAB_S2"
        Me.LAB_S2.Size = New System.Drawing.Size(40, 18)
        Me.LAB_S2.TabIndex = 43
        Me.LAB_S2.Text = "psi"
        '
        'CHK_UseLimitSVE
        '
        Me.CHK_UseLimitSVE.Location = New System.Drawing.Point(9, 36)
        Me.CHK_UseLimitSVE.Name = "CHK_UseLimitSVE"
        Me.CHK_UseLimitSVE.Size = New System.Drawing.Size(122, 32)
        Me.CHK_UseLimitSVE.TabIndex = 2
        Me.CHK_UseLimitSVE.Text = "Use a limiting vertical stress"
        '
        'Label45
        '
        Me.Label45.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label45.Location = New System.Drawing.Point(137, 46)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(45, 16)
        Me.Label45.TabIndex = 42
        Me.Label45.Text = "v'max"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GRB_Torque
        '
        Me.GRB_Torque.Controls.Add(Me.BTN_KT_EST)
        Me.GRB_Torque.Controls.Add(Me.Label39)
        Me.GRB_Torque.Controls.Add(Me.Label37)
        Me.GRB_Torque.Controls.Add(Me.Label38)
        Me.GRB_Torque.Controls.Add(Me.TXT_Kt)
        Me.GRB_Torque.Controls.Add(Me.TXT_TorqueRating)
        Me.GRB_Torque.Controls.Add(Me.Label41)
        Me.GRB_Torque.Controls.Add(Me.Label42)
        Me.GRB_Torque.Dock = System.Windows.Forms.DockStyle.Left
        Me.GRB_Torque.Location = New System.Drawing.Point(3, 51)
        Me.GRB_Torque.Name = "GRB_Torque"
        Me.GRB_Torque.Size = New System.Drawing.Size(217, 392)
        Me.GRB_Torque.TabIndex = 49
        Me.GRB_Torque.TabStop = False
        Me.GRB_Torque.Text = "A. Torque rating method"
        '
        'BTN_KT_EST
        '
        Me.BTN_KT_EST.Id = "fd9cdb28-3b20-477a-af3d-7147c8cf95eb"
        Me.BTN_KT_EST.Location = New System.Drawing.Point(131, 113)
        Me.BTN_KT_EST.Name = "BTN_KT_EST"
        Me.BTN_KT_EST.Size = New System.Drawing.Size(20, 20)
        Me.BTN_KT_EST.TabIndex = 111
        Me.BTN_KT_EST.Text = ">"
        '
        'Label39
        '
        Me.Label39.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label39.Location = New System.Drawing.Point(3, 257)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(211, 132)
        Me.Label39.TabIndex = 110
        Me.Label39.Text = resources.GetString("Label39.Text")
        '
        'Label37
        '
        Me.Label37.Location = New System.Drawing.Point(6, 88)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(145, 21)
        Me.Label37.TabIndex = 109
        Me.Label37.Text = "Torque installation factor kT"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label38
        '
        Me.Label38.Location = New System.Drawing.Point(78, 115)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(44, 19)
        Me.Label38.TabIndex = 108
        Me.Label38.Text = "kip"
        '
        'TXT_Kt
        '
        Me.TXT_Kt.Location = New System.Drawing.Point(11, 112)
        Me.TXT_Kt.Name = "TXT_Kt"
        Me.TXT_Kt.Size = New System.Drawing.Size(61, 20)
        Me.TXT_Kt.TabIndex = 107
        '
        'TXT_TorqueRating
        '
        Me.TXT_TorqueRating.Location = New System.Drawing.Point(9, 49)
        Me.TXT_TorqueRating.Name = "TXT_TorqueRating"
        Me.TXT_TorqueRating.Size = New System.Drawing.Size(63, 20)
        Me.TXT_TorqueRating.TabIndex = 104
        '
        'Label41
        '
        Me.Label41.Location = New System.Drawing.Point(78, 53)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(40, 16)
        Me.Label41.TabIndex = 105
        Me.Label41.Text = "in^4"
        '
        'Label42
        '
        Me.Label42.Location = New System.Drawing.Point(5, 21)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(159, 25)
        Me.Label42.TabIndex = 102
        Me.Label42.Text = "Torque rating (by manufacturer)"
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'EfgGroupBox5
        '
        Me.EfgGroupBox5.Controls.Add(Me.Label6)
        Me.EfgGroupBox5.Controls.Add(Me.RB_Method_Torque)
        Me.EfgGroupBox5.Controls.Add(Me.RB_Method_Resistance)
        Me.EfgGroupBox5.Controls.Add(Me.TXT_FSgeotech)
        Me.EfgGroupBox5.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox5.Location = New System.Drawing.Point(3, 16)
        Me.EfgGroupBox5.Name = "EfgGroupBox5"
        Me.EfgGroupBox5.Size = New System.Drawing.Size(518, 35)
        Me.EfgGroupBox5.TabIndex = 44
        Me.EfgGroupBox5.TabStop = False
        Me.EfgGroupBox5.Text = "1. Pullout capacity method and geotechnical safety factor"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(422, 10)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(26, 22)
        Me.Label6.TabIndex = 46
        Me.Label6.Text = "FS"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'RB_Method_Torque
        '
        Me.RB_Method_Torque.AutoSize = True
        Me.RB_Method_Torque.Location = New System.Drawing.Point(7, 14)
        Me.RB_Method_Torque.Name = "RB_Method_Torque"
        Me.RB_Method_Torque.Size = New System.Drawing.Size(144, 17)
        Me.RB_Method_Torque.TabIndex = 2
        Me.RB_Method_Torque.TabStop = True
        Me.RB_Method_Torque.Text = "Use torque rating method"
        Me.RB_Method_Torque.UseVisualStyleBackColor = True
        '
        'RB_Method_Resistance
        '
        Me.RB_Method_Resistance.AutoSize = True
        Me.RB_Method_Resistance.Location = New System.Drawing.Point(214, 14)
        Me.RB_Method_Resistance.Name = "RB_Method_Resistance"
        Me.RB_Method_Resistance.Size = New System.Drawing.Size(197, 17)
        Me.RB_Method_Resistance.TabIndex = 1
        Me.RB_Method_Resistance.TabStop = True
        Me.RB_Method_Resistance.Text = "Individual bearing resistance method"
        Me.RB_Method_Resistance.UseVisualStyleBackColor = True
        '
        'TXT_FSgeotech
        '
        Me.TXT_FSgeotech.Location = New System.Drawing.Point(452, 11)
        Me.TXT_FSgeotech.Name = "TXT_FSgeotech"
        Me.TXT_FSgeotech.Size = New System.Drawing.Size(48, 20)
        Me.TXT_FSgeotech.TabIndex = 0
        Me.TXT_FSgeotech.Text = "1.5"
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage3.Controls.Add(Me.GroupBox5)
        Me.TabPage3.Controls.Add(Me.EfgGroupBox13)
        Me.TabPage3.Controls.Add(Me.GroupBox6)
        Me.TabPage3.Controls.Add(Me.EfgGroupBox11)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(530, 452)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "C. Advanced"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label29)
        Me.GroupBox5.Controls.Add(Me.Label28)
        Me.GroupBox5.Controls.Add(Me.Label9)
        Me.GroupBox5.Controls.Add(Me.TXT_Emod)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox5.Location = New System.Drawing.Point(0, 146)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(530, 143)
        Me.GroupBox5.TabIndex = 48
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "4. Elastic behavior"
        '
        'Label29
        '
        Me.Label29.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label29.Location = New System.Drawing.Point(3, 54)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(524, 86)
        Me.Label29.TabIndex = 7
        Me.Label29.Text = resources.GetString("Label29.Text")
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(220, 19)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(132, 17)
        Me.Label28.TabIndex = 6
        Me.Label28.Text = "% Dhelix"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(8, 16)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(164, 20)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Elastic modification"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Emod
        '
        Me.TXT_Emod.Location = New System.Drawing.Point(172, 16)
        Me.TXT_Emod.Name = "TXT_Emod"
        Me.TXT_Emod.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Emod.TabIndex = 0
        Me.TXT_Emod.Text = "0.6"
        '
        'EfgGroupBox13
        '
        Me.EfgGroupBox13.Controls.Add(Me.Label22)
        Me.EfgGroupBox13.Controls.Add(Me.CHK_UserGeoCap)
        Me.EfgGroupBox13.Controls.Add(Me.Label21)
        Me.EfgGroupBox13.Controls.Add(Me.LAB_F2)
        Me.EfgGroupBox13.Controls.Add(Me.LAB_F1)
        Me.EfgGroupBox13.Controls.Add(Me.TXT_FallGeo)
        Me.EfgGroupBox13.Controls.Add(Me.TXT_FmaxGeo)
        Me.EfgGroupBox13.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox13.Location = New System.Drawing.Point(0, 88)
        Me.EfgGroupBox13.Name = "EfgGroupBox13"
        Me.EfgGroupBox13.Size = New System.Drawing.Size(530, 58)
        Me.EfgGroupBox13.TabIndex = 47
        Me.EfgGroupBox13.TabStop = False
        Me.EfgGroupBox13.Text = "3. Custom Geotechnical Capacities"
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(6, 34)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(46, 15)
        Me.Label22.TabIndex = 1
        Me.Label22.Text = "Fall"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_UserGeoCap
        '
        Me.CHK_UserGeoCap.Location = New System.Drawing.Point(18, 16)
        Me.CHK_UserGeoCap.Name = "CHK_UserGeoCap"
        Me.CHK_UserGeoCap.Size = New System.Drawing.Size(168, 16)
        Me.CHK_UserGeoCap.TabIndex = 6
        Me.CHK_UserGeoCap.Text = "Use user-defined capacity"
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(125, 33)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(47, 19)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "Fmax"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_F2
        '
        Me.LAB_F2.Location = New System.Drawing.Point(220, 33)
        Me.LAB_F2.Name = "LAB_F2"
        Me.LAB_F2.Size = New System.Drawing.Size(24, 16)
        Me.LAB_F2.TabIndex = 5
        Me.LAB_F2.Text = "k"
        '
        'LAB_F1
        '
        Me.LAB_F1.Location = New System.Drawing.Point(101, 33)
        Me.LAB_F1.Name = "LAB_F1"
        Me.LAB_F1.Size = New System.Drawing.Size(24, 16)
        Me.LAB_F1.TabIndex = 4
        Me.LAB_F1.Text = "k"
        '
        'TXT_FallGeo
        '
        Me.TXT_FallGeo.Location = New System.Drawing.Point(53, 33)
        Me.TXT_FallGeo.Name = "TXT_FallGeo"
        Me.TXT_FallGeo.Size = New System.Drawing.Size(48, 20)
        Me.TXT_FallGeo.TabIndex = 3
        '
        'TXT_FmaxGeo
        '
        Me.TXT_FmaxGeo.Location = New System.Drawing.Point(172, 33)
        Me.TXT_FmaxGeo.Name = "TXT_FmaxGeo"
        Me.TXT_FmaxGeo.Size = New System.Drawing.Size(48, 20)
        Me.TXT_FmaxGeo.TabIndex = 2
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.BTN_FreeColor)
        Me.GroupBox6.Controls.Add(Me.BTN_FixColor)
        Me.GroupBox6.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox6.Location = New System.Drawing.Point(0, 38)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(530, 50)
        Me.GroupBox6.TabIndex = 46
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "2. Color Options"
        '
        'BTN_FreeColor
        '
        Me.BTN_FreeColor.ForeColor = System.Drawing.Color.Red
        Me.BTN_FreeColor.Location = New System.Drawing.Point(125, 14)
        Me.BTN_FreeColor.Name = "BTN_FreeColor"
        Me.BTN_FreeColor.Size = New System.Drawing.Size(119, 24)
        Me.BTN_FreeColor.TabIndex = 1
        Me.BTN_FreeColor.Text = "Free Length"
        '
        'BTN_FixColor
        '
        Me.BTN_FixColor.Location = New System.Drawing.Point(6, 14)
        Me.BTN_FixColor.Name = "BTN_FixColor"
        Me.BTN_FixColor.Size = New System.Drawing.Size(111, 24)
        Me.BTN_FixColor.TabIndex = 0
        Me.BTN_FixColor.Text = "Fixed Body"
        '
        'EfgGroupBox11
        '
        Me.EfgGroupBox11.Controls.Add(Me.Label25)
        Me.EfgGroupBox11.Controls.Add(Me.TXT_Allfactor)
        Me.EfgGroupBox11.Dock = System.Windows.Forms.DockStyle.Top
        Me.EfgGroupBox11.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox11.Location = New System.Drawing.Point(0, 0)
        Me.EfgGroupBox11.Name = "EfgGroupBox11"
        Me.EfgGroupBox11.Size = New System.Drawing.Size(530, 38)
        Me.EfgGroupBox11.TabIndex = 45
        Me.EfgGroupBox11.TabStop = False
        Me.EfgGroupBox11.Text = "1. Structural Allowable Stress Factor"
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(8, 16)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(164, 20)
        Me.Label25.TabIndex = 1
        Me.Label25.Text = "Allowable Stress Factor"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Allfactor
        '
        Me.TXT_Allfactor.Location = New System.Drawing.Point(172, 16)
        Me.TXT_Allfactor.Name = "TXT_Allfactor"
        Me.TXT_Allfactor.Size = New System.Drawing.Size(48, 20)
        Me.TXT_Allfactor.TabIndex = 0
        Me.TXT_Allfactor.Text = "0.6"
        '
        'EfgGroupBox15
        '
        Me.EfgGroupBox15.Controls.Add(Me.CHK_UseWire)
        Me.EfgGroupBox15.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox15.Location = New System.Drawing.Point(3, 487)
        Me.EfgGroupBox15.Name = "EfgGroupBox15"
        Me.EfgGroupBox15.Size = New System.Drawing.Size(406, 52)
        Me.EfgGroupBox15.TabIndex = 53
        Me.EfgGroupBox15.TabStop = False
        Me.EfgGroupBox15.Text = "B. Beam-on-elastic-foundations Option"
        '
        'CHK_UseWire
        '
        Me.CHK_UseWire.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHK_UseWire.ForeColor = System.Drawing.Color.Red
        Me.CHK_UseWire.Location = New System.Drawing.Point(3, 16)
        Me.CHK_UseWire.Name = "CHK_UseWire"
        Me.CHK_UseWire.Size = New System.Drawing.Size(400, 33)
        Me.CHK_UseWire.TabIndex = 5
        Me.CHK_UseWire.Text = "Ignore capacities for spring methods (Spring WILL NOT FAIL). Equivalent to WIRE c" & _
    "ommand."
        Me.CHK_UseWire.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'FormFrameSkinner1
        '
        Me.FormFrameSkinner1.Form = Me
        '
        'CNTM_Kt
        '
        Me.CNTM_Kt.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InchKt10ftToolStripMenuItem, Me.InchKt9ft30mToolStripMenuItem, Me.InchKt8ft26mToolStripMenuItem, Me.InchKt7ft23mToolStripMenuItem, Me.NCClayKt10ft33mToolStripMenuItem, Me.OCClayKt12ftToolStripMenuItem, Me.SensitiveClayKt10ftToolStripMenuItem, Me.SandsKt12ft396mToolStripMenuItem})
        Me.CNTM_Kt.Name = "CNTM_Kt"
        Me.CNTM_Kt.Size = New System.Drawing.Size(222, 180)
        '
        'InchKt10ftToolStripMenuItem
        '
        Me.InchKt10ftToolStripMenuItem.Name = "InchKt10ftToolStripMenuItem"
        Me.InchKt10ftToolStripMenuItem.Size = New System.Drawing.Size(221, 22)
        Me.InchKt10ftToolStripMenuItem.Tag = "10"
        Me.InchKt10ftToolStripMenuItem.Text = "2.4 inch Kt = 10/ft  (33/m) "
        '
        'InchKt9ft30mToolStripMenuItem
        '
        Me.InchKt9ft30mToolStripMenuItem.Name = "InchKt9ft30mToolStripMenuItem"
        Me.InchKt9ft30mToolStripMenuItem.Size = New System.Drawing.Size(221, 22)
        Me.InchKt9ft30mToolStripMenuItem.Tag = "9"
        Me.InchKt9ft30mToolStripMenuItem.Text = "2.735 inch Kt= 9/ft (30/m)"
        '
        'InchKt8ft26mToolStripMenuItem
        '
        Me.InchKt8ft26mToolStripMenuItem.Name = "InchKt8ft26mToolStripMenuItem"
        Me.InchKt8ft26mToolStripMenuItem.Size = New System.Drawing.Size(221, 22)
        Me.InchKt8ft26mToolStripMenuItem.Tag = "8"
        Me.InchKt8ft26mToolStripMenuItem.Text = "3.0 inch Kt= 8/ft (26/m)"
        '
        'InchKt7ft23mToolStripMenuItem
        '
        Me.InchKt7ft23mToolStripMenuItem.Name = "InchKt7ft23mToolStripMenuItem"
        Me.InchKt7ft23mToolStripMenuItem.Size = New System.Drawing.Size(221, 22)
        Me.InchKt7ft23mToolStripMenuItem.Tag = "7"
        Me.InchKt7ft23mToolStripMenuItem.Text = "3.5 inch Kt= 7/ft (23/m)"
        '
        'NCClayKt10ft33mToolStripMenuItem
        '
        Me.NCClayKt10ft33mToolStripMenuItem.Name = "NCClayKt10ft33mToolStripMenuItem"
        Me.NCClayKt10ft33mToolStripMenuItem.Size = New System.Drawing.Size(221, 22)
        Me.NCClayKt10ft33mToolStripMenuItem.Tag = "10"
        Me.NCClayKt10ft33mToolStripMenuItem.Text = "NC Clay Kt = 10/ft (33/m)"
        '
        'OCClayKt12ftToolStripMenuItem
        '
        Me.OCClayKt12ftToolStripMenuItem.Name = "OCClayKt12ftToolStripMenuItem"
        Me.OCClayKt12ftToolStripMenuItem.Size = New System.Drawing.Size(221, 22)
        Me.OCClayKt12ftToolStripMenuItem.Tag = "12"
        Me.OCClayKt12ftToolStripMenuItem.Text = "OC Clay Kt = 12/ft (39.6/m)"
        '
        'SensitiveClayKt10ftToolStripMenuItem
        '
        Me.SensitiveClayKt10ftToolStripMenuItem.Name = "SensitiveClayKt10ftToolStripMenuItem"
        Me.SensitiveClayKt10ftToolStripMenuItem.Size = New System.Drawing.Size(221, 22)
        Me.SensitiveClayKt10ftToolStripMenuItem.Tag = "5"
        Me.SensitiveClayKt10ftToolStripMenuItem.Text = "Sensitive clay Kt<10/ft use 5"
        '
        'SandsKt12ft396mToolStripMenuItem
        '
        Me.SandsKt12ft396mToolStripMenuItem.Name = "SandsKt12ft396mToolStripMenuItem"
        Me.SandsKt12ft396mToolStripMenuItem.Size = New System.Drawing.Size(221, 22)
        Me.SandsKt12ft396mToolStripMenuItem.Tag = "12"
        Me.SandsKt12ft396mToolStripMenuItem.Text = "Sands Kt= 12/ft (39.6/m)"
        '
        'FRM_Helical
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(741, 543)
        Me.Controls.Add(Me.Panel3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_Helical"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Helical anchor sections"
        Me.Panel3.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.Panel_PlateTable.ResumeLayout(False)
        CType(Me.DGV_Plates, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.Panel_Plate_Single.ResumeLayout(False)
        Me.Panel_Plate_Single.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.EfgGroupBox_ShearResistance.ResumeLayout(False)
        Me.GRB_Shaft.ResumeLayout(False)
        Me.EfgGroupBox10.ResumeLayout(False)
        Me.EfgGroupBox10.PerformLayout()
        Me.EfgGroupBox9.ResumeLayout(False)
        Me.EfgGroupBox9.PerformLayout()
        Me.EfgGroupBox7.ResumeLayout(False)
        Me.EfgGroupBox7.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GRB_Torque.ResumeLayout(False)
        Me.GRB_Torque.PerformLayout()
        Me.EfgGroupBox5.ResumeLayout(False)
        Me.EfgGroupBox5.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.EfgGroupBox13.ResumeLayout(False)
        Me.EfgGroupBox13.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.EfgGroupBox11.ResumeLayout(False)
        Me.EfgGroupBox11.PerformLayout()
        Me.EfgGroupBox15.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CNTM_Kt.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
