<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_3DStruts
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.LST_Struts = New System.Windows.Forms.ListBox()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.DGR_ACT = New System.Windows.Forms.DataGridView()
        Me.COL_ACT = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Panel1 = New Elegant.Ui.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.GRB_SPLAYS = New System.Windows.Forms.GroupBox()
        Me.CHK_SPLAY_OffsetFromEnd = New Elegant.Ui.CheckBox()
        Me.TXT_SPLAY_OFFSET = New Elegant.Ui.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CBX_SPLAY_CONNECT = New System.Windows.Forms.ComboBox()
        Me.GRB_5 = New System.Windows.Forms.GroupBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TXT_Luser = New Elegant.Ui.TextBox()
        Me.LabelL = New System.Windows.Forms.Label()
        Me.CHK_UserL = New Elegant.Ui.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TXT_AngleXY = New Elegant.Ui.TextBox()
        Me.LabelAngleXY = New System.Windows.Forms.Label()
        Me.LabelDegrees1 = New System.Windows.Forms.Label()
        Me.TXT_AngleZ = New Elegant.Ui.TextBox()
        Me.CHK_IsRaker = New Elegant.Ui.CheckBox()
        Me.GRB_2 = New System.Windows.Forms.GroupBox()
        Me.BTN_EditEndPlate = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CBX_EndPlate = New System.Windows.Forms.ComboBox()
        Me.CBX_GNode2 = New Elegant.Ui.ComboBox()
        Me.RB_GenNode2 = New Elegant.Ui.RadioButton()
        Me.TXT_Coff2 = New Elegant.Ui.TextBox()
        Me.LabelOffsetAlongWaleEN = New System.Windows.Forms.Label()
        Me.CBX_WS2_N = New Elegant.Ui.ComboBox()
        Me.LabelSelectWaleNodeEN = New System.Windows.Forms.Label()
        Me.CBX_WS2 = New Elegant.Ui.ComboBox()
        Me.LabelSelectWaleSegmentEN = New System.Windows.Forms.Label()
        Me.RB_UseWale2 = New Elegant.Ui.RadioButton()
        Me.GRB_1 = New System.Windows.Forms.GroupBox()
        Me.BTN_EditStartPlate = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CBX_StartPlate = New System.Windows.Forms.ComboBox()
        Me.CBX_GNode1 = New Elegant.Ui.ComboBox()
        Me.RB_GenNode1 = New Elegant.Ui.RadioButton()
        Me.TXT_Coff1 = New Elegant.Ui.TextBox()
        Me.LabelOffsetAlongWale = New System.Windows.Forms.Label()
        Me.CBX_WS1_N = New Elegant.Ui.ComboBox()
        Me.LabelSelectWaleNode = New System.Windows.Forms.Label()
        Me.CBX_WS1 = New Elegant.Ui.ComboBox()
        Me.LabelSelectWaleSegment = New System.Windows.Forms.Label()
        Me.RB_UseWale1 = New Elegant.Ui.RadioButton()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.CBX_GENERALTYPE = New System.Windows.Forms.ComboBox()
        Me.GBR_0 = New System.Windows.Forms.GroupBox()
        Me.CBX_StrutType = New System.Windows.Forms.ComboBox()
        Me.BTN_EDIT_HYD = New System.Windows.Forms.Button()
        Me.BTN_EditSection = New Elegant.Ui.Button()
        Me.CBX_SEC = New Elegant.Ui.ComboBox()
        Me.LabelSelectStrutSection = New System.Windows.Forms.Label()
        Me.TXT_Name = New Elegant.Ui.TextBox()
        Me.LabelName = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BTN_EDIT_PTS = New Elegant.Ui.Button()
        Me.GRB_Mult = New System.Windows.Forms.GroupBox()
        Me.TXT_S = New Elegant.Ui.TextBox()
        Me.LabelSpacing = New System.Windows.Forms.Label()
        Me.CHK_GenMult = New Elegant.Ui.CheckBox()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.BTNdelete = New Elegant.Ui.Button()
        Me.BTNNew = New Elegant.Ui.Button()
        Me.GRB_Act = New System.Windows.Forms.GroupBox()
        Me.CHK_userAct = New Elegant.Ui.CheckBox()
        Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGR_ACT, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GRB_SPLAYS.SuspendLayout()
        Me.GRB_5.SuspendLayout()
        Me.GRB_2.SuspendLayout()
        Me.GRB_1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.GBR_0.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GRB_Mult.SuspendLayout()
        Me.GRB_Act.SuspendLayout()
        Me.SuspendLayout()
        '
        'LST_Struts
        '
        Me.LST_Struts.FormattingEnabled = True
        Me.LST_Struts.Location = New System.Drawing.Point(3, 12)
        Me.LST_Struts.Name = "LST_Struts"
        Me.LST_Struts.Size = New System.Drawing.Size(104, 472)
        Me.LST_Struts.TabIndex = 0
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'DGR_ACT
        '
        Me.DGR_ACT.AllowUserToResizeColumns = false
        Me.DGR_ACT.AllowUserToResizeRows = false
        Me.DGR_ACT.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.DGR_ACT.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGR_ACT.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_ACT})
        Me.DGR_ACT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGR_ACT.Location = New System.Drawing.Point(3, 63)
        Me.DGR_ACT.Name = "DGR_ACT"
        Me.DGR_ACT.Size = New System.Drawing.Size(113, 326)
        Me.DGR_ACT.TabIndex = 48
        '
        'COL_ACT
        '
        Me.COL_ACT.FalseValue = "0"
        Me.COL_ACT.HeaderText = "Stage"
        Me.COL_ACT.IndeterminateValue = "-1"
        Me.COL_ACT.Name = "COL_ACT"
        Me.COL_ACT.TrueValue = "1"
        Me.COL_ACT.Width = 60
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.GRB_Mult)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Controls.Add(Me.BTNdelete)
        Me.Panel1.Controls.Add(Me.BTNNew)
        Me.Panel1.Controls.Add(Me.GRB_Act)
        Me.Panel1.Controls.Add(Me.LST_Struts)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(716, 531)
        Me.Panel1.TabIndex = 2
        Me.Panel1.Text = "Panel1"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.Panel2.Controls.Add(Me.GRB_SPLAYS)
        Me.Panel2.Controls.Add(Me.GRB_5)
        Me.Panel2.Controls.Add(Me.GRB_2)
        Me.Panel2.Controls.Add(Me.GRB_1)
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Controls.Add(Me.GBR_0)
        Me.Panel2.Location = New System.Drawing.Point(113, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(478, 481)
        Me.Panel2.TabIndex = 22
        '
        'GRB_SPLAYS
        '
        Me.GRB_SPLAYS.Controls.Add(Me.CHK_SPLAY_OffsetFromEnd)
        Me.GRB_SPLAYS.Controls.Add(Me.TXT_SPLAY_OFFSET)
        Me.GRB_SPLAYS.Controls.Add(Me.Label5)
        Me.GRB_SPLAYS.Controls.Add(Me.Label3)
        Me.GRB_SPLAYS.Controls.Add(Me.CBX_SPLAY_CONNECT)
        Me.GRB_SPLAYS.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_SPLAYS.Location = New System.Drawing.Point(0, 521)
        Me.GRB_SPLAYS.Name = "GRB_SPLAYS"
        Me.GRB_SPLAYS.Size = New System.Drawing.Size(478, 77)
        Me.GRB_SPLAYS.TabIndex = 17
        Me.GRB_SPLAYS.TabStop = false
        Me.GRB_SPLAYS.Text = "Splay options"
        Me.GRB_SPLAYS.Visible = false
        '
        'CHK_SPLAY_OffsetFromEnd
        '
        Me.CHK_SPLAY_OffsetFromEnd.Id = "dcdd3c17-0c80-4153-9032-2bbe8510488f"
        Me.CHK_SPLAY_OffsetFromEnd.Location = New System.Drawing.Point(12, 32)
        Me.CHK_SPLAY_OffsetFromEnd.Name = "CHK_SPLAY_OffsetFromEnd"
        Me.CHK_SPLAY_OffsetFromEnd.Size = New System.Drawing.Size(168, 23)
        Me.CHK_SPLAY_OffsetFromEnd.TabIndex = 80
        Me.CHK_SPLAY_OffsetFromEnd.Text = "Offset distance from strut end"
        '
        'TXT_SPLAY_OFFSET
        '
        Me.TXT_SPLAY_OFFSET.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_SPLAY_OFFSET.Id = "383dc77c-05c4-4b97-be3e-66a74ffa8710"
        Me.TXT_SPLAY_OFFSET.Location = New System.Drawing.Point(303, 35)
        Me.TXT_SPLAY_OFFSET.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.TXT_SPLAY_OFFSET.Name = "TXT_SPLAY_OFFSET"
        Me.TXT_SPLAY_OFFSET.Size = New System.Drawing.Size(76, 21)
        Me.TXT_SPLAY_OFFSET.TabIndex = 78
        Me.TXT_SPLAY_OFFSET.TextEditorWidth = 70
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(183, 38)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(115, 18)
        Me.Label5.TabIndex = 79
        Me.Label5.Text = "Offset along strut"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(119, 14)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(181, 16)
        Me.Label3.TabIndex = 77
        Me.Label3.Text = "Select Strut to connect to"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CBX_SPLAY_CONNECT
        '
        Me.CBX_SPLAY_CONNECT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SPLAY_CONNECT.FormattingEnabled = true
        Me.CBX_SPLAY_CONNECT.Location = New System.Drawing.Point(303, 11)
        Me.CBX_SPLAY_CONNECT.Name = "CBX_SPLAY_CONNECT"
        Me.CBX_SPLAY_CONNECT.Size = New System.Drawing.Size(173, 21)
        Me.CBX_SPLAY_CONNECT.TabIndex = 76
        '
        'GRB_5
        '
        Me.GRB_5.BackColor = System.Drawing.Color.Transparent
        Me.GRB_5.Controls.Add(Me.Label14)
        Me.GRB_5.Controls.Add(Me.TXT_Luser)
        Me.GRB_5.Controls.Add(Me.LabelL)
        Me.GRB_5.Controls.Add(Me.CHK_UserL)
        Me.GRB_5.Controls.Add(Me.Label13)
        Me.GRB_5.Controls.Add(Me.TXT_AngleXY)
        Me.GRB_5.Controls.Add(Me.LabelAngleXY)
        Me.GRB_5.Controls.Add(Me.LabelDegrees1)
        Me.GRB_5.Controls.Add(Me.TXT_AngleZ)
        Me.GRB_5.Controls.Add(Me.CHK_IsRaker)
        Me.GRB_5.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_5.Location = New System.Drawing.Point(0, 425)
        Me.GRB_5.Name = "GRB_5"
        Me.GRB_5.Size = New System.Drawing.Size(478, 96)
        Me.GRB_5.TabIndex = 15
        Me.GRB_5.TabStop = false
        Me.GRB_5.Text = "Model as a Raker (Ignores End Node Options)"
        Me.GRB_5.Visible = false
        '
        'Label14
        '
        Me.Label14.AutoSize = true
        Me.Label14.Location = New System.Drawing.Point(233, 71)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(47, 13)
        Me.Label14.TabIndex = 24
        Me.Label14.Text = "Degrees"
        '
        'TXT_Luser
        '
        Me.TXT_Luser.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Luser.Id = "f4bb1cbd-527a-416e-9a85-86fa5c8797c8"
        Me.TXT_Luser.Location = New System.Drawing.Point(154, 68)
        Me.TXT_Luser.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.TXT_Luser.Name = "TXT_Luser"
        Me.TXT_Luser.Size = New System.Drawing.Size(75, 21)
        Me.TXT_Luser.TabIndex = 23
        '
        'LabelL
        '
        Me.LabelL.AutoSize = true
        Me.LabelL.Location = New System.Drawing.Point(130, 71)
        Me.LabelL.Name = "LabelL"
        Me.LabelL.Size = New System.Drawing.Size(19, 13)
        Me.LabelL.TabIndex = 22
        Me.LabelL.Text = "L="
        '
        'CHK_UserL
        '
        Me.CHK_UserL.Id = "b213b5e3-e846-4d30-b9a7-fef2be6020fe"
        Me.CHK_UserL.Location = New System.Drawing.Point(8, 66)
        Me.CHK_UserL.Name = "CHK_UserL"
        Me.CHK_UserL.Size = New System.Drawing.Size(119, 23)
        Me.CHK_UserL.TabIndex = 21
        Me.CHK_UserL.Text = "Use Custom Length"
        '
        'Label13
        '
        Me.Label13.AutoSize = true
        Me.Label13.Location = New System.Drawing.Point(233, 48)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(47, 13)
        Me.Label13.TabIndex = 20
        Me.Label13.Text = "Degrees"
        '
        'TXT_AngleXY
        '
        Me.TXT_AngleXY.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_AngleXY.Id = "d9aab63f-f712-4536-b928-9e82d03fbe1d"
        Me.TXT_AngleXY.Location = New System.Drawing.Point(154, 45)
        Me.TXT_AngleXY.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.TXT_AngleXY.Name = "TXT_AngleXY"
        Me.TXT_AngleXY.Size = New System.Drawing.Size(75, 21)
        Me.TXT_AngleXY.TabIndex = 19
        '
        'LabelAngleXY
        '
        Me.LabelAngleXY.AutoSize = true
        Me.LabelAngleXY.Location = New System.Drawing.Point(98, 48)
        Me.LabelAngleXY.Name = "LabelAngleXY"
        Me.LabelAngleXY.Size = New System.Drawing.Size(51, 13)
        Me.LabelAngleXY.TabIndex = 18
        Me.LabelAngleXY.Text = "Angle XY"
        Me.LabelAngleXY.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'LabelDegrees1
        '
        Me.LabelDegrees1.AutoSize = true
        Me.LabelDegrees1.Location = New System.Drawing.Point(233, 24)
        Me.LabelDegrees1.Name = "LabelDegrees1"
        Me.LabelDegrees1.Size = New System.Drawing.Size(47, 13)
        Me.LabelDegrees1.TabIndex = 17
        Me.LabelDegrees1.Text = "Degrees"
        '
        'TXT_AngleZ
        '
        Me.TXT_AngleZ.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_AngleZ.Id = "5862c958-b1ef-40e6-9399-1332c2a94c45"
        Me.TXT_AngleZ.Location = New System.Drawing.Point(154, 22)
        Me.TXT_AngleZ.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.TXT_AngleZ.Name = "TXT_AngleZ"
        Me.TXT_AngleZ.Size = New System.Drawing.Size(75, 21)
        Me.TXT_AngleZ.TabIndex = 16
        '
        'CHK_IsRaker
        '
        Me.CHK_IsRaker.Id = "e65d0238-7e0b-4297-b6a5-ac8c55d88d06"
        Me.CHK_IsRaker.Location = New System.Drawing.Point(8, 20)
        Me.CHK_IsRaker.Name = "CHK_IsRaker"
        Me.CHK_IsRaker.Size = New System.Drawing.Size(141, 23)
        Me.CHK_IsRaker.TabIndex = 0
        Me.CHK_IsRaker.Text = "Use Angle from Horizontal"
        '
        'GRB_2
        '
        Me.GRB_2.BackColor = System.Drawing.Color.Transparent
        Me.GRB_2.Controls.Add(Me.BTN_EditEndPlate)
        Me.GRB_2.Controls.Add(Me.Label2)
        Me.GRB_2.Controls.Add(Me.CBX_EndPlate)
        Me.GRB_2.Controls.Add(Me.CBX_GNode2)
        Me.GRB_2.Controls.Add(Me.RB_GenNode2)
        Me.GRB_2.Controls.Add(Me.TXT_Coff2)
        Me.GRB_2.Controls.Add(Me.LabelOffsetAlongWaleEN)
        Me.GRB_2.Controls.Add(Me.CBX_WS2_N)
        Me.GRB_2.Controls.Add(Me.LabelSelectWaleNodeEN)
        Me.GRB_2.Controls.Add(Me.CBX_WS2)
        Me.GRB_2.Controls.Add(Me.LabelSelectWaleSegmentEN)
        Me.GRB_2.Controls.Add(Me.RB_UseWale2)
        Me.GRB_2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_2.Location = New System.Drawing.Point(0, 296)
        Me.GRB_2.Name = "GRB_2"
        Me.GRB_2.Size = New System.Drawing.Size(478, 129)
        Me.GRB_2.TabIndex = 13
        Me.GRB_2.TabStop = false
        Me.GRB_2.Text = "End Node"
        '
        'BTN_EditEndPlate
        '
        Me.BTN_EditEndPlate.Location = New System.Drawing.Point(305, 58)
        Me.BTN_EditEndPlate.Name = "BTN_EditEndPlate"
        Me.BTN_EditEndPlate.Size = New System.Drawing.Size(67, 24)
        Me.BTN_EditEndPlate.TabIndex = 78
        Me.BTN_EditEndPlate.Text = "Edit Plate"
        Me.BTN_EditEndPlate.UseVisualStyleBackColor = true
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(307, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(91, 18)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "End Plate"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CBX_EndPlate
        '
        Me.CBX_EndPlate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_EndPlate.FormattingEnabled = true
        Me.CBX_EndPlate.Location = New System.Drawing.Point(305, 34)
        Me.CBX_EndPlate.Name = "CBX_EndPlate"
        Me.CBX_EndPlate.Size = New System.Drawing.Size(164, 21)
        Me.CBX_EndPlate.TabIndex = 76
        '
        'CBX_GNode2
        '
        Me.CBX_GNode2.BackColor = System.Drawing.SystemColors.Window
        Me.CBX_GNode2.Editable = false
        Me.CBX_GNode2.FormattingEnabled = false
        Me.CBX_GNode2.Id = "58cdeaab-922f-40dc-a4d4-02fd0a1efe19"
        Me.CBX_GNode2.Location = New System.Drawing.Point(148, 104)
        Me.CBX_GNode2.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.CBX_GNode2.Name = "CBX_GNode2"
        Me.CBX_GNode2.Size = New System.Drawing.Size(136, 21)
        Me.CBX_GNode2.TabIndex = 19
        Me.CBX_GNode2.TextEditorWidth = 117
        Me.CBX_GNode2.Visible = false
        '
        'RB_GenNode2
        '
        Me.RB_GenNode2.Id = "d05ca87f-155c-4cd4-944d-d1ceb9442cc2"
        Me.RB_GenNode2.Location = New System.Drawing.Point(12, 102)
        Me.RB_GenNode2.Name = "RB_GenNode2"
        Me.RB_GenNode2.Size = New System.Drawing.Size(125, 23)
        Me.RB_GenNode2.TabIndex = 18
        Me.RB_GenNode2.Text = "Use General Node"
        Me.RB_GenNode2.Visible = false
        '
        'TXT_Coff2
        '
        Me.TXT_Coff2.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Coff2.Id = "7bb81961-aa25-43c8-8fbe-883e16ef183c"
        Me.TXT_Coff2.Location = New System.Drawing.Point(148, 81)
        Me.TXT_Coff2.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.TXT_Coff2.Name = "TXT_Coff2"
        Me.TXT_Coff2.Size = New System.Drawing.Size(75, 21)
        Me.TXT_Coff2.TabIndex = 14
        '
        'LabelOffsetAlongWaleEN
        '
        Me.LabelOffsetAlongWaleEN.Location = New System.Drawing.Point(30, 84)
        Me.LabelOffsetAlongWaleEN.Name = "LabelOffsetAlongWaleEN"
        Me.LabelOffsetAlongWaleEN.Size = New System.Drawing.Size(107, 23)
        Me.LabelOffsetAlongWaleEN.TabIndex = 17
        Me.LabelOffsetAlongWaleEN.Text = "Offset along wale"
        Me.LabelOffsetAlongWaleEN.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CBX_WS2_N
        '
        Me.CBX_WS2_N.BackColor = System.Drawing.SystemColors.Window
        Me.CBX_WS2_N.Editable = false
        Me.CBX_WS2_N.FormattingEnabled = false
        Me.CBX_WS2_N.Id = "716e658c-aff9-4f93-810e-c5dd34abe82b"
        Me.CBX_WS2_N.Location = New System.Drawing.Point(148, 58)
        Me.CBX_WS2_N.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.CBX_WS2_N.Name = "CBX_WS2_N"
        Me.CBX_WS2_N.Size = New System.Drawing.Size(136, 21)
        Me.CBX_WS2_N.TabIndex = 16
        Me.CBX_WS2_N.TextEditorWidth = 117
        '
        'LabelSelectWaleNodeEN
        '
        Me.LabelSelectWaleNodeEN.Location = New System.Drawing.Point(26, 61)
        Me.LabelSelectWaleNodeEN.Name = "LabelSelectWaleNodeEN"
        Me.LabelSelectWaleNodeEN.Size = New System.Drawing.Size(112, 23)
        Me.LabelSelectWaleNodeEN.TabIndex = 15
        Me.LabelSelectWaleNodeEN.Text = "Select Wale Node"
        Me.LabelSelectWaleNodeEN.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CBX_WS2
        '
        Me.CBX_WS2.BackColor = System.Drawing.SystemColors.Window
        Me.CBX_WS2.Editable = false
        Me.CBX_WS2.FormattingEnabled = false
        Me.CBX_WS2.Id = "8d704af8-5337-43b6-a4d3-8969e3a70652"
        Me.CBX_WS2.Location = New System.Drawing.Point(148, 34)
        Me.CBX_WS2.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.CBX_WS2.Name = "CBX_WS2"
        Me.CBX_WS2.Size = New System.Drawing.Size(136, 21)
        Me.CBX_WS2.TabIndex = 14
        Me.CBX_WS2.TextEditorWidth = 117
        '
        'LabelSelectWaleSegmentEN
        '
        Me.LabelSelectWaleSegmentEN.Location = New System.Drawing.Point(24, 39)
        Me.LabelSelectWaleSegmentEN.Name = "LabelSelectWaleSegmentEN"
        Me.LabelSelectWaleSegmentEN.Size = New System.Drawing.Size(114, 23)
        Me.LabelSelectWaleSegmentEN.TabIndex = 1
        Me.LabelSelectWaleSegmentEN.Text = "Select Wale Segment"
        Me.LabelSelectWaleSegmentEN.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'RB_UseWale2
        '
        Me.RB_UseWale2.Id = "3788088b-e79d-4ddd-9676-3d3a63b6ffb9"
        Me.RB_UseWale2.Location = New System.Drawing.Point(12, 14)
        Me.RB_UseWale2.Name = "RB_UseWale2"
        Me.RB_UseWale2.Size = New System.Drawing.Size(135, 23)
        Me.RB_UseWale2.TabIndex = 0
        Me.RB_UseWale2.Text = "Use Wale Segment Node"
        '
        'GRB_1
        '
        Me.GRB_1.BackColor = System.Drawing.Color.Transparent
        Me.GRB_1.Controls.Add(Me.BTN_EditStartPlate)
        Me.GRB_1.Controls.Add(Me.Label4)
        Me.GRB_1.Controls.Add(Me.CBX_StartPlate)
        Me.GRB_1.Controls.Add(Me.CBX_GNode1)
        Me.GRB_1.Controls.Add(Me.RB_GenNode1)
        Me.GRB_1.Controls.Add(Me.TXT_Coff1)
        Me.GRB_1.Controls.Add(Me.LabelOffsetAlongWale)
        Me.GRB_1.Controls.Add(Me.CBX_WS1_N)
        Me.GRB_1.Controls.Add(Me.LabelSelectWaleNode)
        Me.GRB_1.Controls.Add(Me.CBX_WS1)
        Me.GRB_1.Controls.Add(Me.LabelSelectWaleSegment)
        Me.GRB_1.Controls.Add(Me.RB_UseWale1)
        Me.GRB_1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_1.Location = New System.Drawing.Point(0, 163)
        Me.GRB_1.Name = "GRB_1"
        Me.GRB_1.Size = New System.Drawing.Size(478, 133)
        Me.GRB_1.TabIndex = 12
        Me.GRB_1.TabStop = false
        Me.GRB_1.Text = "Start Node"
        '
        'BTN_EditStartPlate
        '
        Me.BTN_EditStartPlate.Location = New System.Drawing.Point(305, 58)
        Me.BTN_EditStartPlate.Name = "BTN_EditStartPlate"
        Me.BTN_EditStartPlate.Size = New System.Drawing.Size(67, 24)
        Me.BTN_EditStartPlate.TabIndex = 75
        Me.BTN_EditStartPlate.Text = "Edit Plate"
        Me.BTN_EditStartPlate.UseVisualStyleBackColor = true
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(307, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(91, 18)
        Me.Label4.TabIndex = 74
        Me.Label4.Text = "Start Plate"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CBX_StartPlate
        '
        Me.CBX_StartPlate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_StartPlate.FormattingEnabled = true
        Me.CBX_StartPlate.Location = New System.Drawing.Point(305, 34)
        Me.CBX_StartPlate.Name = "CBX_StartPlate"
        Me.CBX_StartPlate.Size = New System.Drawing.Size(164, 21)
        Me.CBX_StartPlate.TabIndex = 73
        '
        'CBX_GNode1
        '
        Me.CBX_GNode1.BackColor = System.Drawing.SystemColors.Window
        Me.CBX_GNode1.Editable = false
        Me.CBX_GNode1.FormattingEnabled = false
        Me.CBX_GNode1.Id = "2989e0ef-f33c-4d84-b220-28bdf296b77b"
        Me.CBX_GNode1.Location = New System.Drawing.Point(147, 107)
        Me.CBX_GNode1.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.CBX_GNode1.Name = "CBX_GNode1"
        Me.CBX_GNode1.Size = New System.Drawing.Size(137, 21)
        Me.CBX_GNode1.TabIndex = 13
        Me.CBX_GNode1.TextEditorWidth = 118
        Me.CBX_GNode1.Visible = false
        '
        'RB_GenNode1
        '
        Me.RB_GenNode1.Id = "e4a3c6e7-ac53-43a5-a705-dc31695be7ba"
        Me.RB_GenNode1.Location = New System.Drawing.Point(12, 107)
        Me.RB_GenNode1.Name = "RB_GenNode1"
        Me.RB_GenNode1.Size = New System.Drawing.Size(130, 23)
        Me.RB_GenNode1.TabIndex = 17
        Me.RB_GenNode1.Text = "Use General Node"
        Me.RB_GenNode1.Visible = false
        '
        'TXT_Coff1
        '
        Me.TXT_Coff1.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Coff1.Id = "a1c7efdf-64a5-4389-9789-eae95dbade65"
        Me.TXT_Coff1.Location = New System.Drawing.Point(147, 84)
        Me.TXT_Coff1.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.TXT_Coff1.Name = "TXT_Coff1"
        Me.TXT_Coff1.Size = New System.Drawing.Size(76, 21)
        Me.TXT_Coff1.TabIndex = 13
        Me.TXT_Coff1.TextEditorWidth = 70
        '
        'LabelOffsetAlongWale
        '
        Me.LabelOffsetAlongWale.Location = New System.Drawing.Point(27, 87)
        Me.LabelOffsetAlongWale.Name = "LabelOffsetAlongWale"
        Me.LabelOffsetAlongWale.Size = New System.Drawing.Size(115, 18)
        Me.LabelOffsetAlongWale.TabIndex = 16
        Me.LabelOffsetAlongWale.Text = "Offset along wale"
        Me.LabelOffsetAlongWale.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CBX_WS1_N
        '
        Me.CBX_WS1_N.BackColor = System.Drawing.SystemColors.Window
        Me.CBX_WS1_N.Editable = false
        Me.CBX_WS1_N.FormattingEnabled = false
        Me.CBX_WS1_N.Id = "e4dfb065-06a9-4190-a598-72429e18eafc"
        Me.CBX_WS1_N.Location = New System.Drawing.Point(147, 61)
        Me.CBX_WS1_N.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.CBX_WS1_N.Name = "CBX_WS1_N"
        Me.CBX_WS1_N.Size = New System.Drawing.Size(137, 21)
        Me.CBX_WS1_N.TabIndex = 15
        Me.CBX_WS1_N.TextEditorWidth = 118
        '
        'LabelSelectWaleNode
        '
        Me.LabelSelectWaleNode.Location = New System.Drawing.Point(30, 64)
        Me.LabelSelectWaleNode.Name = "LabelSelectWaleNode"
        Me.LabelSelectWaleNode.Size = New System.Drawing.Size(112, 23)
        Me.LabelSelectWaleNode.TabIndex = 14
        Me.LabelSelectWaleNode.Text = "Select Wale Node"
        Me.LabelSelectWaleNode.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CBX_WS1
        '
        Me.CBX_WS1.BackColor = System.Drawing.SystemColors.Window
        Me.CBX_WS1.Editable = false
        Me.CBX_WS1.FormattingEnabled = false
        Me.CBX_WS1.Id = "fca1c7e1-c03b-41dd-9f6c-8f2c6e132314"
        Me.CBX_WS1.Location = New System.Drawing.Point(147, 38)
        Me.CBX_WS1.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.CBX_WS1.Name = "CBX_WS1"
        Me.CBX_WS1.Size = New System.Drawing.Size(137, 21)
        Me.CBX_WS1.TabIndex = 13
        Me.CBX_WS1.TextEditorWidth = 118
        '
        'LabelSelectWaleSegment
        '
        Me.LabelSelectWaleSegment.Location = New System.Drawing.Point(19, 41)
        Me.LabelSelectWaleSegment.Name = "LabelSelectWaleSegment"
        Me.LabelSelectWaleSegment.Size = New System.Drawing.Size(123, 23)
        Me.LabelSelectWaleSegment.TabIndex = 1
        Me.LabelSelectWaleSegment.Text = "Select Wale Segment"
        Me.LabelSelectWaleSegment.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'RB_UseWale1
        '
        Me.RB_UseWale1.Id = "b9858c19-319e-49c0-b24b-f1a3295a8427"
        Me.RB_UseWale1.Location = New System.Drawing.Point(12, 17)
        Me.RB_UseWale1.Name = "RB_UseWale1"
        Me.RB_UseWale1.Size = New System.Drawing.Size(155, 23)
        Me.RB_UseWale1.TabIndex = 0
        Me.RB_UseWale1.Text = "Use Wale Segment Node"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.CBX_GENERALTYPE)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 131)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(478, 32)
        Me.Panel3.TabIndex = 16
        '
        'CBX_GENERALTYPE
        '
        Me.CBX_GENERALTYPE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_GENERALTYPE.FormattingEnabled = true
        Me.CBX_GENERALTYPE.Items.AddRange(New Object() {"Strut (connecting two walers)", "Raker (connected on one waler)", "Splay (connected to one waler and another strut)"})
        Me.CBX_GENERALTYPE.Location = New System.Drawing.Point(44, 6)
        Me.CBX_GENERALTYPE.Name = "CBX_GENERALTYPE"
        Me.CBX_GENERALTYPE.Size = New System.Drawing.Size(236, 21)
        Me.CBX_GENERALTYPE.TabIndex = 75
        '
        'GBR_0
        '
        Me.GBR_0.BackColor = System.Drawing.Color.Transparent
        Me.GBR_0.Controls.Add(Me.CBX_StrutType)
        Me.GBR_0.Controls.Add(Me.BTN_EDIT_HYD)
        Me.GBR_0.Controls.Add(Me.BTN_EditSection)
        Me.GBR_0.Controls.Add(Me.CBX_SEC)
        Me.GBR_0.Controls.Add(Me.LabelSelectStrutSection)
        Me.GBR_0.Controls.Add(Me.TXT_Name)
        Me.GBR_0.Controls.Add(Me.LabelName)
        Me.GBR_0.Dock = System.Windows.Forms.DockStyle.Top
        Me.GBR_0.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GBR_0.Location = New System.Drawing.Point(0, 0)
        Me.GBR_0.Name = "GBR_0"
        Me.GBR_0.Size = New System.Drawing.Size(478, 131)
        Me.GBR_0.TabIndex = 11
        Me.GBR_0.TabStop = false
        '
        'CBX_StrutType
        '
        Me.CBX_StrutType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_StrutType.FormattingEnabled = true
        Me.CBX_StrutType.Items.AddRange(New Object() {"Steel strut", "Hyrdaulic or mechanical strut", "Timber strut", "Concrete Strut"})
        Me.CBX_StrutType.Location = New System.Drawing.Point(48, 40)
        Me.CBX_StrutType.Name = "CBX_StrutType"
        Me.CBX_StrutType.Size = New System.Drawing.Size(236, 21)
        Me.CBX_StrutType.TabIndex = 74
        '
        'BTN_EDIT_HYD
        '
        Me.BTN_EDIT_HYD.BackColor = System.Drawing.Color.Yellow
        Me.BTN_EDIT_HYD.Location = New System.Drawing.Point(147, 93)
        Me.BTN_EDIT_HYD.Name = "BTN_EDIT_HYD"
        Me.BTN_EDIT_HYD.Size = New System.Drawing.Size(267, 32)
        Me.BTN_EDIT_HYD.TabIndex = 56
        Me.BTN_EDIT_HYD.Text = "Edit hydraulic strut segments and lengths"
        Me.BTN_EDIT_HYD.UseVisualStyleBackColor = false
        Me.BTN_EDIT_HYD.Visible = false
        '
        'BTN_EditSection
        '
        Me.BTN_EditSection.Id = "5ddea090-bc58-4339-82b3-67a0b4fabc49"
        Me.BTN_EditSection.Location = New System.Drawing.Point(305, 66)
        Me.BTN_EditSection.Name = "BTN_EditSection"
        Me.BTN_EditSection.Size = New System.Drawing.Size(164, 23)
        Me.BTN_EditSection.TabIndex = 18
        Me.BTN_EditSection.Text = "Edit section"
        '
        'CBX_SEC
        '
        Me.CBX_SEC.BackColor = System.Drawing.SystemColors.Window
        Me.CBX_SEC.Editable = false
        Me.CBX_SEC.FormattingEnabled = false
        Me.CBX_SEC.Id = "bfa6da68-d2ef-4dda-a4b1-3e19cd47e812"
        Me.CBX_SEC.Location = New System.Drawing.Point(147, 67)
        Me.CBX_SEC.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.CBX_SEC.Name = "CBX_SEC"
        Me.CBX_SEC.Size = New System.Drawing.Size(137, 21)
        Me.CBX_SEC.TabIndex = 12
        Me.CBX_SEC.TextEditorWidth = 118
        '
        'LabelSelectStrutSection
        '
        Me.LabelSelectStrutSection.Location = New System.Drawing.Point(25, 69)
        Me.LabelSelectStrutSection.Name = "LabelSelectStrutSection"
        Me.LabelSelectStrutSection.Size = New System.Drawing.Size(115, 18)
        Me.LabelSelectStrutSection.TabIndex = 13
        Me.LabelSelectStrutSection.Text = "Select Strut Section"
        Me.LabelSelectStrutSection.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TXT_Name
        '
        Me.TXT_Name.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Name.Id = "b5382ea4-1ef1-4ba3-9a27-7bcde06d1499"
        Me.TXT_Name.Location = New System.Drawing.Point(48, 13)
        Me.TXT_Name.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(236, 21)
        Me.TXT_Name.TabIndex = 12
        Me.TXT_Name.TextEditorWidth = 230
        '
        'LabelName
        '
        Me.LabelName.AutoSize = true
        Me.LabelName.Location = New System.Drawing.Point(6, 16)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(35, 13)
        Me.LabelName.TabIndex = 0
        Me.LabelName.Text = "Name"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.BTN_EDIT_PTS)
        Me.GroupBox1.Location = New System.Drawing.Point(596, 395)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Size = New System.Drawing.Size(114, 94)
        Me.GroupBox1.TabIndex = 21
        Me.GroupBox1.TabStop = false
        Me.GroupBox1.Text = "Bracing Points"
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(2, 44)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(110, 48)
        Me.Label1.TabIndex = 21
        Me.Label1.Text = "Define lateral and vertical bracing points along the strut" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'BTN_EDIT_PTS
        '
        Me.BTN_EDIT_PTS.Dock = System.Windows.Forms.DockStyle.Top
        Me.BTN_EDIT_PTS.Id = "d77e4946-4ebf-4c3d-9058-9346d66f0717"
        Me.BTN_EDIT_PTS.Location = New System.Drawing.Point(2, 15)
        Me.BTN_EDIT_PTS.Name = "BTN_EDIT_PTS"
        Me.BTN_EDIT_PTS.Size = New System.Drawing.Size(110, 29)
        Me.BTN_EDIT_PTS.TabIndex = 20
        Me.BTN_EDIT_PTS.Text = "Edit Bracing Points"
        Me.BTN_EDIT_PTS.WordWrap = true
        '
        'GRB_Mult
        '
        Me.GRB_Mult.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GRB_Mult.Controls.Add(Me.TXT_S)
        Me.GRB_Mult.Controls.Add(Me.LabelSpacing)
        Me.GRB_Mult.Controls.Add(Me.CHK_GenMult)
        Me.GRB_Mult.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_Mult.Location = New System.Drawing.Point(125, 610)
        Me.GRB_Mult.Name = "GRB_Mult"
        Me.GRB_Mult.Size = New System.Drawing.Size(288, 41)
        Me.GRB_Mult.TabIndex = 14
        Me.GRB_Mult.TabStop = false
        Me.GRB_Mult.Visible = false
        '
        'TXT_S
        '
        Me.TXT_S.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_S.Id = "7bc7dbee-5183-4885-b07c-1a13438fa6f2"
        Me.TXT_S.Location = New System.Drawing.Point(209, 13)
        Me.TXT_S.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.TXT_S.Name = "TXT_S"
        Me.TXT_S.Size = New System.Drawing.Size(75, 21)
        Me.TXT_S.TabIndex = 15
        '
        'LabelSpacing
        '
        Me.LabelSpacing.AutoSize = true
        Me.LabelSpacing.Location = New System.Drawing.Point(161, 16)
        Me.LabelSpacing.Name = "LabelSpacing"
        Me.LabelSpacing.Size = New System.Drawing.Size(46, 13)
        Me.LabelSpacing.TabIndex = 1
        Me.LabelSpacing.Text = "Spacing"
        '
        'CHK_GenMult
        '
        Me.CHK_GenMult.Id = "79112632-93c5-4c10-8e52-d18583e238f3"
        Me.CHK_GenMult.Location = New System.Drawing.Point(3, 12)
        Me.CHK_GenMult.Name = "CHK_GenMult"
        Me.CHK_GenMult.Size = New System.Drawing.Size(145, 23)
        Me.CHK_GenMult.TabIndex = 0
        Me.CHK_GenMult.Text = "Generate multiple struts"
        '
        'BTNCancel
        '
        Me.BTNCancel.Id = "4f9fb804-e433-4db7-b24e-e38b16fb4cc8"
        Me.BTNCancel.Location = New System.Drawing.Point(658, 498)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(50, 23)
        Me.BTNCancel.TabIndex = 20
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Id = "1effe7fe-2961-4eb4-a392-a07b1d804fca"
        Me.BTNOk.Location = New System.Drawing.Point(601, 498)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(50, 23)
        Me.BTNOk.TabIndex = 19
        Me.BTNOk.Text = "OK"
        '
        'BTNdelete
        '
        Me.BTNdelete.Id = "4d15612e-5877-4b39-b917-3612387a8305"
        Me.BTNdelete.Location = New System.Drawing.Point(57, 499)
        Me.BTNdelete.Name = "BTNdelete"
        Me.BTNdelete.Size = New System.Drawing.Size(50, 23)
        Me.BTNdelete.TabIndex = 18
        Me.BTNdelete.Text = "Delete"
        '
        'BTNNew
        '
        Me.BTNNew.Id = "67b2d261-25c0-4589-b640-05fab8b7f4c3"
        Me.BTNNew.Location = New System.Drawing.Point(1, 499)
        Me.BTNNew.Name = "BTNNew"
        Me.BTNNew.Size = New System.Drawing.Size(50, 23)
        Me.BTNNew.TabIndex = 17
        Me.BTNNew.Text = "New"
        '
        'GRB_Act
        '
        Me.GRB_Act.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GRB_Act.Controls.Add(Me.DGR_ACT)
        Me.GRB_Act.Controls.Add(Me.CHK_userAct)
        Me.GRB_Act.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_Act.Location = New System.Drawing.Point(594, 1)
        Me.GRB_Act.Name = "GRB_Act"
        Me.GRB_Act.Size = New System.Drawing.Size(119, 392)
        Me.GRB_Act.TabIndex = 16
        Me.GRB_Act.TabStop = false
        Me.GRB_Act.Text = "Activate"
        '
        'CHK_userAct
        '
        Me.CHK_userAct.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_userAct.Id = "efbcbf6a-3c93-41d0-af6d-2b33a0969dd2"
        Me.CHK_userAct.Location = New System.Drawing.Point(3, 16)
        Me.CHK_userAct.Name = "CHK_userAct"
        Me.CHK_userAct.Size = New System.Drawing.Size(113, 47)
        Me.CHK_userAct.TabIndex = 0
        Me.CHK_userAct.Text = "Use user defined activations"
        Me.CHK_userAct.WordWrap = true
        '
        'FormFrameSkinner1
        '
        Me.FormFrameSkinner1.Form = Me
        '
        'FRM_3DStruts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(716, 531)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "FRM_3DStruts"
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.Text = "3D Struts and Rakers"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGR_ACT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(false)
        Me.Panel2.ResumeLayout(false)
        Me.GRB_SPLAYS.ResumeLayout(false)
        Me.GRB_SPLAYS.PerformLayout
        Me.GRB_5.ResumeLayout(false)
        Me.GRB_5.PerformLayout
        Me.GRB_2.ResumeLayout(false)
        Me.GRB_2.PerformLayout
        Me.GRB_1.ResumeLayout(false)
        Me.GRB_1.PerformLayout
        Me.Panel3.ResumeLayout(false)
        Me.GBR_0.ResumeLayout(false)
        Me.GBR_0.PerformLayout
        Me.GroupBox1.ResumeLayout(false)
        Me.GRB_Mult.ResumeLayout(false)
        Me.GRB_Mult.PerformLayout
        Me.GRB_Act.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents LST_Struts As System.Windows.Forms.ListBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents DGR_ACT As System.Windows.Forms.DataGridView
    Friend WithEvents COL_ACT As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Panel1 As Elegant.Ui.Panel
    Friend WithEvents GBR_0 As System.Windows.Forms.GroupBox
    Friend WithEvents CBX_SEC As Elegant.Ui.ComboBox
    Friend WithEvents LabelSelectStrutSection As System.Windows.Forms.Label
    Friend WithEvents TXT_Name As Elegant.Ui.TextBox
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents GRB_1 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelSelectWaleNode As System.Windows.Forms.Label
    Friend WithEvents CBX_WS1 As Elegant.Ui.ComboBox
    Friend WithEvents LabelSelectWaleSegment As System.Windows.Forms.Label
    Friend WithEvents RB_UseWale1 As Elegant.Ui.RadioButton
    Friend WithEvents CBX_GNode1 As Elegant.Ui.ComboBox
    Friend WithEvents RB_GenNode1 As Elegant.Ui.RadioButton
    Friend WithEvents TXT_Coff1 As Elegant.Ui.TextBox
    Friend WithEvents LabelOffsetAlongWale As System.Windows.Forms.Label
    Friend WithEvents CBX_WS1_N As Elegant.Ui.ComboBox
    Friend WithEvents GRB_2 As System.Windows.Forms.GroupBox
    Friend WithEvents CBX_WS2_N As Elegant.Ui.ComboBox
    Friend WithEvents LabelSelectWaleNodeEN As System.Windows.Forms.Label
    Friend WithEvents CBX_WS2 As Elegant.Ui.ComboBox
    Friend WithEvents LabelSelectWaleSegmentEN As System.Windows.Forms.Label
    Friend WithEvents RB_UseWale2 As Elegant.Ui.RadioButton
    Friend WithEvents CBX_GNode2 As Elegant.Ui.ComboBox
    Friend WithEvents RB_GenNode2 As Elegant.Ui.RadioButton
    Friend WithEvents TXT_Coff2 As Elegant.Ui.TextBox
    Friend WithEvents LabelOffsetAlongWaleEN As System.Windows.Forms.Label
    Friend WithEvents GRB_Mult As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_S As Elegant.Ui.TextBox
    Friend WithEvents LabelSpacing As System.Windows.Forms.Label
    Friend WithEvents CHK_GenMult As Elegant.Ui.CheckBox
    Friend WithEvents GRB_5 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelAngleXY As System.Windows.Forms.Label
    Friend WithEvents LabelDegrees1 As System.Windows.Forms.Label
    Friend WithEvents TXT_AngleZ As Elegant.Ui.TextBox
    Friend WithEvents CHK_IsRaker As Elegant.Ui.CheckBox
    Friend WithEvents LabelL As System.Windows.Forms.Label
    Friend WithEvents CHK_UserL As Elegant.Ui.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TXT_AngleXY As Elegant.Ui.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TXT_Luser As Elegant.Ui.TextBox
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents BTNdelete As Elegant.Ui.Button
    Friend WithEvents BTNNew As Elegant.Ui.Button
    Friend WithEvents GRB_Act As System.Windows.Forms.GroupBox
    Friend WithEvents CHK_userAct As Elegant.Ui.CheckBox
    Friend WithEvents FormFrameSkinner1 As Elegant.Ui.FormFrameSkinner
    Friend WithEvents BTN_EditSection As Elegant.Ui.Button
    Friend WithEvents BTN_EDIT_HYD As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BTN_EDIT_PTS As Elegant.Ui.Button
    Friend WithEvents BTN_EditEndPlate As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CBX_EndPlate As System.Windows.Forms.ComboBox
    Friend WithEvents BTN_EditStartPlate As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CBX_StartPlate As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_StrutType As System.Windows.Forms.ComboBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents GRB_SPLAYS As System.Windows.Forms.GroupBox
    Friend WithEvents CHK_SPLAY_OffsetFromEnd As Elegant.Ui.CheckBox
    Friend WithEvents TXT_SPLAY_OFFSET As Elegant.Ui.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CBX_SPLAY_CONNECT As System.Windows.Forms.ComboBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents CBX_GENERALTYPE As System.Windows.Forms.ComboBox
End Class
