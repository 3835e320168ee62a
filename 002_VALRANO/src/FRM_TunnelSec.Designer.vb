Partial Class FRM_TunnelSec
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.RBTN_New1 = New Elegant.Ui.Button()
        Me.LST = New System.Windows.Forms.ListBox()
        Me.BTN_CLONE = New Elegant.Ui.Button()
        Me.RBTN_Delete1 = New Elegant.Ui.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.CBX_SHAPE_TYPE = New System.Windows.Forms.ComboBox()
        Me.PAN_MAIN = New System.Windows.Forms.Panel()
        Me.GRB_DRAW = New System.Windows.Forms.GroupBox()
        Me.DrawWindow = New System.Windows.Forms.PictureBox()
        Me.TAB_sections = New System.Windows.Forms.TabControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.BTN_RecEditBase = New System.Windows.Forms.Button()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.CBX_RecLiningBase = New System.Windows.Forms.ComboBox()
        Me.BTN_RecEditWall = New System.Windows.Forms.Button()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.CBX_RecLiningWall = New System.Windows.Forms.ComboBox()
        Me.BTN_RecEditRoof = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CBX_RecLiningRoof = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.LAB_L3 = New System.Windows.Forms.Label()
        Me.TXT_Rec_B = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.LAB_L4 = New System.Windows.Forms.Label()
        Me.TXT_Rec_H = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.BTN_Circ_edit_Final_I = New System.Windows.Forms.Button()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.CBX_cirFinalLining = New System.Windows.Forms.ComboBox()
        Me.GRP_circ_InitialLining = New System.Windows.Forms.GroupBox()
        Me.BTN_Circ_edit_Final_L = New System.Windows.Forms.Button()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.CBX_cirInitialLining = New System.Windows.Forms.ComboBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.CHK_CircHasInitialLining = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LAB_L5 = New System.Windows.Forms.Label()
        Me.TXT_CirR = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.BTN_HSEditBase = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.CBX_HSLiningBase = New System.Windows.Forms.ComboBox()
        Me.BTN_HSEditWall = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.CBX_HSLiningWall = New System.Windows.Forms.ComboBox()
        Me.BTN_HSEditRoof = New System.Windows.Forms.Button()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.CBX_HSLiningRoof = New System.Windows.Forms.ComboBox()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.LAB_L6 = New System.Windows.Forms.Label()
        Me.TXT_HS_B = New System.Windows.Forms.TextBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.LAB_L8 = New System.Windows.Forms.Label()
        Me.TXT_HS_H = New System.Windows.Forms.TextBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.LAB_L7 = New System.Windows.Forms.Label()
        Me.TXT_HS_r = New System.Windows.Forms.TextBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GRP_ovalHorBASE = New System.Windows.Forms.GroupBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.LAB_L11 = New System.Windows.Forms.Label()
        Me.TXT_Oval_H = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.BTN_OVALEditBase = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CBX_OVALLiningBase = New System.Windows.Forms.ComboBox()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.BTN_OVALEditWall = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CBX_OVALLiningWall = New System.Windows.Forms.ComboBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.CHK_OVAL_hasbase = New System.Windows.Forms.CheckBox()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.LAB_L9 = New System.Windows.Forms.Label()
        Me.TXT_OVAL_rH = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.LAB_L10 = New System.Windows.Forms.Label()
        Me.TXT_OVAL_rV = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.GRP_user = New System.Windows.Forms.GroupBox()
        Me.GRPB_segmentLining = New System.Windows.Forms.GroupBox()
        Me.BTN_SEG_delete = New Elegant.Ui.Button()
        Me.BTN_SEG_add = New Elegant.Ui.Button()
        Me.DGV_linings = New System.Windows.Forms.DataGridView()
        Me.DGV_USER_NAME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_USER_SECTION = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Edit = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.DGV_segments = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Button2N = New Elegant.Ui.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LAB_KX1 = New System.Windows.Forms.Label()
        Me.TXT_Permeability = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.RenderTimer = New System.Windows.Forms.Timer(Me.components)
        Me.CNTM_Perm = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ConcreteLining10E10MsecToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConcreteWithGrouting1510E10MsecToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Permeable0001MsecToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox3.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.PAN_MAIN.SuspendLayout()
        Me.GRB_DRAW.SuspendLayout()
        CType(Me.DrawWindow, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TAB_sections.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GRP_circ_InitialLining.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GRP_ovalHorBASE.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.GRP_user.SuspendLayout()
        Me.GRPB_segmentLining.SuspendLayout()
        CType(Me.DGV_linings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGV_segments, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CNTM_Perm.SuspendLayout()
        Me.SuspendLayout()
        '
        'FormFrameSkinner1
        '
        Me.FormFrameSkinner1.Form = Me
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GroupBox3.Controls.Add(Me.RBTN_New1)
        Me.GroupBox3.Controls.Add(Me.LST)
        Me.GroupBox3.Controls.Add(Me.BTN_CLONE)
        Me.GroupBox3.Controls.Add(Me.RBTN_Delete1)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox3.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.GroupBox3.Size = New System.Drawing.Size(295, 643)
        Me.GroupBox3.TabIndex = 82
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Tunnel Section"
        '
        'RBTN_New1
        '
        Me.RBTN_New1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_New1.Id = "7534d55e-99a9-4f17-87a3-9d83af4f6494"
        Me.RBTN_New1.Location = New System.Drawing.Point(8, 504)
        Me.RBTN_New1.Name = "RBTN_New1"
        Me.RBTN_New1.Size = New System.Drawing.Size(279, 42)
        Me.RBTN_New1.TabIndex = 6
        Me.RBTN_New1.Text = "Add New Section"
        Me.RBTN_New1.WordWrap = True
        '
        'LST
        '
        Me.LST.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LST.ItemHeight = 16
        Me.LST.Location = New System.Drawing.Point(8, 22)
        Me.LST.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.LST.Name = "LST"
        Me.LST.Size = New System.Drawing.Size(279, 524)
        Me.LST.TabIndex = 5
        '
        'BTN_CLONE
        '
        Me.BTN_CLONE.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_CLONE.Id = "76d8891d-618d-4092-a039-5bda8f7d39b9"
        Me.BTN_CLONE.Location = New System.Drawing.Point(8, 546)
        Me.BTN_CLONE.Name = "BTN_CLONE"
        Me.BTN_CLONE.Size = New System.Drawing.Size(279, 42)
        Me.BTN_CLONE.TabIndex = 8
        Me.BTN_CLONE.Text = "Clone section"
        Me.BTN_CLONE.WordWrap = True
        '
        'RBTN_Delete1
        '
        Me.RBTN_Delete1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_Delete1.Id = "6aada176-24cc-481f-b90f-55cae8c21d6f"
        Me.RBTN_Delete1.Location = New System.Drawing.Point(8, 588)
        Me.RBTN_Delete1.Name = "RBTN_Delete1"
        Me.RBTN_Delete1.Size = New System.Drawing.Size(279, 48)
        Me.RBTN_Delete1.TabIndex = 7
        Me.RBTN_Delete1.Text = "Delete Selected Section"
        Me.RBTN_Delete1.WordWrap = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.BTNOk)
        Me.Panel3.Controls.Add(Me.Panel8)
        Me.Panel3.Controls.Add(Me.BTNCancel)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 643)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(1565, 66)
        Me.Panel3.TabIndex = 83
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "2d15fe95-144f-4bfa-b4fc-aa74804b62e1"
        Me.BTNOk.Location = New System.Drawing.Point(1340, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(100, 66)
        Me.BTNOk.TabIndex = 68
        Me.BTNOk.Text = "OK"
        '
        'Panel8
        '
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel8.Location = New System.Drawing.Point(1440, 0)
        Me.Panel8.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(25, 66)
        Me.Panel8.TabIndex = 71
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "7be4a290-9513-4b08-9b98-ab2aacea1d86"
        Me.BTNCancel.Location = New System.Drawing.Point(1465, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(100, 66)
        Me.BTNCancel.TabIndex = 69
        Me.BTNCancel.Text = "Cancel"
        '
        'TXT_Name
        '
        Me.TXT_Name.Location = New System.Drawing.Point(121, 23)
        Me.TXT_Name.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(260, 22)
        Me.TXT_Name.TabIndex = 8
        '
        'CBX_SHAPE_TYPE
        '
        Me.CBX_SHAPE_TYPE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SHAPE_TYPE.FormattingEnabled = True
        Me.CBX_SHAPE_TYPE.Items.AddRange(New Object() {"Circular", "Rectangular", "Horse shoe", "Oval", "User"})
        Me.CBX_SHAPE_TYPE.Location = New System.Drawing.Point(121, 55)
        Me.CBX_SHAPE_TYPE.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CBX_SHAPE_TYPE.Name = "CBX_SHAPE_TYPE"
        Me.CBX_SHAPE_TYPE.Size = New System.Drawing.Size(259, 24)
        Me.CBX_SHAPE_TYPE.TabIndex = 69
        '
        'PAN_MAIN
        '
        Me.PAN_MAIN.Controls.Add(Me.GRB_DRAW)
        Me.PAN_MAIN.Controls.Add(Me.GroupBox1)
        Me.PAN_MAIN.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_MAIN.Enabled = False
        Me.PAN_MAIN.Location = New System.Drawing.Point(295, 0)
        Me.PAN_MAIN.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.PAN_MAIN.Name = "PAN_MAIN"
        Me.PAN_MAIN.Size = New System.Drawing.Size(1270, 643)
        Me.PAN_MAIN.TabIndex = 84
        '
        'GRB_DRAW
        '
        Me.GRB_DRAW.Controls.Add(Me.DrawWindow)
        Me.GRB_DRAW.Controls.Add(Me.TAB_sections)
        Me.GRB_DRAW.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_DRAW.Location = New System.Drawing.Point(0, 97)
        Me.GRB_DRAW.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GRB_DRAW.Name = "GRB_DRAW"
        Me.GRB_DRAW.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GRB_DRAW.Size = New System.Drawing.Size(1270, 546)
        Me.GRB_DRAW.TabIndex = 72
        Me.GRB_DRAW.TabStop = False
        Me.GRB_DRAW.Text = "Section drawing"
        '
        'DrawWindow
        '
        Me.DrawWindow.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DrawWindow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DrawWindow.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DrawWindow.Location = New System.Drawing.Point(551, 19)
        Me.DrawWindow.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DrawWindow.Name = "DrawWindow"
        Me.DrawWindow.Size = New System.Drawing.Size(715, 523)
        Me.DrawWindow.TabIndex = 3
        Me.DrawWindow.TabStop = False
        '
        'TAB_sections
        '
        Me.TAB_sections.Controls.Add(Me.TabPage3)
        Me.TAB_sections.Controls.Add(Me.TabPage1)
        Me.TAB_sections.Controls.Add(Me.TabPage5)
        Me.TAB_sections.Controls.Add(Me.TabPage2)
        Me.TAB_sections.Controls.Add(Me.TabPage4)
        Me.TAB_sections.Dock = System.Windows.Forms.DockStyle.Left
        Me.TAB_sections.Location = New System.Drawing.Point(4, 19)
        Me.TAB_sections.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TAB_sections.Name = "TAB_sections"
        Me.TAB_sections.SelectedIndex = 0
        Me.TAB_sections.Size = New System.Drawing.Size(547, 523)
        Me.TAB_sections.TabIndex = 9
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage3.Controls.Add(Me.GroupBox4)
        Me.TabPage3.Controls.Add(Me.GroupBox2)
        Me.TabPage3.Location = New System.Drawing.Point(4, 25)
        Me.TabPage3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage3.Size = New System.Drawing.Size(539, 494)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "box"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.BTN_RecEditBase)
        Me.GroupBox4.Controls.Add(Me.Label16)
        Me.GroupBox4.Controls.Add(Me.CBX_RecLiningBase)
        Me.GroupBox4.Controls.Add(Me.BTN_RecEditWall)
        Me.GroupBox4.Controls.Add(Me.Label17)
        Me.GroupBox4.Controls.Add(Me.CBX_RecLiningWall)
        Me.GroupBox4.Controls.Add(Me.BTN_RecEditRoof)
        Me.GroupBox4.Controls.Add(Me.Label4)
        Me.GroupBox4.Controls.Add(Me.CBX_RecLiningRoof)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox4.Location = New System.Drawing.Point(4, 143)
        Me.GroupBox4.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox4.Size = New System.Drawing.Size(531, 192)
        Me.GroupBox4.TabIndex = 14
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Final lining properties"
        '
        'BTN_RecEditBase
        '
        Me.BTN_RecEditBase.Location = New System.Drawing.Point(464, 124)
        Me.BTN_RecEditBase.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BTN_RecEditBase.Name = "BTN_RecEditBase"
        Me.BTN_RecEditBase.Size = New System.Drawing.Size(56, 27)
        Me.BTN_RecEditBase.TabIndex = 98
        Me.BTN_RecEditBase.Text = "Edit "
        Me.BTN_RecEditBase.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(12, 124)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(145, 21)
        Me.Label16.TabIndex = 97
        Me.Label16.Text = "Base lining section:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_RecLiningBase
        '
        Me.CBX_RecLiningBase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_RecLiningBase.FormattingEnabled = True
        Me.CBX_RecLiningBase.Items.AddRange(New Object() {"Concrete", "Steel"})
        Me.CBX_RecLiningBase.Location = New System.Drawing.Point(165, 123)
        Me.CBX_RecLiningBase.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CBX_RecLiningBase.Name = "CBX_RecLiningBase"
        Me.CBX_RecLiningBase.Size = New System.Drawing.Size(289, 24)
        Me.CBX_RecLiningBase.TabIndex = 99
        '
        'BTN_RecEditWall
        '
        Me.BTN_RecEditWall.Location = New System.Drawing.Point(464, 78)
        Me.BTN_RecEditWall.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BTN_RecEditWall.Name = "BTN_RecEditWall"
        Me.BTN_RecEditWall.Size = New System.Drawing.Size(56, 27)
        Me.BTN_RecEditWall.TabIndex = 95
        Me.BTN_RecEditWall.Text = "Edit "
        Me.BTN_RecEditWall.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(12, 78)
        Me.Label17.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(145, 21)
        Me.Label17.TabIndex = 94
        Me.Label17.Text = "Wall lining section:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_RecLiningWall
        '
        Me.CBX_RecLiningWall.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_RecLiningWall.FormattingEnabled = True
        Me.CBX_RecLiningWall.Items.AddRange(New Object() {"Concrete", "Steel"})
        Me.CBX_RecLiningWall.Location = New System.Drawing.Point(165, 76)
        Me.CBX_RecLiningWall.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CBX_RecLiningWall.Name = "CBX_RecLiningWall"
        Me.CBX_RecLiningWall.Size = New System.Drawing.Size(289, 24)
        Me.CBX_RecLiningWall.TabIndex = 96
        '
        'BTN_RecEditRoof
        '
        Me.BTN_RecEditRoof.Location = New System.Drawing.Point(464, 30)
        Me.BTN_RecEditRoof.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BTN_RecEditRoof.Name = "BTN_RecEditRoof"
        Me.BTN_RecEditRoof.Size = New System.Drawing.Size(56, 27)
        Me.BTN_RecEditRoof.TabIndex = 88
        Me.BTN_RecEditRoof.Text = "Edit "
        Me.BTN_RecEditRoof.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(12, 31)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(145, 21)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "roof lining section:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_RecLiningRoof
        '
        Me.CBX_RecLiningRoof.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_RecLiningRoof.FormattingEnabled = True
        Me.CBX_RecLiningRoof.Items.AddRange(New Object() {"Concrete", "Steel"})
        Me.CBX_RecLiningRoof.Location = New System.Drawing.Point(165, 30)
        Me.CBX_RecLiningRoof.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CBX_RecLiningRoof.Name = "CBX_RecLiningRoof"
        Me.CBX_RecLiningRoof.Size = New System.Drawing.Size(289, 24)
        Me.CBX_RecLiningRoof.TabIndex = 87
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Panel10)
        Me.GroupBox2.Controls.Add(Me.Panel11)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Location = New System.Drawing.Point(4, 4)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox2.Size = New System.Drawing.Size(531, 139)
        Me.GroupBox2.TabIndex = 13
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Final lining properties"
        '
        'Panel10
        '
        Me.Panel10.Controls.Add(Me.LAB_L3)
        Me.Panel10.Controls.Add(Me.TXT_Rec_B)
        Me.Panel10.Controls.Add(Me.Label10)
        Me.Panel10.Location = New System.Drawing.Point(12, 23)
        Me.Panel10.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(308, 36)
        Me.Panel10.TabIndex = 5
        '
        'LAB_L3
        '
        Me.LAB_L3.AutoSize = True
        Me.LAB_L3.Location = New System.Drawing.Point(263, 10)
        Me.LAB_L3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LAB_L3.Name = "LAB_L3"
        Me.LAB_L3.Size = New System.Drawing.Size(16, 17)
        Me.LAB_L3.TabIndex = 8
        Me.LAB_L3.Text = "ft"
        '
        'TXT_Rec_B
        '
        Me.TXT_Rec_B.Location = New System.Drawing.Point(176, 4)
        Me.TXT_Rec_B.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TXT_Rec_B.Name = "TXT_Rec_B"
        Me.TXT_Rec_B.Size = New System.Drawing.Size(77, 22)
        Me.TXT_Rec_B.TabIndex = 7
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(51, 5)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(123, 21)
        Me.Label10.TabIndex = 6
        Me.Label10.Text = "Base width B"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel11
        '
        Me.Panel11.Controls.Add(Me.LAB_L4)
        Me.Panel11.Controls.Add(Me.TXT_Rec_H)
        Me.Panel11.Controls.Add(Me.Label12)
        Me.Panel11.Location = New System.Drawing.Point(12, 66)
        Me.Panel11.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(308, 32)
        Me.Panel11.TabIndex = 4
        '
        'LAB_L4
        '
        Me.LAB_L4.AutoSize = True
        Me.LAB_L4.Location = New System.Drawing.Point(263, 7)
        Me.LAB_L4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LAB_L4.Name = "LAB_L4"
        Me.LAB_L4.Size = New System.Drawing.Size(16, 17)
        Me.LAB_L4.TabIndex = 6
        Me.LAB_L4.Text = "ft"
        '
        'TXT_Rec_H
        '
        Me.TXT_Rec_H.Location = New System.Drawing.Point(176, 4)
        Me.TXT_Rec_H.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TXT_Rec_H.Name = "TXT_Rec_H"
        Me.TXT_Rec_H.Size = New System.Drawing.Size(77, 22)
        Me.TXT_Rec_H.TabIndex = 5
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(67, 5)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(107, 21)
        Me.Label12.TabIndex = 4
        Me.Label12.Text = "Height H"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.GroupBox5)
        Me.TabPage1.Controls.Add(Me.GRP_circ_InitialLining)
        Me.TabPage1.Controls.Add(Me.GroupBox6)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage1.Size = New System.Drawing.Size(539, 503)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Circle"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.BTN_Circ_edit_Final_I)
        Me.GroupBox5.Controls.Add(Me.Label28)
        Me.GroupBox5.Controls.Add(Me.CBX_cirFinalLining)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox5.Location = New System.Drawing.Point(4, 186)
        Me.GroupBox5.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox5.Size = New System.Drawing.Size(531, 75)
        Me.GroupBox5.TabIndex = 12
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Final lining properties"
        '
        'BTN_Circ_edit_Final_I
        '
        Me.BTN_Circ_edit_Final_I.Location = New System.Drawing.Point(464, 30)
        Me.BTN_Circ_edit_Final_I.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BTN_Circ_edit_Final_I.Name = "BTN_Circ_edit_Final_I"
        Me.BTN_Circ_edit_Final_I.Size = New System.Drawing.Size(56, 27)
        Me.BTN_Circ_edit_Final_I.TabIndex = 86
        Me.BTN_Circ_edit_Final_I.Text = "Edit "
        Me.BTN_Circ_edit_Final_I.UseVisualStyleBackColor = True
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(12, 31)
        Me.Label28.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(145, 21)
        Me.Label28.TabIndex = 3
        Me.Label28.Text = "final lining section:"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_cirFinalLining
        '
        Me.CBX_cirFinalLining.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_cirFinalLining.FormattingEnabled = True
        Me.CBX_cirFinalLining.Items.AddRange(New Object() {"Concrete", "Steel"})
        Me.CBX_cirFinalLining.Location = New System.Drawing.Point(165, 30)
        Me.CBX_cirFinalLining.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CBX_cirFinalLining.Name = "CBX_cirFinalLining"
        Me.CBX_cirFinalLining.Size = New System.Drawing.Size(289, 24)
        Me.CBX_cirFinalLining.TabIndex = 87
        '
        'GRP_circ_InitialLining
        '
        Me.GRP_circ_InitialLining.Controls.Add(Me.BTN_Circ_edit_Final_L)
        Me.GRP_circ_InitialLining.Controls.Add(Me.Label27)
        Me.GRP_circ_InitialLining.Controls.Add(Me.CBX_cirInitialLining)
        Me.GRP_circ_InitialLining.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRP_circ_InitialLining.Location = New System.Drawing.Point(4, 111)
        Me.GRP_circ_InitialLining.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GRP_circ_InitialLining.Name = "GRP_circ_InitialLining"
        Me.GRP_circ_InitialLining.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GRP_circ_InitialLining.Size = New System.Drawing.Size(531, 75)
        Me.GRP_circ_InitialLining.TabIndex = 8
        Me.GRP_circ_InitialLining.TabStop = False
        Me.GRP_circ_InitialLining.Text = "Initial lining properties"
        '
        'BTN_Circ_edit_Final_L
        '
        Me.BTN_Circ_edit_Final_L.Location = New System.Drawing.Point(464, 31)
        Me.BTN_Circ_edit_Final_L.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BTN_Circ_edit_Final_L.Name = "BTN_Circ_edit_Final_L"
        Me.BTN_Circ_edit_Final_L.Size = New System.Drawing.Size(56, 27)
        Me.BTN_Circ_edit_Final_L.TabIndex = 88
        Me.BTN_Circ_edit_Final_L.Text = "Edit "
        Me.BTN_Circ_edit_Final_L.UseVisualStyleBackColor = True
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(12, 31)
        Me.Label27.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(145, 21)
        Me.Label27.TabIndex = 3
        Me.Label27.Text = "Initial lining section:"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_cirInitialLining
        '
        Me.CBX_cirInitialLining.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_cirInitialLining.FormattingEnabled = True
        Me.CBX_cirInitialLining.Items.AddRange(New Object() {"Concrete", "Steel"})
        Me.CBX_cirInitialLining.Location = New System.Drawing.Point(165, 30)
        Me.CBX_cirInitialLining.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CBX_cirInitialLining.Name = "CBX_cirInitialLining"
        Me.CBX_cirInitialLining.Size = New System.Drawing.Size(289, 24)
        Me.CBX_cirInitialLining.TabIndex = 87
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.CHK_CircHasInitialLining)
        Me.GroupBox6.Controls.Add(Me.Panel1)
        Me.GroupBox6.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox6.Location = New System.Drawing.Point(4, 4)
        Me.GroupBox6.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox6.Size = New System.Drawing.Size(531, 107)
        Me.GroupBox6.TabIndex = 11
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Final lining properties"
        '
        'CHK_CircHasInitialLining
        '
        Me.CHK_CircHasInitialLining.AutoSize = True
        Me.CHK_CircHasInitialLining.Location = New System.Drawing.Point(16, 64)
        Me.CHK_CircHasInitialLining.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CHK_CircHasInitialLining.Name = "CHK_CircHasInitialLining"
        Me.CHK_CircHasInitialLining.Size = New System.Drawing.Size(240, 21)
        Me.CHK_CircHasInitialLining.TabIndex = 11
        Me.CHK_CircHasInitialLining.Text = "Has permanent and initial section"
        Me.CHK_CircHasInitialLining.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LAB_L5)
        Me.Panel1.Controls.Add(Me.TXT_CirR)
        Me.Panel1.Controls.Add(Me.Label26)
        Me.Panel1.Location = New System.Drawing.Point(12, 23)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(219, 33)
        Me.Panel1.TabIndex = 7
        '
        'LAB_L5
        '
        Me.LAB_L5.AutoSize = True
        Me.LAB_L5.Location = New System.Drawing.Point(163, 9)
        Me.LAB_L5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LAB_L5.Name = "LAB_L5"
        Me.LAB_L5.Size = New System.Drawing.Size(16, 17)
        Me.LAB_L5.TabIndex = 2
        Me.LAB_L5.Text = "ft"
        '
        'TXT_CirR
        '
        Me.TXT_CirR.Location = New System.Drawing.Point(76, 5)
        Me.TXT_CirR.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TXT_CirR.Name = "TXT_CirR"
        Me.TXT_CirR.Size = New System.Drawing.Size(77, 22)
        Me.TXT_CirR.TabIndex = 1
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(23, 6)
        Me.Label26.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(49, 21)
        Me.Label26.TabIndex = 0
        Me.Label26.Text = "r"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage5
        '
        Me.TabPage5.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage5.Controls.Add(Me.GroupBox8)
        Me.TabPage5.Controls.Add(Me.GroupBox10)
        Me.TabPage5.Location = New System.Drawing.Point(4, 25)
        Me.TabPage5.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage5.Size = New System.Drawing.Size(539, 503)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "HorseShoe"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.BTN_HSEditBase)
        Me.GroupBox8.Controls.Add(Me.Label13)
        Me.GroupBox8.Controls.Add(Me.CBX_HSLiningBase)
        Me.GroupBox8.Controls.Add(Me.BTN_HSEditWall)
        Me.GroupBox8.Controls.Add(Me.Label14)
        Me.GroupBox8.Controls.Add(Me.CBX_HSLiningWall)
        Me.GroupBox8.Controls.Add(Me.BTN_HSEditRoof)
        Me.GroupBox8.Controls.Add(Me.Label15)
        Me.GroupBox8.Controls.Add(Me.CBX_HSLiningRoof)
        Me.GroupBox8.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox8.Location = New System.Drawing.Point(4, 164)
        Me.GroupBox8.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox8.Size = New System.Drawing.Size(531, 192)
        Me.GroupBox8.TabIndex = 15
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Lining properties"
        '
        'BTN_HSEditBase
        '
        Me.BTN_HSEditBase.Location = New System.Drawing.Point(464, 124)
        Me.BTN_HSEditBase.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BTN_HSEditBase.Name = "BTN_HSEditBase"
        Me.BTN_HSEditBase.Size = New System.Drawing.Size(56, 27)
        Me.BTN_HSEditBase.TabIndex = 98
        Me.BTN_HSEditBase.Text = "Edit "
        Me.BTN_HSEditBase.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(12, 124)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(145, 21)
        Me.Label13.TabIndex = 97
        Me.Label13.Text = "Base lining section:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_HSLiningBase
        '
        Me.CBX_HSLiningBase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_HSLiningBase.FormattingEnabled = True
        Me.CBX_HSLiningBase.Items.AddRange(New Object() {"Concrete", "Steel"})
        Me.CBX_HSLiningBase.Location = New System.Drawing.Point(165, 123)
        Me.CBX_HSLiningBase.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CBX_HSLiningBase.Name = "CBX_HSLiningBase"
        Me.CBX_HSLiningBase.Size = New System.Drawing.Size(289, 24)
        Me.CBX_HSLiningBase.TabIndex = 99
        '
        'BTN_HSEditWall
        '
        Me.BTN_HSEditWall.Location = New System.Drawing.Point(464, 78)
        Me.BTN_HSEditWall.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BTN_HSEditWall.Name = "BTN_HSEditWall"
        Me.BTN_HSEditWall.Size = New System.Drawing.Size(56, 27)
        Me.BTN_HSEditWall.TabIndex = 95
        Me.BTN_HSEditWall.Text = "Edit "
        Me.BTN_HSEditWall.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(12, 78)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(145, 21)
        Me.Label14.TabIndex = 94
        Me.Label14.Text = "Wall lining section:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_HSLiningWall
        '
        Me.CBX_HSLiningWall.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_HSLiningWall.FormattingEnabled = True
        Me.CBX_HSLiningWall.Items.AddRange(New Object() {"Concrete", "Steel"})
        Me.CBX_HSLiningWall.Location = New System.Drawing.Point(165, 76)
        Me.CBX_HSLiningWall.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CBX_HSLiningWall.Name = "CBX_HSLiningWall"
        Me.CBX_HSLiningWall.Size = New System.Drawing.Size(289, 24)
        Me.CBX_HSLiningWall.TabIndex = 96
        '
        'BTN_HSEditRoof
        '
        Me.BTN_HSEditRoof.Location = New System.Drawing.Point(464, 30)
        Me.BTN_HSEditRoof.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BTN_HSEditRoof.Name = "BTN_HSEditRoof"
        Me.BTN_HSEditRoof.Size = New System.Drawing.Size(56, 27)
        Me.BTN_HSEditRoof.TabIndex = 88
        Me.BTN_HSEditRoof.Text = "Edit "
        Me.BTN_HSEditRoof.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(12, 31)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(145, 21)
        Me.Label15.TabIndex = 3
        Me.Label15.Text = "roof lining section:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_HSLiningRoof
        '
        Me.CBX_HSLiningRoof.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_HSLiningRoof.FormattingEnabled = True
        Me.CBX_HSLiningRoof.Items.AddRange(New Object() {"Concrete", "Steel"})
        Me.CBX_HSLiningRoof.Location = New System.Drawing.Point(165, 30)
        Me.CBX_HSLiningRoof.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CBX_HSLiningRoof.Name = "CBX_HSLiningRoof"
        Me.CBX_HSLiningRoof.Size = New System.Drawing.Size(289, 24)
        Me.CBX_HSLiningRoof.TabIndex = 87
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.Panel6)
        Me.GroupBox10.Controls.Add(Me.Panel7)
        Me.GroupBox10.Controls.Add(Me.Panel9)
        Me.GroupBox10.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox10.Location = New System.Drawing.Point(4, 4)
        Me.GroupBox10.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox10.Size = New System.Drawing.Size(531, 160)
        Me.GroupBox10.TabIndex = 14
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "Final lining properties"
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.LAB_L6)
        Me.Panel6.Controls.Add(Me.TXT_HS_B)
        Me.Panel6.Controls.Add(Me.Label42)
        Me.Panel6.Location = New System.Drawing.Point(12, 23)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(308, 36)
        Me.Panel6.TabIndex = 5
        '
        'LAB_L6
        '
        Me.LAB_L6.AutoSize = True
        Me.LAB_L6.Location = New System.Drawing.Point(263, 10)
        Me.LAB_L6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LAB_L6.Name = "LAB_L6"
        Me.LAB_L6.Size = New System.Drawing.Size(16, 17)
        Me.LAB_L6.TabIndex = 8
        Me.LAB_L6.Text = "ft"
        '
        'TXT_HS_B
        '
        Me.TXT_HS_B.Location = New System.Drawing.Point(176, 4)
        Me.TXT_HS_B.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TXT_HS_B.Name = "TXT_HS_B"
        Me.TXT_HS_B.Size = New System.Drawing.Size(77, 22)
        Me.TXT_HS_B.TabIndex = 7
        '
        'Label42
        '
        Me.Label42.Location = New System.Drawing.Point(51, 5)
        Me.Label42.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(123, 21)
        Me.Label42.TabIndex = 6
        Me.Label42.Text = "Base width B"
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.LAB_L8)
        Me.Panel7.Controls.Add(Me.TXT_HS_H)
        Me.Panel7.Controls.Add(Me.Label44)
        Me.Panel7.Location = New System.Drawing.Point(12, 107)
        Me.Panel7.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(308, 32)
        Me.Panel7.TabIndex = 4
        '
        'LAB_L8
        '
        Me.LAB_L8.AutoSize = True
        Me.LAB_L8.Location = New System.Drawing.Point(263, 7)
        Me.LAB_L8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LAB_L8.Name = "LAB_L8"
        Me.LAB_L8.Size = New System.Drawing.Size(16, 17)
        Me.LAB_L8.TabIndex = 6
        Me.LAB_L8.Text = "ft"
        '
        'TXT_HS_H
        '
        Me.TXT_HS_H.Location = New System.Drawing.Point(176, 4)
        Me.TXT_HS_H.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TXT_HS_H.Name = "TXT_HS_H"
        Me.TXT_HS_H.Size = New System.Drawing.Size(77, 22)
        Me.TXT_HS_H.TabIndex = 5
        '
        'Label44
        '
        Me.Label44.Location = New System.Drawing.Point(28, 5)
        Me.Label44.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(145, 23)
        Me.Label44.TabIndex = 4
        Me.Label44.Text = "crown Height Hr"
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.LAB_L7)
        Me.Panel9.Controls.Add(Me.TXT_HS_r)
        Me.Panel9.Controls.Add(Me.Label46)
        Me.Panel9.Location = New System.Drawing.Point(12, 66)
        Me.Panel9.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(308, 33)
        Me.Panel9.TabIndex = 3
        '
        'LAB_L7
        '
        Me.LAB_L7.AutoSize = True
        Me.LAB_L7.Location = New System.Drawing.Point(263, 9)
        Me.LAB_L7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LAB_L7.Name = "LAB_L7"
        Me.LAB_L7.Size = New System.Drawing.Size(16, 17)
        Me.LAB_L7.TabIndex = 2
        Me.LAB_L7.Text = "ft"
        '
        'TXT_HS_r
        '
        Me.TXT_HS_r.Location = New System.Drawing.Point(176, 5)
        Me.TXT_HS_r.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TXT_HS_r.Name = "TXT_HS_r"
        Me.TXT_HS_r.Size = New System.Drawing.Size(77, 22)
        Me.TXT_HS_r.TabIndex = 1
        '
        'Label46
        '
        Me.Label46.Location = New System.Drawing.Point(55, 6)
        Me.Label46.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(117, 18)
        Me.Label46.TabIndex = 0
        Me.Label46.Text = "Wall Height Hw"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage2.Controls.Add(Me.GRP_ovalHorBASE)
        Me.TabPage2.Controls.Add(Me.GroupBox9)
        Me.TabPage2.Controls.Add(Me.GroupBox7)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage2.Size = New System.Drawing.Size(539, 503)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Oval"
        '
        'GRP_ovalHorBASE
        '
        Me.GRP_ovalHorBASE.Controls.Add(Me.Panel2)
        Me.GRP_ovalHorBASE.Controls.Add(Me.BTN_OVALEditBase)
        Me.GRP_ovalHorBASE.Controls.Add(Me.Label6)
        Me.GRP_ovalHorBASE.Controls.Add(Me.CBX_OVALLiningBase)
        Me.GRP_ovalHorBASE.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRP_ovalHorBASE.Location = New System.Drawing.Point(4, 230)
        Me.GRP_ovalHorBASE.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GRP_ovalHorBASE.Name = "GRP_ovalHorBASE"
        Me.GRP_ovalHorBASE.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GRP_ovalHorBASE.Size = New System.Drawing.Size(531, 138)
        Me.GRP_ovalHorBASE.TabIndex = 14
        Me.GRP_ovalHorBASE.TabStop = False
        Me.GRP_ovalHorBASE.Text = "Horizontal Base"
        Me.GRP_ovalHorBASE.Visible = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.LAB_L11)
        Me.Panel2.Controls.Add(Me.TXT_Oval_H)
        Me.Panel2.Controls.Add(Me.Label11)
        Me.Panel2.Location = New System.Drawing.Point(12, 33)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(308, 33)
        Me.Panel2.TabIndex = 92
        '
        'LAB_L11
        '
        Me.LAB_L11.AutoSize = True
        Me.LAB_L11.Location = New System.Drawing.Point(263, 9)
        Me.LAB_L11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LAB_L11.Name = "LAB_L11"
        Me.LAB_L11.Size = New System.Drawing.Size(16, 17)
        Me.LAB_L11.TabIndex = 2
        Me.LAB_L11.Text = "ft"
        '
        'TXT_Oval_H
        '
        Me.TXT_Oval_H.Location = New System.Drawing.Point(176, 5)
        Me.TXT_Oval_H.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TXT_Oval_H.Name = "TXT_Oval_H"
        Me.TXT_Oval_H.Size = New System.Drawing.Size(77, 22)
        Me.TXT_Oval_H.TabIndex = 1
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(41, 6)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(131, 18)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = " Height H:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BTN_OVALEditBase
        '
        Me.BTN_OVALEditBase.Location = New System.Drawing.Point(460, 95)
        Me.BTN_OVALEditBase.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BTN_OVALEditBase.Name = "BTN_OVALEditBase"
        Me.BTN_OVALEditBase.Size = New System.Drawing.Size(56, 27)
        Me.BTN_OVALEditBase.TabIndex = 91
        Me.BTN_OVALEditBase.Text = "Edit "
        Me.BTN_OVALEditBase.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 96)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(145, 21)
        Me.Label6.TabIndex = 89
        Me.Label6.Text = "lining section:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_OVALLiningBase
        '
        Me.CBX_OVALLiningBase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_OVALLiningBase.FormattingEnabled = True
        Me.CBX_OVALLiningBase.Items.AddRange(New Object() {"Concrete", "Steel"})
        Me.CBX_OVALLiningBase.Location = New System.Drawing.Point(161, 95)
        Me.CBX_OVALLiningBase.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CBX_OVALLiningBase.Name = "CBX_OVALLiningBase"
        Me.CBX_OVALLiningBase.Size = New System.Drawing.Size(289, 24)
        Me.CBX_OVALLiningBase.TabIndex = 90
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.BTN_OVALEditWall)
        Me.GroupBox9.Controls.Add(Me.Label5)
        Me.GroupBox9.Controls.Add(Me.CBX_OVALLiningWall)
        Me.GroupBox9.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox9.Location = New System.Drawing.Point(4, 164)
        Me.GroupBox9.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox9.Size = New System.Drawing.Size(531, 66)
        Me.GroupBox9.TabIndex = 13
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "lining properties"
        '
        'BTN_OVALEditWall
        '
        Me.BTN_OVALEditWall.Location = New System.Drawing.Point(460, 18)
        Me.BTN_OVALEditWall.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BTN_OVALEditWall.Name = "BTN_OVALEditWall"
        Me.BTN_OVALEditWall.Size = New System.Drawing.Size(56, 27)
        Me.BTN_OVALEditWall.TabIndex = 91
        Me.BTN_OVALEditWall.Text = "Edit "
        Me.BTN_OVALEditWall.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 20)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(145, 21)
        Me.Label5.TabIndex = 89
        Me.Label5.Text = "lining section:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_OVALLiningWall
        '
        Me.CBX_OVALLiningWall.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_OVALLiningWall.FormattingEnabled = True
        Me.CBX_OVALLiningWall.Items.AddRange(New Object() {"Concrete", "Steel"})
        Me.CBX_OVALLiningWall.Location = New System.Drawing.Point(161, 18)
        Me.CBX_OVALLiningWall.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CBX_OVALLiningWall.Name = "CBX_OVALLiningWall"
        Me.CBX_OVALLiningWall.Size = New System.Drawing.Size(289, 24)
        Me.CBX_OVALLiningWall.TabIndex = 90
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.CHK_OVAL_hasbase)
        Me.GroupBox7.Controls.Add(Me.Panel5)
        Me.GroupBox7.Controls.Add(Me.Panel4)
        Me.GroupBox7.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox7.Location = New System.Drawing.Point(4, 4)
        Me.GroupBox7.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox7.Size = New System.Drawing.Size(531, 160)
        Me.GroupBox7.TabIndex = 12
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Final lining properties"
        '
        'CHK_OVAL_hasbase
        '
        Me.CHK_OVAL_hasbase.AutoSize = True
        Me.CHK_OVAL_hasbase.Enabled = False
        Me.CHK_OVAL_hasbase.Location = New System.Drawing.Point(24, 121)
        Me.CHK_OVAL_hasbase.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CHK_OVAL_hasbase.Name = "CHK_OVAL_hasbase"
        Me.CHK_OVAL_hasbase.Size = New System.Drawing.Size(159, 21)
        Me.CHK_OVAL_hasbase.TabIndex = 12
        Me.CHK_OVAL_hasbase.Text = "Has Horizontal Base"
        Me.CHK_OVAL_hasbase.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.LAB_L9)
        Me.Panel5.Controls.Add(Me.TXT_OVAL_rH)
        Me.Panel5.Controls.Add(Me.Label34)
        Me.Panel5.Location = New System.Drawing.Point(12, 23)
        Me.Panel5.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(308, 36)
        Me.Panel5.TabIndex = 5
        '
        'LAB_L9
        '
        Me.LAB_L9.AutoSize = True
        Me.LAB_L9.Location = New System.Drawing.Point(263, 10)
        Me.LAB_L9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LAB_L9.Name = "LAB_L9"
        Me.LAB_L9.Size = New System.Drawing.Size(16, 17)
        Me.LAB_L9.TabIndex = 8
        Me.LAB_L9.Text = "ft"
        '
        'TXT_OVAL_rH
        '
        Me.TXT_OVAL_rH.Location = New System.Drawing.Point(176, 4)
        Me.TXT_OVAL_rH.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TXT_OVAL_rH.Name = "TXT_OVAL_rH"
        Me.TXT_OVAL_rH.Size = New System.Drawing.Size(77, 22)
        Me.TXT_OVAL_rH.TabIndex = 7
        '
        'Label34
        '
        Me.Label34.Location = New System.Drawing.Point(51, 5)
        Me.Label34.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(123, 21)
        Me.Label34.TabIndex = 6
        Me.Label34.Text = "Hor. Radius rH:"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.LAB_L10)
        Me.Panel4.Controls.Add(Me.TXT_OVAL_rV)
        Me.Panel4.Controls.Add(Me.Label32)
        Me.Panel4.Location = New System.Drawing.Point(12, 66)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(308, 33)
        Me.Panel4.TabIndex = 3
        '
        'LAB_L10
        '
        Me.LAB_L10.AutoSize = True
        Me.LAB_L10.Location = New System.Drawing.Point(263, 9)
        Me.LAB_L10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LAB_L10.Name = "LAB_L10"
        Me.LAB_L10.Size = New System.Drawing.Size(16, 17)
        Me.LAB_L10.TabIndex = 2
        Me.LAB_L10.Text = "ft"
        '
        'TXT_OVAL_rV
        '
        Me.TXT_OVAL_rV.Location = New System.Drawing.Point(176, 5)
        Me.TXT_OVAL_rV.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TXT_OVAL_rV.Name = "TXT_OVAL_rV"
        Me.TXT_OVAL_rV.Size = New System.Drawing.Size(77, 22)
        Me.TXT_OVAL_rV.TabIndex = 1
        '
        'Label32
        '
        Me.Label32.Location = New System.Drawing.Point(41, 6)
        Me.Label32.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(131, 18)
        Me.Label32.TabIndex = 0
        Me.Label32.Text = "Ver. Radius rV:"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage4
        '
        Me.TabPage4.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage4.Controls.Add(Me.GRP_user)
        Me.TabPage4.Location = New System.Drawing.Point(4, 25)
        Me.TabPage4.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage4.Size = New System.Drawing.Size(539, 503)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "UserDefined"
        '
        'GRP_user
        '
        Me.GRP_user.Controls.Add(Me.GRPB_segmentLining)
        Me.GRP_user.Controls.Add(Me.DGV_segments)
        Me.GRP_user.Controls.Add(Me.Label2)
        Me.GRP_user.Controls.Add(Me.Button1)
        Me.GRP_user.Location = New System.Drawing.Point(17, 7)
        Me.GRP_user.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GRP_user.Name = "GRP_user"
        Me.GRP_user.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GRP_user.Size = New System.Drawing.Size(512, 380)
        Me.GRP_user.TabIndex = 0
        Me.GRP_user.TabStop = False
        Me.GRP_user.Text = "User Defined Section:"
        '
        'GRPB_segmentLining
        '
        Me.GRPB_segmentLining.Controls.Add(Me.BTN_SEG_delete)
        Me.GRPB_segmentLining.Controls.Add(Me.BTN_SEG_add)
        Me.GRPB_segmentLining.Controls.Add(Me.DGV_linings)
        Me.GRPB_segmentLining.Enabled = False
        Me.GRPB_segmentLining.Location = New System.Drawing.Point(12, 176)
        Me.GRPB_segmentLining.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GRPB_segmentLining.Name = "GRPB_segmentLining"
        Me.GRPB_segmentLining.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GRPB_segmentLining.Size = New System.Drawing.Size(472, 185)
        Me.GRPB_segmentLining.TabIndex = 87
        Me.GRPB_segmentLining.TabStop = False
        Me.GRPB_segmentLining.Text = "Segment Lining"
        '
        'BTN_SEG_delete
        '
        Me.BTN_SEG_delete.Id = "87a973bf-ace2-4680-8903-e53cddbc3d8c"
        Me.BTN_SEG_delete.Location = New System.Drawing.Point(252, 153)
        Me.BTN_SEG_delete.Name = "BTN_SEG_delete"
        Me.BTN_SEG_delete.Size = New System.Drawing.Size(112, 32)
        Me.BTN_SEG_delete.TabIndex = 100
        Me.BTN_SEG_delete.Text = "Delete Lining"
        '
        'BTN_SEG_add
        '
        Me.BTN_SEG_add.Id = "062eec2d-b350-467e-b968-519f1171f9ff"
        Me.BTN_SEG_add.Location = New System.Drawing.Point(131, 153)
        Me.BTN_SEG_add.Name = "BTN_SEG_add"
        Me.BTN_SEG_add.Size = New System.Drawing.Size(100, 32)
        Me.BTN_SEG_add.TabIndex = 99
        Me.BTN_SEG_add.Text = "Add Lining"
        '
        'DGV_linings
        '
        Me.DGV_linings.AllowUserToAddRows = False
        Me.DGV_linings.AllowUserToDeleteRows = False
        Me.DGV_linings.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGV_linings.BackgroundColor = System.Drawing.SystemColors.ButtonHighlight
        Me.DGV_linings.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_linings.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DGV_USER_NAME, Me.DGV_USER_SECTION, Me.Edit})
        Me.DGV_linings.GridColor = System.Drawing.SystemColors.ButtonHighlight
        Me.DGV_linings.Location = New System.Drawing.Point(12, 23)
        Me.DGV_linings.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DGV_linings.MultiSelect = False
        Me.DGV_linings.Name = "DGV_linings"
        Me.DGV_linings.RowHeadersWidth = 51
        Me.DGV_linings.Size = New System.Drawing.Size(452, 118)
        Me.DGV_linings.TabIndex = 0
        '
        'DGV_USER_NAME
        '
        Me.DGV_USER_NAME.HeaderText = "name"
        Me.DGV_USER_NAME.MinimumWidth = 6
        Me.DGV_USER_NAME.Name = "DGV_USER_NAME"
        '
        'DGV_USER_SECTION
        '
        Me.DGV_USER_SECTION.HeaderText = "Lining Section"
        Me.DGV_USER_SECTION.MinimumWidth = 6
        Me.DGV_USER_SECTION.Name = "DGV_USER_SECTION"
        '
        'Edit
        '
        Me.Edit.HeaderText = "Edit lining Section"
        Me.Edit.MinimumWidth = 6
        Me.Edit.Name = "Edit"
        '
        'DGV_segments
        '
        Me.DGV_segments.AllowUserToAddRows = False
        Me.DGV_segments.AllowUserToDeleteRows = False
        Me.DGV_segments.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGV_segments.BackgroundColor = System.Drawing.SystemColors.ButtonHighlight
        Me.DGV_segments.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_segments.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn5, Me.DataGridViewTextBoxColumn6})
        Me.DGV_segments.GridColor = System.Drawing.SystemColors.ButtonHighlight
        Me.DGV_segments.Location = New System.Drawing.Point(12, 64)
        Me.DGV_segments.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DGV_segments.MultiSelect = False
        Me.DGV_segments.Name = "DGV_segments"
        Me.DGV_segments.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.DGV_segments.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_segments.Size = New System.Drawing.Size(300, 91)
        Me.DGV_segments.TabIndex = 86
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.HeaderText = "id"
        Me.DataGridViewTextBoxColumn5.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.HeaderText = "name"
        Me.DataGridViewTextBoxColumn6.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 31)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(196, 23)
        Me.Label2.TabIndex = 85
        Me.Label2.Text = "Draw user defined section:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(212, 28)
        Me.Button1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(100, 28)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Draw/Edit"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Button2N)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.LAB_KX1)
        Me.GroupBox1.Controls.Add(Me.TXT_Permeability)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.CBX_SHAPE_TYPE)
        Me.GroupBox1.Controls.Add(Me.TXT_Name)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox1.Size = New System.Drawing.Size(1270, 97)
        Me.GroupBox1.TabIndex = 70
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Name and section type"
        '
        'Button2N
        '
        Me.Button2N.Id = "9f425150-53f2-4035-b9aa-b50dfd28c70e"
        Me.Button2N.Location = New System.Drawing.Point(772, 27)
        Me.Button2N.Name = "Button2N"
        Me.Button2N.Size = New System.Drawing.Size(28, 25)
        Me.Button2N.TabIndex = 75
        Me.Button2N.Text = ">"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(405, 27)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(145, 21)
        Me.Label3.TabIndex = 74
        Me.Label3.Text = "Permeability:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_KX1
        '
        Me.LAB_KX1.AutoSize = True
        Me.LAB_KX1.Location = New System.Drawing.Point(711, 32)
        Me.LAB_KX1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LAB_KX1.Name = "LAB_KX1"
        Me.LAB_KX1.Size = New System.Drawing.Size(16, 17)
        Me.LAB_KX1.TabIndex = 73
        Me.LAB_KX1.Text = "ft"
        '
        'TXT_Permeability
        '
        Me.TXT_Permeability.Location = New System.Drawing.Point(551, 26)
        Me.TXT_Permeability.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TXT_Permeability.Name = "TXT_Permeability"
        Me.TXT_Permeability.Size = New System.Drawing.Size(151, 22)
        Me.TXT_Permeability.TabIndex = 72
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(9, 62)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(105, 20)
        Me.Label9.TabIndex = 71
        Me.Label9.Text = "Shape"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(9, 26)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(105, 20)
        Me.Label8.TabIndex = 70
        Me.Label8.Text = "Section name"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'CNTM_Perm
        '
        Me.CNTM_Perm.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.CNTM_Perm.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConcreteLining10E10MsecToolStripMenuItem, Me.ConcreteWithGrouting1510E10MsecToolStripMenuItem, Me.Permeable0001MsecToolStripMenuItem})
        Me.CNTM_Perm.Name = "CNTM_Perm"
        Me.CNTM_Perm.Size = New System.Drawing.Size(348, 76)
        '
        'ConcreteLining10E10MsecToolStripMenuItem
        '
        Me.ConcreteLining10E10MsecToolStripMenuItem.Name = "ConcreteLining10E10MsecToolStripMenuItem"
        Me.ConcreteLining10E10MsecToolStripMenuItem.Size = New System.Drawing.Size(347, 24)
        Me.ConcreteLining10E10MsecToolStripMenuItem.Tag = "0.0000000001"
        Me.ConcreteLining10E10MsecToolStripMenuItem.Text = "Concrete lining 10E-10 m/sec"
        '
        'ConcreteWithGrouting1510E10MsecToolStripMenuItem
        '
        Me.ConcreteWithGrouting1510E10MsecToolStripMenuItem.Name = "ConcreteWithGrouting1510E10MsecToolStripMenuItem"
        Me.ConcreteWithGrouting1510E10MsecToolStripMenuItem.Size = New System.Drawing.Size(347, 24)
        Me.ConcreteWithGrouting1510E10MsecToolStripMenuItem.Tag = "0.000000000150"
        Me.ConcreteWithGrouting1510E10MsecToolStripMenuItem.Text = "Concrete with grouting 1.5 10E-10 m/sec"
        '
        'Permeable0001MsecToolStripMenuItem
        '
        Me.Permeable0001MsecToolStripMenuItem.Name = "Permeable0001MsecToolStripMenuItem"
        Me.Permeable0001MsecToolStripMenuItem.Size = New System.Drawing.Size(347, 24)
        Me.Permeable0001MsecToolStripMenuItem.Tag = "0.001"
        Me.Permeable0001MsecToolStripMenuItem.Text = "Permeable 0.001 m/sec"
        '
        'FRM_TunnelSec
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1565, 709)
        Me.Controls.Add(Me.PAN_MAIN)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Panel3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_TunnelSec"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Tunnel Editor and Wizard"
        Me.GroupBox3.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.PAN_MAIN.ResumeLayout(False)
        Me.GRB_DRAW.ResumeLayout(False)
        CType(Me.DrawWindow, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TAB_sections.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.Panel10.ResumeLayout(False)
        Me.Panel10.PerformLayout()
        Me.Panel11.ResumeLayout(False)
        Me.Panel11.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GRP_circ_InitialLining.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox10.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.GRP_ovalHorBASE.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.GRP_user.ResumeLayout(False)
        Me.GRPB_segmentLining.ResumeLayout(False)
        CType(Me.DGV_linings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGV_segments, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CNTM_Perm.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
