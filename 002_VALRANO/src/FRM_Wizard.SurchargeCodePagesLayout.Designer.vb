Partial Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart5()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Wizard))
        Me.LAB_L10.Size = New System.Drawing.Size(38, ProblemType_TieredWall)
        Me.LAB_L10.TabIndex = 20
        Me.LAB_L10.Text = "ft"
        Me.TXT_h2.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_h2.Id = "72794466-5534-40e7-aaf0-ad2a9a2e08b0"
        Me.TXT_h2.Location = New System.Drawing.Point(142, 165)
        Me.TXT_h2.Name = "TXT_h2"
        Me.TXT_h2.Size = New System.Drawing.Size(57, 21)
        Me.TXT_h2.TabIndex = 19
        Me.TXT_h2.Text = "2"
        Me.TXT_h2.TextEditorWidth = 51
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(20, 161)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(120, 26)
        Me.Label23.TabIndex = 18
        Me.Label23.Text = "Subgrade at each stage is h2"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(6, 104)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(134, ProblemType_TieredWall)
        Me.Label14.TabIndex = 16
        Me.Label14.Text = "First Support Level is D1"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(223, 104)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(100, ProblemType_TieredWall)
        Me.Label16.TabIndex = 9
        Me.Label16.Text = "below the top of wall."
        '
        'LAB_L8
        '
        Me.LAB_L8.Location = New System.Drawing.Point(204, 104)
        Me.LAB_L8.Name = "LAB_L8"
        Me.LAB_L8.Size = New System.Drawing.Size(38, ProblemType_TieredWall)
        Me.LAB_L8.TabIndex = 8
        Me.LAB_L8.Text = "ft"
        '
        'TXT_D1
        '
        Me.TXT_D1.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_D1.Id = "52db2c64-dbdd-4e77-98d4-9353dbc4d7b6"
        Me.TXT_D1.Location = New System.Drawing.Point(142, 100)
        Me.TXT_D1.Name = "TXT_D1"
        Me.TXT_D1.Size = New System.Drawing.Size(57, 21)
        Me.TXT_D1.TabIndex = 7
        Me.TXT_D1.Text = "8"
        Me.TXT_D1.TextEditorWidth = 51
        '
        'CHK_IncludeZeroLevel
        '
        Me.CHK_IncludeZeroLevel.Checked = True
        Me.CHK_IncludeZeroLevel.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_IncludeZeroLevel.Id = "15782b32-968b-4d84-93bb-fc3320361e1b"
        Me.CHK_IncludeZeroLevel.Location = New System.Drawing.Point(7, 66)
        Me.CHK_IncludeZeroLevel.Name = "CHK_IncludeZeroLevel"
        Me.CHK_IncludeZeroLevel.Size = New System.Drawing.Size(463, 27)
        Me.CHK_IncludeZeroLevel.TabIndex = 5
        Me.CHK_IncludeZeroLevel.Text = "Include stage with no excavation as stage zero (recommended to allow more realis" & _
    "tic model and cost estimations)"
        Me.CHK_IncludeZeroLevel.WordWrap = True
        '
        'LAB_L5
        '
        Me.LAB_L5.Location = New System.Drawing.Point(282, 46)
        Me.LAB_L5.Name = "LAB_L5"
        Me.LAB_L5.Size = New System.Drawing.Size(36, ProblemType_TieredWall)
        Me.LAB_L5.TabIndex = 4
        Me.LAB_L5.Text = "ft"
        '
        'TXT_CantD
        '
        Me.TXT_CantD.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_CantD.Id = "822ff1c4-a56c-40be-bf93-936aa1245019"
        Me.TXT_CantD.Location = New System.Drawing.Point(221, 42)
        Me.TXT_CantD.Name = "TXT_CantD"
        Me.TXT_CantD.Size = New System.Drawing.Size(57, 21)
        Me.TXT_CantD.TabIndex = 3
        Me.TXT_CantD.Text = "10"
        Me.TXT_CantD.TextEditorWidth = 51
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(7, 46)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(210, ProblemType_TieredWall)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "Cantilever Excavation Depth for Stage 1: Dc"
        '
        'TXT_Nsupports
        '
        Me.TXT_Nsupports.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Nsupports.Id = "08ede49a-125b-4bdb-ba0f-cbf805cbce6b"
        Me.TXT_Nsupports.Location = New System.Drawing.Point(94, 16)
        Me.TXT_Nsupports.Name = "TXT_Nsupports"
        Me.TXT_Nsupports.Size = New System.Drawing.Size(57, 21)
        Me.TXT_Nsupports.TabIndex = 1
        Me.TXT_Nsupports.Text = "2"
        Me.TXT_Nsupports.TextEditorWidth = 51
        '
        'CHK_EquallySpace
        '
        Me.CHK_EquallySpace.Checked = True
        Me.CHK_EquallySpace.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_EquallySpace.Id = "198c0ebb-3bbd-44b9-99e0-02c2cb424155"
        Me.CHK_EquallySpace.Location = New System.Drawing.Point(7, 20)
        Me.CHK_EquallySpace.Name = "CHK_EquallySpace"
        Me.CHK_EquallySpace.Size = New System.Drawing.Size(463, 16)
        Me.CHK_EquallySpace.TabIndex = 0
        Me.CHK_EquallySpace.Text = "Equally space                      number of supports (after the cantilver stage)"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(5, 20)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(498, 16)
        Me.Label12.TabIndex = 30
        Me.Label12.Text = "construction stages for the new excavation."
        Me.Label12.TextAlignment = System.Drawing.ContentAlignment.TopCenter
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(0, 4)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(476, 16)
        Me.Label9.TabIndex = 29
        Me.Label9.Text = "From this menu you can select the options for creating the"
        Me.Label9.TextAlignment = System.Drawing.ContentAlignment.TopCenter
        '
        'TabPage5
        '
        Me.TabPage5.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage5.Controls.Add(Me.GRB_Mooring_Loads)
        Me.TabPage5.Controls.Add(Me.GroupBox1)
        Me.TabPage5.Controls.Add(Me.PBX_Surcharge)
        Me.TabPage5.Controls.Add(Me.PAN_Q_STRIP)
        Me.TabPage5.Controls.Add(Me.RB_Q_Strip)
        Me.TabPage5.Controls.Add(Me.PAN_SUR_TRIANGULAR)
        Me.TabPage5.Controls.Add(Me.PAN_SUR_TWOSTEP)
        Me.TabPage5.Controls.Add(Me.RB_Q_doNotUse)
        Me.TabPage5.Controls.Add(Me.RB_Q_triangular)
        Me.TabPage5.Controls.Add(Me.RB_Q_twoStep)
        Me.TabPage5.Controls.Add(Me.Label15)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(1121, 651)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "6. Surcharges"
        '
        'GRB_Mooring_Loads
        '
        Me.GRB_Mooring_Loads.Controls.Add(Me.CHK_MOORING_IGNORE)
        Me.GRB_Mooring_Loads.Controls.Add(Me.PAN_MOORING)
        Me.GRB_Mooring_Loads.Location = New System.Drawing.Point(10, 289)
        Me.GRB_Mooring_Loads.Name = "GRB_Mooring_Loads"
        Me.GRB_Mooring_Loads.Size = New System.Drawing.Size(700, 106)
        Me.GRB_Mooring_Loads.TabIndex = 40
        Me.GRB_Mooring_Loads.TabStop = False
        Me.GRB_Mooring_Loads.Text = "Mooring Loads"
        Me.GRB_Mooring_Loads.Visible = False
        '
        'CHK_MOORING_IGNORE
        '
        Me.CHK_MOORING_IGNORE.AutoSize = True
        Me.CHK_MOORING_IGNORE.Location = New System.Drawing.Point(473, 19)
        Me.CHK_MOORING_IGNORE.Name = "CHK_MOORING_IGNORE"
        Me.CHK_MOORING_IGNORE.Size = New System.Drawing.Size(124, 17)
        Me.CHK_MOORING_IGNORE.TabIndex = 40
        Me.CHK_MOORING_IGNORE.Text = "Ignore mooring loads"
        Me.CHK_MOORING_IGNORE.UseVisualStyleBackColor = True
        '
        'PAN_MOORING
        '
        Me.PAN_MOORING.Controls.Add(Me.LAB_WL3)
        Me.PAN_MOORING.Controls.Add(Me.LAB_WL2)
        Me.PAN_MOORING.Controls.Add(Me.LAB_WL1)
        Me.PAN_MOORING.Controls.Add(Me.Label91)
        Me.PAN_MOORING.Controls.Add(Me.Label90)
        Me.PAN_MOORING.Controls.Add(Me.Label89)
        Me.PAN_MOORING.Controls.Add(Me.TXT_Mooring_Load_EQK)
        Me.PAN_MOORING.Controls.Add(Me.TXT_Mooring_Load_HighWave)
        Me.PAN_MOORING.Controls.Add(Me.TXT_Mooring_Load_Normal)
        Me.PAN_MOORING.Location = New System.Drawing.Point(3, 16)
        Me.PAN_MOORING.Name = "PAN_MOORING"
        Me.PAN_MOORING.Size = New System.Drawing.Size(454, 84)
        Me.PAN_MOORING.TabIndex = 39
        '
        'LAB_WL3
        '
        Me.LAB_WL3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.LAB_WL3.Location = New System.Drawing.Point(333, 56)
        Me.LAB_WL3.Name = "LAB_WL3"
        Me.LAB_WL3.Size = New System.Drawing.Size(34, ProblemType_TieredWall)
        Me.LAB_WL3.TabIndex = 38
        Me.LAB_WL3.Text = "klf"
        Me.LAB_WL3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LAB_WL2
        '
        Me.LAB_WL2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.LAB_WL2.Location = New System.Drawing.Point(333, 29)
        Me.LAB_WL2.Name = "LAB_WL2"
        Me.LAB_WL2.Size = New System.Drawing.Size(34, ProblemType_TieredWall)
        Me.LAB_WL2.TabIndex = 37
        Me.LAB_WL2.Text = "klf"
        Me.LAB_WL2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LAB_WL1
        '
        Me.LAB_WL1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.LAB_WL1.Location = New System.Drawing.Point(333, 3)
        Me.LAB_WL1.Name = "LAB_WL1"
        Me.LAB_WL1.Size = New System.Drawing.Size(34, ProblemType_TieredWall)
        Me.LAB_WL1.TabIndex = 36
        Me.LAB_WL1.Text = "klf"
        Me.LAB_WL1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label91
        '
        Me.Label91.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.Label91.Location = New System.Drawing.Point(57, 57)
        Me.Label91.Name = "Label91"
        Me.Label91.Size = New System.Drawing.Size(219, ProblemType_TieredWall)
        Me.Label91.TabIndex = 35
        Me.Label91.Text = "Mooring load for seismic conditions"
        Me.Label91.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label90
        '
        Me.Label90.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.Label90.Location = New System.Drawing.Point(ProblemType_QuayWall, 29)
        Me.Label90.Name = "Label90"
        Me.Label90.Size = New System.Drawing.Size(262, ProblemType_TieredWall)
        Me.Label90.TabIndex = 34
        Me.Label90.Text = "Mooring load for extreme conditions (high waves)"
        Me.Label90.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label89
        '
        Me.Label89.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.Label89.Location = New System.Drawing.Point(57, 3)
        Me.Label89.Name = "Label89"
        Me.Label89.Size = New System.Drawing.Size(219, ProblemType_TieredWall)
        Me.Label89.TabIndex = 33
        Me.Label89.Text = "Mooring load for operating conditions"
        Me.Label89.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Mooring_Load_EQK
        '
        Me.TXT_Mooring_Load_EQK.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Mooring_Load_EQK.Id = "6dda074e-5e64-41df-b787-b48e5d791b82"
        Me.TXT_Mooring_Load_EQK.Location = New System.Drawing.Point(280, 52)
        Me.TXT_Mooring_Load_EQK.Name = "TXT_Mooring_Load_EQK"
        Me.TXT_Mooring_Load_EQK.Size = New System.Drawing.Size(48, 21)
        Me.TXT_Mooring_Load_EQK.TabIndex = 27
        Me.TXT_Mooring_Load_EQK.Text = "40"
        Me.TXT_Mooring_Load_EQK.TextEditorWidth = 42
        '
        'TXT_Mooring_Load_HighWave
        '
        Me.TXT_Mooring_Load_HighWave.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Mooring_Load_HighWave.Id = "87ac571c-1f75-4859-94e9-c8b3d7cf4290"
        Me.TXT_Mooring_Load_HighWave.Location = New System.Drawing.Point(280, 25)
        Me.TXT_Mooring_Load_HighWave.Name = "TXT_Mooring_Load_HighWave"
        Me.TXT_Mooring_Load_HighWave.Size = New System.Drawing.Size(48, 21)
        Me.TXT_Mooring_Load_HighWave.TabIndex = 26
        Me.TXT_Mooring_Load_HighWave.Text = "40"
        Me.TXT_Mooring_Load_HighWave.TextEditorWidth = 42
        '
        'TXT_Mooring_Load_Normal
        '
        Me.TXT_Mooring_Load_Normal.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Mooring_Load_Normal.Id = "9fc24aca-77da-4e5c-a16d-5570a4811e41"
        Me.TXT_Mooring_Load_Normal.Location = New System.Drawing.Point(280, -1)
        Me.TXT_Mooring_Load_Normal.Name = "TXT_Mooring_Load_Normal"
        Me.TXT_Mooring_Load_Normal.Size = New System.Drawing.Size(48, 21)
        Me.TXT_Mooring_Load_Normal.TabIndex = 25
        Me.TXT_Mooring_Load_Normal.Text = "80"
        Me.TXT_Mooring_Load_Normal.TextEditorWidth = 42
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.PBX_SUR_MODEL)
        Me.GroupBox1.Controls.Add(Me.PAN_STRIP_BETA)
        Me.GroupBox1.Controls.Add(Me.CBX_DistributionApproach)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox1.Location = New System.Drawing.Point(0, 464)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1121, 187)
        Me.GroupBox1.TabIndex = 39
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Surcharge modelling options (advanced)"
        '
        'PBX_SUR_MODEL
        '
        Me.PBX_SUR_MODEL.Location = New System.Drawing.Point(469, 0)
        Me.PBX_SUR_MODEL.Name = "PBX_SUR_MODEL"
        Me.PBX_SUR_MODEL.Size = New System.Drawing.Size(241, 182)
        Me.PBX_SUR_MODEL.TabIndex = 40
        Me.PBX_SUR_MODEL.TabStop = False
        '
        'PAN_STRIP_BETA
        '
        Me.PAN_STRIP_BETA.Controls.Add(Me.TXT_STRIP_BETA)
        Me.PAN_STRIP_BETA.Controls.Add(Me.Label4)
        Me.PAN_STRIP_BETA.Controls.Add(Me.Label66)
        Me.PAN_STRIP_BETA.Location = New System.Drawing.Point(10, 40)
        Me.PAN_STRIP_BETA.Name = "PAN_STRIP_BETA"
        Me.PAN_STRIP_BETA.Size = New System.Drawing.Size(357, 66)
        Me.PAN_STRIP_BETA.TabIndex = 39
        Me.PAN_STRIP_BETA.Visible = False
        '
        'TXT_STRIP_BETA
        '
        Me.TXT_STRIP_BETA.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_STRIP_BETA.Id = "a3bdb7cb-a75c-4c9b-9732-8684af2e789e"
        Me.TXT_STRIP_BETA.Location = New System.Drawing.Point(222, 16)
        Me.TXT_STRIP_BETA.Name = "TXT_STRIP_BETA"
        Me.TXT_STRIP_BETA.Size = New System.Drawing.Size(43, 21)
        Me.TXT_STRIP_BETA.TabIndex = 38
        Me.TXT_STRIP_BETA.Text = "TextBox1"
        Me.TXT_STRIP_BETA.TextEditorWidth = 37
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(101, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(120, 32)
        Me.Label4.TabIndex = 36
        Me.Label4.Text = "Dispersion angle for strip command"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label66
        '
        Me.Label66.AutoSize = True
        Me.Label66.Location = New System.Drawing.Point(267, 18)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(25, ProblemType_TieredWall)
        Me.Label66.TabIndex = 37
        Me.Label66.Text = "deg"
        '
        'CBX_DistributionApproach
        '
        Me.CBX_DistributionApproach.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_DistributionApproach.FormattingEnabled = True
        Me.CBX_DistributionApproach.Items.AddRange(New Object() {"Elasticity equations for LEM", "Two way distribution angle for LEM", "One way distribution angle for LEM", "One way distr. LEM angle from soil PHI", "Elasticity to vertical stress x Ka (or Ko)", "CIRIA Special Pub 95 - 1993", "WMATA Adjacent Constr. Manual 2015", "New York City DEP (2007)"})
        Me.CBX_DistributionApproach.Location = New System.Drawing.Point(8, 20)
        Me.CBX_DistributionApproach.Name = "CBX_DistributionApproach"
        Me.CBX_DistributionApproach.Size = New System.Drawing.Size(362, 21)
        Me.CBX_DistributionApproach.TabIndex = 35
        '
        'PBX_Surcharge
        '
        Me.PBX_Surcharge.Location = New System.Drawing.Point(469, 67)
        Me.PBX_Surcharge.Name = "PBX_Surcharge"
        Me.PBX_Surcharge.Size = New System.Drawing.Size(241, 182)
        Me.PBX_Surcharge.TabIndex = 34
        Me.PBX_Surcharge.TabStop = False
        '
        'PAN_Q_STRIP
        '
        Me.PAN_Q_STRIP.Controls.Add(Me.Label47)
        Me.PAN_Q_STRIP.Controls.Add(Me.TXT_Q_Behind)
        Me.PAN_Q_STRIP.Controls.Add(Me.LAB_L21)
        Me.PAN_Q_STRIP.Controls.Add(Me.TXT_Q_STRIP)
        Me.PAN_Q_STRIP.Controls.Add(Me.LAB_Q4)
        Me.PAN_Q_STRIP.Controls.Add(Me.TXT_Q_STRIP_L)
        Me.PAN_Q_STRIP.Controls.Add(Me.LAB_L20)
        Me.PAN_Q_STRIP.Location = New System.Drawing.Point(182, 195)
        Me.PAN_Q_STRIP.Name = "PAN_Q_STRIP"
        Me.PAN_Q_STRIP.Size = New System.Drawing.Size(229, 55)
        Me.PAN_Q_STRIP.TabIndex = 33
        '
        'Label47
        '
        Me.Label47.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.Label47.Location = New System.Drawing.Point(24, 35)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(87, ProblemType_TieredWall)
        Me.Label47.TabIndex = 32
        Me.Label47.Text = "Behind wall"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Q_Behind
        '
        Me.TXT_Q_Behind.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Q_Behind.Id = "0c480a90-b2b4-4082-a374-24b2c91d92f6"
        Me.TXT_Q_Behind.Location = New System.Drawing.Point(110, 31)
        Me.TXT_Q_Behind.Name = "TXT_Q_Behind"
        Me.TXT_Q_Behind.Size = New System.Drawing.Size(48, 21)
        Me.TXT_Q_Behind.TabIndex = 31
        Me.TXT_Q_Behind.Text = "2"
        Me.TXT_Q_Behind.TextEditorWidth = 42
        '
        'LAB_L21
        '
        Me.LAB_L21.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.LAB_L21.Location = New System.Drawing.Point(158, 35)
        Me.LAB_L21.Name = "LAB_L21"
        Me.LAB_L21.Size = New System.Drawing.Size(24, ProblemType_TieredWall)
        Me.LAB_L21.TabIndex = 30
        Me.LAB_L21.Text = "ft"
        Me.LAB_L21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Q_STRIP
        '
        Me.TXT_Q_STRIP.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Q_STRIP.Id = "7ccf9fb1-30ed-420c-b267-75819eebfb93"
        Me.TXT_Q_STRIP.Location = New System.Drawing.Point(7, 4)
        Me.TXT_Q_STRIP.Name = "TXT_Q_STRIP"
        Me.TXT_Q_STRIP.Size = New System.Drawing.Size(48, 21)
        Me.TXT_Q_STRIP.TabIndex = 26
        Me.TXT_Q_STRIP.Text = "0.600"
        Me.TXT_Q_STRIP.TextEditorWidth = 42
        '
        'LAB_Q4
        '
        Me.LAB_Q4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.LAB_Q4.Location = New System.Drawing.Point(55, 8)
        Me.LAB_Q4.Name = "LAB_Q4"
        Me.LAB_Q4.Size = New System.Drawing.Size(32, ProblemType_TieredWall)
        Me.LAB_Q4.TabIndex = 18
        Me.LAB_Q4.Text = "ksf"
        Me.LAB_Q4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Q_STRIP_L
        '
        Me.TXT_Q_STRIP_L.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Q_STRIP_L.Id = "525f1bcb-8b02-4050-bf5b-5666b00eb640"
        Me.TXT_Q_STRIP_L.Location = New System.Drawing.Point(111, 4)
        Me.TXT_Q_STRIP_L.Name = "TXT_Q_STRIP_L"
        Me.TXT_Q_STRIP_L.Size = New System.Drawing.Size(48, 21)
        Me.TXT_Q_STRIP_L.TabIndex = 29
        Me.TXT_Q_STRIP_L.Text = "20"
        Me.TXT_Q_STRIP_L.TextEditorWidth = 42
        '
        'LAB_L20
        '
        Me.LAB_L20.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.LAB_L20.Location = New System.Drawing.Point(159, 8)
        Me.LAB_L20.Name = "LAB_L20"
        Me.LAB_L20.Size = New System.Drawing.Size(24, ProblemType_TieredWall)
        Me.LAB_L20.TabIndex = 19
        Me.LAB_L20.Text = "ft"
        Me.LAB_L20.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RB_Q_Strip
        '
        Me.RB_Q_Strip.Id = "178494dc-e991-4664-aed0-0c97e144f29c"
        Me.RB_Q_Strip.Location = New System.Drawing.Point(8, 208)
        Me.RB_Q_Strip.Name = "RB_Q_Strip"
        Me.RB_Q_Strip.RadioGroupName = "SurchType"
        Me.RB_Q_Strip.Size = New System.Drawing.Size(150, 16)
        Me.RB_Q_Strip.TabIndex = 32
        Me.RB_Q_Strip.Text = "Use a strip load"
        '
        'PAN_SUR_TRIANGULAR
        '
        Me.PAN_SUR_TRIANGULAR.Controls.Add(Me.TXT_Qtriang)
        Me.PAN_SUR_TRIANGULAR.Controls.Add(Me.LAB_Q3)
        Me.PAN_SUR_TRIANGULAR.Controls.Add(Me.TXT_LQ_Triang)
        Me.PAN_SUR_TRIANGULAR.Controls.Add(Me.LAB_L13)
        Me.PAN_SUR_TRIANGULAR.Controls.Add(Me.Label29)
        Me.PAN_SUR_TRIANGULAR.Location = New System.Drawing.Point(182, 150)
        Me.PAN_SUR_TRIANGULAR.Name = "PAN_SUR_TRIANGULAR"
        Me.PAN_SUR_TRIANGULAR.Size = New System.Drawing.Size(229, 29)
        Me.PAN_SUR_TRIANGULAR.TabIndex = 31
        Me.PAN_SUR_TRIANGULAR.Visible = False
        '
        'TXT_Qtriang
        '
        Me.TXT_Qtriang.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Qtriang.Id = "6d1ae48f-88ee-42d2-a0a9-df4d0619b4c9"
        Me.TXT_Qtriang.Location = New System.Drawing.Point(7, 4)
        Me.TXT_Qtriang.Name = "TXT_Qtriang"
        Me.TXT_Qtriang.Size = New System.Drawing.Size(48, 21)
        Me.TXT_Qtriang.TabIndex = 26
        Me.TXT_Qtriang.Text = "0.300"
        Me.TXT_Qtriang.TextEditorWidth = 42
        '
        'LAB_Q3
        '
        Me.LAB_Q3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.LAB_Q3.Location = New System.Drawing.Point(55, 8)
        Me.LAB_Q3.Name = "LAB_Q3"
        Me.LAB_Q3.Size = New System.Drawing.Size(32, ProblemType_TieredWall)
        Me.LAB_Q3.TabIndex = 18
        Me.LAB_Q3.Text = "ksf"
        Me.LAB_Q3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_LQ_Triang
        '
        Me.TXT_LQ_Triang.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_LQ_Triang.Id = "f8181e66-9e70-4280-920c-dd880df38021"
        Me.TXT_LQ_Triang.Location = New System.Drawing.Point(111, 4)
        Me.TXT_LQ_Triang.Name = "TXT_LQ_Triang"
        Me.TXT_LQ_Triang.Size = New System.Drawing.Size(48, 21)
        Me.TXT_LQ_Triang.TabIndex = 29
        Me.TXT_LQ_Triang.Text = "15"
        Me.TXT_LQ_Triang.TextEditorWidth = 42
        '
        'LAB_L13
        '
        Me.LAB_L13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.LAB_L13.Location = New System.Drawing.Point(159, 8)
        Me.LAB_L13.Name = "LAB_L13"
        Me.LAB_L13.Size = New System.Drawing.Size(24, ProblemType_TieredWall)
        Me.LAB_L13.TabIndex = 19
        Me.LAB_L13.Text = "ft"
        Me.LAB_L13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label29
        '
        Me.Label29.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.Label29.Location = New System.Drawing.Point(79, 8)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(32, ProblemType_TieredWall)
        Me.Label29.TabIndex = 20
        Me.Label29.Text = "for"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PAN_SUR_TWOSTEP
        '
        Me.PAN_SUR_TWOSTEP.Controls.Add(Me.TXT_q1)
        Me.PAN_SUR_TWOSTEP.Controls.Add(Me.LAB_Q1)
        Me.PAN_SUR_TWOSTEP.Controls.Add(Me.TXT_LQ2)
        Me.PAN_SUR_TWOSTEP.Controls.Add(Me.LAB_L11)
        Me.PAN_SUR_TWOSTEP.Controls.Add(Me.TXT_LQ1)
        Me.PAN_SUR_TWOSTEP.Controls.Add(Me.Label25)
        Me.PAN_SUR_TWOSTEP.Controls.Add(Me.LAB_Q2)
        Me.PAN_SUR_TWOSTEP.Controls.Add(Me.TXT_q2)
        Me.PAN_SUR_TWOSTEP.Controls.Add(Me.LAB_L12)
        Me.PAN_SUR_TWOSTEP.Controls.Add(Me.Label26)
        Me.PAN_SUR_TWOSTEP.Location = New System.Drawing.Point(183, 67)
        Me.PAN_SUR_TWOSTEP.Name = "PAN_SUR_TWOSTEP"
        Me.PAN_SUR_TWOSTEP.Size = New System.Drawing.Size(228, 68)
        Me.PAN_SUR_TWOSTEP.TabIndex = 30
        Me.PAN_SUR_TWOSTEP.Visible = False
        '
        'TXT_q1
        '
        Me.TXT_q1.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_q1.Id = "7f7c250d-5367-4907-903a-405a10991475"
        Me.TXT_q1.Location = New System.Drawing.Point(5, 8)
        Me.TXT_q1.Name = "TXT_q1"
        Me.TXT_q1.Size = New System.Drawing.Size(48, 21)
        Me.TXT_q1.TabIndex = 24
        Me.TXT_q1.Text = "0.240"
        Me.TXT_q1.TextEditorWidth = 42
        '
        'LAB_Q1
        '
        Me.LAB_Q1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.LAB_Q1.Location = New System.Drawing.Point(53, ProblemType_SegmentedUnderpin)
        Me.LAB_Q1.Name = "LAB_Q1"
        Me.LAB_Q1.Size = New System.Drawing.Size(32, ProblemType_TieredWall)
        Me.LAB_Q1.TabIndex = 6
        Me.LAB_Q1.Text = "ksf"
        Me.LAB_Q1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_LQ2
        '
        Me.TXT_LQ2.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_LQ2.Id = "f8699d35-fa60-4433-b194-39d5b28bd0db"
        Me.TXT_LQ2.Location = New System.Drawing.Point(109, 32)
        Me.TXT_LQ2.Name = "TXT_LQ2"
        Me.TXT_LQ2.Size = New System.Drawing.Size(48, 21)
        Me.TXT_LQ2.TabIndex = 28
        Me.TXT_LQ2.Text = "10"
        Me.TXT_LQ2.TextEditorWidth = 42
        '
        'LAB_L11
        '
        Me.LAB_L11.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.LAB_L11.Location = New System.Drawing.Point(157, ProblemType_SegmentedUnderpin)
        Me.LAB_L11.Name = "LAB_L11"
        Me.LAB_L11.Size = New System.Drawing.Size(24, ProblemType_TieredWall)
        Me.LAB_L11.TabIndex = 9
        Me.LAB_L11.Text = "ft"
        Me.LAB_L11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_LQ1
        '
        Me.TXT_LQ1.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_LQ1.Id = "af622766-84a3-417a-a352-bcdb375f3c7f"
        Me.TXT_LQ1.Location = New System.Drawing.Point(109, 8)
        Me.TXT_LQ1.Name = "TXT_LQ1"
        Me.TXT_LQ1.Size = New System.Drawing.Size(48, 21)
        Me.TXT_LQ1.TabIndex = 27
        Me.TXT_LQ1.Text = "10"
        Me.TXT_LQ1.TextEditorWidth = 42
        '
        'Label25
        '
        Me.Label25.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.Label25.Location = New System.Drawing.Point(77, ProblemType_SegmentedUnderpin)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(32, ProblemType_TieredWall)
        Me.Label25.TabIndex = 10
        Me.Label25.Text = "for"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_Q2
        '
        Me.LAB_Q2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.LAB_Q2.Location = New System.Drawing.Point(53, 36)
        Me.LAB_Q2.Name = "LAB_Q2"
        Me.LAB_Q2.Size = New System.Drawing.Size(32, ProblemType_TieredWall)
        Me.LAB_Q2.TabIndex = ProblemType_TieredWall
        Me.LAB_Q2.Text = "ksf"
        Me.LAB_Q2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_q2
        '
        Me.TXT_q2.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_q2.Id = "053190d9-893e-470c-9a3f-0388b30f27f1"
        Me.TXT_q2.Location = New System.Drawing.Point(5, 32)
        Me.TXT_q2.Name = "TXT_q2"
        Me.TXT_q2.Size = New System.Drawing.Size(48, 21)
        Me.TXT_q2.TabIndex = 25
        Me.TXT_q2.Text = "0.100"
        Me.TXT_q2.TextEditorWidth = 42
        '
        'LAB_L12
        '
        Me.LAB_L12.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.LAB_L12.Location = New System.Drawing.Point(157, 36)
        Me.LAB_L12.Name = "LAB_L12"
        Me.LAB_L12.Size = New System.Drawing.Size(24, ProblemType_TieredWall)
        Me.LAB_L12.TabIndex = ProblemType_QuayWall
        Me.LAB_L12.Text = "ft"
        Me.LAB_L12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label26
        '
        Me.Label26.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.Label26.Location = New System.Drawing.Point(77, 36)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(32, ProblemType_TieredWall)
        Me.Label26.TabIndex = ProblemType_QuayWallSegmental
        Me.Label26.Text = "for"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'RB_Q_doNotUse
        '
        Me.RB_Q_doNotUse.Id = "01ec0108-a25b-41ee-b710-893ec970878f"
        Me.RB_Q_doNotUse.Location = New System.Drawing.Point(7, 262)
        Me.RB_Q_doNotUse.Name = "RB_Q_doNotUse"
        Me.RB_Q_doNotUse.RadioGroupName = "SurchType"
        Me.RB_Q_doNotUse.Size = New System.Drawing.Size(150, 16)
        Me.RB_Q_doNotUse.TabIndex = 23
        Me.RB_Q_doNotUse.Text = "Do not use a wall surcharge"
        '
        'RB_Q_triangular
        '
        Me.RB_Q_triangular.Id = "f0f8a8bc-1dc9-4702-941d-b28144a4d8e4"
        Me.RB_Q_triangular.Location = New System.Drawing.Point(7, 156)
        Me.RB_Q_triangular.Name = "RB_Q_triangular"
        Me.RB_Q_triangular.RadioGroupName = "SurchType"
        Me.RB_Q_triangular.Size = New System.Drawing.Size(150, 16)
        Me.RB_Q_triangular.TabIndex = 22
        Me.RB_Q_triangular.Text = "Use a triangular surcharge"
        '
        'RB_Q_twoStep
        '
        Me.RB_Q_twoStep.Id = "bf50643d-388b-4e5d-a49b-5ad041619aa8"
        Me.RB_Q_twoStep.Location = New System.Drawing.Point(7, 78)
        Me.RB_Q_twoStep.Name = "RB_Q_twoStep"
        Me.RB_Q_twoStep.RadioGroupName = "SurchType"
        Me.RB_Q_twoStep.Size = New System.Drawing.Size(166, 16)
        Me.RB_Q_twoStep.TabIndex = 21
        Me.RB_Q_twoStep.Text = "Use a two step wall surcharge "
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.Label15.Location = New System.Drawing.Point(7, 16)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(468, 48)
        Me.Label15.TabIndex = 1
        Me.Label15.Text = "Construction equipment or material stacking behind the excavation can cause addit" & _
    "ional loads on the support wall. Some typical surcharge loads used in practice a" & _
    "re available below."
        '
        'TabPage7
        '
        Me.TabPage7.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage7.Controls.Add(Me.EfgGroupBox3)
        Me.TabPage7.Controls.Add(Me.EfgGroupBox4)
        Me.TabPage7.Location = New System.Drawing.Point(4, 22)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Size = New System.Drawing.Size(1121, 651)
        Me.TabPage7.TabIndex = 6
        Me.TabPage7.Text = "7. Codes"
        '
        'EfgGroupBox3
        '
        Me.EfgGroupBox3.Controls.Add(Me.CHK_LinkDesignSection)
        Me.EfgGroupBox3.Controls.Add(Me.CHK_CreateBaseCase)
        Me.EfgGroupBox3.Controls.Add(Me.CBX_SoilCodeCase)
        Me.EfgGroupBox3.Controls.Add(Me.CBX_SoilCode)
        Me.EfgGroupBox3.Controls.Add(Me.LAB_SoilCase)
        Me.EfgGroupBox3.Controls.Add(Me.RB_Code_OneCase)
        Me.EfgGroupBox3.Controls.Add(Me.RB_Code_AllinOne)
        Me.EfgGroupBox3.Controls.Add(Me.RB_Code_ALLinDS)
        Me.EfgGroupBox3.Controls.Add(Me.Label31)
        Me.EfgGroupBox3.Controls.Add(Me.RB_Code_No)
        Me.EfgGroupBox3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox3.Location = New System.Drawing.Point(6, 125)
        Me.EfgGroupBox3.Name = "EfgGroupBox3"
        Me.EfgGroupBox3.Size = New System.Drawing.Size(486, 210)
        Me.EfgGroupBox3.TabIndex = 4
        Me.EfgGroupBox3.TabStop = False
        Me.EfgGroupBox3.Text = "2. Geotechnical Codes (Eurocode , etc)"
        '
        'CHK_LinkDesignSection
        '
        Me.CHK_LinkDesignSection.Checked = True
        Me.CHK_LinkDesignSection.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_LinkDesignSection.Enabled = False
        Me.CHK_LinkDesignSection.Id = "32afb207-ca5d-444c-8c82-61c35076b8ee"
        Me.CHK_LinkDesignSection.Location = New System.Drawing.Point(7, 164)
        Me.CHK_LinkDesignSection.Name = "CHK_LinkDesignSection"
        Me.CHK_LinkDesignSection.Size = New System.Drawing.Size(421, 16)
        Me.CHK_LinkDesignSection.TabIndex = 8
        Me.CHK_LinkDesignSection.Text = "Link Model in Design Sections to Base Design Section"
        '
        'CHK_CreateBaseCase
        '
        Me.CHK_CreateBaseCase.Checked = True
        Me.CHK_CreateBaseCase.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_CreateBaseCase.Id = "0e205da3-12d0-4ab8-a1c9-9c97288766b1"
        Me.CHK_CreateBaseCase.Location = New System.Drawing.Point(7, 139)
        Me.CHK_CreateBaseCase.Name = "CHK_CreateBaseCase"
        Me.CHK_CreateBaseCase.Size = New System.Drawing.Size(421, 16)
        Me.CHK_CreateBaseCase.TabIndex = 7
        Me.CHK_CreateBaseCase.Text = "Create Base Design Section with Service Case"
        Me.CHK_CreateBaseCase.Visible = False
        '
        'CBX_SoilCodeCase
        '
        Me.CBX_SoilCodeCase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SoilCodeCase.Location = New System.Drawing.Point(131, 110)
        Me.CBX_SoilCodeCase.Name = "CBX_SoilCodeCase"
        Me.CBX_SoilCodeCase.Size = New System.Drawing.Size(194, 21)
        Me.CBX_SoilCodeCase.TabIndex = 6
        Me.CBX_SoilCodeCase.Visible = False
        '
        'CBX_SoilCode
        '
        Me.CBX_SoilCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SoilCode.Enabled = False
        Me.CBX_SoilCode.Location = New System.Drawing.Point(131, 74)
        Me.CBX_SoilCode.Name = "CBX_SoilCode"
        Me.CBX_SoilCode.Size = New System.Drawing.Size(263, 21)
        Me.CBX_SoilCode.TabIndex = 4
        '
        'LAB_SoilCase
        '
        Me.LAB_SoilCase.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LAB_SoilCase.Location = New System.Drawing.Point(36, 110)
        Me.LAB_SoilCase.Name = "LAB_SoilCase"
        Me.LAB_SoilCase.Size = New System.Drawing.Size(89, 19)
        Me.LAB_SoilCase.TabIndex = 6
        Me.LAB_SoilCase.Text = "Load Case"
        Me.LAB_SoilCase.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LAB_SoilCase.Visible = False
        '
        'RB_Code_OneCase
        '
        Me.RB_Code_OneCase.Id = "9aab4f2f-00df-4162-8731-ef21babda85d"
        Me.RB_Code_OneCase.Location = New System.Drawing.Point(176, 36)
        Me.RB_Code_OneCase.Name = "RB_Code_OneCase"
        Me.RB_Code_OneCase.RadioGroupName = "CodeCase"
        Me.RB_Code_OneCase.Size = New System.Drawing.Size(133, 26)
        Me.RB_Code_OneCase.TabIndex = 3
        Me.RB_Code_OneCase.Text = "Analyze only one Code Case"
        Me.RB_Code_OneCase.WordWrap = True
        '
        'RB_Code_AllinOne
        '
        Me.RB_Code_AllinOne.Id = "3fa62fab-7756-4d64-9fc7-8ef30d5fd607"
        Me.RB_Code_AllinOne.Location = New System.Drawing.Point(321, 36)
        Me.RB_Code_AllinOne.Name = "RB_Code_AllinOne"
        Me.RB_Code_AllinOne.RadioGroupName = "CodeCase"
        Me.RB_Code_AllinOne.Size = New System.Drawing.Size(151, 26)
        Me.RB_Code_AllinOne.TabIndex = 2
        Me.RB_Code_AllinOne.Text = "Analyze all Code Cases in one Design Section"
        Me.RB_Code_AllinOne.Visible = False
        Me.RB_Code_AllinOne.WordWrap = True
        '
        'RB_Code_ALLinDS
        '
        Me.RB_Code_ALLinDS.Id = "12663132-09da-45a9-9df2-29eba71ea460"
        Me.RB_Code_ALLinDS.Location = New System.Drawing.Point(7, 36)
        Me.RB_Code_ALLinDS.Name = "RB_Code_ALLinDS"
        Me.RB_Code_ALLinDS.RadioGroupName = "CodeCase"
        Me.RB_Code_ALLinDS.Size = New System.Drawing.Size(154, 26)
        Me.RB_Code_ALLinDS.TabIndex = 1
        Me.RB_Code_ALLinDS.Text = "Analyze all Code Cases in Separate Design Sections"
        Me.RB_Code_ALLinDS.WordWrap = True
        '
        'Label31
        '
        Me.Label31.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(36, 74)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(89, 19)
        Me.Label31.TabIndex = 5
        Me.Label31.Text = "Design Code"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'RB_Code_No
        '
        Me.RB_Code_No.Checked = True
        Me.RB_Code_No.Id = "7090e662-6d2f-476c-a747-7fef66bbe0d3"
        Me.RB_Code_No.Location = New System.Drawing.Point(7, 16)
        Me.RB_Code_No.Name = "RB_Code_No"
        Me.RB_Code_No.RadioGroupName = "CodeCase"
        Me.RB_Code_No.Size = New System.Drawing.Size(118, 16)
        Me.RB_Code_No.TabIndex = 0
        Me.RB_Code_No.Text = "Do not use a Code"
        '
        'EfgGroupBox4
        '
        Me.EfgGroupBox4.Controls.Add(Me.RB_CN_Codes)
        Me.EfgGroupBox4.Controls.Add(Me.RB_STR_Italian_08)
        Me.EfgGroupBox4.Controls.Add(Me.RB_STR_LRFD)
        Me.EfgGroupBox4.Controls.Add(Me.RB_STR_ASD)
        Me.EfgGroupBox4.Controls.Add(Me.RB_STR_Eurocode_2007)
        Me.EfgGroupBox4.Controls.Add(Me.RB_STR_KeepCurrentSettings)
        Me.EfgGroupBox4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox4.Location = New System.Drawing.Point(6, 3)
        Me.EfgGroupBox4.Name = "EfgGroupBox4"
        Me.EfgGroupBox4.Size = New System.Drawing.Size(720, 116)
        Me.EfgGroupBox4.TabIndex = 3
        Me.EfgGroupBox4.TabStop = False
        Me.EfgGroupBox4.Text = "1. Structural Codes"
        '
        'RB_CN_Codes
        '
        Me.RB_CN_Codes.Id = "950b5cfd-3ea2-4c7a-a9bc-75ce67988c26"
        Me.RB_CN_Codes.Location = New System.Drawing.Point(252, 87)
        Me.RB_CN_Codes.Name = "RB_CN_Codes"
        Me.RB_CN_Codes.RadioGroupName = "CodeType"
        Me.RB_CN_Codes.Size = New System.Drawing.Size(220, 26)
        Me.RB_CN_Codes.TabIndex = 5
        Me.RB_CN_Codes.Text = "CN Codes (China, Level 1)"
        Me.RB_CN_Codes.WordWrap = True
        '
        'RB_STR_Italian_08
        '
        Me.RB_STR_Italian_08.Id = "61f75768-4b96-4162-90f4-15aba33e542a"
        Me.RB_STR_Italian_08.Location = New System.Drawing.Point(7, 87)
        Me.RB_STR_Italian_08.Name = "RB_STR_Italian_08"
        Me.RB_STR_Italian_08.RadioGroupName = "CodeType"
        Me.RB_STR_Italian_08.Size = New System.Drawing.Size(220, 26)
        Me.RB_STR_Italian_08.TabIndex = 4
        Me.RB_STR_Italian_08.Text = "Italian Codes (EUR.) 2008"
        Me.RB_STR_Italian_08.WordWrap = True
        '
        'RB_STR_LRFD
        '
        Me.RB_STR_LRFD.Id = "d550f3ca-8b56-4099-83e4-b20cd690ec8d"
        Me.RB_STR_LRFD.Location = New System.Drawing.Point(252, 53)
        Me.RB_STR_LRFD.Name = "RB_STR_LRFD"
        Me.RB_STR_LRFD.RadioGroupName = "CodeType"
        Me.RB_STR_LRFD.Size = New System.Drawing.Size(220, 26)
        Me.RB_STR_LRFD.TabIndex = 3
        Me.RB_STR_LRFD.Text = "Use USA LRFD Stress Design for Steel (ACI for concrete)"
        Me.RB_STR_LRFD.WordWrap = True
        '
        'RB_STR_ASD
        '
        Me.RB_STR_ASD.Id = "0eb6b930-e13b-42a0-bc5e-fec85b7a21ca"
        Me.RB_STR_ASD.Location = New System.Drawing.Point(252, 20)
        Me.RB_STR_ASD.Name = "RB_STR_ASD"
        Me.RB_STR_ASD.RadioGroupName = "CodeType"
        Me.RB_STR_ASD.Size = New System.Drawing.Size(220, 26)
        Me.RB_STR_ASD.TabIndex = 2
        Me.RB_STR_ASD.Text = "Use US Allowable Stress Design for Steel (ACI for concrete)"
        Me.RB_STR_ASD.WordWrap = True
        '
        'RB_STR_Eurocode_2007
        '
        Me.RB_STR_Eurocode_2007.Id = "e79c2eb9-4e79-46a4-ba84-f76f2e2027a3"
        Me.RB_STR_Eurocode_2007.Location = New System.Drawing.Point(7, 53)
        Me.RB_STR_Eurocode_2007.Name = "RB_STR_Eurocode_2007"
        Me.RB_STR_Eurocode_2007.RadioGroupName = "CodeType"
        Me.RB_STR_Eurocode_2007.Size = New System.Drawing.Size(220, 26)
        Me.RB_STR_Eurocode_2007.TabIndex = 1
        Me.RB_STR_Eurocode_2007.Text = "Use Eurocodes 2,3, 2007"
        Me.RB_STR_Eurocode_2007.WordWrap = True
        '
        'RB_STR_KeepCurrentSettings
        '
        Me.RB_STR_KeepCurrentSettings.Checked = True
        Me.RB_STR_KeepCurrentSettings.Id = "7b277221-a58f-41c5-a808-082b7286d857"
        Me.RB_STR_KeepCurrentSettings.Location = New System.Drawing.Point(7, 20)
        Me.RB_STR_KeepCurrentSettings.Name = "RB_STR_KeepCurrentSettings"
        Me.RB_STR_KeepCurrentSettings.RadioGroupName = "CodeType"
        Me.RB_STR_KeepCurrentSettings.Size = New System.Drawing.Size(220, 26)
        Me.RB_STR_KeepCurrentSettings.TabIndex = 0
        Me.RB_STR_KeepCurrentSettings.Text = "Keep current structrural code settings"
        Me.RB_STR_KeepCurrentSettings.WordWrap = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.PIC_Circular)
        Me.Panel2.Controls.Add(Me.RB_CircularShaft)
        Me.Panel2.Controls.Add(Me.CHK_UseRight)
        Me.Panel2.Controls.Add(Me.CHK_ModelHalf)
        Me.Panel2.Controls.Add(Me.PictureBox3)
        Me.Panel2.Controls.Add(Me.PictureBox2)
        Me.Panel2.Location = New System.Drawing.Point(4, 6)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(401, 196)
        Me.Panel2.TabIndex = 24
        Me.Panel2.Visible = False
        '
        'PIC_Circular
        '
        Me.PIC_Circular.Image = CType(resources.GetObject("PIC_Circular.Image"), System.Drawing.Image)
        Me.PIC_Circular.Location = New System.Drawing.Point(135, 4)
        Me.PIC_Circular.Name = "PIC_Circular"
        Me.PIC_Circular.Size = New System.Drawing.Size(109, 104)
        Me.PIC_Circular.TabIndex = 22
        Me.PIC_Circular.TabStop = False
        Me.PIC_Circular.Visible = False
        '
        'RB_CircularShaft
        '
        Me.RB_CircularShaft.Id = "2b4f8284-6efd-4158-a8a2-85c999856f19"
        Me.RB_CircularShaft.Location = New System.Drawing.Point(ProblemType_SegmentedUnderpin, 163)
        Me.RB_CircularShaft.Name = "RB_CircularShaft"
        Me.RB_CircularShaft.RadioGroupName = "Model"
        Me.RB_CircularShaft.Size = New System.Drawing.Size(232, 16)
        Me.RB_CircularShaft.TabIndex = 21
        Me.RB_CircularShaft.Text = "Circular shaft"
        '
        'CHK_UseRight
        '
        Me.CHK_UseRight.Id = "7d360302-1602-4b15-9fc3-06f4a600de8f"
        Me.CHK_UseRight.Location = New System.Drawing.Point(ProblemType_SegmentedUnderpin, 139)
        Me.CHK_UseRight.Name = "CHK_UseRight"
        Me.CHK_UseRight.RadioGroupName = "Model"
        Me.CHK_UseRight.Size = New System.Drawing.Size(232, 16)
        Me.CHK_UseRight.TabIndex = 20
        Me.CHK_UseRight.Text = "Use right wall"
        '
        'CHK_ModelHalf
        '
        Me.CHK_ModelHalf.Checked = True
        Me.CHK_ModelHalf.Id = "1a5a4f35-f426-42fc-8b38-3e62dd987dbd"
        Me.CHK_ModelHalf.Location = New System.Drawing.Point(ProblemType_SegmentedUnderpin, 112)
        Me.CHK_ModelHalf.Name = "CHK_ModelHalf"
        Me.CHK_ModelHalf.RadioGroupName = "Model"
        Me.CHK_ModelHalf.Size = New System.Drawing.Size(234, 23)
        Me.CHK_ModelHalf.TabIndex = 19
    End Sub

End Class
