<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_Geogrids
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Geogrids))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GRB_Properties = New System.Windows.Forms.GroupBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.LAB_Jstr = New System.Windows.Forms.Label()
        Me.LAB_Rweight = New System.Windows.Forms.Label()
        Me.Txt_Rweight = New System.Windows.Forms.TextBox()
        Me.Txt_Jstr = New System.Windows.Forms.TextBox()
        Me.Lbl_Jstr = New Elegant.Ui.Label()
        Me.Lbl_Rweight = New Elegant.Ui.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.LAB_TTR = New System.Windows.Forms.Label()
        Me.LAB_TLR = New System.Windows.Forms.Label()
        Me.LAB_TJ = New System.Windows.Forms.Label()
        Me.LAB_WTR = New System.Windows.Forms.Label()
        Me.LAB_WLR = New System.Windows.Forms.Label()
        Me.Txt_TTR = New System.Windows.Forms.TextBox()
        Me.Label1 = New Elegant.Ui.Label()
        Me.LAB_AT = New System.Windows.Forms.Label()
        Me.LAB_AL = New System.Windows.Forms.Label()
        Me.Txt_AT = New System.Windows.Forms.TextBox()
        Me.Txt_AL = New System.Windows.Forms.TextBox()
        Me.Txt_TLR = New System.Windows.Forms.TextBox()
        Me.Txt_TJ = New System.Windows.Forms.TextBox()
        Me.Txt_WTR = New System.Windows.Forms.TextBox()
        Me.Txt_WLR = New System.Windows.Forms.TextBox()
        Me.Lbl_a = New Elegant.Ui.Label()
        Me.Lbl_sv = New Elegant.Ui.Label()
        Me.Lbl_C = New Elegant.Ui.Label()
        Me.Lbl_Le = New Elegant.Ui.Label()
        Me.Lbl_D = New Elegant.Ui.Label()
        Me.Lbl_AL = New Elegant.Ui.Label()
        Me.Label3 = New Elegant.Ui.Label()
        Me.LAB_Uweight = New System.Windows.Forms.Label()
        Me.LAB_carbon = New System.Windows.Forms.Label()
        Me.LAB_LW = New System.Windows.Forms.Label()
        Me.LAB_LL = New System.Windows.Forms.Label()
        Me.Txt_Polymer = New System.Windows.Forms.TextBox()
        Me.Txt_Uweight = New System.Windows.Forms.TextBox()
        Me.Txt_carbon = New System.Windows.Forms.TextBox()
        Me.Txt_LW = New System.Windows.Forms.TextBox()
        Me.Txt_LL = New System.Windows.Forms.TextBox()
        Me.Lbl_Polymer = New Elegant.Ui.Label()
        Me.Lbl_Uweight = New Elegant.Ui.Label()
        Me.Lbl_Sh = New Elegant.Ui.Label()
        Me.Lbl_LL = New Elegant.Ui.Label()
        Me.GRB_Type = New System.Windows.Forms.GroupBox()
        Me.Rbtn_Steel_Grid = New Elegant.Ui.RadioButton()
        Me.Rbtn_Steel_Strip = New Elegant.Ui.RadioButton()
        Me.GRB_Name = New System.Windows.Forms.GroupBox()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.BTN_Import = New Elegant.Ui.Button()
        Me.RBTN_New1 = New Elegant.Ui.Button()
        Me.RBTN_Delete1 = New Elegant.Ui.Button()
        Me.LST_Geosynthetics = New System.Windows.Forms.ListBox()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.ErrorProvider2 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Txt_UL = New System.Windows.Forms.TextBox()
        Me.LAB_ULS = New System.Windows.Forms.Label()
        Me.Lbl_ULS = New Elegant.Ui.Label()
        Me.Panel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GRB_Properties.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GRB_Type.SuspendLayout()
        Me.GRB_Name.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TabControl1)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Location = New System.Drawing.Point(2, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(469, 406)
        Me.Panel1.TabIndex = 50
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(125, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(344, 406)
        Me.TabControl1.TabIndex = 3
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.GRB_Properties)
        Me.TabPage1.Controls.Add(Me.GRB_Type)
        Me.TabPage1.Controls.Add(Me.GRB_Name)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(336, 380)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "A. General"
        '
        'GRB_Properties
        '
        Me.GRB_Properties.Controls.Add(Me.Panel3)
        Me.GRB_Properties.Controls.Add(Me.Panel2)
        Me.GRB_Properties.Controls.Add(Me.Label3)
        Me.GRB_Properties.Controls.Add(Me.LAB_Uweight)
        Me.GRB_Properties.Controls.Add(Me.LAB_carbon)
        Me.GRB_Properties.Controls.Add(Me.LAB_LW)
        Me.GRB_Properties.Controls.Add(Me.LAB_LL)
        Me.GRB_Properties.Controls.Add(Me.Txt_Polymer)
        Me.GRB_Properties.Controls.Add(Me.Txt_Uweight)
        Me.GRB_Properties.Controls.Add(Me.Txt_carbon)
        Me.GRB_Properties.Controls.Add(Me.Txt_LW)
        Me.GRB_Properties.Controls.Add(Me.Txt_LL)
        Me.GRB_Properties.Controls.Add(Me.Lbl_Polymer)
        Me.GRB_Properties.Controls.Add(Me.Lbl_Uweight)
        Me.GRB_Properties.Controls.Add(Me.Lbl_Sh)
        Me.GRB_Properties.Controls.Add(Me.Lbl_LL)
        Me.GRB_Properties.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_Properties.Location = New System.Drawing.Point(6, 160)
        Me.GRB_Properties.Name = "GRB_Properties"
        Me.GRB_Properties.Size = New System.Drawing.Size(330, 221)
        Me.GRB_Properties.TabIndex = 59
        Me.GRB_Properties.TabStop = False
        Me.GRB_Properties.Text = "4. Other Properties"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.LAB_Jstr)
        Me.Panel3.Controls.Add(Me.LAB_Rweight)
        Me.Panel3.Controls.Add(Me.Txt_Rweight)
        Me.Panel3.Controls.Add(Me.Txt_Jstr)
        Me.Panel3.Controls.Add(Me.Lbl_Jstr)
        Me.Panel3.Controls.Add(Me.Lbl_Rweight)
        Me.Panel3.Location = New System.Drawing.Point(135, 85)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(184, 62)
        Me.Panel3.TabIndex = 92
        '
        'LAB_Jstr
        '
        Me.LAB_Jstr.Location = New System.Drawing.Point(136, 32)
        Me.LAB_Jstr.Name = "LAB_Jstr"
        Me.LAB_Jstr.Size = New System.Drawing.Size(24, 16)
        Me.LAB_Jstr.TabIndex = 93
        Me.LAB_Jstr.Text = "%"
        '
        'LAB_Rweight
        '
        Me.LAB_Rweight.Location = New System.Drawing.Point(133, 6)
        Me.LAB_Rweight.Name = "LAB_Rweight"
        Me.LAB_Rweight.Size = New System.Drawing.Size(48, 17)
        Me.LAB_Rweight.TabIndex = 92
        Me.LAB_Rweight.Text = "kg"
        '
        'Txt_Rweight
        '
        Me.Txt_Rweight.Location = New System.Drawing.Point(71, 3)
        Me.Txt_Rweight.Name = "Txt_Rweight"
        Me.Txt_Rweight.Size = New System.Drawing.Size(59, 20)
        Me.Txt_Rweight.TabIndex = 91
        '
        'Txt_Jstr
        '
        Me.Txt_Jstr.Location = New System.Drawing.Point(71, 29)
        Me.Txt_Jstr.Name = "Txt_Jstr"
        Me.Txt_Jstr.Size = New System.Drawing.Size(59, 20)
        Me.Txt_Jstr.TabIndex = 90
        '
        'Lbl_Jstr
        '
        Me.Lbl_Jstr.Id = "8bae62a6-a735-42b8-bce7-528bca094bba"
        Me.Lbl_Jstr.Location = New System.Drawing.Point(5, 29)
        Me.Lbl_Jstr.Name = "Lbl_Jstr"
        Me.Lbl_Jstr.Size = New System.Drawing.Size(43, 26)
        Me.Lbl_Jstr.TabIndex = 89
        Me.Lbl_Jstr.Text = "Junction " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Strength"
        '
        'Lbl_Rweight
        '
        Me.Lbl_Rweight.Id = "4ef8d017-6ab3-45d2-b07d-8e1204896fd3"
        Me.Lbl_Rweight.Location = New System.Drawing.Point(5, 8)
        Me.Lbl_Rweight.Name = "Lbl_Rweight"
        Me.Lbl_Rweight.Size = New System.Drawing.Size(52, 17)
        Me.Lbl_Rweight.TabIndex = 88
        Me.Lbl_Rweight.Text = "Roll weight"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.LAB_TTR)
        Me.Panel2.Controls.Add(Me.LAB_TLR)
        Me.Panel2.Controls.Add(Me.LAB_TJ)
        Me.Panel2.Controls.Add(Me.LAB_WTR)
        Me.Panel2.Controls.Add(Me.LAB_WLR)
        Me.Panel2.Controls.Add(Me.Txt_TTR)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.LAB_AT)
        Me.Panel2.Controls.Add(Me.LAB_AL)
        Me.Panel2.Controls.Add(Me.Txt_AT)
        Me.Panel2.Controls.Add(Me.Txt_AL)
        Me.Panel2.Controls.Add(Me.Txt_TLR)
        Me.Panel2.Controls.Add(Me.Txt_TJ)
        Me.Panel2.Controls.Add(Me.Txt_WTR)
        Me.Panel2.Controls.Add(Me.Txt_WLR)
        Me.Panel2.Controls.Add(Me.Lbl_a)
        Me.Panel2.Controls.Add(Me.Lbl_sv)
        Me.Panel2.Controls.Add(Me.Lbl_C)
        Me.Panel2.Controls.Add(Me.Lbl_Le)
        Me.Panel2.Controls.Add(Me.Lbl_D)
        Me.Panel2.Controls.Add(Me.Lbl_AL)
        Me.Panel2.Location = New System.Drawing.Point(8, 62)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(119, 156)
        Me.Panel2.TabIndex = 91
        '
        'LAB_TTR
        '
        Me.LAB_TTR.Location = New System.Drawing.Point(96, 132)
        Me.LAB_TTR.Name = "LAB_TTR"
        Me.LAB_TTR.Size = New System.Drawing.Size(21, 16)
        Me.LAB_TTR.TabIndex = 104
        Me.LAB_TTR.Text = "in"
        '
        'LAB_TLR
        '
        Me.LAB_TLR.Location = New System.Drawing.Point(96, 111)
        Me.LAB_TLR.Name = "LAB_TLR"
        Me.LAB_TLR.Size = New System.Drawing.Size(21, 16)
        Me.LAB_TLR.TabIndex = 103
        Me.LAB_TLR.Text = "in"
        '
        'LAB_TJ
        '
        Me.LAB_TJ.Location = New System.Drawing.Point(96, 90)
        Me.LAB_TJ.Name = "LAB_TJ"
        Me.LAB_TJ.Size = New System.Drawing.Size(21, 16)
        Me.LAB_TJ.TabIndex = 102
        Me.LAB_TJ.Text = "in"
        '
        'LAB_WTR
        '
        Me.LAB_WTR.Location = New System.Drawing.Point(96, 69)
        Me.LAB_WTR.Name = "LAB_WTR"
        Me.LAB_WTR.Size = New System.Drawing.Size(21, 16)
        Me.LAB_WTR.TabIndex = 101
        Me.LAB_WTR.Text = "in"
        '
        'LAB_WLR
        '
        Me.LAB_WLR.Location = New System.Drawing.Point(96, 48)
        Me.LAB_WLR.Name = "LAB_WLR"
        Me.LAB_WLR.Size = New System.Drawing.Size(21, 16)
        Me.LAB_WLR.TabIndex = 100
        Me.LAB_WLR.Text = "in"
        '
        'Txt_TTR
        '
        Me.Txt_TTR.Location = New System.Drawing.Point(31, 129)
        Me.Txt_TTR.Name = "Txt_TTR"
        Me.Txt_TTR.Size = New System.Drawing.Size(59, 20)
        Me.Txt_TTR.TabIndex = 99
        '
        'Label1
        '
        Me.Label1.Id = "fa49aedf-7ce2-406d-af53-4e414b6359b3"
        Me.Label1.Location = New System.Drawing.Point(7, 132)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(22, 17)
        Me.Label1.TabIndex = 98
        Me.Label1.Text = "TTR"
        '
        'LAB_AT
        '
        Me.LAB_AT.Location = New System.Drawing.Point(96, 27)
        Me.LAB_AT.Name = "LAB_AT"
        Me.LAB_AT.Size = New System.Drawing.Size(21, 16)
        Me.LAB_AT.TabIndex = 97
        Me.LAB_AT.Text = "in"
        '
        'LAB_AL
        '
        Me.LAB_AL.Location = New System.Drawing.Point(96, 6)
        Me.LAB_AL.Name = "LAB_AL"
        Me.LAB_AL.Size = New System.Drawing.Size(21, 16)
        Me.LAB_AL.TabIndex = 96
        Me.LAB_AL.Text = "in"
        '
        'Txt_AT
        '
        Me.Txt_AT.Location = New System.Drawing.Point(31, 24)
        Me.Txt_AT.Name = "Txt_AT"
        Me.Txt_AT.Size = New System.Drawing.Size(59, 20)
        Me.Txt_AT.TabIndex = 95
        '
        'Txt_AL
        '
        Me.Txt_AL.Location = New System.Drawing.Point(31, 3)
        Me.Txt_AL.Name = "Txt_AL"
        Me.Txt_AL.Size = New System.Drawing.Size(59, 20)
        Me.Txt_AL.TabIndex = 94
        '
        'Txt_TLR
        '
        Me.Txt_TLR.Location = New System.Drawing.Point(31, 108)
        Me.Txt_TLR.Name = "Txt_TLR"
        Me.Txt_TLR.Size = New System.Drawing.Size(59, 20)
        Me.Txt_TLR.TabIndex = 93
        '
        'Txt_TJ
        '
        Me.Txt_TJ.Location = New System.Drawing.Point(31, 87)
        Me.Txt_TJ.Name = "Txt_TJ"
        Me.Txt_TJ.Size = New System.Drawing.Size(59, 20)
        Me.Txt_TJ.TabIndex = 92
        '
        'Txt_WTR
        '
        Me.Txt_WTR.Location = New System.Drawing.Point(31, 66)
        Me.Txt_WTR.Name = "Txt_WTR"
        Me.Txt_WTR.Size = New System.Drawing.Size(59, 20)
        Me.Txt_WTR.TabIndex = 91
        '
        'Txt_WLR
        '
        Me.Txt_WLR.Location = New System.Drawing.Point(31, 45)
        Me.Txt_WLR.Name = "Txt_WLR"
        Me.Txt_WLR.Size = New System.Drawing.Size(59, 20)
        Me.Txt_WLR.TabIndex = 90
        '
        'Lbl_a
        '
        Me.Lbl_a.Id = "3c78da32-b18a-4825-8a7e-f7eff75a02a8"
        Me.Lbl_a.Location = New System.Drawing.Point(7, 111)
        Me.Lbl_a.Name = "Lbl_a"
        Me.Lbl_a.Size = New System.Drawing.Size(21, 17)
        Me.Lbl_a.TabIndex = 89
        Me.Lbl_a.Text = "TLR"
        '
        'Lbl_sv
        '
        Me.Lbl_sv.Id = "f888ea79-7b67-43e5-96ee-6942a4a4ad51"
        Me.Lbl_sv.Location = New System.Drawing.Point(7, 91)
        Me.Lbl_sv.Name = "Lbl_sv"
        Me.Lbl_sv.Size = New System.Drawing.Size(21, 16)
        Me.Lbl_sv.TabIndex = 88
        Me.Lbl_sv.Text = "Tj"
        '
        'Lbl_C
        '
        Me.Lbl_C.Id = "f44b4e90-e760-4bd0-8312-cefc7736fd04"
        Me.Lbl_C.Location = New System.Drawing.Point(2, 70)
        Me.Lbl_C.Name = "Lbl_C"
        Me.Lbl_C.Size = New System.Drawing.Size(26, 16)
        Me.Lbl_C.TabIndex = 87
        Me.Lbl_C.Text = "WTR"
        '
        'Lbl_Le
        '
        Me.Lbl_Le.Id = "8ee4ab08-6e97-4c38-8dff-ae39b7461ea9"
        Me.Lbl_Le.Location = New System.Drawing.Point(3, 49)
        Me.Lbl_Le.Name = "Lbl_Le"
        Me.Lbl_Le.Size = New System.Drawing.Size(25, 16)
        Me.Lbl_Le.TabIndex = 86
        Me.Lbl_Le.Text = "WLR"
        '
        'Lbl_D
        '
        Me.Lbl_D.Id = "12e7034f-d1ae-4103-ad17-b0e37d63080b"
        Me.Lbl_D.Location = New System.Drawing.Point(7, 29)
        Me.Lbl_D.Name = "Lbl_D"
        Me.Lbl_D.Size = New System.Drawing.Size(21, 17)
        Me.Lbl_D.TabIndex = 85
        Me.Lbl_D.Text = "AT"
        '
        'Lbl_AL
        '
        Me.Lbl_AL.Id = "52fa35c6-a4c3-464c-a43a-27ec0366236f"
        Me.Lbl_AL.Location = New System.Drawing.Point(7, 7)
        Me.Lbl_AL.Name = "Lbl_AL"
        Me.Lbl_AL.Size = New System.Drawing.Size(21, 16)
        Me.Lbl_AL.TabIndex = 84
        Me.Lbl_AL.Text = "AL"
        '
        'Label3
        '
        Me.Label3.Id = "db204e89-5a3c-478c-8354-521e7f9be127"
        Me.Label3.Location = New System.Drawing.Point(141, 25)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 16)
        Me.Label3.TabIndex = 89
        Me.Label3.Text = "Min Carbon"
        '
        'LAB_Uweight
        '
        Me.LAB_Uweight.Location = New System.Drawing.Point(271, 45)
        Me.LAB_Uweight.Name = "LAB_Uweight"
        Me.LAB_Uweight.Size = New System.Drawing.Size(52, 16)
        Me.LAB_Uweight.TabIndex = 85
        Me.LAB_Uweight.Text = "KN/m^2"
        '
        'LAB_carbon
        '
        Me.LAB_carbon.Location = New System.Drawing.Point(271, 25)
        Me.LAB_carbon.Name = "LAB_carbon"
        Me.LAB_carbon.Size = New System.Drawing.Size(24, 16)
        Me.LAB_carbon.TabIndex = 84
        Me.LAB_carbon.Text = "%"
        '
        'LAB_LW
        '
        Me.LAB_LW.Location = New System.Drawing.Point(104, 45)
        Me.LAB_LW.Name = "LAB_LW"
        Me.LAB_LW.Size = New System.Drawing.Size(21, 16)
        Me.LAB_LW.TabIndex = 74
        Me.LAB_LW.Text = "in"
        '
        'LAB_LL
        '
        Me.LAB_LL.Location = New System.Drawing.Point(104, 25)
        Me.LAB_LL.Name = "LAB_LL"
        Me.LAB_LL.Size = New System.Drawing.Size(24, 16)
        Me.LAB_LL.TabIndex = 73
        Me.LAB_LL.Text = "in"
        '
        'Txt_Polymer
        '
        Me.Txt_Polymer.Location = New System.Drawing.Point(207, 63)
        Me.Txt_Polymer.Name = "Txt_Polymer"
        Me.Txt_Polymer.Size = New System.Drawing.Size(59, 20)
        Me.Txt_Polymer.TabIndex = 29
        '
        'Txt_Uweight
        '
        Me.Txt_Uweight.Location = New System.Drawing.Point(207, 42)
        Me.Txt_Uweight.Name = "Txt_Uweight"
        Me.Txt_Uweight.Size = New System.Drawing.Size(59, 20)
        Me.Txt_Uweight.TabIndex = 28
        '
        'Txt_carbon
        '
        Me.Txt_carbon.Location = New System.Drawing.Point(207, 21)
        Me.Txt_carbon.Name = "Txt_carbon"
        Me.Txt_carbon.Size = New System.Drawing.Size(59, 20)
        Me.Txt_carbon.TabIndex = 27
        '
        'Txt_LW
        '
        Me.Txt_LW.Location = New System.Drawing.Point(39, 42)
        Me.Txt_LW.Name = "Txt_LW"
        Me.Txt_LW.Size = New System.Drawing.Size(59, 20)
        Me.Txt_LW.TabIndex = 21
        '
        'Txt_LL
        '
        Me.Txt_LL.Location = New System.Drawing.Point(39, 21)
        Me.Txt_LL.Name = "Txt_LL"
        Me.Txt_LL.Size = New System.Drawing.Size(59, 20)
        Me.Txt_LL.TabIndex = 20
        '
        'Lbl_Polymer
        '
        Me.Lbl_Polymer.Id = "50ddf70e-f400-40ba-9d36-eab28810a69e"
        Me.Lbl_Polymer.Location = New System.Drawing.Point(141, 67)
        Me.Lbl_Polymer.Name = "Lbl_Polymer"
        Me.Lbl_Polymer.Size = New System.Drawing.Size(37, 16)
        Me.Lbl_Polymer.TabIndex = 10
        Me.Lbl_Polymer.Text = "Polymer"
        '
        'Lbl_Uweight
        '
        Me.Lbl_Uweight.Id = "b924b814-a430-4f72-85aa-db175a798cf3"
        Me.Lbl_Uweight.Location = New System.Drawing.Point(141, 48)
        Me.Lbl_Uweight.Name = "Lbl_Uweight"
        Me.Lbl_Uweight.Size = New System.Drawing.Size(56, 16)
        Me.Lbl_Uweight.TabIndex = 9
        Me.Lbl_Uweight.Text = "Unit Weight"
        '
        'Lbl_Sh
        '
        Me.Lbl_Sh.Id = "5d23d466-8d3c-4b59-89cc-30b4c42f55f1"
        Me.Lbl_Sh.Location = New System.Drawing.Point(15, 48)
        Me.Lbl_Sh.Name = "Lbl_Sh"
        Me.Lbl_Sh.Size = New System.Drawing.Size(21, 16)
        Me.Lbl_Sh.TabIndex = 1
        Me.Lbl_Sh.Text = "LW"
        '
        'Lbl_LL
        '
        Me.Lbl_LL.Id = "5eab4cad-5741-4532-8f59-467791896367"
        Me.Lbl_LL.Location = New System.Drawing.Point(15, 25)
        Me.Lbl_LL.Name = "Lbl_LL"
        Me.Lbl_LL.Size = New System.Drawing.Size(21, 16)
        Me.Lbl_LL.TabIndex = 0
        Me.Lbl_LL.Text = "LL"
        '
        'GRB_Type
        '
        Me.GRB_Type.Controls.Add(Me.Rbtn_Steel_Grid)
        Me.GRB_Type.Controls.Add(Me.Rbtn_Steel_Strip)
        Me.GRB_Type.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_Type.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_Type.Location = New System.Drawing.Point(3, 48)
        Me.GRB_Type.Name = "GRB_Type"
        Me.GRB_Type.Size = New System.Drawing.Size(330, 55)
        Me.GRB_Type.TabIndex = 58
        Me.GRB_Type.TabStop = False
        Me.GRB_Type.Text = "2. Type"
        '
        'Rbtn_Steel_Grid
        '
        Me.Rbtn_Steel_Grid.Id = "c28d4689-bfc4-40b5-89da-75d48352d485"
        Me.Rbtn_Steel_Grid.Location = New System.Drawing.Point(157, 9)
        Me.Rbtn_Steel_Grid.Name = "Rbtn_Steel_Grid"
        Me.Rbtn_Steel_Grid.RadioGroupName = "geo"
        Me.Rbtn_Steel_Grid.Size = New System.Drawing.Size(147, 23)
        Me.Rbtn_Steel_Grid.TabIndex = 1
        Me.Rbtn_Steel_Grid.Text = "Uniaxially oriented Geogrid"
        '
        'Rbtn_Steel_Strip
        '
        Me.Rbtn_Steel_Strip.Id = "f96d961b-f436-4fa0-af14-2a41708ff5ee"
        Me.Rbtn_Steel_Strip.Location = New System.Drawing.Point(15, 16)
        Me.Rbtn_Steel_Strip.Name = "Rbtn_Steel_Strip"
        Me.Rbtn_Steel_Strip.RadioGroupName = "geo"
        Me.Rbtn_Steel_Strip.Size = New System.Drawing.Size(102, 16)
        Me.Rbtn_Steel_Strip.TabIndex = 0
        Me.Rbtn_Steel_Strip.Text = "SS Geogrid"
        '
        'GRB_Name
        '
        Me.GRB_Name.Controls.Add(Me.TXT_Name)
        Me.GRB_Name.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_Name.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_Name.Location = New System.Drawing.Point(3, 3)
        Me.GRB_Name.Name = "GRB_Name"
        Me.GRB_Name.Size = New System.Drawing.Size(330, 45)
        Me.GRB_Name.TabIndex = 57
        Me.GRB_Name.TabStop = False
        Me.GRB_Name.Text = "1. Name"
        '
        'TXT_Name
        '
        Me.TXT_Name.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TXT_Name.Location = New System.Drawing.Point(3, 16)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(324, 20)
        Me.TXT_Name.TabIndex = 1
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.BTN_Import)
        Me.GroupBox1.Controls.Add(Me.RBTN_New1)
        Me.GroupBox1.Controls.Add(Me.RBTN_Delete1)
        Me.GroupBox1.Controls.Add(Me.LST_Geosynthetics)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(125, 406)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Sections"
        '
        'BTN_Import
        '
        Me.BTN_Import.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_Import.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTN_Import.Id = "05946f38-ba26-455b-a13e-d3f8a4431959"
        Me.BTN_Import.Location = New System.Drawing.Point(3, 296)
        Me.BTN_Import.Name = "BTN_Import"
        Me.BTN_Import.Size = New System.Drawing.Size(119, 43)
        Me.BTN_Import.TabIndex = 53
        Me.BTN_Import.Text = "Import from database"
        Me.BTN_Import.WordWrap = True
        '
        'RBTN_New1
        '
        Me.RBTN_New1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_New1.Id = "65cbff06-5304-4891-87e6-9fa66d739c88"
        Me.RBTN_New1.Location = New System.Drawing.Point(3, 339)
        Me.RBTN_New1.Name = "RBTN_New1"
        Me.RBTN_New1.Size = New System.Drawing.Size(119, 32)
        Me.RBTN_New1.TabIndex = 51
        Me.RBTN_New1.Text = "Add New Section"
        Me.RBTN_New1.WordWrap = True
        '
        'RBTN_Delete1
        '
        Me.RBTN_Delete1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RBTN_Delete1.Id = "c298b553-8e30-4516-b34a-15379423ccfc"
        Me.RBTN_Delete1.Location = New System.Drawing.Point(3, 371)
        Me.RBTN_Delete1.Name = "RBTN_Delete1"
        Me.RBTN_Delete1.Size = New System.Drawing.Size(119, 32)
        Me.RBTN_Delete1.TabIndex = 52
        Me.RBTN_Delete1.Text = "Delete Selected Section"
        Me.RBTN_Delete1.WordWrap = True
        '
        'LST_Geosynthetics
        '
        Me.LST_Geosynthetics.FormattingEnabled = True
        Me.LST_Geosynthetics.Location = New System.Drawing.Point(2, 16)
        Me.LST_Geosynthetics.Name = "LST_Geosynthetics"
        Me.LST_Geosynthetics.Size = New System.Drawing.Size(119, 251)
        Me.LST_Geosynthetics.TabIndex = 0
        '
        'BTNCancel
        '
        Me.BTNCancel.Id = "2e424cdc-dff7-4f06-9d9f-0c248f0cef9a"
        Me.BTNCancel.Location = New System.Drawing.Point(595, 414)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(71, 29)
        Me.BTNCancel.TabIndex = 49
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Id = "a972e155-5c1a-4e5e-81e3-148c08b452d3"
        Me.BTNOk.Location = New System.Drawing.Point(513, 414)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(69, 29)
        Me.BTNOk.TabIndex = 48
        Me.BTNOk.Text = "OK"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.PictureBox1)
        Me.GroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox2.Location = New System.Drawing.Point(473, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(205, 406)
        Me.GroupBox2.TabIndex = 59
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Plan"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Location = New System.Drawing.Point(6, 19)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(189, 243)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "GeogridSS2Jpg.jpg")
        Me.ImageList2.Images.SetKeyName(1, "GeogridUni2Jpg.jpg")
        '
        'ErrorProvider2
        '
        Me.ErrorProvider2.ContainerControl = Me
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Txt_UL)
        Me.GroupBox3.Controls.Add(Me.LAB_ULS)
        Me.GroupBox3.Controls.Add(Me.Lbl_ULS)
        Me.GroupBox3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox3.Location = New System.Drawing.Point(6, 109)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(324, 51)
        Me.GroupBox3.TabIndex = 60
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "3. Strength Properties"
        '
        'Txt_UL
        '
        Me.Txt_UL.Location = New System.Drawing.Point(138, 20)
        Me.Txt_UL.Name = "Txt_UL"
        Me.Txt_UL.Size = New System.Drawing.Size(59, 20)
        Me.Txt_UL.TabIndex = 93
        '
        'LAB_ULS
        '
        Me.LAB_ULS.Location = New System.Drawing.Point(204, 23)
        Me.LAB_ULS.Name = "LAB_ULS"
        Me.LAB_ULS.Size = New System.Drawing.Size(52, 16)
        Me.LAB_ULS.TabIndex = 92
        Me.LAB_ULS.Text = "KN/m"
        '
        'Lbl_ULS
        '
        Me.Lbl_ULS.Id = "060a66c4-18f4-4c48-be71-0c5a37babc9a"
        Me.Lbl_ULS.Location = New System.Drawing.Point(60, 23)
        Me.Lbl_ULS.Name = "Lbl_ULS"
        Me.Lbl_ULS.Size = New System.Drawing.Size(68, 26)
        Me.Lbl_ULS.TabIndex = 91
        Me.Lbl_ULS.Text = "ULS Pc or Tcr" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'FRM_Geogrids
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(677, 448)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.BTNCancel)
        Me.Controls.Add(Me.BTNOk)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_Geogrids"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Geogrids - Sections"
        Me.Panel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GRB_Properties.ResumeLayout(False)
        Me.GRB_Properties.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.GRB_Type.ResumeLayout(False)
        Me.GRB_Name.ResumeLayout(False)
        Me.GRB_Name.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents GRB_Properties As System.Windows.Forms.GroupBox
    Friend WithEvents Txt_Rc As System.Windows.Forms.TextBox
    Friend WithEvents Txt_LW As System.Windows.Forms.TextBox
    Friend WithEvents Txt_LL As System.Windows.Forms.TextBox
    Friend WithEvents Lbl_cu As Elegant.Ui.Label
    Friend WithEvents Lbl_Sh As Elegant.Ui.Label
    Friend WithEvents Lbl_LL As Elegant.Ui.Label
    Friend WithEvents GRB_Type As System.Windows.Forms.GroupBox
    Friend WithEvents Rbtn_Steel_Grid As Elegant.Ui.RadioButton
    Friend WithEvents Rbtn_Steel_Strip As Elegant.Ui.RadioButton
    Friend WithEvents GRB_Name As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents BTN_Import As Elegant.Ui.Button
    Friend WithEvents RBTN_New1 As Elegant.Ui.Button
    Friend WithEvents RBTN_Delete1 As Elegant.Ui.Button
    Friend WithEvents LST_Geosynthetics As System.Windows.Forms.ListBox
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents LAB_LW As System.Windows.Forms.Label
    Friend WithEvents LAB_LL As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents LAB_carbon As System.Windows.Forms.Label
    Friend WithEvents LAB_Uweight As System.Windows.Forms.Label
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents ErrorProvider2 As System.Windows.Forms.ErrorProvider
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LAB_TTR As System.Windows.Forms.Label
    Friend WithEvents LAB_TLR As System.Windows.Forms.Label
    Friend WithEvents LAB_TJ As System.Windows.Forms.Label
    Friend WithEvents LAB_WTR As System.Windows.Forms.Label
    Friend WithEvents LAB_WLR As System.Windows.Forms.Label
    Friend WithEvents Txt_TTR As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As Elegant.Ui.Label
    Friend WithEvents LAB_AT As System.Windows.Forms.Label
    Friend WithEvents LAB_AL As System.Windows.Forms.Label
    Friend WithEvents Txt_AT As System.Windows.Forms.TextBox
    Friend WithEvents Txt_AL As System.Windows.Forms.TextBox
    Friend WithEvents Txt_TLR As System.Windows.Forms.TextBox
    Friend WithEvents Txt_TJ As System.Windows.Forms.TextBox
    Friend WithEvents Txt_WTR As System.Windows.Forms.TextBox
    Friend WithEvents Txt_WLR As System.Windows.Forms.TextBox
    Friend WithEvents Lbl_a As Elegant.Ui.Label
    Friend WithEvents Lbl_sv As Elegant.Ui.Label
    Friend WithEvents Lbl_C As Elegant.Ui.Label
    Friend WithEvents Lbl_Le As Elegant.Ui.Label
    Friend WithEvents Lbl_D As Elegant.Ui.Label
    Friend WithEvents Lbl_AL As Elegant.Ui.Label
    Friend WithEvents Label3 As Elegant.Ui.Label
    Friend WithEvents Txt_Polymer As System.Windows.Forms.TextBox
    Friend WithEvents Txt_Uweight As System.Windows.Forms.TextBox
    Friend WithEvents Txt_carbon As System.Windows.Forms.TextBox
    Friend WithEvents Lbl_Polymer As Elegant.Ui.Label
    Friend WithEvents Lbl_Uweight As Elegant.Ui.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents LAB_Jstr As System.Windows.Forms.Label
    Friend WithEvents LAB_Rweight As System.Windows.Forms.Label
    Friend WithEvents Txt_Rweight As System.Windows.Forms.TextBox
    Friend WithEvents Txt_Jstr As System.Windows.Forms.TextBox
    Friend WithEvents Lbl_Jstr As Elegant.Ui.Label
    Friend WithEvents Lbl_Rweight As Elegant.Ui.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Txt_UL As System.Windows.Forms.TextBox
    Friend WithEvents LAB_ULS As System.Windows.Forms.Label
    Friend WithEvents Lbl_ULS As Elegant.Ui.Label
End Class
