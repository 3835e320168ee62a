Partial Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart3()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Wizard))
        Me.LAB_L14.Size = New System.Drawing.Size(28, 13)
        Me.LAB_L14.TabIndex = 5
        Me.LAB_L14.Text = "ft"
        '
        'LAB_L4
        '
        Me.LAB_L4.Location = New System.Drawing.Point(188, 77)
        Me.LAB_L4.Name = "LAB_L4"
        Me.LAB_L4.Size = New System.Drawing.Size(28, 13)
        Me.LAB_L4.TabIndex = 13
        Me.LAB_L4.Text = "ft"
        '
        'TXT_GWT
        '
        Me.TXT_GWT.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_GWT.Id = "7326de24-a833-4dfb-8c94-4b5ee446cbcf"
        Me.TXT_GWT.Location = New System.Drawing.Point(127, 97)
        Me.TXT_GWT.Name = "TXT_GWT"
        Me.TXT_GWT.Size = New System.Drawing.Size(56, 21)
        Me.TXT_GWT.TabIndex = 16
        Me.TXT_GWT.TextEditorWidth = 50
        '
        'TXT_Top
        '
        Me.TXT_Top.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Top.Id = "b8df1c8d-483b-491c-a357-e4daf28187e7"
        Me.TXT_Top.Location = New System.Drawing.Point(127, 73)
        Me.TXT_Top.Name = "TXT_Top"
        Me.TXT_Top.Size = New System.Drawing.Size(56, 21)
        Me.TXT_Top.TabIndex = 15
        Me.TXT_Top.TextEditorWidth = 50
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 101)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(114, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Ground water  Elevation"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(20, 77)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Top of Wall Elevation"
        '
        'LAB_L3
        '
        Me.LAB_L3.Location = New System.Drawing.Point(188, 53)
        Me.LAB_L3.Name = "LAB_L3"
        Me.LAB_L3.Size = New System.Drawing.Size(28, 13)
        Me.LAB_L3.TabIndex = 8
        Me.LAB_L3.Text = "ft"
        '
        'LAB_L2
        '
        Me.LAB_L2.Location = New System.Drawing.Point(188, 29)
        Me.LAB_L2.Name = "LAB_L2"
        Me.LAB_L2.Size = New System.Drawing.Size(28, 13)
        Me.LAB_L2.TabIndex = 7
        Me.LAB_L2.Text = "ft"
        '
        'LAB_L1
        '
        Me.LAB_L1.Location = New System.Drawing.Point(188, 4)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(28, 13)
        Me.LAB_L1.TabIndex = 6
        Me.LAB_L1.Text = "ft"
        '
        'TXT_B
        '
        Me.TXT_B.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_B.Id = "3d554798-dd71-4dcc-ade6-e503a82d5d92"
        Me.TXT_B.Location = New System.Drawing.Point(127, 49)
        Me.TXT_B.Name = "TXT_B"
        Me.TXT_B.Size = New System.Drawing.Size(56, 21)
        Me.TXT_B.TabIndex = 5
        Me.TXT_B.TextEditorWidth = 50
        '
        'TXT_Hwall
        '
        Me.TXT_Hwall.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Hwall.Id = "36cecf04-39cb-40d5-abaf-c21f3d90aa5c"
        Me.TXT_Hwall.Location = New System.Drawing.Point(127, 25)
        Me.TXT_Hwall.Name = "TXT_Hwall"
        Me.TXT_Hwall.Size = New System.Drawing.Size(56, 21)
        Me.TXT_Hwall.TabIndex = 4
        Me.TXT_Hwall.TextEditorWidth = 50
        '
        'TXT_D
        '
        Me.TXT_D.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_D.Id = "96f82132-4cfb-471e-a804-280e49b00941"
        Me.TXT_D.Location = New System.Drawing.Point(127, 0)
        Me.TXT_D.Name = "TXT_D"
        Me.TXT_D.Size = New System.Drawing.Size(56, 21)
        Me.TXT_D.TabIndex = 3
        Me.TXT_D.TextEditorWidth = 50
        '
        'Label42
        '
        Me.Label42.Location = New System.Drawing.Point(28, 56)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(94, 13)
        Me.Label42.TabIndex = 2
        Me.Label42.Text = "Excavation Width B"
        '
        'Label41
        '
        Me.Label41.Location = New System.Drawing.Point(30, 29)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(92, 13)
        Me.Label41.TabIndex = 1
        Me.Label41.Text = "Wall Height H"
        Me.Label41.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label40
        '
        Me.Label40.Location = New System.Drawing.Point(1, 4)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(121, 13)
        Me.Label40.TabIndex = 0
        Me.Label40.Text = "Final Excavation Depth D"
        '
        'PAN_QUAY
        '
        Me.PAN_QUAY.Controls.Add(Me.Label92)
        Me.PAN_QUAY.Controls.Add(Me.LAB_L66)
        Me.PAN_QUAY.Controls.Add(Me.TXT_TIDAL)
        Me.PAN_QUAY.Controls.Add(Me.Label82)
        Me.PAN_QUAY.Controls.Add(Me.LAB_L65)
        Me.PAN_QUAY.Controls.Add(Me.TXT_BASE_GROUND_EL)
        Me.PAN_QUAY.Controls.Add(Me.Label75)
        Me.PAN_QUAY.Controls.Add(Me.TXT_m4)
        Me.PAN_QUAY.Controls.Add(Me.Label79)
        Me.PAN_QUAY.Controls.Add(Me.TXT_m3)
        Me.PAN_QUAY.Controls.Add(Me.Label80)
        Me.PAN_QUAY.Controls.Add(Me.TXT_m2)
        Me.PAN_QUAY.Controls.Add(Me.Label81)
        Me.PAN_QUAY.Controls.Add(Me.TXT_m1)
        Me.PAN_QUAY.Controls.Add(Me.Label78)
        Me.PAN_QUAY.Controls.Add(Me.LAB_L64)
        Me.PAN_QUAY.Controls.Add(Me.TXT_L4)
        Me.PAN_QUAY.Controls.Add(Me.Label77)
        Me.PAN_QUAY.Controls.Add(Me.LAB_L62)
        Me.PAN_QUAY.Controls.Add(Me.TXT_L3)
        Me.PAN_QUAY.Controls.Add(Me.Label76)
        Me.PAN_QUAY.Controls.Add(Me.LAB_L61)
        Me.PAN_QUAY.Controls.Add(Me.TXT_L2)
        Me.PAN_QUAY.Controls.Add(Me.Label74)
        Me.PAN_QUAY.Controls.Add(Me.LAB_L63)
        Me.PAN_QUAY.Controls.Add(Me.TXT_L1)
        Me.PAN_QUAY.Controls.Add(Me.Label72)
        Me.PAN_QUAY.Controls.Add(Me.LAB_L60)
        Me.PAN_QUAY.Controls.Add(Me.TXT_h1)
        Me.PAN_QUAY.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_QUAY.Location = New System.Drawing.Point(0, 0)
        Me.PAN_QUAY.Name = "PAN_QUAY"
        Me.PAN_QUAY.Size = New System.Drawing.Size(221, 180)
        Me.PAN_QUAY.TabIndex = 30
        Me.PAN_QUAY.Visible = False
        '
        'Label92
        '
        Me.Label92.Location = New System.Drawing.Point(6, 148)
        Me.Label92.Name = "Label92"
        Me.Label92.Size = New System.Drawing.Size(122, 21)
        Me.Label92.TabIndex = 52
        Me.Label92.Text = "Tidal lag water difference"
        Me.Label92.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L66
        '
        Me.LAB_L66.Location = New System.Drawing.Point(176, 152)
        Me.LAB_L66.Name = "LAB_L66"
        Me.LAB_L66.Size = New System.Drawing.Size(28, 13)
        Me.LAB_L66.TabIndex = 51
        Me.LAB_L66.Text = "ft"
        '
        'TXT_TIDAL
        '
        Me.TXT_TIDAL.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_TIDAL.Id = "0200e1e3-17dd-4b56-8f38-ec34a265c0cd"
        Me.TXT_TIDAL.Location = New System.Drawing.Point(129, 148)
        Me.TXT_TIDAL.Name = "TXT_TIDAL"
        Me.TXT_TIDAL.Size = New System.Drawing.Size(45, 21)
        Me.TXT_TIDAL.TabIndex = 50
        Me.TXT_TIDAL.Text = "0"
        Me.TXT_TIDAL.TextEditorWidth = 39
        '
        'Label82
        '
        Me.Label82.Location = New System.Drawing.Point(6, 120)
        Me.Label82.Name = "Label82"
        Me.Label82.Size = New System.Drawing.Size(122, 21)
        Me.Label82.TabIndex = 49
        Me.Label82.Text = "Base ground El."
        Me.Label82.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L65
        '
        Me.LAB_L65.Location = New System.Drawing.Point(176, 124)
        Me.LAB_L65.Name = "LAB_L65"
        Me.LAB_L65.Size = New System.Drawing.Size(28, 13)
        Me.LAB_L65.TabIndex = 48
        Me.LAB_L65.Text = "ft"
        '
        'TXT_BASE_GROUND_EL
        '
        Me.TXT_BASE_GROUND_EL.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_BASE_GROUND_EL.Id = "6ff6eebf-4295-411e-aa19-179b971bd381"
        Me.TXT_BASE_GROUND_EL.Location = New System.Drawing.Point(129, 120)
        Me.TXT_BASE_GROUND_EL.Name = "TXT_BASE_GROUND_EL"
        Me.TXT_BASE_GROUND_EL.Size = New System.Drawing.Size(45, 21)
        Me.TXT_BASE_GROUND_EL.TabIndex = 47
        Me.TXT_BASE_GROUND_EL.TextEditorWidth = 39
        '
        'Label75
        '
        Me.Label75.Location = New System.Drawing.Point(105, 74)
        Me.Label75.Name = "Label75"
        Me.Label75.Size = New System.Drawing.Size(23, 16)
        Me.Label75.TabIndex = 46
        Me.Label75.Text = "m4"
        Me.Label75.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_m4
        '
        Me.TXT_m4.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_m4.Id = "25d6d7a7-f0ab-46ae-b5cd-ec820dc2c319"
        Me.TXT_m4.Location = New System.Drawing.Point(129, 71)
        Me.TXT_m4.Name = "TXT_m4"
        Me.TXT_m4.Size = New System.Drawing.Size(45, 21)
        Me.TXT_m4.TabIndex = 45
        Me.TXT_m4.Text = "1.5"
        Me.TXT_m4.TextEditorWidth = 39
        '
        'Label79
        '
        Me.Label79.Location = New System.Drawing.Point(105, 50)
        Me.Label79.Name = "Label79"
        Me.Label79.Size = New System.Drawing.Size(23, 16)
        Me.Label79.TabIndex = 44
        Me.Label79.Text = "m3"
        Me.Label79.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_m3
        '
        Me.TXT_m3.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_m3.Id = "a930216d-bd1b-4da1-ad7e-11a1aac48b29"
        Me.TXT_m3.Location = New System.Drawing.Point(129, 47)
        Me.TXT_m3.Name = "TXT_m3"
        Me.TXT_m3.Size = New System.Drawing.Size(45, 21)
        Me.TXT_m3.TabIndex = 43
        Me.TXT_m3.Text = "1.5"
        Me.TXT_m3.TextEditorWidth = 39
        '
        'Label80
        '
        Me.Label80.Location = New System.Drawing.Point(105, 26)
        Me.Label80.Name = "Label80"
        Me.Label80.Size = New System.Drawing.Size(23, 16)
        Me.Label80.TabIndex = 42
        Me.Label80.Text = "m2"
        Me.Label80.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_m2
        '
        Me.TXT_m2.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_m2.Id = "2d64f487-e673-4f2e-8033-de8b06ecbe1b"
        Me.TXT_m2.Location = New System.Drawing.Point(129, 23)
        Me.TXT_m2.Name = "TXT_m2"
        Me.TXT_m2.Size = New System.Drawing.Size(45, 21)
        Me.TXT_m2.TabIndex = 41
        Me.TXT_m2.Text = "1.5"
        Me.TXT_m2.TextEditorWidth = 39
        '
        'Label81
        '
        Me.Label81.Location = New System.Drawing.Point(105, 3)
        Me.Label81.Name = "Label81"
        Me.Label81.Size = New System.Drawing.Size(23, 16)
        Me.Label81.TabIndex = 40
        Me.Label81.Text = "m1"
        Me.Label81.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_m1
        '
        Me.TXT_m1.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_m1.Id = "bfbf0a44-1e48-4f24-b83d-8cbeef783a5d"
        Me.TXT_m1.Location = New System.Drawing.Point(129, 0)
        Me.TXT_m1.Name = "TXT_m1"
        Me.TXT_m1.Size = New System.Drawing.Size(45, 21)
        Me.TXT_m1.TabIndex = 39
        Me.TXT_m1.Text = "1.5"
        Me.TXT_m1.TextEditorWidth = 39
        '
        'Label78
        '
        Me.Label78.Location = New System.Drawing.Point(6, 74)
        Me.Label78.Name = "Label78"
        Me.Label78.Size = New System.Drawing.Size(23, 16)
        Me.Label78.TabIndex = 38
        Me.Label78.Text = "L4"
        Me.Label78.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L64
        '
        Me.LAB_L64.Location = New System.Drawing.Point(77, 75)
        Me.LAB_L64.Name = "LAB_L64"
        Me.LAB_L64.Size = New System.Drawing.Size(28, 13)
        Me.LAB_L64.TabIndex = 37
        Me.LAB_L64.Text = "ft"
        '
        'TXT_L4
        '
        Me.TXT_L4.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_L4.Id = "d4665900-19d7-46aa-a667-6f005e25da46"
        Me.TXT_L4.Location = New System.Drawing.Point(30, 71)
        Me.TXT_L4.Name = "TXT_L4"
        Me.TXT_L4.Size = New System.Drawing.Size(45, 21)
        Me.TXT_L4.TabIndex = 36
        Me.TXT_L4.TextEditorWidth = 39
        '
        'Label77
        '
        Me.Label77.Location = New System.Drawing.Point(6, 50)
        Me.Label77.Name = "Label77"
        Me.Label77.Size = New System.Drawing.Size(23, 16)
        Me.Label77.TabIndex = 35
        Me.Label77.Text = "L3"
        Me.Label77.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L62
        '
        Me.LAB_L62.Location = New System.Drawing.Point(77, 51)
        Me.LAB_L62.Name = "LAB_L62"
        Me.LAB_L62.Size = New System.Drawing.Size(28, 13)
        Me.LAB_L62.TabIndex = 34
        Me.LAB_L62.Text = "ft"
        '
        'TXT_L3
        '
        Me.TXT_L3.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_L3.Id = "4c3eeabc-852b-4781-8328-70b3b533ddfd"
        Me.TXT_L3.Location = New System.Drawing.Point(30, 47)
        Me.TXT_L3.Name = "TXT_L3"
        Me.TXT_L3.Size = New System.Drawing.Size(45, 21)
        Me.TXT_L3.TabIndex = 33
        Me.TXT_L3.TextEditorWidth = 39
        '
        'Label76
        '
        Me.Label76.Location = New System.Drawing.Point(6, 26)
        Me.Label76.Name = "Label76"
        Me.Label76.Size = New System.Drawing.Size(23, 16)
        Me.Label76.TabIndex = 32
        Me.Label76.Text = "L2"
        Me.Label76.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L61
        '
        Me.LAB_L61.Location = New System.Drawing.Point(77, 27)
        Me.LAB_L61.Name = "LAB_L61"
        Me.LAB_L61.Size = New System.Drawing.Size(28, 13)
        Me.LAB_L61.TabIndex = 31
        Me.LAB_L61.Text = "ft"
        '
        'TXT_L2
        '
        Me.TXT_L2.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_L2.Id = "bea5ff8c-0fa5-48d5-913b-b780c9d651c8"
        Me.TXT_L2.Location = New System.Drawing.Point(30, 23)
        Me.TXT_L2.Name = "TXT_L2"
        Me.TXT_L2.Size = New System.Drawing.Size(45, 21)
        Me.TXT_L2.TabIndex = 30
        Me.TXT_L2.TextEditorWidth = 39
        '
        'Label74
        '
        Me.Label74.Location = New System.Drawing.Point(6, 3)
        Me.Label74.Name = "Label74"
        Me.Label74.Size = New System.Drawing.Size(23, 16)
        Me.Label74.TabIndex = 29
        Me.Label74.Text = "L1"
        Me.Label74.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L63
        '
        Me.LAB_L63.Location = New System.Drawing.Point(77, 4)
        Me.LAB_L63.Name = "LAB_L63"
        Me.LAB_L63.Size = New System.Drawing.Size(28, 13)
        Me.LAB_L63.TabIndex = 28
        Me.LAB_L63.Text = "ft"
        '
        'TXT_L1
        '
        Me.TXT_L1.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_L1.Id = "3e59993b-f69a-4c52-8ef5-35b494676423"
        Me.TXT_L1.Location = New System.Drawing.Point(30, 0)
        Me.TXT_L1.Name = "TXT_L1"
        Me.TXT_L1.Size = New System.Drawing.Size(45, 21)
        Me.TXT_L1.TabIndex = 27
        Me.TXT_L1.TextEditorWidth = 39
        '
        'Label72
        '
        Me.Label72.Location = New System.Drawing.Point(89, 95)
        Me.Label72.Name = "Label72"
        Me.Label72.Size = New System.Drawing.Size(39, 21)
        Me.Label72.TabIndex = 26
        Me.Label72.Text = "h1"
        Me.Label72.TextAlignment = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L60
        '
        Me.LAB_L60.Location = New System.Drawing.Point(176, 99)
        Me.LAB_L60.Name = "LAB_L60"
        Me.LAB_L60.Size = New System.Drawing.Size(28, 13)
        Me.LAB_L60.TabIndex = 25
        Me.LAB_L60.Text = "ft"
        '
        'TXT_h1
        '
        Me.TXT_h1.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_h1.Id = "7d583c91-c26d-4d3a-b6d4-d9d1d7ac4e27"
        Me.TXT_h1.Location = New System.Drawing.Point(129, 95)
        Me.TXT_h1.Name = "TXT_h1"
        Me.TXT_h1.Size = New System.Drawing.Size(45, 21)
        Me.TXT_h1.TabIndex = 24
        Me.TXT_h1.Text = "1"
        Me.TXT_h1.TextEditorWidth = 39
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.GRB_StrutOpt)
        Me.Panel8.Controls.Add(Me.GRB_2)
        Me.Panel8.Location = New System.Drawing.Point(226, 504)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(679, 87)
        Me.Panel8.TabIndex = 31
        '
        'GRB_StrutOpt
        '
        Me.GRB_StrutOpt.Controls.Add(Me.CBX_StrutType)
        Me.GRB_StrutOpt.Controls.Add(Me.PAN_HYD_WALERS)
        Me.GRB_StrutOpt.Controls.Add(Me.GRB_Temperature)
        Me.GRB_StrutOpt.Location = New System.Drawing.Point(4, 3)
        Me.GRB_StrutOpt.Name = "GRB_StrutOpt"
        Me.GRB_StrutOpt.Size = New System.Drawing.Size(649, 75)
        Me.GRB_StrutOpt.TabIndex = 22
        Me.GRB_StrutOpt.TabStop = False
        Me.GRB_StrutOpt.Text = "Advanced strut and raker options"
        Me.GRB_StrutOpt.Visible = False
        '
        'CBX_StrutType
        '
        Me.CBX_StrutType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_StrutType.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CBX_StrutType.Items.AddRange(New Object() {"General strut section", "Hydraulic or mechanical strut", "Timber strut section "})
        Me.CBX_StrutType.Location = New System.Drawing.Point(7, 16)
        Me.CBX_StrutType.Name = "CBX_StrutType"
        Me.CBX_StrutType.Size = New System.Drawing.Size(188, 21)
        Me.CBX_StrutType.TabIndex = 34
        '
        'PAN_HYD_WALERS
        '
        Me.PAN_HYD_WALERS.Controls.Add(Me.BTN_EditHYDwale)
        Me.PAN_HYD_WALERS.Controls.Add(Me.CHK_useHYDwalers)
        Me.PAN_HYD_WALERS.Location = New System.Drawing.Point(6, 40)
        Me.PAN_HYD_WALERS.Name = "PAN_HYD_WALERS"
        Me.PAN_HYD_WALERS.Size = New System.Drawing.Size(189, 29)
        Me.PAN_HYD_WALERS.TabIndex = 33
        Me.PAN_HYD_WALERS.Visible = False
        '
        'BTN_EditHYDwale
        '
        Me.BTN_EditHYDwale.Id = "b4a5a18f-3b04-48b3-946e-5d3d5615f141"
        Me.BTN_EditHYDwale.Location = New System.Drawing.Point(133, 4)
        Me.BTN_EditHYDwale.Name = "BTN_EditHYDwale"
        Me.BTN_EditHYDwale.Size = New System.Drawing.Size(50, 23)
        Me.BTN_EditHYDwale.TabIndex = 34
        Me.BTN_EditHYDwale.Text = "Edit"
        '
        'CHK_useHYDwalers
        '
        Me.CHK_useHYDwalers.Id = "50769d26-f478-4cc8-a5f7-4b1531963d63"
        Me.CHK_useHYDwalers.Location = New System.Drawing.Point(5, 5)
        Me.CHK_useHYDwalers.Name = "CHK_useHYDwalers"
        Me.CHK_useHYDwalers.Size = New System.Drawing.Size(128, 21)
        Me.CHK_useHYDwalers.TabIndex = 33
        Me.CHK_useHYDwalers.Text = "Use hydraulic walers"
        Me.CHK_useHYDwalers.WordWrap = True
        '
        'GRB_Temperature
        '
        Me.GRB_Temperature.Controls.Add(Me.LabelTempFactor)
        Me.GRB_Temperature.Controls.Add(Me.TXT_BetaTemp)
        Me.GRB_Temperature.Controls.Add(Me.LAB_TEMP)
        Me.GRB_Temperature.Controls.Add(Me.Label64)
        Me.GRB_Temperature.Controls.Add(Me.TXT_Temperature)
        Me.GRB_Temperature.Controls.Add(Me.Label65)
        Me.GRB_Temperature.Dock = System.Windows.Forms.DockStyle.Right
        Me.GRB_Temperature.Location = New System.Drawing.Point(329, 16)
        Me.GRB_Temperature.Name = "GRB_Temperature"
        Me.GRB_Temperature.Size = New System.Drawing.Size(317, 56)
        Me.GRB_Temperature.TabIndex = 32
        Me.GRB_Temperature.TabStop = False
        Me.GRB_Temperature.Text = "Temperature design"
        '
        'LabelTempFactor
        '
        Me.LabelTempFactor.Location = New System.Drawing.Point(4, 39)
        Me.LabelTempFactor.Name = "LabelTempFactor"
        Me.LabelTempFactor.Size = New System.Drawing.Size(209, 17)
        Me.LabelTempFactor.TabIndex = 35
        Me.LabelTempFactor.Text = "Temperature load correction factor"
        Me.LabelTempFactor.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_BetaTemp
        '
        Me.TXT_BetaTemp.Location = New System.Drawing.Point(217, 36)
        Me.TXT_BetaTemp.Name = "TXT_BetaTemp"
        Me.TXT_BetaTemp.Size = New System.Drawing.Size(54, 20)
        Me.TXT_BetaTemp.TabIndex = 34
        Me.TXT_BetaTemp.Text = "0.7"
        '
        'LAB_TEMP
        '
        Me.LAB_TEMP.Location = New System.Drawing.Point(280, 16)
        Me.LAB_TEMP.Name = "LAB_TEMP"
        Me.LAB_TEMP.Size = New System.Drawing.Size(32, 16)
        Me.LAB_TEMP.TabIndex = 32
        Me.LAB_TEMP.Text = "F"
        Me.LAB_TEMP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label64
        '
        Me.Label64.Location = New System.Drawing.Point(4, 15)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(209, 17)
        Me.Label64.TabIndex = 30
        Me.Label64.Text = "Change in Temperature"
        Me.Label64.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Temperature
        '
        Me.TXT_Temperature.Location = New System.Drawing.Point(217, 16)
        Me.TXT_Temperature.Name = "TXT_Temperature"
        Me.TXT_Temperature.Size = New System.Drawing.Size(54, 20)
        Me.TXT_Temperature.TabIndex = 29
        Me.TXT_Temperature.Text = "0"
        '
        'Label65
        '
        Me.Label65.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label65.Location = New System.Drawing.Point(273, 10)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(32, 16)
        Me.Label65.TabIndex = 33
        Me.Label65.Text = "0"
        Me.Label65.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GRB_2
        '
        Me.GRB_2.Controls.Add(Me.PAN_Tiebacks)
        Me.GRB_2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_2.Location = New System.Drawing.Point(13, 75)
        Me.GRB_2.Name = "GRB_2"
        Me.GRB_2.Size = New System.Drawing.Size(640, 61)
        Me.GRB_2.TabIndex = 21
        Me.GRB_2.TabStop = False
        Me.GRB_2.Text = "C. Advanced tieback options"
        '
        'PAN_Tiebacks
        '
        Me.PAN_Tiebacks.Controls.Add(Me.Label55)
        Me.PAN_Tiebacks.Controls.Add(Me.CHK_TB_EST)
        Me.PAN_Tiebacks.Controls.Add(Me.CHK_TBModelAsWires)
        Me.PAN_Tiebacks.Controls.Add(Me.Label32)
        Me.PAN_Tiebacks.Controls.Add(Me.TXT_TBprestress)
        Me.PAN_Tiebacks.Controls.Add(Me.Label33)
        Me.PAN_Tiebacks.Controls.Add(Me.CHK_IncludePrestressTiebacks)
        Me.PAN_Tiebacks.Controls.Add(Me.Label36)
        Me.PAN_Tiebacks.Controls.Add(Me.TXT_TBdesign)
        Me.PAN_Tiebacks.Controls.Add(Me.Label35)
        Me.PAN_Tiebacks.Location = New System.Drawing.Point(6, 5)
        Me.PAN_Tiebacks.Name = "PAN_Tiebacks"
        Me.PAN_Tiebacks.Size = New System.Drawing.Size(589, 50)
        Me.PAN_Tiebacks.TabIndex = 35
        '
        'Label55
        '
        Me.Label55.Location = New System.Drawing.Point(399, 5)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(46, 13)
        Me.Label55.TabIndex = 35
        Me.Label55.Text = "Pult="
        Me.Label55.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_TB_EST
        '
        Me.CHK_TB_EST.Checked = True
        Me.CHK_TB_EST.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_TB_EST.Id = "135b24aa-1f26-4dc0-81ba-7bc05be6846f"
        Me.CHK_TB_EST.Location = New System.Drawing.Point(4, 5)
        Me.CHK_TB_EST.Name = "CHK_TB_EST"
        Me.CHK_TB_EST.Size = New System.Drawing.Size(300, 20)
        Me.CHK_TB_EST.TabIndex = 30
        Me.CHK_TB_EST.Text = "Estimate structural properties for tiebacks"
        Me.CHK_TB_EST.WordWrap = True
        '
        'CHK_TBModelAsWires
        '
        Me.CHK_TBModelAsWires.Checked = True
        Me.CHK_TBModelAsWires.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_TBModelAsWires.Id = "1ece76a3-caad-4301-9cc9-4ed834544e63"
        Me.CHK_TBModelAsWires.Location = New System.Drawing.Point(4, 60)
        Me.CHK_TBModelAsWires.Name = "CHK_TBModelAsWires"
        Me.CHK_TBModelAsWires.Size = New System.Drawing.Size(254, 22)
        Me.CHK_TBModelAsWires.TabIndex = 34
        Me.CHK_TBModelAsWires.Text = "Model tiebacks as Wires (No Yielding)"
        Me.CHK_TBModelAsWires.Visible = False
        Me.CHK_TBModelAsWires.WordWrap = True
        '
        'Label32
        '
        Me.Label32.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label32.Location = New System.Drawing.Point(502, 4)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(16, 13)
        Me.Label32.TabIndex = 8
        Me.Label32.Text = "g"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_TBprestress
        '
        Me.TXT_TBprestress.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_TBprestress.Id = "f08fe114-15a5-4718-ab4a-76a0ab515fda"
        Me.TXT_TBprestress.Location = New System.Drawing.Point(449, 27)
        Me.TXT_TBprestress.Name = "TXT_TBprestress"
        Me.TXT_TBprestress.Size = New System.Drawing.Size(51, 21)
        Me.TXT_TBprestress.TabIndex = 33
        Me.TXT_TBprestress.Text = "0.18"
        Me.TXT_TBprestress.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TXT_TBprestress.TextEditorWidth = 45
        '
        'Label33
        '
        Me.Label33.Location = New System.Drawing.Point(515, 4)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(48, 13)
        Me.Label33.TabIndex = 21
        Me.Label33.Text = "x h x s"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CHK_IncludePrestressTiebacks
        '
        Me.CHK_IncludePrestressTiebacks.Checked = True
        Me.CHK_IncludePrestressTiebacks.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_IncludePrestressTiebacks.Id = "1cbf8287-8cbb-4421-ace2-4cbd3a6cf74b"
        Me.CHK_IncludePrestressTiebacks.Location = New System.Drawing.Point(4, 25)
        Me.CHK_IncludePrestressTiebacks.Name = "CHK_IncludePrestressTiebacks"
        Me.CHK_IncludePrestressTiebacks.Size = New System.Drawing.Size(395, 23)
        Me.CHK_IncludePrestressTiebacks.TabIndex = 32
        Me.CHK_IncludePrestressTiebacks.Text = "Include prestress force for tiebacks (with beam-on-elastic foundations solution)." &
    ""
        Me.CHK_IncludePrestressTiebacks.WordWrap = True
        '
        'Label36
        '
        Me.Label36.Font = New System.Drawing.Font("Symbol", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.Label36.Location = New System.Drawing.Point(502, 31)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(16, 13)
        Me.Label36.TabIndex = 23
        Me.Label36.Text = "g"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_TBdesign
        '
        Me.TXT_TBdesign.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_TBdesign.Id = "009469ab-ceb0-41b3-a8ef-27d128e7ef94"
        Me.TXT_TBdesign.Location = New System.Drawing.Point(449, 0)
        Me.TXT_TBdesign.Name = "TXT_TBdesign"
        Me.TXT_TBdesign.Size = New System.Drawing.Size(51, 21)
        Me.TXT_TBdesign.TabIndex = 31
        Me.TXT_TBdesign.Text = "0.40"
        Me.TXT_TBdesign.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TXT_TBdesign.TextEditorWidth = 45
        '
        'Label35
        '
        Me.Label35.Location = New System.Drawing.Point(515, 31)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(46, 13)
        Me.Label35.TabIndex = 24
        Me.Label35.Text = "x h x s"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPageSoils
        '
        Me.TabPageSoils.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPageSoils.Controls.Add(Me.PAN_QUAY_SOILS)
        Me.TabPageSoils.Controls.Add(Me.Label67)
        Me.TabPageSoils.Controls.Add(Me.CHK_DefineSoilsFromText)
        Me.TabPageSoils.Controls.Add(Me.Label44)
        Me.TabPageSoils.Controls.Add(Me.CBX_Borings)
        Me.TabPageSoils.Controls.Add(Me.Panel7)
        Me.TabPageSoils.Controls.Add(Me.Label60)
        Me.TabPageSoils.Controls.Add(Me.Label61)
        Me.TabPageSoils.Controls.Add(Me.Label62)
        Me.TabPageSoils.Controls.Add(Me.BTN_BORINGS)
        Me.TabPageSoils.Controls.Add(Me.Label63)
        Me.TabPageSoils.Controls.Add(Me.BTN_EDIT_SOIL_TYPES)
        Me.TabPageSoils.Location = New System.Drawing.Point(4, 22)
        Me.TabPageSoils.Name = "TabPageSoils"
        Me.TabPageSoils.Size = New System.Drawing.Size(1121, 651)
        Me.TabPageSoils.TabIndex = 7
        Me.TabPageSoils.Text = "Soil layers"
        '
        'PAN_QUAY_SOILS
        '
        Me.PAN_QUAY_SOILS.Controls.Add(Me.Panel11_DES)
        Me.PAN_QUAY_SOILS.Controls.Add(Me.BTN_QUAY_SELECT_ADD_TYP)
        Me.PAN_QUAY_SOILS.Controls.Add(Me.Label88)
        Me.PAN_QUAY_SOILS.Controls.Add(Me.Label87)
        Me.PAN_QUAY_SOILS.Controls.Add(Me.Label86)
        Me.PAN_QUAY_SOILS.Controls.Add(Me.Label85)
        Me.PAN_QUAY_SOILS.Controls.Add(Me.CBX_NATURAL_SOIL)
        Me.PAN_QUAY_SOILS.Controls.Add(Me.CBX_BASE_SOIL)
        Me.PAN_QUAY_SOILS.Controls.Add(Me.CBX_RELIEF_SOIL)
        Me.PAN_QUAY_SOILS.Controls.Add(Me.CBX_FILL)
        Me.PAN_QUAY_SOILS.Controls.Add(Me.Label84)
        Me.PAN_QUAY_SOILS.Controls.Add(Me.Label83)
        Me.PAN_QUAY_SOILS.Location = New System.Drawing.Point(10, 435)
        Me.PAN_QUAY_SOILS.Name = "PAN_QUAY_SOILS"
        Me.PAN_QUAY_SOILS.Size = New System.Drawing.Size(806, 129)
        Me.PAN_QUAY_SOILS.TabIndex = 24
        Me.PAN_QUAY_SOILS.Visible = False
        '
        'Panel11_DES
        '
        Me.Panel11_DES.BackgroundImage = CType(resources.GetObject("Panel11_DES.BackgroundImage"), System.Drawing.Image)
        Me.Panel11_DES.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Panel11_DES.Location = New System.Drawing.Point(639, 5)
        Me.Panel11_DES.Name = "Panel11_DES"
        Me.Panel11_DES.Size = New System.Drawing.Size(164, 116)
        Me.Panel11_DES.TabIndex = 21
        '
        'BTN_QUAY_SELECT_ADD_TYP
        '
        Me.BTN_QUAY_SELECT_ADD_TYP.Id = "9623fda8-57da-4a5f-bda6-72050b1750cc"
        Me.BTN_QUAY_SELECT_ADD_TYP.Location = New System.Drawing.Point(503, 47)
        Me.BTN_QUAY_SELECT_ADD_TYP.Name = "BTN_QUAY_SELECT_ADD_TYP"
        Me.BTN_QUAY_SELECT_ADD_TYP.Size = New System.Drawing.Size(119, 48)
        Me.BTN_QUAY_SELECT_ADD_TYP.TabIndex = 20
        Me.BTN_QUAY_SELECT_ADD_TYP.Text = "Select add typical soil types for relief prism and base."
        Me.BTN_QUAY_SELECT_ADD_TYP.WordWrap = True
        '
        'Label88
        '
        Me.Label88.Location = New System.Drawing.Point(106, 104)
        Me.Label88.Name = "Label88"
        Me.Label88.Size = New System.Drawing.Size(205, 14)
        Me.Label88.TabIndex = 19
        Me.Label88.Text = "Natural soil type below embankment"
        Me.Label88.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label87
        '
        Me.Label87.Location = New System.Drawing.Point(106, 77)
        Me.Label87.Name = "Label87"
        Me.Label87.Size = New System.Drawing.Size(205, 14)
        Me.Label87.TabIndex = 18
        Me.Label87.Text = "Soil type for embankment and base"
        Me.Label87.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label86
        '
        Me.Label86.Location = New System.Drawing.Point(142, 50)
        Me.Label86.Name = "Label86"
        Me.Label86.Size = New System.Drawing.Size(169, 14)
        Me.Label86.TabIndex = 17
        Me.Label86.Text = "Relief prism soil type"
        Me.Label86.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label85
        '
        Me.Label85.Location = New System.Drawing.Point(142, 23)
        Me.Label85.Name = "Label85"
        Me.Label85.Size = New System.Drawing.Size(169, 14)
        Me.Label85.TabIndex = 16
        Me.Label85.Text = "Fill soil type"
        Me.Label85.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_NATURAL_SOIL
        '
        Me.CBX_NATURAL_SOIL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_NATURAL_SOIL.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CBX_NATURAL_SOIL.Location = New System.Drawing.Point(314, 101)
        Me.CBX_NATURAL_SOIL.Name = "CBX_NATURAL_SOIL"
        Me.CBX_NATURAL_SOIL.Size = New System.Drawing.Size(186, 21)
        Me.CBX_NATURAL_SOIL.TabIndex = 14
        '
        'CBX_BASE_SOIL
        '
        Me.CBX_BASE_SOIL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_BASE_SOIL.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CBX_BASE_SOIL.Location = New System.Drawing.Point(314, 74)
        Me.CBX_BASE_SOIL.Name = "CBX_BASE_SOIL"
        Me.CBX_BASE_SOIL.Size = New System.Drawing.Size(186, 21)
        Me.CBX_BASE_SOIL.TabIndex = 5
        '
        'CBX_RELIEF_SOIL
        '
        Me.CBX_RELIEF_SOIL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_RELIEF_SOIL.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CBX_RELIEF_SOIL.Location = New System.Drawing.Point(314, 47)
        Me.CBX_RELIEF_SOIL.Name = "CBX_RELIEF_SOIL"
        Me.CBX_RELIEF_SOIL.Size = New System.Drawing.Size(186, 21)
        Me.CBX_RELIEF_SOIL.TabIndex = 13
        '
        'CBX_FILL
        '
        Me.CBX_FILL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_FILL.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.CBX_FILL.Location = New System.Drawing.Point(314, 20)
        Me.CBX_FILL.Name = "CBX_FILL"
        Me.CBX_FILL.Size = New System.Drawing.Size(186, 21)
        Me.CBX_FILL.TabIndex = 16
        '
        'Label84
        '
        Me.Label84.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label84.Location = New System.Drawing.Point(78, 0)
        Me.Label84.Name = "Label84"
        Me.Label84.Size = New System.Drawing.Size(230, 21)
        Me.Label84.TabIndex = 15
        Me.Label84.Text = "Assign layers for quay wall fill zones"
        '
        'Label83
        '
        Me.Label83.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label83.Location = New System.Drawing.Point(3, 0)
        Me.Label83.Name = "Label83"
        Me.Label83.Size = New System.Drawing.Size(69, 55)
        Me.Label83.TabIndex = 6
        Me.Label83.Text = "4."
        Me.Label83.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label67
        '
        Me.Label67.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label67.Location = New System.Drawing.Point(341, 58)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(475, 59)
        Me.Label67.TabIndex = 23
        Me.Label67.Text = "Note: For estimation only, you can describe your soil stratigraphy with simple lan" &
    "guage. DeepEX will estimate all properties! Not a substitute for a thorough geot" &
    "echnical investigation1"
        '
        'CHK_DefineSoilsFromText
        '
        Me.CHK_DefineSoilsFromText.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_DefineSoilsFromText.Location = New System.Drawing.Point(344, 34)
        Me.CHK_DefineSoilsFromText.Name = "CHK_DefineSoilsFromText"
        Me.CHK_DefineSoilsFromText.Size = New System.Drawing.Size(436, 21)
        Me.CHK_DefineSoilsFromText.TabIndex = 22
        Me.CHK_DefineSoilsFromText.Text = "Define soils from text description"
        Me.CHK_DefineSoilsFromText.UseVisualStyleBackColor = True
        '
        'Label44
        '
        Me.Label44.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(326, 177)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(230, 21)
        Me.Label44.TabIndex = 21
        Me.Label44.Text = "Assign soil profile (borehole)"
        '
        'CBX_Borings
        '
        Me.CBX_Borings.Editable = False
        Me.CBX_Borings.FormattingEnabled = False
        Me.CBX_Borings.Id = "8743ed53-2a01-4e56-8611-698d277e0fe3"
        Me.CBX_Borings.Location = New System.Drawing.Point(324, 209)
        Me.CBX_Borings.Name = "CBX_Borings"
        Me.CBX_Borings.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_Borings.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_Borings.Size = New System.Drawing.Size(232, 21)
        Me.CBX_Borings.TabIndex = 20
        Me.CBX_Borings.TextEditorWidth = 213
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.CHK_SPT_ESTIMATES)
        Me.Panel7.Controls.Add(Me.Label56)
        Me.Panel7.Controls.Add(Me.CBX_SPTS)
        Me.Panel7.Controls.Add(Me.Label57)
        Me.Panel7.Controls.Add(Me.Label58)
        Me.Panel7.Controls.Add(Me.BTN_SPT)
        Me.Panel7.Location = New System.Drawing.Point(15, 266)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(621, 159)
        Me.Panel7.TabIndex = 19
        '
        'CHK_SPT_ESTIMATES
        '
        Me.CHK_SPT_ESTIMATES.Checked = True
        Me.CHK_SPT_ESTIMATES.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_SPT_ESTIMATES.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_SPT_ESTIMATES.Location = New System.Drawing.Point(313, 65)
        Me.CHK_SPT_ESTIMATES.Name = "CHK_SPT_ESTIMATES"
        Me.CHK_SPT_ESTIMATES.Size = New System.Drawing.Size(295, 68)
        Me.CHK_SPT_ESTIMATES.TabIndex = 15
        Me.CHK_SPT_ESTIMATES.Text = "If an SPT record is assigned, then use SPT to estimate as many different paramete" &
    "rs along the pile depth."
        Me.CHK_SPT_ESTIMATES.UseVisualStyleBackColor = True
        '
        'Label56
        '
        Me.Label56.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label56.Location = New System.Drawing.Point(315, 8)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(230, 21)
        Me.Label56.TabIndex = 10
        Me.Label56.Text = "Assign an SPT record"
        '
        'CBX_SPTS
        '
        Me.CBX_SPTS.Editable = False
        Me.CBX_SPTS.FormattingEnabled = False
        Me.CBX_SPTS.Id = "49b20954-b100-4e83-ae8a-b1a975fb5c93"
        Me.CBX_SPTS.Location = New System.Drawing.Point(313, 43)
        Me.CBX_SPTS.Name = "CBX_SPTS"
        Me.CBX_SPTS.ScreenTip.Caption = "Used Boring (Soil Layers)"
        Me.CBX_SPTS.ScreenTip.Text = "Select or change the used boring (soil layers) for the current design section."
        Me.CBX_SPTS.Size = New System.Drawing.Size(232, 21)
        Me.CBX_SPTS.TabIndex = 9
        Me.CBX_SPTS.TextEditorWidth = 213
        '
        'Label57
        '
        Me.Label57.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label57.Location = New System.Drawing.Point(7, 75)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(298, 59)
        Me.Label57.TabIndex = 8
        Me.Label57.Text = "When using SPT's you  still need to define the unit weights of each soil type. Ef" &
    "fective cohesion for mixed soils cannot be estimated."
        '
        'Label58
        '
        Me.Label58.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label58.Location = New System.Drawing.Point(0, 5)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(69, 55)
        Me.Label58.TabIndex = 5
        Me.Label58.Text = "3."
        Me.Label58.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BTN_SPT
        '
        Me.BTN_SPT.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTN_SPT.Id = "2870ea9d-8749-42b2-a5cb-b859175cedbd"
        Me.BTN_SPT.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BTN_SPT.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SPT.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_SPT.Location = New System.Drawing.Point(75, 4)
        Me.BTN_SPT.Name = "BTN_SPT"
        Me.BTN_SPT.Size = New System.Drawing.Size(232, 60)
        Me.BTN_SPT.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_SPT.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_SPT.TabIndex = 4
        Me.BTN_SPT.Text = "Edit SPT records"
        Me.BTN_SPT.WordWrap = True
        '
        'Label60
        '
        Me.Label60.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label60.Location = New System.Drawing.Point(7, 128)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(526, 40)
        Me.Label60.TabIndex = 18
        Me.Label60.Text = "Please define an approximate soil layer stratigraphy (boring). A boring uses soil" &
    " types and top of layer elevations."
        '
        'Label61
        '
        Me.Label61.AutoSize = True
        Me.Label61.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label61.Location = New System.Drawing.Point(18, 14)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(515, 16)
        Me.Label61.TabIndex = 17
        Me.Label61.Text = "Please define your basic soil types. Soil types are used in borehole records (bor" &
    "ings)."
        '
        'Label62
        '
        Me.Label62.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label62.Location = New System.Drawing.Point(15, 175)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(69, 55)
        Me.Label62.TabIndex = 16
        Me.Label62.Text = "2."
        Me.Label62.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BTN_BORINGS
        '
        Me.BTN_BORINGS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTN_BORINGS.Id = "11f4a60a-7bbc-471b-a1e0-2b5035ee5c92"
        Me.BTN_BORINGS.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BTN_BORINGS.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_BORINGS.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_BORINGS.Location = New System.Drawing.Point(86, 174)
        Me.BTN_BORINGS.Name = "BTN_BORINGS"
        Me.BTN_BORINGS.Size = New System.Drawing.Size(232, 60)
        Me.BTN_BORINGS.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_BORINGS.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_BORINGS.TabIndex = 14
        Me.BTN_BORINGS.Text = "Edit borings"
        Me.BTN_BORINGS.WordWrap = True
        '
        'Label63
        '
        Me.Label63.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label63.Location = New System.Drawing.Point(15, 53)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(69, 55)
        Me.Label63.TabIndex = 5
        Me.Label63.Text = "1."
        Me.Label63.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BTN_EDIT_SOIL_TYPES
        '
        Me.BTN_EDIT_SOIL_TYPES.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTN_EDIT_SOIL_TYPES.Id = "48181e8b-646e-4672-b985-63264b732478"
        Me.BTN_EDIT_SOIL_TYPES.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BTN_EDIT_SOIL_TYPES.LargeImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_EDIT_SOIL_TYPES.LargeImages.Images"), System.Drawing.Image))})
        Me.BTN_EDIT_SOIL_TYPES.Location = New System.Drawing.Point(86, 48)
        Me.BTN_EDIT_SOIL_TYPES.Name = "BTN_EDIT_SOIL_TYPES"
        Me.BTN_EDIT_SOIL_TYPES.Size = New System.Drawing.Size(232, 60)
        Me.BTN_EDIT_SOIL_TYPES.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BTN_EDIT_SOIL_TYPES.SmallImages.Images"), System.Drawing.Image))})
        Me.BTN_EDIT_SOIL_TYPES.TabIndex = 13
        Me.BTN_EDIT_SOIL_TYPES.Text = "Edit soil types"
        Me.BTN_EDIT_SOIL_TYPES.WordWrap = True
        '
        'TabPage6
        '
        Me.TabPage6.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage6.Controls.Add(Me.TabControl1)
    End Sub

End Class
