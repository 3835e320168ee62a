Imports Elegant.Ui

Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FRM_Wizard))
        CType(Me.RB_Paratie, Elegant.Ui.Control).Id = "e9354b9b-721c-415b-b986-ef5fcfd98424"
        Me.RB_Paratie.Location = New System.Drawing.Point(475, ProblemType_QuayWallSegmental)
        Me.RB_Paratie.Name = "RB_Paratie"
        CType(Me.RB_Paratie, ToggleButtonBase).RadioGroupName = "AnalysisType"
        Me.RB_Paratie.Size = New System.Drawing.Size(163, 33)
        Me.RB_Paratie.TabIndex = 0
        Me.RB_Paratie.Text = "Beam on elastoplastic foundations"
        CType(Me.RB_Paratie, Elegant.Ui.ButtonBase).WordWrap = True
        '
        'LAB_Describe
        '
        Me.LAB_Describe.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LAB_Describe.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LAB_Describe.Location = New System.Drawing.Point(3, 356)
        Me.LAB_Describe.Name = "LAB_Describe"
        Me.LAB_Describe.Size = New System.Drawing.Size(1125, 55)
        Me.LAB_Describe.TabIndex = 3
        '
        'Label39
        '
        CType(Me.Label39, System.Windows.Forms.Control).Dock = System.Windows.Forms.DockStyle.Top
        CType(Me.Label39, Elegant.Ui.Control).Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        CType(Me.Label39, System.Windows.Forms.Control).Location = New System.Drawing.Point(0, 16)
        CType(Me.Label39, System.Windows.Forms.Control).Name = "Label39"
        CType(Me.Label39, System.Windows.Forms.Control).Size = New System.Drawing.Size(1131, 16)
        CType(Me.Label39, System.Windows.Forms.Control).TabIndex = 10
        Me.Label39.Text = "Press next to let the wizard guide you through creating a model."
        Me.Label39.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        CType(Me.Label1, System.Windows.Forms.Control).Dock = System.Windows.Forms.DockStyle.Top
        CType(Me.Label1, Elegant.Ui.Control).Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        CType(Me.Label1, System.Windows.Forms.Control).Location = New System.Drawing.Point(0, 0)
        CType(Me.Label1, System.Windows.Forms.Control).Name = "Label1"
        CType(Me.Label1, System.Windows.Forms.Control).Size = New System.Drawing.Size(1131, 16)
        CType(Me.Label1, System.Windows.Forms.Control).TabIndex = 9
        Me.Label1.Text = "Welcome to the DEEP Wizard."
        Me.Label1.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage2.Controls.Add(Me.EfgGroupBox1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(1121, 651)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "2. Dimensions"
        '
        'EfgGroupBox1
        '
        Me.EfgGroupBox1.Controls.Add(Me.GroupBox3)
        Me.EfgGroupBox1.Controls.Add(Me.GroupBox2)
        Me.EfgGroupBox1.Controls.Add(Me.GAL_PROB_TYPE)
        Me.EfgGroupBox1.Controls.Add(Me.Panel5)
        Me.EfgGroupBox1.Controls.Add(Me.Panel8)
        Me.EfgGroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EfgGroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EfgGroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.EfgGroupBox1.Name = "EfgGroupBox1"
        Me.EfgGroupBox1.Size = New System.Drawing.Size(1121, 651)
        Me.EfgGroupBox1.TabIndex = 6
        Me.EfgGroupBox1.TabStop = False
        Me.EfgGroupBox1.Text = "A. Dimensions"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.GroupBox6)
        Me.GroupBox3.Controls.Add(Me.LAB_L6)
        Me.GroupBox3.Controls.Add(Me.LAB_L7)
        Me.GroupBox3.Controls.Add(Me.LAB_L15)
        Me.GroupBox3.Controls.Add(Me.Label37)
        Me.GroupBox3.Controls.Add(Me.TXT_Sact)
        Me.GroupBox3.Controls.Add(Me.TXT_Spas)
        Me.GroupBox3.Controls.Add(Me.TXT_Swall)
        Me.GroupBox3.Controls.Add(Me.TXT_Dwall)
        Me.GroupBox3.Controls.Add(Me.Label38)
        Me.GroupBox3.Controls.Add(Me.Label20)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox3.Location = New System.Drawing.Point(1056, 19)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(382, 175)
        Me.GroupBox3.TabIndex = 8
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Dimensions"
        Me.GroupBox3.Visible = False
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Label43)
        Me.GroupBox6.Controls.Add(Me.Label59)
        Me.GroupBox6.Controls.Add(Me.CBX_SheetPile1)
        Me.GroupBox6.Controls.Add(Me.CBX_SoldierPile1)
        Me.GroupBox6.Controls.Add(Me.BTN_Edit_RT_Wall)
        Me.GroupBox6.Controls.Add(Me.PBX_WallType)
        Me.GroupBox6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox6.Location = New System.Drawing.Point(49, 169)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(382, 103)
        Me.GroupBox6.TabIndex = 10
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Sections"
        '
        'Label43
        '
        CType(Me.Label43, System.Windows.Forms.Control).Location = New System.Drawing.Point(7, 57)
        CType(Me.Label43, System.Windows.Forms.Control).Name = "Label43"
        CType(Me.Label43, System.Windows.Forms.Control).Size = New System.Drawing.Size(76, ProblemType_TieredWall)
        CType(Me.Label43, System.Windows.Forms.Control).TabIndex = ProblemType_SegmentedUnderpin
        Me.Label43.Text = "Sheet Piles"
        '
        'Label59
        '
        CType(Me.Label59, System.Windows.Forms.Control).Location = New System.Drawing.Point(7, 18)
        CType(Me.Label59, System.Windows.Forms.Control).Name = "Label59"
        CType(Me.Label59, System.Windows.Forms.Control).Size = New System.Drawing.Size(96, ProblemType_TieredWall)
        CType(Me.Label59, System.Windows.Forms.Control).TabIndex = ProblemType_Cantilever
        Me.Label59.Text = "Soldier Piles"
        Me.Label59.TextAlignment = System.Drawing.ContentAlignment.TopCenter
        '
        'CBX_SheetPile1
        '
        Me.CBX_SheetPile1.Enabled = False
        Me.CBX_SheetPile1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CBX_SheetPile1.Location = New System.Drawing.Point(7, 70)
        Me.CBX_SheetPile1.Name = "CBX_SheetPile1"
        Me.CBX_SheetPile1.Size = New System.Drawing.Size(96, 21)
        Me.CBX_SheetPile1.TabIndex = 10
        Me.CBX_SheetPile1.Text = "Custom"
        '
        'CBX_SoldierPile1
        '
        Me.CBX_SoldierPile1.Enabled = False
        Me.CBX_SoldierPile1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CBX_SoldierPile1.Location = New System.Drawing.Point(7, 31)
        Me.CBX_SoldierPile1.Name = "CBX_SoldierPile1"
        Me.CBX_SoldierPile1.Size = New System.Drawing.Size(96, 21)
        Me.CBX_SoldierPile1.TabIndex = 8
        Me.CBX_SoldierPile1.Text = "Custom"
        '
        'BTN_Edit_RT_Wall
        '
        CType(Me.BTN_Edit_RT_Wall, Elegant.Ui.Control).Id = "7884d189-aeaa-4441-9ebf-ec6635e483a7"
        Me.BTN_Edit_RT_Wall.Location = New System.Drawing.Point(7, 16)
        Me.BTN_Edit_RT_Wall.Name = "BTN_Edit_RT_Wall"
        Me.BTN_Edit_RT_Wall.Size = New System.Drawing.Size(113, 78)
        Me.BTN_Edit_RT_Wall.TabIndex = 0
        Me.BTN_Edit_RT_Wall.Text = "Press to edit retaining wall properties"
        Me.BTN_Edit_RT_Wall.Visible = False
        '
        'PBX_WallType
        '
        Me.PBX_WallType.Image = CType(resources.GetObject("PBX_WallType.Image"), System.Drawing.Image)
        Me.PBX_WallType.Location = New System.Drawing.Point(123, 10)
        Me.PBX_WallType.Name = "PBX_WallType"
        Me.PBX_WallType.Size = New System.Drawing.Size(152, 88)
        Me.PBX_WallType.TabIndex = 1
        Me.PBX_WallType.TabStop = False
        '
        'LAB_L6
        '
        Me.LAB_L6.Location = New System.Drawing.Point(238, 138)
        Me.LAB_L6.Name = "LAB_L6"
        Me.LAB_L6.Size = New System.Drawing.Size(38, ProblemType_TieredWall)
        Me.LAB_L6.TabIndex = 35
        Me.LAB_L6.Text = "ft"
        '
        'LAB_L7
        '
        Me.LAB_L7.Location = New System.Drawing.Point(238, 103)
        Me.LAB_L7.Name = "LAB_L7"
        Me.LAB_L7.Size = New System.Drawing.Size(38, ProblemType_TieredWall)
        Me.LAB_L7.TabIndex = 34
        Me.LAB_L7.Text = "ft"
        '
        'LAB_L15
        '
        Me.LAB_L15.Location = New System.Drawing.Point(238, 57)
        Me.LAB_L15.Name = "LAB_L15"
        Me.LAB_L15.Size = New System.Drawing.Size(38, ProblemType_TieredWall)
        Me.LAB_L15.TabIndex = 33
        Me.LAB_L15.Text = "ft"
        '
        'Label37
        '
        Me.Label37.Location = New System.Drawing.Point(238, 18)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(38, ProblemType_TieredWall)
        Me.Label37.TabIndex = 32
        Me.Label37.Text = "ft"
        '
        'TXT_Sact
        '
        Me.TXT_Sact.BackColor = System.Drawing.SystemColors.Window
        CType(Me.TXT_Sact, Elegant.Ui.Control).Id = "39eda28d-923a-4e43-812c-56b25cd83385"
        Me.TXT_Sact.Location = New System.Drawing.Point(184, 134)
        Me.TXT_Sact.Name = "TXT_Sact"
        Me.TXT_Sact.Size = New System.Drawing.Size(50, 21)
        Me.TXT_Sact.TabIndex = 31
        Me.TXT_Sact.TextEditorWidth = 44
        '
        'TXT_Spas
        '
        Me.TXT_Spas.BackColor = System.Drawing.SystemColors.Window
        CType(Me.TXT_Spas, Elegant.Ui.Control).Id = "70e572db-f6a4-4a5e-a923-2988b6169403"
        Me.TXT_Spas.Location = New System.Drawing.Point(184, 99)
        Me.TXT_Spas.Name = "TXT_Spas"
        Me.TXT_Spas.Size = New System.Drawing.Size(50, 21)
        Me.TXT_Spas.TabIndex = 30
        Me.TXT_Spas.TextEditorWidth = 44
        '
        'TXT_Swall
        '
        Me.TXT_Swall.BackColor = System.Drawing.SystemColors.Window
        CType(Me.TXT_Swall, Elegant.Ui.Control).Id = "899051b0-199d-4cb6-a456-0736b9e7898e"
        Me.TXT_Swall.Location = New System.Drawing.Point(184, 53)
        Me.TXT_Swall.Name = "TXT_Swall"
        Me.TXT_Swall.Size = New System.Drawing.Size(50, 21)
        Me.TXT_Swall.TabIndex = 29
        Me.TXT_Swall.TextEditorWidth = 44
        '
        'TXT_Dwall
        '
        Me.TXT_Dwall.BackColor = System.Drawing.SystemColors.Window
        CType(Me.TXT_Dwall, Elegant.Ui.Control).Id = "100833be-5cf5-437e-bf18-f11c148b854e"
        Me.TXT_Dwall.Location = New System.Drawing.Point(184, ProblemType_QuayWall)
        Me.TXT_Dwall.Name = "TXT_Dwall"
        Me.TXT_Dwall.Size = New System.Drawing.Size(50, 21)
        Me.TXT_Dwall.TabIndex = 28
        Me.TXT_Dwall.TextEditorWidth = 44
        '
        'Label38
        '
        Me.Label38.Location = New System.Drawing.Point(7, 130)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(170, 36)
        Me.Label38.TabIndex = 27
        Me.Label38.Text = "Active width (below exc.)"
        Me.Label38.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(7, 95)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(170, 32)
        Me.Label20.TabIndex = 26
        Me.Label20.Text = "Passive width (below exc.)"
        Me.Label20.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(38, 48)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(139, 32)
        Me.Label8.TabIndex = 25
        Me.Label8.Text = "Hor. Space S"
        Me.Label8.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(62, 18)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(115, ProblemType_TieredWall)
        Me.Label6.TabIndex = 24
        Me.Label6.Text = "Size"
        Me.Label6.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RB_Custom)
        Me.GroupBox2.Controls.Add(Me.RB_RT_Wall)
        Me.GroupBox2.Controls.Add(Me.RB_SPTCWall)
        Me.GroupBox2.Controls.Add(Me.RB_DiaphragmWall)
        Me.GroupBox2.Controls.Add(Me.RB_TangentPile)
        Me.GroupBox2.Controls.Add(Me.RB_SecantPile)
        Me.GroupBox2.Controls.Add(Me.RB_SheetPile)
        Me.GroupBox2.Controls.Add(Me.RB_SoldierPile)
        Me.GroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox2.Location = New System.Drawing.Point(1030, 410)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(116, 278)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Wall Type"
        Me.GroupBox2.Visible = False
        '
        'RB_Custom
        '
        Me.RB_Custom.Enabled = False
        CType(Me.RB_Custom, Elegant.Ui.Control).Id = "a3639993-0236-4b24-9074-67e233479754"
        Me.RB_Custom.Location = New System.Drawing.Point(7, 265)
        Me.RB_Custom.Name = "RB_Custom"
        CType(Me.RB_Custom, ToggleButtonBase).RadioGroupName = "WallType"
        Me.RB_Custom.Size = New System.Drawing.Size(75, 28)
        Me.RB_Custom.TabIndex = 7
        Me.RB_Custom.Text = "Custom"
        Me.RB_Custom.Visible = False
        CType(Me.RB_Custom, Elegant.Ui.ButtonBase).WordWrap = True
        '
        'RB_RT_Wall
        '
        CType(Me.RB_RT_Wall, Elegant.Ui.Control).Id = "e988cd21-5b69-414c-b736-e95982ae65ec"
        Me.RB_RT_Wall.Location = New System.Drawing.Point(7, 230)
        Me.RB_RT_Wall.Name = "RB_RT_Wall"
        CType(Me.RB_RT_Wall, ToggleButtonBase).RadioGroupName = "WallType"
        Me.RB_RT_Wall.Size = New System.Drawing.Size(106, 32)
        Me.RB_RT_Wall.TabIndex = 6
        Me.RB_RT_Wall.Text = "Retaining wall"
        Me.RB_RT_Wall.Visible = False
        CType(Me.RB_RT_Wall, Elegant.Ui.ButtonBase).WordWrap = True
        '
        'RB_SPTCWall
        '
        CType(Me.RB_SPTCWall, Elegant.Ui.Control).Id = "c6849572-7239-4aeb-9824-67089e21f9fe"
        Me.RB_SPTCWall.Location = New System.Drawing.Point(7, 185)
        Me.RB_SPTCWall.Name = "RB_SPTCWall"
        CType(Me.RB_SPTCWall, ToggleButtonBase).RadioGroupName = "WallType"
        Me.RB_SPTCWall.Size = New System.Drawing.Size(96, 38)
        Me.RB_SPTCWall.TabIndex = 5
        Me.RB_SPTCWall.Text = "Soldier pile and tremied concrete"
        CType(Me.RB_SPTCWall, Elegant.Ui.ButtonBase).WordWrap = True
        '
        'RB_DiaphragmWall
        '
        CType(Me.RB_DiaphragmWall, Elegant.Ui.Control).Id = "fdd50077-1a46-4f04-934b-14267e3538cc"
        Me.RB_DiaphragmWall.Location = New System.Drawing.Point(7, 149)
        Me.RB_DiaphragmWall.Name = "RB_DiaphragmWall"
        CType(Me.RB_DiaphragmWall, ToggleButtonBase).RadioGroupName = "WallType"
        Me.RB_DiaphragmWall.Size = New System.Drawing.Size(96, 32)
        Me.RB_DiaphragmWall.TabIndex = 4
        Me.RB_DiaphragmWall.Text = "Diaphragm wall"
        CType(Me.RB_DiaphragmWall, Elegant.Ui.ButtonBase).WordWrap = True
        '
        'RB_TangentPile
        '
        CType(Me.RB_TangentPile, Elegant.Ui.Control).Id = "a14d611f-1c75-45de-b4d8-cfed1544e17c"
        Me.RB_TangentPile.Location = New System.Drawing.Point(7, 114)
        Me.RB_TangentPile.Name = "RB_TangentPile"
        CType(Me.RB_TangentPile, ToggleButtonBase).RadioGroupName = "WallType"
        Me.RB_TangentPile.Size = New System.Drawing.Size(106, 32)
        Me.RB_TangentPile.TabIndex = 3
        Me.RB_TangentPile.Text = "Tangent Pile Wall"
        CType(Me.RB_TangentPile, Elegant.Ui.ButtonBase).WordWrap = True
        '
        'RB_SecantPile
        '
        CType(Me.RB_SecantPile, Elegant.Ui.Control).Id = "1947adf8-224e-4bd1-bf38-0a36761dc6e2"
        Me.RB_SecantPile.Location = New System.Drawing.Point(7, 80)
        Me.RB_SecantPile.Name = "RB_SecantPile"
        CType(Me.RB_SecantPile, ToggleButtonBase).RadioGroupName = "WallType"
        Me.RB_SecantPile.Size = New System.Drawing.Size(106, 32)
        Me.RB_SecantPile.TabIndex = 2
        Me.RB_SecantPile.Text = "Secant pile wall"
        CType(Me.RB_SecantPile, Elegant.Ui.ButtonBase).WordWrap = True
        '
        'RB_SheetPile
        '
        CType(Me.RB_SheetPile, Elegant.Ui.Control).Id = "fb0107c5-2bbc-46c7-b881-5eeb0e0cf732"
        Me.RB_SheetPile.Location = New System.Drawing.Point(7, 48)
        Me.RB_SheetPile.Name = "RB_SheetPile"
        CType(Me.RB_SheetPile, ToggleButtonBase).RadioGroupName = "WallType"
        Me.RB_SheetPile.Size = New System.Drawing.Size(106, 32)
        Me.RB_SheetPile.TabIndex = 1
        Me.RB_SheetPile.Text = "Sheet pile wall"
        CType(Me.RB_SheetPile, Elegant.Ui.ButtonBase).WordWrap = True
        '
        'RB_SoldierPile
        '
        CType(Me.RB_SoldierPile, Elegant.Ui.Control).Id = "770f3c11-a3aa-40e8-9bc6-12f094ebc540"
        Me.RB_SoldierPile.Location = New System.Drawing.Point(7, 16)
        Me.RB_SoldierPile.Name = "RB_SoldierPile"
        CType(Me.RB_SoldierPile, ToggleButtonBase).RadioGroupName = "WallType"
        Me.RB_SoldierPile.Size = New System.Drawing.Size(106, 32)
        Me.RB_SoldierPile.TabIndex = 0
        Me.RB_SoldierPile.Text = "Soldier pile and lagging"
        CType(Me.RB_SoldierPile, Elegant.Ui.ButtonBase).WordWrap = True
        '
        'GAL_PROB_TYPE
        '
        Me.GAL_PROB_TYPE.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        CType(Me.GAL_PROB_TYPE, Elegant.Ui.Control).Id = "8c6c6aea-9d67-447a-8887-2086c624255e"
        Me.GAL_PROB_TYPE.ItemCategories.AddRange(New GalleryItemCategory() {New GalleryItemCategory("CAT_TIEBACKS", "Tiebacks and tierods", True, True, "Tiebacks (ground anchors)", Nothing), New GalleryItemCategory("CAT_STRUTS", "Struts, rakers, or concrete slabs", True, True, "Model a wall with struts or Rakers", Nothing), New GalleryItemCategory("CAT_OTHER", "Frames, circular shafts, and cantilever excavations", True, True, Nothing, Nothing), New GalleryItemCategory("CAT_SPECIAL", "Special cases", True, True, Nothing, Nothing)})
        Me.GAL_PROB_TYPE.ItemHeight = 100
        CType(Me.GAL_PROB_TYPE.Items, ListWithEvents(Of Object)).AddRange(New Object() {New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items"), System.Drawing.Image), Nothing, "One wall with tiebacks", "CAT_TIEBACKS"), New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items1"), System.Drawing.Image), Nothing, "Walls with tiebacks modelling two walls", "CAT_TIEBACKS"), New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items2"), System.Drawing.Image), Nothing, "Two walls braced with internal struts", "CAT_STRUTS"), New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items3"), System.Drawing.Image), Nothing, "One wall with rakers", "CAT_STRUTS"), New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items4"), System.Drawing.Image), Nothing, "One wall with rakers and a heelblock", "CAT_STRUTS"), New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items5"), System.Drawing.Image), Nothing, "Deadman wall with tierod", "CAT_TIEBACKS"), New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items6"), System.Drawing.Image), Nothing, "Bin type wall", "CAT_TIEBACKS"), New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items7"), System.Drawing.Image), Nothing, "Rectangular with walers", "CAT_OTHER"), New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items8"), System.Drawing.Image), Nothing, "Struts and 3D frame", "CAT_OTHER"), New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items9"), System.Drawing.Image), Nothing, "Circular shaft", "CAT_OTHER"), New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items10"), System.Drawing.Image), Nothing, "Concrete slabs top/down construction", "CAT_STRUTS"), New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items11"), System.Drawing.Image), Nothing, "Cantilever excavation with no supports", "CAT_OTHER"), New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items12"), System.Drawing.Image), Nothing, "Segmented underpin wall", "CAT_TIEBACKS"), New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items13"), System.Drawing.Image), Nothing, "Stepped anchor walls", "CAT_SPECIAL"), New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items14"), System.Drawing.Image), Nothing, "Caisson walls", "CAT_SPECIAL"), New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items15"), System.Drawing.Image), Nothing, "Slanted segmental block wall", "CAT_SPECIAL"), New GalleryItem(CType(resources.GetObject("GAL_PROB_TYPE.Items16"), System.Drawing.Image), Nothing, "Quay wall with slanted base blocks", "CAT_SPECIAL")})
        Me.GAL_PROB_TYPE.ItemWidth = 150
        Me.GAL_PROB_TYPE.Location = New System.Drawing.Point(237, 2)
        Me.GAL_PROB_TYPE.Name = "GAL_PROB_TYPE"
        CType(Me.GAL_PROB_TYPE.Popup, Popup).Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        CType(Me.GAL_PROB_TYPE.Popup, Popup).KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        CType(Me.GAL_PROB_TYPE.Popup, Popup).PlacementMode = CType(3, PopupPlacementMode)
        CType(Me.GAL_PROB_TYPE.Popup, Popup).Size = New System.Drawing.Size(100, 100)
        Me.GAL_PROB_TYPE.Size = New System.Drawing.Size(777, 502)
        Me.GAL_PROB_TYPE.TabIndex = 25
        Me.GAL_PROB_TYPE.Text = "Gallery1"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.GRB_SUPPORT_DIMENSIONS)
        Me.Panel5.Controls.Add(Me.PAN_GRV_TOP)
        Me.Panel5.Controls.Add(Me.PAN_BLOCKS)
        Me.Panel5.Controls.Add(Me.Panel4)
        Me.Panel5.Controls.Add(Me.PAN_QUAY)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel5.Location = New System.Drawing.Point(3, 16)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(221, 632)
        Me.Panel5.TabIndex = 30
        '
        'GRB_SUPPORT_DIMENSIONS
        '
        Me.GRB_SUPPORT_DIMENSIONS.Controls.Add(Me.GRB_Angles)
        Me.GRB_SUPPORT_DIMENSIONS.Controls.Add(Me.GRB_SUP_SECTIONS)
        Me.GRB_SUPPORT_DIMENSIONS.Controls.Add(Me.GRB_FREE_LENGTH)
        Me.GRB_SUPPORT_DIMENSIONS.Controls.Add(Me.CHK_RakersToSamePoint)
        Me.GRB_SUPPORT_DIMENSIONS.Controls.Add(Me.PAN_LFIX)
        Me.GRB_SUPPORT_DIMENSIONS.Controls.Add(Me.PAN_HORIZONTAL_SPACING)
        Me.GRB_SUPPORT_DIMENSIONS.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_SUPPORT_DIMENSIONS.Location = New System.Drawing.Point(0, 511)
        Me.GRB_SUPPORT_DIMENSIONS.Name = "GRB_SUPPORT_DIMENSIONS"
        Me.GRB_SUPPORT_DIMENSIONS.Size = New System.Drawing.Size(221, 250)
        Me.GRB_SUPPORT_DIMENSIONS.TabIndex = 26
        Me.GRB_SUPPORT_DIMENSIONS.TabStop = False
        Me.GRB_SUPPORT_DIMENSIONS.Text = "Support options"
        '
        'GRB_Angles
        '
        Me.GRB_Angles.Controls.Add(Me.TXT_Angle)
        Me.GRB_Angles.Controls.Add(Me.Label28)
        Me.GRB_Angles.Controls.Add(Me.Label45)
        Me.GRB_Angles.Controls.Add(Me.Label11)
        Me.GRB_Angles.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_Angles.Location = New System.Drawing.Point(3, 209)
        Me.GRB_Angles.Name = "GRB_Angles"
        Me.GRB_Angles.Size = New System.Drawing.Size(215, 40)
        Me.GRB_Angles.TabIndex = 36
        Me.GRB_Angles.TabStop = False
        Me.GRB_Angles.Text = "Support angles"
        '
        'TXT_Angle
        '
        Me.TXT_Angle.BackColor = System.Drawing.SystemColors.Window
        CType(Me.TXT_Angle, Elegant.Ui.Control).Id = "c0b431bb-c2c0-4be9-aa2f-9b40e9fc7c6b"
        Me.TXT_Angle.Location = New System.Drawing.Point(127, ProblemType_SegmentedUnderpin)
        Me.TXT_Angle.Name = "TXT_Angle"
        Me.TXT_Angle.Size = New System.Drawing.Size(51, 21)
        Me.TXT_Angle.TabIndex = 16
        CType(Me.TXT_Angle, TextEditorBasedControl(Of System.Windows.Forms.TextBox)).Text = "20"
        Me.TXT_Angle.TextEditorWidth = 45
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(8, 16)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(87, 17)
        Me.Label28.TabIndex = ProblemType_QuayWallSegmental
        Me.Label28.Text = "From Horizontal"
        '
        'Label45
        '
        Me.Label45.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label45.Location = New System.Drawing.Point(182, 3)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(16, ProblemType_TieredWall)
        Me.Label45.TabIndex = 20
        Me.Label45.Text = "o"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label11.Location = New System.Drawing.Point(108, ProblemType_TieredWall)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(16, 16)
        Me.Label11.TabIndex = 1
        Me.Label11.Text = "a"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GRB_SUP_SECTIONS
        '
        Me.GRB_SUP_SECTIONS.Controls.Add(Me.Panel3)
        Me.GRB_SUP_SECTIONS.Controls.Add(Me.CHK_NewSupportSections)
        Me.GRB_SUP_SECTIONS.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_SUP_SECTIONS.Location = New System.Drawing.Point(3, 130)
        Me.GRB_SUP_SECTIONS.Name = "GRB_SUP_SECTIONS"
        Me.GRB_SUP_SECTIONS.Size = New System.Drawing.Size(215, 79)
        Me.GRB_SUP_SECTIONS.TabIndex = 40
        Me.GRB_SUP_SECTIONS.TabStop = False
        Me.GRB_SUP_SECTIONS.Text = "Structural section"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.BTN_EditSTR)
        Me.Panel3.Controls.Add(Me.CBX_Index)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(3, 16)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(209, 26)
        Me.Panel3.TabIndex = 1
        '
        'BTN_EditSTR
        '
        CType(Me.BTN_EditSTR, Elegant.Ui.Control).Id = "f1fae38f-5764-440b-a87e-02b8d2ef488c"
        Me.BTN_EditSTR.Location = New System.Drawing.Point(157, 1)
        Me.BTN_EditSTR.Name = "BTN_EditSTR"
        Me.BTN_EditSTR.Size = New System.Drawing.Size(50, 23)
        Me.BTN_EditSTR.TabIndex = 35
        Me.BTN_EditSTR.Text = "Edit"
        Me.BTN_EditSTR.Visible = False
        '
        'CBX_Index
        '
        Me.CBX_Index.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Index.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CBX_Index.Location = New System.Drawing.Point(1, 1)
        Me.CBX_Index.Name = "CBX_Index"
        Me.CBX_Index.Size = New System.Drawing.Size(136, 21)
        Me.CBX_Index.TabIndex = 0
        '
        'CHK_NewSupportSections
        '
        Me.CHK_NewSupportSections.Checked = True
        Me.CHK_NewSupportSections.CheckState = System.Windows.Forms.CheckState.Checked
        CType(Me.CHK_NewSupportSections, Elegant.Ui.Control).Id = "3cbb41b6-4874-4490-830f-bf62b98ec399"
        Me.CHK_NewSupportSections.Location = New System.Drawing.Point(4, 43)
        Me.CHK_NewSupportSections.Name = "CHK_NewSupportSections"
        Me.CHK_NewSupportSections.Size = New System.Drawing.Size(194, 28)
        Me.CHK_NewSupportSections.TabIndex = 29
        Me.CHK_NewSupportSections.Text = "Create a new structural section for each support level"
        CType(Me.CHK_NewSupportSections, Elegant.Ui.ButtonBase).WordWrap = True
        '
        'GRB_FREE_LENGTH
        '
        Me.GRB_FREE_LENGTH.Controls.Add(Me.CBX_TiebackFreeLength)
        Me.GRB_FREE_LENGTH.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_FREE_LENGTH.Location = New System.Drawing.Point(3, 92)
        Me.GRB_FREE_LENGTH.Name = "GRB_FREE_LENGTH"
        Me.GRB_FREE_LENGTH.Size = New System.Drawing.Size(215, 38)
        Me.GRB_FREE_LENGTH.TabIndex = 39
        Me.GRB_FREE_LENGTH.TabStop = False
        Me.GRB_FREE_LENGTH.Text = "Free length options"
        '
        'CBX_TiebackFreeLength
        '
        Me.CBX_TiebackFreeLength.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CBX_TiebackFreeLength.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_TiebackFreeLength.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CBX_TiebackFreeLength.Items.AddRange(New Object() {"User selected", "Italian       m=0.2H", "Canadian m=0.15H"})
        Me.CBX_TiebackFreeLength.Location = New System.Drawing.Point(3, 16)
        Me.CBX_TiebackFreeLength.Name = "CBX_TiebackFreeLength"
        Me.CBX_TiebackFreeLength.Size = New System.Drawing.Size(209, 21)
        Me.CBX_TiebackFreeLength.TabIndex = 18
        '
        'CHK_RakersToSamePoint
        '
        CType(Me.CHK_RakersToSamePoint, System.Windows.Forms.Control).Dock = System.Windows.Forms.DockStyle.Top
        CType(Me.CHK_RakersToSamePoint, Elegant.Ui.Control).Id = "a29b2341-7176-4e41-80cf-6635fd1cb25e"
        CType(Me.CHK_RakersToSamePoint, System.Windows.Forms.Control).Location = New System.Drawing.Point(3, 73)
        CType(Me.CHK_RakersToSamePoint, System.Windows.Forms.Control).Name = "CHK_RakersToSamePoint"
        CType(Me.CHK_RakersToSamePoint, System.Windows.Forms.Control).Size = New System.Drawing.Size(215, 19)
        CType(Me.CHK_RakersToSamePoint, System.Windows.Forms.Control).TabIndex = 24
        CType(Me.CHK_RakersToSamePoint, System.Windows.Forms.Control).Text = "Bring rakers to same base point."
        CType(Me.CHK_RakersToSamePoint, System.Windows.Forms.Control).Visible = False
        CType(Me.CHK_RakersToSamePoint, Elegant.Ui.ButtonBase).WordWrap = True
        '
        'PAN_LFIX
        '
        Me.PAN_LFIX.Controls.Add(Me.LAB_31)
        Me.PAN_LFIX.Controls.Add(Me.TXT_Lfix)
        Me.PAN_LFIX.Controls.Add(Me.LAB_Lxif)
        Me.PAN_LFIX.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_LFIX.Location = New System.Drawing.Point(3, 45)
        Me.PAN_LFIX.Name = "PAN_LFIX"
        Me.PAN_LFIX.Size = New System.Drawing.Size(215, 28)
        Me.PAN_LFIX.TabIndex = 33
        '
        'LAB_31
        '
        CType(Me.LAB_31, System.Windows.Forms.Control).Location = New System.Drawing.Point(183, 7)
        CType(Me.LAB_31, System.Windows.Forms.Control).Name = "LAB_31"
        CType(Me.LAB_31, System.Windows.Forms.Control).Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        CType(Me.LAB_31, System.Windows.Forms.Control).TabIndex = 30
        Me.LAB_31.Text = "ft"
        '
        'TXT_Lfix
        '
        Me.TXT_Lfix.BackColor = System.Drawing.SystemColors.Window
        CType(Me.TXT_Lfix, Elegant.Ui.Control).Id = "8e29e184-2538-449b-b6ce-962ba6ef1b57"
        Me.TXT_Lfix.Location = New System.Drawing.Point(127, 3)
        Me.TXT_Lfix.Name = "TXT_Lfix"
        Me.TXT_Lfix.Size = New System.Drawing.Size(51, 21)
        Me.TXT_Lfix.TabIndex = 26
        CType(Me.TXT_Lfix, TextEditorBasedControl(Of System.Windows.Forms.TextBox)).Text = "25"
        Me.TXT_Lfix.TextEditorWidth = 45
        '
        'LAB_Lxif
        '
        Me.LAB_Lxif.Location = New System.Drawing.Point(51, 4)
        Me.LAB_Lxif.Name = "LAB_Lxif"
        Me.LAB_Lxif.Size = New System.Drawing.Size(72, 19)
        Me.LAB_Lxif.TabIndex = 25
        Me.LAB_Lxif.Text = "Lfix"
        Me.LAB_Lxif.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'PAN_HORIZONTAL_SPACING
        '
        Me.PAN_HORIZONTAL_SPACING.Controls.Add(Me.LAB_L30)
        Me.PAN_HORIZONTAL_SPACING.Controls.Add(Me.Label10)
        Me.PAN_HORIZONTAL_SPACING.Controls.Add(Me.TXT_S)
        Me.PAN_HORIZONTAL_SPACING.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_HORIZONTAL_SPACING.Location = New System.Drawing.Point(3, 16)
        Me.PAN_HORIZONTAL_SPACING.Name = "PAN_HORIZONTAL_SPACING"
        Me.PAN_HORIZONTAL_SPACING.Size = New System.Drawing.Size(215, 29)
        Me.PAN_HORIZONTAL_SPACING.TabIndex = 38
        '
        'LAB_L30
        '
        CType(Me.LAB_L30, System.Windows.Forms.Control).Location = New System.Drawing.Point(182, 5)
        CType(Me.LAB_L30, System.Windows.Forms.Control).Name = "LAB_L30"
        CType(Me.LAB_L30, System.Windows.Forms.Control).Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        CType(Me.LAB_L30, System.Windows.Forms.Control).TabIndex = 29
        Me.LAB_L30.Text = "ft"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(23, 3)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(101, 18)
        Me.Label10.TabIndex = 22
        Me.Label10.Text = "Horizontal Spacing"
        Me.Label10.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_S
        '
        Me.TXT_S.BackColor = System.Drawing.SystemColors.Window
        CType(Me.TXT_S, Elegant.Ui.Control).Id = "de96ef27-de6d-4791-8336-3d1b0ddeefc8"
        Me.TXT_S.Location = New System.Drawing.Point(127, 0)
        Me.TXT_S.Name = "TXT_S"
        Me.TXT_S.Size = New System.Drawing.Size(51, 21)
        Me.TXT_S.TabIndex = 23
        CType(Me.TXT_S, TextEditorBasedControl(Of System.Windows.Forms.TextBox)).Text = "10"
        Me.TXT_S.TextEditorWidth = 45
        '
        'PAN_GRV_TOP
        '
        Me.PAN_GRV_TOP.Controls.Add(Me.Label96)
        Me.PAN_GRV_TOP.Controls.Add(Me.LAB_L73)
        Me.PAN_GRV_TOP.Controls.Add(Me.TXT_BLOCK_TOP)
        Me.PAN_GRV_TOP.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_GRV_TOP.Location = New System.Drawing.Point(0, 481)
        Me.PAN_GRV_TOP.Name = "PAN_GRV_TOP"
        Me.PAN_GRV_TOP.Size = New System.Drawing.Size(221, 30)
        Me.PAN_GRV_TOP.TabIndex = 32
        Me.PAN_GRV_TOP.Visible = False
        '
        'Label96
        '
        Me.Label96.Location = New System.Drawing.Point(10, 5)
        Me.Label96.Name = "Label96"
        Me.Label96.Size = New System.Drawing.Size(113, 18)
        Me.Label96.TabIndex = 26
        Me.Label96.Text = "Top Block Width"
        Me.Label96.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L73
        '
        CType(Me.LAB_L73, System.Windows.Forms.Control).Location = New System.Drawing.Point(189, 8)
        CType(Me.LAB_L73, System.Windows.Forms.Control).Name = "LAB_L73"
        CType(Me.LAB_L73, System.Windows.Forms.Control).Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        CType(Me.LAB_L73, System.Windows.Forms.Control).TabIndex = 25
        Me.LAB_L73.Text = "ft"
        '
        'TXT_BLOCK_TOP
        '
        Me.TXT_BLOCK_TOP.BackColor = System.Drawing.SystemColors.Window
        CType(Me.TXT_BLOCK_TOP, Elegant.Ui.Control).Id = "38a7811a-e829-4855-8d21-2caf31436d05"
        Me.TXT_BLOCK_TOP.Location = New System.Drawing.Point(128, 4)
        Me.TXT_BLOCK_TOP.Name = "TXT_BLOCK_TOP"
        Me.TXT_BLOCK_TOP.Size = New System.Drawing.Size(56, 21)
        Me.TXT_BLOCK_TOP.TabIndex = 24
        CType(Me.TXT_BLOCK_TOP, TextEditorBasedControl(Of System.Windows.Forms.TextBox)).Text = "20"
        Me.TXT_BLOCK_TOP.TextEditorWidth = 50
        '
        'PAN_BLOCKS
        '
        Me.PAN_BLOCKS.Controls.Add(Me.Label95)
        Me.PAN_BLOCKS.Controls.Add(Me.LAB_L72)
        Me.PAN_BLOCKS.Controls.Add(Me.TXT_BlockOffset)
        Me.PAN_BLOCKS.Controls.Add(Me.Label94)
        Me.PAN_BLOCKS.Controls.Add(Me.LAB_L71)
        Me.PAN_BLOCKS.Controls.Add(Me.TXT_BlockWidth)
        Me.PAN_BLOCKS.Controls.Add(Me.Label93)
        Me.PAN_BLOCKS.Controls.Add(Me.LAB_L70)
        Me.PAN_BLOCKS.Controls.Add(Me.TXT_BlockH)
        Me.PAN_BLOCKS.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_BLOCKS.Location = New System.Drawing.Point(0, 404)
        Me.PAN_BLOCKS.Name = "PAN_BLOCKS"
        Me.PAN_BLOCKS.Size = New System.Drawing.Size(221, 77)
        Me.PAN_BLOCKS.TabIndex = 31
        Me.PAN_BLOCKS.Visible = False
        '
        'Label95
        '
        Me.Label95.Location = New System.Drawing.Point(46, 55)
        Me.Label95.Name = "Label95"
        Me.Label95.Size = New System.Drawing.Size(78, 18)
        Me.Label95.TabIndex = 32
        Me.Label95.Text = "Block offset"
        Me.Label95.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L72
        '
        CType(Me.LAB_L72, System.Windows.Forms.Control).Location = New System.Drawing.Point(190, 57)
        CType(Me.LAB_L72, System.Windows.Forms.Control).Name = "LAB_L72"
        CType(Me.LAB_L72, System.Windows.Forms.Control).Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        CType(Me.LAB_L72, System.Windows.Forms.Control).TabIndex = 31
        Me.LAB_L72.Text = "ft"
        '
        'TXT_BlockOffset
        '
        Me.TXT_BlockOffset.BackColor = System.Drawing.SystemColors.Window
        CType(Me.TXT_BlockOffset, Elegant.Ui.Control).Id = "3f9dbc9e-1e27-4ea6-a733-4655223fe73c"
        Me.TXT_BlockOffset.Location = New System.Drawing.Point(129, 53)
        Me.TXT_BlockOffset.Name = "TXT_BlockOffset"
        Me.TXT_BlockOffset.Size = New System.Drawing.Size(56, 21)
        Me.TXT_BlockOffset.TabIndex = 30
        CType(Me.TXT_BlockOffset, TextEditorBasedControl(Of System.Windows.Forms.TextBox)).Text = "20"
        Me.TXT_BlockOffset.TextEditorWidth = 50
        '
        'Label94
        '
        Me.Label94.Location = New System.Drawing.Point(45, 30)
        Me.Label94.Name = "Label94"
        Me.Label94.Size = New System.Drawing.Size(78, 18)
        Me.Label94.TabIndex = 29
        Me.Label94.Text = "Block width"
        Me.Label94.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L71
        '
        CType(Me.LAB_L71, System.Windows.Forms.Control).Location = New System.Drawing.Point(189, 32)
        CType(Me.LAB_L71, System.Windows.Forms.Control).Name = "LAB_L71"
        CType(Me.LAB_L71, System.Windows.Forms.Control).Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        CType(Me.LAB_L71, System.Windows.Forms.Control).TabIndex = 28
        Me.LAB_L71.Text = "ft"
        '
        'TXT_BlockWidth
        '
        Me.TXT_BlockWidth.BackColor = System.Drawing.SystemColors.Window
        CType(Me.TXT_BlockWidth, Elegant.Ui.Control).Id = "37a3dcfe-ad0e-4e42-bc32-a5689bfb3ecc"
        Me.TXT_BlockWidth.Location = New System.Drawing.Point(128, 28)
        Me.TXT_BlockWidth.Name = "TXT_BlockWidth"
        Me.TXT_BlockWidth.Size = New System.Drawing.Size(56, 21)
        Me.TXT_BlockWidth.TabIndex = 27
        CType(Me.TXT_BlockWidth, TextEditorBasedControl(Of System.Windows.Forms.TextBox)).Text = "20"
        Me.TXT_BlockWidth.TextEditorWidth = 50
        '
        'Label93
        '
        Me.Label93.Location = New System.Drawing.Point(45, 5)
        Me.Label93.Name = "Label93"
        Me.Label93.Size = New System.Drawing.Size(78, 18)
        Me.Label93.TabIndex = 26
        Me.Label93.Text = "Block height"
        Me.Label93.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L70
        '
        CType(Me.LAB_L70, System.Windows.Forms.Control).Location = New System.Drawing.Point(189, 8)
        CType(Me.LAB_L70, System.Windows.Forms.Control).Name = "LAB_L70"
        CType(Me.LAB_L70, System.Windows.Forms.Control).Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        CType(Me.LAB_L70, System.Windows.Forms.Control).TabIndex = 25
        Me.LAB_L70.Text = "ft"
        '
        'TXT_BlockH
        '
        Me.TXT_BlockH.BackColor = System.Drawing.SystemColors.Window
        CType(Me.TXT_BlockH, Elegant.Ui.Control).Id = "400dba71-9c3c-46ef-afe3-b1df9294336a"
        Me.TXT_BlockH.Location = New System.Drawing.Point(128, 4)
        Me.TXT_BlockH.Name = "TXT_BlockH"
        Me.TXT_BlockH.Size = New System.Drawing.Size(56, 21)
        Me.TXT_BlockH.TabIndex = 24
        CType(Me.TXT_BlockH, TextEditorBasedControl(Of System.Windows.Forms.TextBox)).Text = "20"
        Me.TXT_BlockH.TextEditorWidth = 50
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.PAN_Hwall2)
        Me.Panel4.Controls.Add(Me.PAN_B2)
        Me.Panel4.Controls.Add(Me.Panel6)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(0, 180)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(221, 224)
        Me.Panel4.TabIndex = 29
        '
        'PAN_Hwall2
        '
        Me.PAN_Hwall2.Controls.Add(Me.LAB_SUP_TIEROD)
        Me.PAN_Hwall2.Controls.Add(Me.LAB_L27)
        Me.PAN_Hwall2.Controls.Add(Me.TXT_D_TIEROD)
        Me.PAN_Hwall2.Controls.Add(Me.LabelInitEL)
        Me.PAN_Hwall2.Controls.Add(Me.LAB_L26)
        Me.PAN_Hwall2.Controls.Add(Me.TXT_InitialGroundEL)
        Me.PAN_Hwall2.Controls.Add(Me.LAB_HH2)
        Me.PAN_Hwall2.Controls.Add(Me.LAB_L25)
        Me.PAN_Hwall2.Controls.Add(Me.TXT_Hwall2)
        Me.PAN_Hwall2.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_Hwall2.Location = New System.Drawing.Point(0, 151)
        Me.PAN_Hwall2.Name = "PAN_Hwall2"
        Me.PAN_Hwall2.Size = New System.Drawing.Size(221, 75)
        Me.PAN_Hwall2.TabIndex = 28
        Me.PAN_Hwall2.Visible = False
        '
        'LAB_SUP_TIEROD
        '
        Me.LAB_SUP_TIEROD.Location = New System.Drawing.Point(9, 49)
        Me.LAB_SUP_TIEROD.Name = "LAB_SUP_TIEROD"
        Me.LAB_SUP_TIEROD.Size = New System.Drawing.Size(113, 18)
        Me.LAB_SUP_TIEROD.TabIndex = 32
        Me.LAB_SUP_TIEROD.Text = "Depth to tierod"
        Me.LAB_SUP_TIEROD.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L27
        '
        Me.LAB_L27.Location = New System.Drawing.Point(188, 52)
        Me.LAB_L27.Name = "LAB_L27"
        Me.LAB_L27.Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        Me.LAB_L27.TabIndex = 31
        Me.LAB_L27.Text = "ft"
        '
        'TXT_D_TIEROD
        '
        Me.TXT_D_TIEROD.BackColor = System.Drawing.SystemColors.Window
        CType(Me.TXT_D_TIEROD, Elegant.Ui.Control).Id = "3be95249-981e-49fa-b561-9edfdd7077f3"
        Me.TXT_D_TIEROD.Location = New System.Drawing.Point(127, 48)
        Me.TXT_D_TIEROD.Name = "TXT_D_TIEROD"
        Me.TXT_D_TIEROD.Size = New System.Drawing.Size(56, 21)
        Me.TXT_D_TIEROD.TabIndex = 30
        CType(Me.TXT_D_TIEROD, TextEditorBasedControl(Of System.Windows.Forms.TextBox)).Text = "9"
        Me.TXT_D_TIEROD.TextEditorWidth = 50
        '
        'LabelInitEL
        '
        Me.LabelInitEL.Location = New System.Drawing.Point(10, 26)
        Me.LabelInitEL.Name = "LabelInitEL"
        Me.LabelInitEL.Size = New System.Drawing.Size(113, 18)
        Me.LabelInitEL.TabIndex = 29
        Me.LabelInitEL.Text = "Initial ground El."
        Me.LabelInitEL.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L26
        '
        Me.LAB_L26.Location = New System.Drawing.Point(189, 29)
        Me.LAB_L26.Name = "LAB_L26"
        Me.LAB_L26.Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        Me.LAB_L26.TabIndex = 28
        Me.LAB_L26.Text = "ft"
        '
        'TXT_InitialGroundEL
        '
        Me.TXT_InitialGroundEL.BackColor = System.Drawing.SystemColors.Window
        CType(Me.TXT_InitialGroundEL, Elegant.Ui.Control).Id = "6b970abd-4372-4069-bfc1-b5f340a45f8f"
        Me.TXT_InitialGroundEL.Location = New System.Drawing.Point(128, 25)
        Me.TXT_InitialGroundEL.Name = "TXT_InitialGroundEL"
        Me.TXT_InitialGroundEL.Size = New System.Drawing.Size(56, 21)
        Me.TXT_InitialGroundEL.TabIndex = 27
        CType(Me.TXT_InitialGroundEL, TextEditorBasedControl(Of System.Windows.Forms.TextBox)).Text = "-10"
        Me.TXT_InitialGroundEL.TextEditorWidth = 50
        '
        'LAB_HH2
        '
        Me.LAB_HH2.Location = New System.Drawing.Point(10, 3)
        Me.LAB_HH2.Name = "LAB_HH2"
        Me.LAB_HH2.Size = New System.Drawing.Size(113, 18)
        Me.LAB_HH2.TabIndex = 26
        Me.LAB_HH2.Text = "H2"
        Me.LAB_HH2.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L25
        '
        Me.LAB_L25.Location = New System.Drawing.Point(189, 6)
        Me.LAB_L25.Name = "LAB_L25"
        Me.LAB_L25.Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        Me.LAB_L25.TabIndex = 25
        Me.LAB_L25.Text = "ft"
        '
        'TXT_Hwall2
        '
        Me.TXT_Hwall2.BackColor = System.Drawing.SystemColors.Window
        CType(Me.TXT_Hwall2, Elegant.Ui.Control).Id = "9d09847a-9a46-4e30-ab6b-5a2f0955e98b"
        Me.TXT_Hwall2.Location = New System.Drawing.Point(128, 2)
        Me.TXT_Hwall2.Name = "TXT_Hwall2"
        Me.TXT_Hwall2.Size = New System.Drawing.Size(56, 21)
        Me.TXT_Hwall2.TabIndex = 24
        CType(Me.TXT_Hwall2, TextEditorBasedControl(Of System.Windows.Forms.TextBox)).Text = "20"
        Me.TXT_Hwall2.TextEditorWidth = 50
        '
        'PAN_B2
        '
        Me.PAN_B2.Controls.Add(Me.LAB_Bwidth2)
        Me.PAN_B2.Controls.Add(Me.LAB_L24)
        Me.PAN_B2.Controls.Add(Me.TXT_B2)
        Me.PAN_B2.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_B2.Location = New System.Drawing.Point(0, 121)
        Me.PAN_B2.Name = "PAN_B2"
        Me.PAN_B2.Size = New System.Drawing.Size(221, 30)
        Me.PAN_B2.TabIndex = 27
        Me.PAN_B2.Visible = False
        '
        'LAB_Bwidth2
        '
        Me.LAB_Bwidth2.Location = New System.Drawing.Point(10, 5)
        Me.LAB_Bwidth2.Name = "LAB_Bwidth2"
        Me.LAB_Bwidth2.Size = New System.Drawing.Size(113, 18)
        Me.LAB_Bwidth2.TabIndex = 26
        Me.LAB_Bwidth2.Text = "B2"
        Me.LAB_Bwidth2.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L24
        '
        Me.LAB_L24.Location = New System.Drawing.Point(189, 8)
        Me.LAB_L24.Name = "LAB_L24"
        Me.LAB_L24.Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        Me.LAB_L24.TabIndex = 25
        Me.LAB_L24.Text = "ft"
        '
        'TXT_B2
        '
        Me.TXT_B2.BackColor = System.Drawing.SystemColors.Window
        CType(Me.TXT_B2, Elegant.Ui.Control).Id = "4a0891e0-4da0-4d6f-b9d8-82095fe16a19"
        Me.TXT_B2.Location = New System.Drawing.Point(128, 4)
        Me.TXT_B2.Name = "TXT_B2"
        Me.TXT_B2.Size = New System.Drawing.Size(56, 21)
        Me.TXT_B2.TabIndex = 24
        CType(Me.TXT_B2, TextEditorBasedControl(Of System.Windows.Forms.TextBox)).Text = "20"
        Me.TXT_B2.TextEditorWidth = 50
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.LAB_Rshaft)
        Me.Panel6.Controls.Add(Me.LAB_L14)
        Me.Panel6.Controls.Add(Me.LAB_L4)
        Me.Panel6.Controls.Add(Me.TXT_GWT)
        Me.Panel6.Controls.Add(Me.TXT_Top)
        Me.Panel6.Controls.Add(Me.Label3)
        Me.Panel6.Controls.Add(Me.Label2)
        Me.Panel6.Controls.Add(Me.LAB_L3)
        Me.Panel6.Controls.Add(Me.LAB_L2)
        Me.Panel6.Controls.Add(Me.LAB_L1)
        Me.Panel6.Controls.Add(Me.TXT_B)
        Me.Panel6.Controls.Add(Me.TXT_Hwall)
        Me.Panel6.Controls.Add(Me.TXT_D)
        Me.Panel6.Controls.Add(Me.Label42)
        Me.Panel6.Controls.Add(Me.Label41)
        Me.Panel6.Controls.Add(Me.Label40)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(0, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(221, 121)
        Me.Panel6.TabIndex = 29
        '
        'LAB_Rshaft
        '
        Me.LAB_Rshaft.Location = New System.Drawing.Point(1, 48)
        Me.LAB_Rshaft.Name = "LAB_Rshaft"
        Me.LAB_Rshaft.Size = New System.Drawing.Size(121, 21)
        Me.LAB_Rshaft.TabIndex = 23
        Me.LAB_Rshaft.Text = "R"
        Me.LAB_Rshaft.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        Me.LAB_Rshaft.Visible = False
        '
        'LAB_L14
        '
        Me.LAB_L14.Location = New System.Drawing.Point(188, 101)
        Me.LAB_L14.Name = "LAB_L14"
    End Sub

End Class
