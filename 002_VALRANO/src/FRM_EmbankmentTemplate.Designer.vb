<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_EmbankmentTemplate
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_EmbankmentTemplate))
        Me.Panel1 = New Elegant.Ui.Panel()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.Panel2 = New Elegant.Ui.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.GRB_EMBANKMENT = New System.Windows.Forms.GroupBox()
        Me.PAN_WALL = New System.Windows.Forms.Panel()
        Me.PAN_Wall_1 = New System.Windows.Forms.Panel()
        Me.PAN_Wall_Stick = New System.Windows.Forms.Panel()
        Me.PAN_WALL_5 = New System.Windows.Forms.Panel()
        Me.PAN_STICKUP = New System.Windows.Forms.Panel()
        Me.LAB_L6 = New System.Windows.Forms.Label()
        Me.TXT_Stickup = New System.Windows.Forms.TextBox()
        Me.CHK_SpecifyStickUpEL = New System.Windows.Forms.CheckBox()
        Me.PAN_WALL3 = New System.Windows.Forms.Panel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.BTN_EDIT_WALL = New Elegant.Ui.Button()
        Me.CBX_WallSection = New System.Windows.Forms.ComboBox()
        Me.LAB_L4 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TXT_EmbedBelow = New System.Windows.Forms.TextBox()
        Me.CHK_UseWall = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CBX_SOIL_TYPE = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TXT_SLOPE_R_H = New System.Windows.Forms.TextBox()
        Me.TXT_SLOPE_R_V = New System.Windows.Forms.TextBox()
        Me.TXT_SLOPE_L_H = New System.Windows.Forms.TextBox()
        Me.LAB_L3 = New System.Windows.Forms.Label()
        Me.TXT_Width = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TXT_SLOPE_L_V = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LAB_L2 = New System.Windows.Forms.Label()
        Me.TXT_EL = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.GRB_EMBANKMENT.SuspendLayout()
        Me.PAN_WALL.SuspendLayout()
        Me.PAN_WALL_5.SuspendLayout()
        Me.PAN_STICKUP.SuspendLayout()
        Me.PAN_WALL3.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 315)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(702, 22)
        Me.Panel1.TabIndex = 4
        Me.Panel1.Text = "Panel1"
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "33946cc1-2a6d-4409-ad2d-18bd5192398c"
        Me.BTNOk.Location = New System.Drawing.Point(529, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 22)
        Me.BTNOk.TabIndex = 39
        Me.BTNOk.Text = "OK"
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(604, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(23, 22)
        Me.Panel2.TabIndex = 41
        Me.Panel2.Text = "Panel2"
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "94c3ad13-c6a0-4556-b1cc-486cb1d4d511"
        Me.BTNCancel.Location = New System.Drawing.Point(627, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 22)
        Me.BTNCancel.TabIndex = 40
        Me.BTNCancel.Text = "Cancel"
        '
        'GRB_EMBANKMENT
        '
        Me.GRB_EMBANKMENT.Controls.Add(Me.PAN_WALL)
        Me.GRB_EMBANKMENT.Controls.Add(Me.PAN_WALL_5)
        Me.GRB_EMBANKMENT.Controls.Add(Me.PAN_WALL3)
        Me.GRB_EMBANKMENT.Controls.Add(Me.CHK_UseWall)
        Me.GRB_EMBANKMENT.Controls.Add(Me.Label8)
        Me.GRB_EMBANKMENT.Controls.Add(Me.TXT_Name)
        Me.GRB_EMBANKMENT.Controls.Add(Me.Label6)
        Me.GRB_EMBANKMENT.Controls.Add(Me.CBX_SOIL_TYPE)
        Me.GRB_EMBANKMENT.Controls.Add(Me.Label5)
        Me.GRB_EMBANKMENT.Controls.Add(Me.Label1)
        Me.GRB_EMBANKMENT.Controls.Add(Me.TXT_SLOPE_R_H)
        Me.GRB_EMBANKMENT.Controls.Add(Me.TXT_SLOPE_R_V)
        Me.GRB_EMBANKMENT.Controls.Add(Me.TXT_SLOPE_L_H)
        Me.GRB_EMBANKMENT.Controls.Add(Me.LAB_L3)
        Me.GRB_EMBANKMENT.Controls.Add(Me.TXT_Width)
        Me.GRB_EMBANKMENT.Controls.Add(Me.Label7)
        Me.GRB_EMBANKMENT.Controls.Add(Me.Label4)
        Me.GRB_EMBANKMENT.Controls.Add(Me.TXT_SLOPE_L_V)
        Me.GRB_EMBANKMENT.Controls.Add(Me.Label3)
        Me.GRB_EMBANKMENT.Controls.Add(Me.LAB_L2)
        Me.GRB_EMBANKMENT.Controls.Add(Me.TXT_EL)
        Me.GRB_EMBANKMENT.Controls.Add(Me.Label2)
        Me.GRB_EMBANKMENT.Controls.Add(Me.PictureBox1)
        Me.GRB_EMBANKMENT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_EMBANKMENT.Location = New System.Drawing.Point(0, 0)
        Me.GRB_EMBANKMENT.Name = "GRB_EMBANKMENT"
        Me.GRB_EMBANKMENT.Size = New System.Drawing.Size(702, 315)
        Me.GRB_EMBANKMENT.TabIndex = 49
        Me.GRB_EMBANKMENT.TabStop = False
        Me.GRB_EMBANKMENT.Text = "Embankment Information"
        '
        'PAN_WALL
        '
        Me.PAN_WALL.Controls.Add(Me.PAN_Wall_1)
        Me.PAN_WALL.Controls.Add(Me.PAN_Wall_Stick)
        Me.PAN_WALL.Location = New System.Drawing.Point(331, 116)
        Me.PAN_WALL.Name = "PAN_WALL"
        Me.PAN_WALL.Size = New System.Drawing.Size(16, 192)
        Me.PAN_WALL.TabIndex = 32
        Me.PAN_WALL.Visible = False
        '
        'PAN_Wall_1
        '
        Me.PAN_Wall_1.BackColor = System.Drawing.Color.Silver
        Me.PAN_Wall_1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_Wall_1.Location = New System.Drawing.Point(0, 30)
        Me.PAN_Wall_1.Name = "PAN_Wall_1"
        Me.PAN_Wall_1.Size = New System.Drawing.Size(16, 162)
        Me.PAN_Wall_1.TabIndex = 27
        '
        'PAN_Wall_Stick
        '
        Me.PAN_Wall_Stick.BackColor = System.Drawing.Color.Silver
        Me.PAN_Wall_Stick.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_Wall_Stick.Location = New System.Drawing.Point(0, 0)
        Me.PAN_Wall_Stick.Name = "PAN_Wall_Stick"
        Me.PAN_Wall_Stick.Size = New System.Drawing.Size(16, 192)
        Me.PAN_Wall_Stick.TabIndex = 29
        Me.PAN_Wall_Stick.Visible = False
        '
        'PAN_WALL_5
        '
        Me.PAN_WALL_5.Controls.Add(Me.PAN_STICKUP)
        Me.PAN_WALL_5.Controls.Add(Me.CHK_SpecifyStickUpEL)
        Me.PAN_WALL_5.Location = New System.Drawing.Point(353, 112)
        Me.PAN_WALL_5.Name = "PAN_WALL_5"
        Me.PAN_WALL_5.Size = New System.Drawing.Size(289, 26)
        Me.PAN_WALL_5.TabIndex = 31
        Me.PAN_WALL_5.Visible = False
        '
        'PAN_STICKUP
        '
        Me.PAN_STICKUP.Controls.Add(Me.Label11)
        Me.PAN_STICKUP.Controls.Add(Me.LAB_L6)
        Me.PAN_STICKUP.Controls.Add(Me.TXT_Stickup)
        Me.PAN_STICKUP.Dock = System.Windows.Forms.DockStyle.Right
        Me.PAN_STICKUP.Location = New System.Drawing.Point(128, 0)
        Me.PAN_STICKUP.Name = "PAN_STICKUP"
        Me.PAN_STICKUP.Size = New System.Drawing.Size(161, 26)
        Me.PAN_STICKUP.TabIndex = 31
        Me.PAN_STICKUP.Visible = False
        '
        'LAB_L6
        '
        Me.LAB_L6.Location = New System.Drawing.Point(123, 4)
        Me.LAB_L6.Name = "LAB_L6"
        Me.LAB_L6.Size = New System.Drawing.Size(30, 16)
        Me.LAB_L6.TabIndex = 22
        Me.LAB_L6.Text = "ksf"
        Me.LAB_L6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Stickup
        '
        Me.TXT_Stickup.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Stickup.Location = New System.Drawing.Point(49, 3)
        Me.TXT_Stickup.Name = "TXT_Stickup"
        Me.TXT_Stickup.Size = New System.Drawing.Size(68, 20)
        Me.TXT_Stickup.TabIndex = 20
        '
        'CHK_SpecifyStickUpEL
        '
        Me.CHK_SpecifyStickUpEL.AutoSize = True
        Me.CHK_SpecifyStickUpEL.Location = New System.Drawing.Point(2, 2)
        Me.CHK_SpecifyStickUpEL.Name = "CHK_SpecifyStickUpEL"
        Me.CHK_SpecifyStickUpEL.Size = New System.Drawing.Size(109, 17)
        Me.CHK_SpecifyStickUpEL.TabIndex = 30
        Me.CHK_SpecifyStickUpEL.Text = "Stickup Elevation"
        Me.CHK_SpecifyStickUpEL.UseVisualStyleBackColor = True
        '
        'PAN_WALL3
        '
        Me.PAN_WALL3.BackColor = System.Drawing.Color.Transparent
        Me.PAN_WALL3.Controls.Add(Me.Label10)
        Me.PAN_WALL3.Controls.Add(Me.BTN_EDIT_WALL)
        Me.PAN_WALL3.Controls.Add(Me.CBX_WallSection)
        Me.PAN_WALL3.Controls.Add(Me.LAB_L4)
        Me.PAN_WALL3.Controls.Add(Me.Label9)
        Me.PAN_WALL3.Controls.Add(Me.TXT_EmbedBelow)
        Me.PAN_WALL3.Location = New System.Drawing.Point(350, 248)
        Me.PAN_WALL3.Name = "PAN_WALL3"
        Me.PAN_WALL3.Size = New System.Drawing.Size(346, 60)
        Me.PAN_WALL3.TabIndex = 28
        Me.PAN_WALL3.Visible = False
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(3, 6)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(103, 16)
        Me.Label10.TabIndex = 43
        Me.Label10.Text = "Wall section"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BTN_EDIT_WALL
        '
        Me.BTN_EDIT_WALL.Id = "9533de7e-cc1e-45d1-90bd-ee4ebcc0a9b5"
        Me.BTN_EDIT_WALL.Location = New System.Drawing.Point(251, 2)
        Me.BTN_EDIT_WALL.Name = "BTN_EDIT_WALL"
        Me.BTN_EDIT_WALL.Size = New System.Drawing.Size(64, 22)
        Me.BTN_EDIT_WALL.TabIndex = 42
        Me.BTN_EDIT_WALL.Text = "Edit/Add"
        '
        'CBX_WallSection
        '
        Me.CBX_WallSection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_WallSection.FormattingEnabled = True
        Me.CBX_WallSection.Location = New System.Drawing.Point(107, 3)
        Me.CBX_WallSection.Name = "CBX_WallSection"
        Me.CBX_WallSection.Size = New System.Drawing.Size(141, 21)
        Me.CBX_WallSection.TabIndex = 24
        '
        'LAB_L4
        '
        Me.LAB_L4.Location = New System.Drawing.Point(253, 33)
        Me.LAB_L4.Name = "LAB_L4"
        Me.LAB_L4.Size = New System.Drawing.Size(30, 16)
        Me.LAB_L4.TabIndex = 21
        Me.LAB_L4.Text = "ksf"
        Me.LAB_L4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(32, 31)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(146, 16)
        Me.Label9.TabIndex = 20
        Me.Label9.Text = "Wall Embedment Below Base"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_EmbedBelow
        '
        Me.TXT_EmbedBelow.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_EmbedBelow.Location = New System.Drawing.Point(181, 30)
        Me.TXT_EmbedBelow.Name = "TXT_EmbedBelow"
        Me.TXT_EmbedBelow.Size = New System.Drawing.Size(68, 20)
        Me.TXT_EmbedBelow.TabIndex = 19
        '
        'CHK_UseWall
        '
        Me.CHK_UseWall.AutoSize = True
        Me.CHK_UseWall.Location = New System.Drawing.Point(353, 202)
        Me.CHK_UseWall.Name = "CHK_UseWall"
        Me.CHK_UseWall.Size = New System.Drawing.Size(66, 17)
        Me.CHK_UseWall.TabIndex = 26
        Me.CHK_UseWall.Text = "Use wall"
        Me.CHK_UseWall.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(87, 202)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(124, 16)
        Me.Label8.TabIndex = 24
        Me.Label8.Text = "Embankment soil type"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Name
        '
        Me.TXT_Name.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Name.Location = New System.Drawing.Point(299, 13)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(274, 20)
        Me.TXT_Name.TabIndex = 21
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(124, 15)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(175, 16)
        Me.Label6.TabIndex = 22
        Me.Label6.Text = "Template Name"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_SOIL_TYPE
        '
        Me.CBX_SOIL_TYPE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SOIL_TYPE.FormattingEnabled = True
        Me.CBX_SOIL_TYPE.Location = New System.Drawing.Point(88, 221)
        Me.CBX_SOIL_TYPE.Name = "CBX_SOIL_TYPE"
        Me.CBX_SOIL_TYPE.Size = New System.Drawing.Size(127, 21)
        Me.CBX_SOIL_TYPE.TabIndex = 23
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(604, 191)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(52, 16)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "Vertical"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(528, 146)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(91, 16)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Horizontal"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_SLOPE_R_H
        '
        Me.TXT_SLOPE_R_H.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_SLOPE_R_H.Location = New System.Drawing.Point(457, 144)
        Me.TXT_SLOPE_R_H.Name = "TXT_SLOPE_R_H"
        Me.TXT_SLOPE_R_H.Size = New System.Drawing.Size(68, 20)
        Me.TXT_SLOPE_R_H.TabIndex = 18
        '
        'TXT_SLOPE_R_V
        '
        Me.TXT_SLOPE_R_V.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_SLOPE_R_V.Location = New System.Drawing.Point(530, 188)
        Me.TXT_SLOPE_R_V.Name = "TXT_SLOPE_R_V"
        Me.TXT_SLOPE_R_V.Size = New System.Drawing.Size(72, 20)
        Me.TXT_SLOPE_R_V.TabIndex = 17
        '
        'TXT_SLOPE_L_H
        '
        Me.TXT_SLOPE_L_H.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_SLOPE_L_H.Location = New System.Drawing.Point(158, 138)
        Me.TXT_SLOPE_L_H.Name = "TXT_SLOPE_L_H"
        Me.TXT_SLOPE_L_H.Size = New System.Drawing.Size(53, 20)
        Me.TXT_SLOPE_L_H.TabIndex = 16
        '
        'LAB_L3
        '
        Me.LAB_L3.Location = New System.Drawing.Point(376, 63)
        Me.LAB_L3.Name = "LAB_L3"
        Me.LAB_L3.Size = New System.Drawing.Size(30, 16)
        Me.LAB_L3.TabIndex = 15
        Me.LAB_L3.Text = "ksf"
        Me.LAB_L3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_Width
        '
        Me.TXT_Width.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_Width.Location = New System.Drawing.Point(298, 61)
        Me.TXT_Width.Name = "TXT_Width"
        Me.TXT_Width.Size = New System.Drawing.Size(72, 20)
        Me.TXT_Width.TabIndex = 13
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(42, 63)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(256, 16)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Embankment width at roadway"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(65, 140)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(91, 16)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Horizontal"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_SLOPE_L_V
        '
        Me.TXT_SLOPE_L_V.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_SLOPE_L_V.Location = New System.Drawing.Point(88, 171)
        Me.TXT_SLOPE_L_V.Name = "TXT_SLOPE_L_V"
        Me.TXT_SLOPE_L_V.Size = New System.Drawing.Size(61, 20)
        Me.TXT_SLOPE_L_V.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(-3, 172)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(87, 16)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Vertical"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L2
        '
        Me.LAB_L2.Location = New System.Drawing.Point(376, 39)
        Me.LAB_L2.Name = "LAB_L2"
        Me.LAB_L2.Size = New System.Drawing.Size(30, 16)
        Me.LAB_L2.TabIndex = 6
        Me.LAB_L2.Text = "ksf"
        Me.LAB_L2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_EL
        '
        Me.TXT_EL.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_EL.Location = New System.Drawing.Point(298, 35)
        Me.TXT_EL.Name = "TXT_EL"
        Me.TXT_EL.Size = New System.Drawing.Size(72, 20)
        Me.TXT_EL.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(123, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(175, 16)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Top (roadway) elevation"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(45, 82)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(501, 212)
        Me.PictureBox1.TabIndex = 25
        Me.PictureBox1.TabStop = False
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(3, 5)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(44, 16)
        Me.Label11.TabIndex = 23
        Me.Label11.Text = "El."
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FRM_EmbankmentTemplate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(702, 337)
        Me.Controls.Add(Me.GRB_EMBANKMENT)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_EmbankmentTemplate"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Template for generating Embankments and Earth Dams"
        Me.Panel1.ResumeLayout(False)
        Me.GRB_EMBANKMENT.ResumeLayout(False)
        Me.GRB_EMBANKMENT.PerformLayout()
        Me.PAN_WALL.ResumeLayout(False)
        Me.PAN_WALL_5.ResumeLayout(False)
        Me.PAN_WALL_5.PerformLayout()
        Me.PAN_STICKUP.ResumeLayout(False)
        Me.PAN_STICKUP.PerformLayout()
        Me.PAN_WALL3.ResumeLayout(False)
        Me.PAN_WALL3.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Elegant.Ui.Panel
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Panel2 As Elegant.Ui.Panel
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents GRB_EMBANKMENT As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TXT_SLOPE_R_H As System.Windows.Forms.TextBox
    Friend WithEvents TXT_SLOPE_R_V As System.Windows.Forms.TextBox
    Friend WithEvents TXT_SLOPE_L_H As System.Windows.Forms.TextBox
    Friend WithEvents LAB_L3 As System.Windows.Forms.Label
    Friend WithEvents TXT_Width As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TXT_SLOPE_L_V As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LAB_L2 As System.Windows.Forms.Label
    Friend WithEvents TXT_EL As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents CBX_SOIL_TYPE As System.Windows.Forms.ComboBox
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PAN_WALL3 As System.Windows.Forms.Panel
    Friend WithEvents LAB_L4 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TXT_EmbedBelow As System.Windows.Forms.TextBox
    Friend WithEvents PAN_Wall_1 As System.Windows.Forms.Panel
    Friend WithEvents CHK_UseWall As System.Windows.Forms.CheckBox
    Friend WithEvents PAN_WALL As System.Windows.Forms.Panel
    Friend WithEvents PAN_Wall_Stick As System.Windows.Forms.Panel
    Friend WithEvents PAN_WALL_5 As System.Windows.Forms.Panel
    Friend WithEvents PAN_STICKUP As System.Windows.Forms.Panel
    Friend WithEvents LAB_L6 As System.Windows.Forms.Label
    Friend WithEvents TXT_Stickup As System.Windows.Forms.TextBox
    Friend WithEvents CHK_SpecifyStickUpEL As System.Windows.Forms.CheckBox
    Friend WithEvents CBX_WallSection As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents BTN_EDIT_WALL As Elegant.Ui.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
End Class
