Partial Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Wizard))
        Me.TabPage6.Controls.Add(Me.GRB_WallSections)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(1121, 651)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "3. Wall Type"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage8)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 50)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1121, 601)
        Me.TabControl1.TabIndex = 58
        '
        'TabPage8
        '
        Me.TabPage8.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage8.Controls.Add(Me.PIC_Draw1)
        Me.TabPage8.Location = New System.Drawing.Point(4, 22)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage8.Size = New System.Drawing.Size(1113, 575)
        Me.TabPage8.TabIndex = 0
        Me.TabPage8.Text = "Wall Section Drawing (Plan)"
        '
        'PIC_Draw1
        '
        Me.PIC_Draw1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.PIC_Draw1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PIC_Draw1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PIC_Draw1.InitialImage = Nothing
        Me.PIC_Draw1.Location = New System.Drawing.Point(3, 3)
        Me.PIC_Draw1.Name = "PIC_Draw1"
        Me.PIC_Draw1.Size = New System.Drawing.Size(1107, 569)
        Me.PIC_Draw1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PIC_Draw1.TabIndex = 0
        Me.PIC_Draw1.TabStop = False
        '
        'GRB_WallSections
        '
        Me.GRB_WallSections.Controls.Add(Me.PAN_RT_WALL)
        Me.GRB_WallSections.Controls.Add(Me.BTN_SectionData)
        Me.GRB_WallSections.Controls.Add(Me.CBX_WallSections)
        Me.GRB_WallSections.Controls.Add(Me.CHK_UseExistingWall)
        Me.GRB_WallSections.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_WallSections.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_WallSections.Location = New System.Drawing.Point(0, 0)
        Me.GRB_WallSections.Name = "GRB_WallSections"
        Me.GRB_WallSections.Size = New System.Drawing.Size(1121, 50)
        Me.GRB_WallSections.TabIndex = ProblemType_Cantilever
        Me.GRB_WallSections.TabStop = False
        Me.GRB_WallSections.Text = "Please select or edit wall section"
        '
        'PAN_RT_WALL
        '
        Me.PAN_RT_WALL.Controls.Add(Me.CBX_RT_WALL)
        Me.PAN_RT_WALL.Location = New System.Drawing.Point(551, 10)
        Me.PAN_RT_WALL.Name = "PAN_RT_WALL"
        Me.PAN_RT_WALL.Size = New System.Drawing.Size(378, 43)
        Me.PAN_RT_WALL.TabIndex = ProblemType_SegmentedUnderpin
        Me.PAN_RT_WALL.Visible = False
        '
        'CBX_RT_WALL
        '
        Me.CBX_RT_WALL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_RT_WALL.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CBX_RT_WALL.Location = New System.Drawing.Point(3, 9)
        Me.CBX_RT_WALL.Name = "CBX_RT_WALL"
        Me.CBX_RT_WALL.Size = New System.Drawing.Size(186, 21)
        Me.CBX_RT_WALL.TabIndex = ProblemType_Cantilever
        '
        'BTN_SectionData
        '
        Me.BTN_SectionData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTN_SectionData.Id = "1e012545-b567-4137-9b2c-db3eb652abe8"
        Me.BTN_SectionData.Location = New System.Drawing.Point(206, 10)
        Me.BTN_SectionData.Name = "BTN_SectionData"
        Me.BTN_SectionData.Size = New System.Drawing.Size(149, 30)
        Me.BTN_SectionData.TabIndex = 10
        Me.BTN_SectionData.Text = "Edit section data"
        Me.BTN_SectionData.WordWrap = True
        '
        'CBX_WallSections
        '
        Me.CBX_WallSections.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_WallSections.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CBX_WallSections.Location = New System.Drawing.Point(8, 19)
        Me.CBX_WallSections.Name = "CBX_WallSections"
        Me.CBX_WallSections.Size = New System.Drawing.Size(186, 21)
        Me.CBX_WallSections.TabIndex = 9
        '
        'CHK_UseExistingWall
        '
        Me.CHK_UseExistingWall.Checked = True
        Me.CHK_UseExistingWall.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_UseExistingWall.Location = New System.Drawing.Point(361, 0)
        Me.CHK_UseExistingWall.Name = "CHK_UseExistingWall"
        Me.CHK_UseExistingWall.Size = New System.Drawing.Size(211, 45)
        Me.CHK_UseExistingWall.TabIndex = 0
        Me.CHK_UseExistingWall.Text = "Use an existing Wall Section from available Wall Sections"
        Me.CHK_UseExistingWall.UseVisualStyleBackColor = True
        Me.CHK_UseExistingWall.Visible = False
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage3.Controls.Add(Me.GRB_Circular)
        Me.TabPage3.Controls.Add(Me.GRB_6)
        Me.TabPage3.Controls.Add(Me.GRB_5)
        Me.TabPage3.Controls.Add(Me.GRB_1)
        Me.TabPage3.Controls.Add(Me.Label21)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(1121, 651)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "4. Supports"
        '
        'GRB_Circular
        '
        Me.GRB_Circular.Controls.Add(Me.GRB_Walers)
        Me.GRB_Circular.Controls.Add(Me.GRB_LinerOptions)
        Me.GRB_Circular.Controls.Add(Me.GRB_CapBeam)
        Me.GRB_Circular.Controls.Add(Me.CHK_CircularWalers)
        Me.GRB_Circular.Controls.Add(Me.CHK_ConstructLiners)
        Me.GRB_Circular.Controls.Add(Me.CHK_CreateCapBeam)
        Me.GRB_Circular.Location = New System.Drawing.Point(5, 252)
        Me.GRB_Circular.Name = "GRB_Circular"
        Me.GRB_Circular.Size = New System.Drawing.Size(480, 295)
        Me.GRB_Circular.TabIndex = 28
        Me.GRB_Circular.TabStop = False
        Me.GRB_Circular.Text = "Circular walers and internal liner options"
        Me.GRB_Circular.Visible = False
        '
        'GRB_Walers
        '
        Me.GRB_Walers.Controls.Add(Me.RB_CircWaler_CONC)
        Me.GRB_Walers.Controls.Add(Me.PAN_CircWalers)
        Me.GRB_Walers.Controls.Add(Me.RB_CircWaler_Steel)
        Me.GRB_Walers.Controls.Add(Me.CBX_RING_SteelSection)
        Me.GRB_Walers.Location = New System.Drawing.Point(143, 158)
        Me.GRB_Walers.Name = "GRB_Walers"
        Me.GRB_Walers.Size = New System.Drawing.Size(335, 113)
        Me.GRB_Walers.TabIndex = 5
        Me.GRB_Walers.TabStop = False
        Me.GRB_Walers.Text = "Ring beam options"
        Me.GRB_Walers.Visible = False
        '
        'RB_CircWaler_CONC
        '
        Me.RB_CircWaler_CONC.Checked = True
        Me.RB_CircWaler_CONC.Id = "a93f35d8-ecc8-40ac-a553-bdc3ebe83c52"
        Me.RB_CircWaler_CONC.Location = New System.Drawing.Point(7, 36)
        Me.RB_CircWaler_CONC.Name = "RB_CircWaler_CONC"
        Me.RB_CircWaler_CONC.RadioGroupName = "WallType"
        Me.RB_CircWaler_CONC.Size = New System.Drawing.Size(153, 22)
        Me.RB_CircWaler_CONC.TabIndex = ProblemType_SegmentedUnderpin
        Me.RB_CircWaler_CONC.Text = "Concrete section"
        Me.RB_CircWaler_CONC.WordWrap = True
        '
        'PAN_CircWalers
        '
        Me.PAN_CircWalers.Controls.Add(Me.LAB_DX41)
        Me.PAN_CircWalers.Controls.Add(Me.TXT_RING_Thick)
        Me.PAN_CircWalers.Controls.Add(Me.Label51)
        Me.PAN_CircWalers.Controls.Add(Me.LAB_DX40)
        Me.PAN_CircWalers.Controls.Add(Me.TXT_RING_H)
        Me.PAN_CircWalers.Controls.Add(Me.Label53)
        Me.PAN_CircWalers.Location = New System.Drawing.Point(6, 62)
        Me.PAN_CircWalers.Name = "PAN_CircWalers"
        Me.PAN_CircWalers.Size = New System.Drawing.Size(325, 46)
        Me.PAN_CircWalers.TabIndex = ProblemType_Cantilever
        '
        'LAB_DX41
        '
        Me.LAB_DX41.Location = New System.Drawing.Point(252, 28)
        Me.LAB_DX41.Name = "LAB_DX41"
        Me.LAB_DX41.Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        Me.LAB_DX41.TabIndex = 19
        Me.LAB_DX41.Text = "ft"
        '
        'TXT_RING_Thick
        '
        Me.TXT_RING_Thick.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_RING_Thick.Id = "33a300f9-51ae-46ba-a407-c0117d6c5377"
        Me.TXT_RING_Thick.Location = New System.Drawing.Point(193, 24)
        Me.TXT_RING_Thick.Name = "TXT_RING_Thick"
        Me.TXT_RING_Thick.Size = New System.Drawing.Size(56, 21)
        Me.TXT_RING_Thick.TabIndex = 18
        Me.TXT_RING_Thick.TextEditorWidth = 50
        '
        'Label51
        '
        Me.Label51.Location = New System.Drawing.Point(45, 27)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(145, 17)
        Me.Label51.TabIndex = 17
        Me.Label51.Text = "Ring beam  thickness B"
        Me.Label51.TextAlignment = System.Drawing.ContentAlignment.TopRight
        '
        'LAB_DX40
        '
        Me.LAB_DX40.Location = New System.Drawing.Point(252, 7)
        Me.LAB_DX40.Name = "LAB_DX40"
        Me.LAB_DX40.Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        Me.LAB_DX40.TabIndex = 16
        Me.LAB_DX40.Text = "ft"
        '
        'TXT_RING_H
        '
        Me.TXT_RING_H.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_RING_H.Id = "9f38bb9f-6da1-49d7-9906-242ea3089c83"
        Me.TXT_RING_H.Location = New System.Drawing.Point(193, 3)
        Me.TXT_RING_H.Name = "TXT_RING_H"
        Me.TXT_RING_H.Size = New System.Drawing.Size(56, 21)
        Me.TXT_RING_H.TabIndex = ProblemType_QuayWallSegmental
        Me.TXT_RING_H.TextEditorWidth = 50
        '
        'Label53
        '
        Me.Label53.Location = New System.Drawing.Point(45, 5)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(145, 17)
        Me.Label53.TabIndex = ProblemType_QuayWall
        Me.Label53.Text = "Ring beam  height H"
        Me.Label53.TextAlignment = System.Drawing.ContentAlignment.TopRight
        '
        'RB_CircWaler_Steel
        '
        Me.RB_CircWaler_Steel.Id = "37370787-196f-482d-9657-3851ff446c9d"
        Me.RB_CircWaler_Steel.Location = New System.Drawing.Point(7, ProblemType_QuayWall)
        Me.RB_CircWaler_Steel.Name = "RB_CircWaler_Steel"
        Me.RB_CircWaler_Steel.RadioGroupName = "WallType"
        Me.RB_CircWaler_Steel.Size = New System.Drawing.Size(153, 22)
        Me.RB_CircWaler_Steel.TabIndex = 10
        Me.RB_CircWaler_Steel.Text = "Steel section"
        Me.RB_CircWaler_Steel.WordWrap = True
        '
        'CBX_RING_SteelSection
        '
        Me.CBX_RING_SteelSection.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CBX_RING_SteelSection.Location = New System.Drawing.Point(174, ProblemType_QuayWallSegmental)
        Me.CBX_RING_SteelSection.Name = "CBX_RING_SteelSection"
        Me.CBX_RING_SteelSection.Size = New System.Drawing.Size(96, 21)
        Me.CBX_RING_SteelSection.TabIndex = 9
        Me.CBX_RING_SteelSection.Text = "Custom"
        Me.CBX_RING_SteelSection.Visible = False
        '
        'GRB_LinerOptions
        '
        Me.GRB_LinerOptions.Controls.Add(Me.CHK_LinerTensionGap)
        Me.GRB_LinerOptions.Controls.Add(Me.LAB_L42)
        Me.GRB_LinerOptions.Controls.Add(Me.TXT_LinerThick)
        Me.GRB_LinerOptions.Controls.Add(Me.Label49)
        Me.GRB_LinerOptions.Location = New System.Drawing.Point(143, 81)
        Me.GRB_LinerOptions.Name = "GRB_LinerOptions"
        Me.GRB_LinerOptions.Size = New System.Drawing.Size(335, 73)
        Me.GRB_LinerOptions.TabIndex = 4
        Me.GRB_LinerOptions.TabStop = False
        Me.GRB_LinerOptions.Text = "Internal liner options"
        Me.GRB_LinerOptions.Visible = False
        '
        'CHK_LinerTensionGap
        '
        Me.CHK_LinerTensionGap.AutoSize = True
        Me.CHK_LinerTensionGap.Location = New System.Drawing.Point(68, 46)
        Me.CHK_LinerTensionGap.Name = "CHK_LinerTensionGap"
        Me.CHK_LinerTensionGap.Size = New System.Drawing.Size(119, 17)
        Me.CHK_LinerTensionGap.TabIndex = 17
        Me.CHK_LinerTensionGap.Text = "Include tension gap"
        Me.CHK_LinerTensionGap.UseVisualStyleBackColor = True
        '
        'LAB_L42
        '
        Me.LAB_L42.Location = New System.Drawing.Point(231, 23)
        Me.LAB_L42.Name = "LAB_L42"
        Me.LAB_L42.Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        Me.LAB_L42.TabIndex = 16
        Me.LAB_L42.Text = "ft"
        '
        'TXT_LinerThick
        '
        Me.TXT_LinerThick.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_LinerThick.Id = "dacc5187-fd1d-4186-932e-55c18cb84b01"
        Me.TXT_LinerThick.Location = New System.Drawing.Point(172, 19)
        Me.TXT_LinerThick.Name = "TXT_LinerThick"
        Me.TXT_LinerThick.Size = New System.Drawing.Size(56, 21)
        Me.TXT_LinerThick.TabIndex = ProblemType_QuayWallSegmental
        Me.TXT_LinerThick.TextEditorWidth = 50
        '
        'Label49
        '
        Me.Label49.Location = New System.Drawing.Point(24, 21)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(145, 17)
        Me.Label49.TabIndex = ProblemType_QuayWall
        Me.Label49.Text = "Liner wall thickness T"
        Me.Label49.TextAlignment = System.Drawing.ContentAlignment.TopRight
        '
        'GRB_CapBeam
        '
        Me.GRB_CapBeam.Controls.Add(Me.LAB_L41)
        Me.GRB_CapBeam.Controls.Add(Me.TXT_CAP_B)
        Me.GRB_CapBeam.Controls.Add(Me.Label50)
        Me.GRB_CapBeam.Controls.Add(Me.LAB_L40)
        Me.GRB_CapBeam.Controls.Add(Me.TXT_CAP_H)
        Me.GRB_CapBeam.Controls.Add(Me.Label48)
        Me.GRB_CapBeam.Location = New System.Drawing.Point(142, ProblemType_QuayWallSegmental)
        Me.GRB_CapBeam.Name = "GRB_CapBeam"
        Me.GRB_CapBeam.Size = New System.Drawing.Size(335, 65)
        Me.GRB_CapBeam.TabIndex = 3
        Me.GRB_CapBeam.TabStop = False
        Me.GRB_CapBeam.Text = "Cap beam options"
        Me.GRB_CapBeam.Visible = False
        '
        'LAB_L41
        '
        Me.LAB_L41.Location = New System.Drawing.Point(232, 45)
        Me.LAB_L41.Name = "LAB_L41"
        Me.LAB_L41.Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        Me.LAB_L41.TabIndex = ProblemType_TieredWall
        Me.LAB_L41.Text = "ft"
        '
        'TXT_CAP_B
        '
        Me.TXT_CAP_B.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_CAP_B.Id = "c2151426-3c4f-4dc3-a57d-88644b9460cf"
        Me.TXT_CAP_B.Location = New System.Drawing.Point(173, 41)
        Me.TXT_CAP_B.Name = "TXT_CAP_B"
        Me.TXT_CAP_B.Size = New System.Drawing.Size(56, 21)
        Me.TXT_CAP_B.TabIndex = ProblemType_SegmentedUnderpin
        Me.TXT_CAP_B.TextEditorWidth = 50
        '
        'Label50
        '
        Me.Label50.Location = New System.Drawing.Point(25, 43)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(145, 17)
        Me.Label50.TabIndex = ProblemType_Cantilever
        Me.Label50.Text = "Cap beam  width B"
        Me.Label50.TextAlignment = System.Drawing.ContentAlignment.TopRight
        '
        'LAB_L40
        '
        Me.LAB_L40.Location = New System.Drawing.Point(232, 19)
        Me.LAB_L40.Name = "LAB_L40"
        Me.LAB_L40.Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        Me.LAB_L40.TabIndex = 10
        Me.LAB_L40.Text = "ft"
        '
        'TXT_CAP_H
        '
        Me.TXT_CAP_H.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_CAP_H.Id = "78f81e8a-eaa4-455f-829d-6d4e67182b96"
        Me.TXT_CAP_H.Location = New System.Drawing.Point(173, ProblemType_QuayWallSegmental)
        Me.TXT_CAP_H.Name = "TXT_CAP_H"
        Me.TXT_CAP_H.Size = New System.Drawing.Size(56, 21)
        Me.TXT_CAP_H.TabIndex = 9
        Me.TXT_CAP_H.TextEditorWidth = 50
        '
        'Label48
        '
        Me.Label48.Location = New System.Drawing.Point(25, 17)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(145, 17)
        Me.Label48.TabIndex = 8
        Me.Label48.Text = "Cap beam  height H"
        Me.Label48.TextAlignment = System.Drawing.ContentAlignment.TopRight
        '
        'CHK_CircularWalers
        '
        Me.CHK_CircularWalers.Location = New System.Drawing.Point(ProblemType_TieredWall, 168)
        Me.CHK_CircularWalers.Name = "CHK_CircularWalers"
        Me.CHK_CircularWalers.Size = New System.Drawing.Size(119, 48)
        Me.CHK_CircularWalers.TabIndex = 2
        Me.CHK_CircularWalers.Text = "Include ring beam supports"
        Me.CHK_CircularWalers.UseVisualStyleBackColor = True
        '
        'CHK_ConstructLiners
        '
        Me.CHK_ConstructLiners.Location = New System.Drawing.Point(ProblemType_TieredWall, 90)
        Me.CHK_ConstructLiners.Name = "CHK_ConstructLiners"
        Me.CHK_ConstructLiners.Size = New System.Drawing.Size(127, 43)
        Me.CHK_ConstructLiners.TabIndex = 1
        Me.CHK_ConstructLiners.Text = "Construct liner walls"
        Me.CHK_ConstructLiners.UseVisualStyleBackColor = True
        '
        'CHK_CreateCapBeam
        '
        Me.CHK_CreateCapBeam.Location = New System.Drawing.Point(ProblemType_SegmentedUnderpin, 22)
        Me.CHK_CreateCapBeam.Name = "CHK_CreateCapBeam"
        Me.CHK_CreateCapBeam.Size = New System.Drawing.Size(128, 38)
        Me.CHK_CreateCapBeam.TabIndex = 0
        Me.CHK_CreateCapBeam.Text = "Create cap beam"
        Me.CHK_CreateCapBeam.UseVisualStyleBackColor = True
        '
        'GRB_6
        '
        Me.GRB_6.Controls.Add(Me.PAN_LB)
        Me.GRB_6.Controls.Add(Me.PBX_Tie_Setback)
        Me.GRB_6.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_6.Location = New System.Drawing.Point(0, 174)
        Me.GRB_6.Name = "GRB_6"
        Me.GRB_6.Size = New System.Drawing.Size(1121, 71)
        Me.GRB_6.TabIndex = 24
        Me.GRB_6.TabStop = False
        '
        'PAN_LB
        '
        Me.PAN_LB.Controls.Add(Me.LAB_L32)
        Me.PAN_LB.Controls.Add(Me.TXT_Lb)
        Me.PAN_LB.Controls.Add(Me.LAB_Setback)
        Me.PAN_LB.Location = New System.Drawing.Point(189, 2)
        Me.PAN_LB.Name = "PAN_LB"
        Me.PAN_LB.Size = New System.Drawing.Size(292, 30)
        Me.PAN_LB.TabIndex = 32
        '
        'LAB_L32
        '
        Me.LAB_L32.Location = New System.Drawing.Point(230, 5)
        Me.LAB_L32.Name = "LAB_L32"
        Me.LAB_L32.Size = New System.Drawing.Size(28, ProblemType_TieredWall)
        Me.LAB_L32.TabIndex = 31
        Me.LAB_L32.Text = "ft"
        '
        'TXT_Lb
        '
        Me.TXT_Lb.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Lb.Id = "8a9d28cf-fd8a-44aa-82ef-5cebf2bee418"
        Me.TXT_Lb.Location = New System.Drawing.Point(174, 1)
        Me.TXT_Lb.Name = "TXT_Lb"
        Me.TXT_Lb.Size = New System.Drawing.Size(51, 21)
        Me.TXT_Lb.TabIndex = 28
        Me.TXT_Lb.Text = "15"
        Me.TXT_Lb.TextEditorWidth = 45
        '
        'LAB_Setback
        '
        Me.LAB_Setback.Location = New System.Drawing.Point(54, 5)
        Me.LAB_Setback.Name = "LAB_Setback"
        Me.LAB_Setback.Size = New System.Drawing.Size(115, 17)
        Me.LAB_Setback.TabIndex = 27
        Me.LAB_Setback.Text = "Lb"
        Me.LAB_Setback.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'PBX_Tie_Setback
        '
        Me.PBX_Tie_Setback.Image = CType(resources.GetObject("PBX_Tie_Setback.Image"), System.Drawing.Image)
        Me.PBX_Tie_Setback.Location = New System.Drawing.Point(5, 0)
        Me.PBX_Tie_Setback.Name = "PBX_Tie_Setback"
        Me.PBX_Tie_Setback.Size = New System.Drawing.Size(134, 72)
        Me.PBX_Tie_Setback.TabIndex = 18
        Me.PBX_Tie_Setback.TabStop = False
        '
        'GRB_5
        '
        Me.GRB_5.Controls.Add(Me.PAN_FREE_L)
        Me.GRB_5.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_5.Location = New System.Drawing.Point(0, 125)
        Me.GRB_5.Name = "GRB_5"
        Me.GRB_5.Size = New System.Drawing.Size(1121, 49)
        Me.GRB_5.TabIndex = 23
        Me.GRB_5.TabStop = False
        Me.GRB_5.Text = "B. Angles"
        '
        'PAN_FREE_L
        '
        Me.PAN_FREE_L.Controls.Add(Me.LAB_TBFR)
        Me.PAN_FREE_L.Controls.Add(Me.Label46)
        Me.PAN_FREE_L.Controls.Add(Me.TXT_AngleB)
        Me.PAN_FREE_L.Controls.Add(Me.LAB_AngleB)
        Me.PAN_FREE_L.Location = New System.Drawing.Point(197, 6)
        Me.PAN_FREE_L.Name = "PAN_FREE_L"
        Me.PAN_FREE_L.Size = New System.Drawing.Size(288, 43)
        Me.PAN_FREE_L.TabIndex = 22
        '
        'LAB_TBFR
        '
        Me.LAB_TBFR.AutoSize = True
        Me.LAB_TBFR.Location = New System.Drawing.Point(132, 1)
        Me.LAB_TBFR.Name = "LAB_TBFR"
        Me.LAB_TBFR.Size = New System.Drawing.Size(99, ProblemType_TieredWall)
        Me.LAB_TBFR.TabIndex = 19
        Me.LAB_TBFR.Text = "Free length Options"
        '
        'Label46
        '
        Me.Label46.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label46.Location = New System.Drawing.Point(87, 16)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(16, ProblemType_TieredWall)
        Me.Label46.TabIndex = 21
        Me.Label46.Text = "o"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_AngleB
        '
        Me.TXT_AngleB.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_AngleB.Id = "b47b6195-e1cd-46fc-bc5b-d8700896f045"
        Me.TXT_AngleB.Location = New System.Drawing.Point(23, 19)
        Me.TXT_AngleB.Name = "TXT_AngleB"
        Me.TXT_AngleB.Size = New System.Drawing.Size(64, 21)
        Me.TXT_AngleB.TabIndex = 17
        Me.TXT_AngleB.Text = "45"
        Me.TXT_AngleB.TextEditorWidth = 58
        '
        'LAB_AngleB
        '
        Me.LAB_AngleB.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.LAB_AngleB.Location = New System.Drawing.Point(4, 20)
        Me.LAB_AngleB.Name = "LAB_AngleB"
        Me.LAB_AngleB.Size = New System.Drawing.Size(16, 16)
        Me.LAB_AngleB.TabIndex = 3
        Me.LAB_AngleB.Text = "b"
        Me.LAB_AngleB.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GRB_1
        '
        Me.GRB_1.Controls.Add(Me.PAN_SUPPORTS)
        Me.GRB_1.Controls.Add(Me.PAN_Springs)
        Me.GRB_1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_1.Location = New System.Drawing.Point(0, 16)
        Me.GRB_1.Name = "GRB_1"
        Me.GRB_1.Size = New System.Drawing.Size(1121, 109)
        Me.GRB_1.TabIndex = 20
        Me.GRB_1.TabStop = False
        Me.GRB_1.Text = "A. Support Type"
        '
        'PAN_SUPPORTS
        '
        Me.PAN_SUPPORTS.Controls.Add(Me.CBX_Support)
        Me.PAN_SUPPORTS.Controls.Add(Me.PBX_Supports)
        Me.PAN_SUPPORTS.Location = New System.Drawing.Point(3, 16)
        Me.PAN_SUPPORTS.Name = "PAN_SUPPORTS"
        Me.PAN_SUPPORTS.Size = New System.Drawing.Size(211, 45)
        Me.PAN_SUPPORTS.TabIndex = 37
        Me.PAN_SUPPORTS.Visible = False
        '
        'CBX_Support
        '
        Me.CBX_Support.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Support.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CBX_Support.Items.AddRange(New Object() {"Tiebacks", "Steel struts", "Rakers", "Slabs (concrete)", "Fixed", "Springs", "Waler supports"})
        Me.CBX_Support.Location = New System.Drawing.Point(3, 10)
        Me.CBX_Support.Name = "CBX_Support"
        Me.CBX_Support.Size = New System.Drawing.Size(148, 21)
        Me.CBX_Support.TabIndex = 19
        '
        'PBX_Supports
        '
        Me.PBX_Supports.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.PBX_Supports.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PBX_Supports.Image = CType(resources.GetObject("PBX_Supports.Image"), System.Drawing.Image)
        Me.PBX_Supports.Location = New System.Drawing.Point(157, 0)
        Me.PBX_Supports.Name = "PBX_Supports"
        Me.PBX_Supports.Size = New System.Drawing.Size(40, 40)
        Me.PBX_Supports.TabIndex = 6
        Me.PBX_Supports.TabStop = False
        '
        'PAN_Springs
        '
        Me.PAN_Springs.Controls.Add(Me.Label5)
        Me.PAN_Springs.Controls.Add(Me.TXT_K)
        Me.PAN_Springs.Controls.Add(Me.LAB_SP1)
        Me.PAN_Springs.Location = New System.Drawing.Point(286, 43)
        Me.PAN_Springs.Name = "PAN_Springs"
        Me.PAN_Springs.Size = New System.Drawing.Size(187, 29)
        Me.PAN_Springs.TabIndex = 36
        Me.PAN_Springs.Visible = False
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(3, 8)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(69, ProblemType_TieredWall)
        Me.Label5.TabIndex = 26
        Me.Label5.Text = "Spring Value k"
        '
        'TXT_K
        '
        Me.TXT_K.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_K.Id = "b5c0913b-00d1-4a00-99d0-15f10b9b00eb"
        Me.TXT_K.Location = New System.Drawing.Point(76, 4)
        Me.TXT_K.Name = "TXT_K"
        Me.TXT_K.Size = New System.Drawing.Size(66, 21)
        Me.TXT_K.TabIndex = 27
        Me.TXT_K.Text = "100"
        Me.TXT_K.TextEditorWidth = 60
        '
        'LAB_SP1
        '
        Me.LAB_SP1.Location = New System.Drawing.Point(146, 8)
        Me.LAB_SP1.Name = "LAB_SP1"
        Me.LAB_SP1.Size = New System.Drawing.Size(32, ProblemType_TieredWall)
        Me.LAB_SP1.TabIndex = 28
        Me.LAB_SP1.Text = "k/in"
        '
        'Label21
        '
        Me.Label21.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(0, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(1121, 16)
        Me.Label21.TabIndex = 26
        Me.Label21.Text = "From this menu you can define the type of supports used to brace the excavation."
        Me.Label21.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TabPage4
        '
        Me.TabPage4.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage4.Controls.Add(Me.PAN_SUP_STAGES)
        Me.TabPage4.Controls.Add(Me.GRB_TIERS)
        Me.TabPage4.Controls.Add(Me.GRB_Segmented)
        Me.TabPage4.Controls.Add(Me.EFG_SUP2)
        Me.TabPage4.Controls.Add(Me.CHK_Springs)
        Me.TabPage4.Controls.Add(Me.EFG_SUP1)
        Me.TabPage4.Controls.Add(Me.Label12)
        Me.TabPage4.Controls.Add(Me.Label9)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(1121, 651)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "5. Stages"
        '
        'PAN_SUP_STAGES
        '
        Me.PAN_SUP_STAGES.Controls.Add(Me.RB_SegmentedWall)
        Me.PAN_SUP_STAGES.Controls.Add(Me.RB_TIERED)
        Me.PAN_SUP_STAGES.Controls.Add(Me.RB_Cantilever)
        Me.PAN_SUP_STAGES.Controls.Add(Me.RB_SUP_EL2)
        Me.PAN_SUP_STAGES.Controls.Add(Me.RB_SUP_EL1)
        Me.PAN_SUP_STAGES.Location = New System.Drawing.Point(3, 35)
        Me.PAN_SUP_STAGES.Name = "PAN_SUP_STAGES"
        Me.PAN_SUP_STAGES.Size = New System.Drawing.Size(850, 27)
        Me.PAN_SUP_STAGES.TabIndex = 40
        '
        'RB_SegmentedWall
        '
        Me.RB_SegmentedWall.Id = "68c1e8cb-6659-40a2-9557-9f78808dcbe1"
        Me.RB_SegmentedWall.Location = New System.Drawing.Point(495, 9)
        Me.RB_SegmentedWall.Name = "RB_SegmentedWall"
        Me.RB_SegmentedWall.RadioGroupName = "ElevType"
        Me.RB_SegmentedWall.Size = New System.Drawing.Size(156, 16)
        Me.RB_SegmentedWall.TabIndex = 37
        Me.RB_SegmentedWall.Text = "Segmented wall underpin"
        Me.RB_SegmentedWall.WordWrap = True
        '
        'RB_TIERED
        '
        Me.RB_TIERED.Id = "9d356701-6d19-4ee8-b971-07a09adbd981"
        Me.RB_TIERED.Location = New System.Drawing.Point(683, 9)
        Me.RB_TIERED.Name = "RB_TIERED"
        Me.RB_TIERED.RadioGroupName = "ElevType"
        Me.RB_TIERED.Size = New System.Drawing.Size(156, 16)
        Me.RB_TIERED.TabIndex = 39
        Me.RB_TIERED.Text = "Tiered Walls"
        Me.RB_TIERED.WordWrap = True
        '
        'RB_Cantilever
        '
        Me.RB_Cantilever.Id = "469abbb0-0a39-4aba-bfec-02896ad9d7c3"
        Me.RB_Cantilever.Location = New System.Drawing.Point(347, 9)
        Me.RB_Cantilever.Name = "RB_Cantilever"
        Me.RB_Cantilever.RadioGroupName = "ElevType"
        Me.RB_Cantilever.Size = New System.Drawing.Size(129, 16)
        Me.RB_Cantilever.TabIndex = 35
        Me.RB_Cantilever.Text = "Cantilever"
        Me.RB_Cantilever.WordWrap = True
        '
        'RB_SUP_EL2
        '
        Me.RB_SUP_EL2.Id = "5bdd68ba-e155-41a9-932e-aa9ceaa6364d"
        Me.RB_SUP_EL2.Location = New System.Drawing.Point(151, 9)
        Me.RB_SUP_EL2.Name = "RB_SUP_EL2"
        Me.RB_SUP_EL2.RadioGroupName = "ElevType"
        Me.RB_SUP_EL2.Size = New System.Drawing.Size(129, 16)
        Me.RB_SUP_EL2.TabIndex = 32
        Me.RB_SUP_EL2.Text = "Tabulated Elevations"
        Me.RB_SUP_EL2.WordWrap = True
        '
        'RB_SUP_EL1
        '
        Me.RB_SUP_EL1.Id = "581c2dbd-752f-4add-adaf-95a3a8ddd976"
        Me.RB_SUP_EL1.Location = New System.Drawing.Point(7, 9)
        Me.RB_SUP_EL1.Name = "RB_SUP_EL1"
        Me.RB_SUP_EL1.RadioGroupName = "ElevType"
        Me.RB_SUP_EL1.Size = New System.Drawing.Size(129, 16)
        Me.RB_SUP_EL1.TabIndex = 31
        Me.RB_SUP_EL1.Text = "Automatic Elevations"
        Me.RB_SUP_EL1.WordWrap = True
        '
        'GRB_TIERS
        '
        Me.GRB_TIERS.Controls.Add(Me.BTN_TIERS_AUTO_GEN)
        Me.GRB_TIERS.Controls.Add(Me.BTN_AddTier)
        Me.GRB_TIERS.Controls.Add(Me.Label68)
        Me.GRB_TIERS.Controls.Add(Me.TXT_h2c)
        Me.GRB_TIERS.Controls.Add(Me.LAB_L46)
        Me.GRB_TIERS.Controls.Add(Me.Label73)
        Me.GRB_TIERS.Controls.Add(Me.DGV_Tiers)
        Me.GRB_TIERS.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_TIERS.Location = New System.Drawing.Point(504, 259)
        Me.GRB_TIERS.Name = "GRB_TIERS"
        Me.GRB_TIERS.Size = New System.Drawing.Size(412, 311)
        Me.GRB_TIERS.TabIndex = 38
        Me.GRB_TIERS.TabStop = False
        Me.GRB_TIERS.Text = "Depths for each wall tier"
        Me.GRB_TIERS.Visible = False
        '
        'BTN_TIERS_AUTO_GEN
        '
        Me.BTN_TIERS_AUTO_GEN.Id = "f66ce17a-59e1-41eb-8cf7-75cec69c0526"
        Me.BTN_TIERS_AUTO_GEN.Location = New System.Drawing.Point(82, 173)
        Me.BTN_TIERS_AUTO_GEN.Name = "BTN_TIERS_AUTO_GEN"
        Me.BTN_TIERS_AUTO_GEN.Size = New System.Drawing.Size(164, 51)
        Me.BTN_TIERS_AUTO_GEN.TabIndex = 32
        Me.BTN_TIERS_AUTO_GEN.Text = "Automatically generate tiers based on final excavation depth"
        Me.BTN_TIERS_AUTO_GEN.WordWrap = True
        '
        'BTN_AddTier
        '
        Me.BTN_AddTier.Id = "900f2136-8246-4f68-ba0d-ec1539a52e65"
        Me.BTN_AddTier.Location = New System.Drawing.Point(9, 173)
        Me.BTN_AddTier.Name = "BTN_AddTier"
        Me.BTN_AddTier.Size = New System.Drawing.Size(60, 51)
        Me.BTN_AddTier.TabIndex = 31
        Me.BTN_AddTier.Text = "Add wall tier"
        Me.BTN_AddTier.WordWrap = True
        '
        'Label68
        '
        Me.Label68.Location = New System.Drawing.Point(190, 233)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(208, 26)
        Me.Label68.TabIndex = 29
        Me.Label68.Text = "below the lowest support level (before the lowest support is installed)"
        Me.Label68.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_h2c
        '
        Me.TXT_h2c.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_h2c.Id = "0e8a0033-6b73-4d51-ad2b-9be48af3da05"
        Me.TXT_h2c.Location = New System.Drawing.Point(112, 236)
        Me.TXT_h2c.Name = "TXT_h2c"
        Me.TXT_h2c.Size = New System.Drawing.Size(55, 21)
        Me.TXT_h2c.TabIndex = 30
        Me.TXT_h2c.Text = "2"
        Me.TXT_h2c.TextEditorWidth = 49
        '
        'LAB_L46
        '
        Me.LAB_L46.Location = New System.Drawing.Point(169, 240)
        Me.LAB_L46.Name = "LAB_L46"
        Me.LAB_L46.Size = New System.Drawing.Size(48, ProblemType_TieredWall)
        Me.LAB_L46.TabIndex = 28
        Me.LAB_L46.Text = "ft"
        Me.LAB_L46.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label73
        '
        Me.Label73.Location = New System.Drawing.Point(6, 233)
        Me.Label73.Name = "Label73"
        Me.Label73.Size = New System.Drawing.Size(104, 26)
        Me.Label73.TabIndex = 27
        Me.Label73.Text = "Subgrade at each stage is h2"
        Me.Label73.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DGV_Tiers
        '
        Me.DGV_Tiers.AllowUserToAddRows = False
        Me.DGV_Tiers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Tiers.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_DexcTIER, Me.COL_WALL_TOE, Me.COL_xOffset, Me.COL_1stTB, Me.COL_VSPACE})
        Me.DGV_Tiers.Location = New System.Drawing.Point(7, 16)
        Me.DGV_Tiers.Name = "DGV_Tiers"
        Me.DGV_Tiers.Size = New System.Drawing.Size(403, 154)
        Me.DGV_Tiers.TabIndex = 25
        '
        'COL_DexcTIER
        '
        Me.COL_DexcTIER.HeaderText = "Excavation Depth"
        Me.COL_DexcTIER.Name = "COL_DexcTIER"
        Me.COL_DexcTIER.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_DexcTIER.Width = 60
        '
        'COL_WALL_TOE
        '
        Me.COL_WALL_TOE.HeaderText = "Wall embedment"
        Me.COL_WALL_TOE.Name = "COL_WALL_TOE"
        Me.COL_WALL_TOE.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_WALL_TOE.Width = 60
        '
        'COL_xOffset
        '
        Me.COL_xOffset.HeaderText = "Offset from previours tier"
        Me.COL_xOffset.Name = "COL_xOffset"
        Me.COL_xOffset.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_xOffset.Width = 60
        '
        'COL_1stTB
        '
        Me.COL_1stTB.HeaderText = "Depth to 1st tieback from wall"
        Me.COL_1stTB.Name = "COL_1stTB"
        Me.COL_1stTB.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_1stTB.Width = 60
        '
        'COL_VSPACE
        '
        Me.COL_VSPACE.HeaderText = "Vertical Tieback Spacing"
        Me.COL_VSPACE.Name = "COL_VSPACE"
        Me.COL_VSPACE.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.COL_VSPACE.Width = 60
        '
        'GRB_Segmented
        '
        Me.GRB_Segmented.Controls.Add(Me.LAB_L45)
        Me.GRB_Segmented.Controls.Add(Me.TXT_SEG_Embed)
        Me.GRB_Segmented.Controls.Add(Me.Label71)
        Me.GRB_Segmented.Controls.Add(Me.LAB_L44)
        Me.GRB_Segmented.Controls.Add(Me.TXT_SEG_Dtie)
        Me.GRB_Segmented.Controls.Add(Me.Label70)
        Me.GRB_Segmented.Controls.Add(Me.LAB_L43)
        Me.GRB_Segmented.Controls.Add(Me.TXT_Seg_Di)
        Me.GRB_Segmented.Controls.Add(Me.Label69)
        Me.GRB_Segmented.Location = New System.Drawing.Point(495, 63)
        Me.GRB_Segmented.Name = "GRB_Segmented"
        Me.GRB_Segmented.Size = New System.Drawing.Size(422, 190)
        Me.GRB_Segmented.TabIndex = 36
        Me.GRB_Segmented.TabStop = False
        Me.GRB_Segmented.Text = "Segmented underpin wall options"
        Me.GRB_Segmented.Visible = False
        '
        'LAB_L45
        '
        Me.LAB_L45.Location = New System.Drawing.Point(287, 83)
        Me.LAB_L45.Name = "LAB_L45"
        Me.LAB_L45.Size = New System.Drawing.Size(36, ProblemType_TieredWall)
        Me.LAB_L45.TabIndex = ProblemType_TieredWall
        Me.LAB_L45.Text = "ft"
        '
        'TXT_SEG_Embed
        '
        Me.TXT_SEG_Embed.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_SEG_Embed.Id = "fff8d9c4-bea0-411e-b91d-81f1c6edc26c"
        Me.TXT_SEG_Embed.Location = New System.Drawing.Point(226, 80)
        Me.TXT_SEG_Embed.Name = "TXT_SEG_Embed"
        Me.TXT_SEG_Embed.Size = New System.Drawing.Size(57, 21)
        Me.TXT_SEG_Embed.TabIndex = ProblemType_SegmentedUnderpin
        Me.TXT_SEG_Embed.Text = "2"
        Me.TXT_SEG_Embed.TextEditorWidth = 51
        '
        'Label71
        '
        Me.Label71.AutoSize = False
        Me.Label71.Location = New System.Drawing.Point(34, 76)
        Me.Label71.Name = "Label71"
        Me.Label71.Size = New System.Drawing.Size(188, 31)
        Me.Label71.TabIndex = ProblemType_Cantilever
        Me.Label71.Text = "Minimum segment embedment at each stage" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.Label71.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L44
        '
        Me.LAB_L44.Location = New System.Drawing.Point(287, 50)
        Me.LAB_L44.Name = "LAB_L44"
        Me.LAB_L44.Size = New System.Drawing.Size(36, ProblemType_TieredWall)
        Me.LAB_L44.TabIndex = 10
        Me.LAB_L44.Text = "ft"
        '
        'TXT_SEG_Dtie
        '
        Me.TXT_SEG_Dtie.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_SEG_Dtie.Id = "1bd5d1d2-3301-4932-9ff0-7e97a1273f6b"
        Me.TXT_SEG_Dtie.Location = New System.Drawing.Point(226, 46)
        Me.TXT_SEG_Dtie.Name = "TXT_SEG_Dtie"
        Me.TXT_SEG_Dtie.Size = New System.Drawing.Size(57, 21)
        Me.TXT_SEG_Dtie.TabIndex = 9
        Me.TXT_SEG_Dtie.Text = "5"
        Me.TXT_SEG_Dtie.TextEditorWidth = 51
        '
        'Label70
        '
        Me.Label70.Location = New System.Drawing.Point(ProblemType_SegmentedUnderpin, 50)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(210, ProblemType_TieredWall)
        Me.Label70.TabIndex = 8
        Me.Label70.Text = "Tieback installation from top of segment"
        Me.Label70.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L43
        '
        Me.LAB_L43.Location = New System.Drawing.Point(287, 24)
        Me.LAB_L43.Name = "LAB_L43"
        Me.LAB_L43.Size = New System.Drawing.Size(36, ProblemType_TieredWall)
        Me.LAB_L43.TabIndex = 7
        Me.LAB_L43.Text = "ft"
        '
        'TXT_Seg_Di
        '
        Me.TXT_Seg_Di.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Seg_Di.Id = "e047d360-92b9-471d-a93d-142d3f4e0e9c"
        Me.TXT_Seg_Di.Location = New System.Drawing.Point(226, 20)
        Me.TXT_Seg_Di.Name = "TXT_Seg_Di"
        Me.TXT_Seg_Di.Size = New System.Drawing.Size(57, 21)
        Me.TXT_Seg_Di.TabIndex = 6
        Me.TXT_Seg_Di.Text = "10"
        Me.TXT_Seg_Di.TextEditorWidth = 51
        '
        'Label69
        '
        Me.Label69.Location = New System.Drawing.Point(ProblemType_SegmentedUnderpin, 24)
        Me.Label69.Name = "Label69"
        Me.Label69.Size = New System.Drawing.Size(210, ProblemType_TieredWall)
        Me.Label69.TabIndex = 5
        Me.Label69.Text = "Wall segment depth increment Di"
        Me.Label69.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'EFG_SUP2
        '
        Me.EFG_SUP2.Controls.Add(Me.Label30)
        Me.EFG_SUP2.Controls.Add(Me.TXT_h2B)
        Me.EFG_SUP2.Controls.Add(Me.LAB_L16)
        Me.EFG_SUP2.Controls.Add(Me.DGR)
        Me.EFG_SUP2.Controls.Add(Me.Label34)
        Me.EFG_SUP2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EFG_SUP2.Location = New System.Drawing.Point(ProblemType_SegmentedUnderpin, 253)
        Me.EFG_SUP2.Name = "EFG_SUP2"
        Me.EFG_SUP2.Size = New System.Drawing.Size(486, 190)
        Me.EFG_SUP2.TabIndex = 34
        Me.EFG_SUP2.TabStop = False
        Me.EFG_SUP2.Text = "Tabulated Depths for Supports"
        Me.EFG_SUP2.Visible = False
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(191, 156)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(208, 26)
        Me.Label30.TabIndex = 21
        Me.Label30.Text = "below the lowest support level (before the lowest support is installed)"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_h2B
        '
        Me.TXT_h2B.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_h2B.Id = "fffaa21d-bae5-4a67-87f2-4d4087f3cea0"
        Me.TXT_h2B.Location = New System.Drawing.Point(113, 159)
        Me.TXT_h2B.Name = "TXT_h2B"
        Me.TXT_h2B.Size = New System.Drawing.Size(55, 21)
        Me.TXT_h2B.TabIndex = 26
        Me.TXT_h2B.Text = "2"
        Me.TXT_h2B.TextEditorWidth = 49
        '
        'LAB_L16
        '
        Me.LAB_L16.Location = New System.Drawing.Point(170, 163)
        Me.LAB_L16.Name = "LAB_L16"
        Me.LAB_L16.Size = New System.Drawing.Size(48, ProblemType_TieredWall)
        Me.LAB_L16.TabIndex = 20
        Me.LAB_L16.Text = "ft"
        Me.LAB_L16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DGR
        '
        Me.DGR.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGR.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_D, Me.COL_Hexc, Me.COL_ELEV})
        Me.DGR.Location = New System.Drawing.Point(7, 16)
        Me.DGR.Name = "DGR"
        Me.DGR.Size = New System.Drawing.Size(471, 135)
        Me.DGR.TabIndex = 25
        '
        'COL_D
        '
        Me.COL_D.HeaderText = "Depth"
        Me.COL_D.Name = "COL_D"
        Me.COL_D.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'COL_Hexc
        '
        Me.COL_Hexc.HeaderText = "Hexc"
        Me.COL_Hexc.Name = "COL_Hexc"
        Me.COL_Hexc.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'COL_ELEV
        '
        Me.COL_ELEV.HeaderText = "Support EL."
        Me.COL_ELEV.Name = "COL_ELEV"
        Me.COL_ELEV.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Label34
        '
        Me.Label34.Location = New System.Drawing.Point(7, 156)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(104, 26)
        Me.Label34.TabIndex = 18
        Me.Label34.Text = "Subgrade at each stage is h2"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_Springs
        '
        Me.CHK_Springs.Checked = True
        Me.CHK_Springs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_Springs.Id = "31226c5e-ce96-44b5-a82c-85145b88a39e"
        Me.CHK_Springs.Location = New System.Drawing.Point(8, 271)
        Me.CHK_Springs.Name = "CHK_Springs"
        Me.CHK_Springs.Size = New System.Drawing.Size(484, 41)
        Me.CHK_Springs.TabIndex = 34
        Me.CHK_Springs.Text = "Include stage for activation of supports. THIS IS USED WHEN A SOIL SPRING ANALYSIS" &
    " IS SELECTED. (STRONGLY RECOMMENDED WHEN SOIL SPRING ANALYSIS IS USED)"
        Me.CHK_Springs.WordWrap = True
        '
        'EFG_SUP1
        '
        Me.EFG_SUP1.Controls.Add(Me.PAN_hNextStage)
        Me.EFG_SUP1.Controls.Add(Me.Label22)
        Me.EFG_SUP1.Controls.Add(Me.Label24)
        Me.EFG_SUP1.Controls.Add(Me.LAB_L10)
        Me.EFG_SUP1.Controls.Add(Me.TXT_h2)
        Me.EFG_SUP1.Controls.Add(Me.Label23)
        Me.EFG_SUP1.Controls.Add(Me.Label14)
        Me.EFG_SUP1.Controls.Add(Me.Label16)
        Me.EFG_SUP1.Controls.Add(Me.LAB_L8)
        Me.EFG_SUP1.Controls.Add(Me.TXT_D1)
        Me.EFG_SUP1.Controls.Add(Me.CHK_IncludeZeroLevel)
        Me.EFG_SUP1.Controls.Add(Me.LAB_L5)
        Me.EFG_SUP1.Controls.Add(Me.TXT_CantD)
        Me.EFG_SUP1.Controls.Add(Me.Label13)
        Me.EFG_SUP1.Controls.Add(Me.TXT_Nsupports)
        Me.EFG_SUP1.Controls.Add(Me.CHK_EquallySpace)
        Me.EFG_SUP1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EFG_SUP1.Location = New System.Drawing.Point(6, 63)
        Me.EFG_SUP1.Name = "EFG_SUP1"
        Me.EFG_SUP1.Size = New System.Drawing.Size(486, 190)
        Me.EFG_SUP1.TabIndex = 33
        Me.EFG_SUP1.TabStop = False
        Me.EFG_SUP1.Text = "Equally Spaced"
        '
        'PAN_hNextStage
        '
        Me.PAN_hNextStage.Controls.Add(Me.Label18)
        Me.PAN_hNextStage.Controls.Add(Me.Label17)
        Me.PAN_hNextStage.Controls.Add(Me.TXT_h)
        Me.PAN_hNextStage.Controls.Add(Me.LAB_L9)
        Me.PAN_hNextStage.Location = New System.Drawing.Point(6, 123)
        Me.PAN_hNextStage.Name = "PAN_hNextStage"
        Me.PAN_hNextStage.Size = New System.Drawing.Size(477, 35)
        Me.PAN_hNextStage.TabIndex = 23
        Me.PAN_hNextStage.Visible = False
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(216, ProblemType_TieredWall)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(155, ProblemType_TieredWall)
        Me.Label18.TabIndex = 18
        Me.Label18.Text = "below the previous support level."
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(ProblemType_TieredWall, 5)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(120, 26)
        Me.Label17.TabIndex = ProblemType_QuayWall
        Me.Label17.Text = "For next stages place braces every h"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_h
        '
        Me.TXT_h.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_h.Id = "27cc9976-51e4-452f-9f60-28090dba0d34"
        Me.TXT_h.Location = New System.Drawing.Point(135, 9)
        Me.TXT_h.Name = "TXT_h"
        Me.TXT_h.Size = New System.Drawing.Size(57, 21)
        Me.TXT_h.TabIndex = ProblemType_QuayWallSegmental
        Me.TXT_h.Text = "10"
        Me.TXT_h.TextEditorWidth = 51
        '
        'LAB_L9
        '
        Me.LAB_L9.Location = New System.Drawing.Point(197, ProblemType_TieredWall)
        Me.LAB_L9.Name = "LAB_L9"
        Me.LAB_L9.Size = New System.Drawing.Size(38, ProblemType_TieredWall)
        Me.LAB_L9.TabIndex = 17
        Me.LAB_L9.Text = "ft"
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(223, 174)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(176, ProblemType_TieredWall)
        Me.Label22.TabIndex = 22
        Me.Label22.Text = "(before the lowest support is installed)"
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(223, 161)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(321, ProblemType_TieredWall)
        Me.Label24.TabIndex = 21
        Me.Label24.Text = "below the lowest support level"
        '
        'LAB_L10
        '
        Me.LAB_L10.Location = New System.Drawing.Point(204, 169)
        Me.LAB_L10.Name = "LAB_L10"
    End Sub

End Class
