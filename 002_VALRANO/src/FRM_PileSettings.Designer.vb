<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_PileSettings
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
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.CHK_UseAdhesion = New System.Windows.Forms.CheckBox()
        Me.PAN_Adhesion = New System.Windows.Forms.Panel()
        Me.LAB_COH = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.TXT_Clim1 = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.TXT_Ca1 = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.TXT_Clim2 = New System.Windows.Forms.TextBox()
        Me.TXT_Ca2 = New System.Windows.Forms.TextBox()
        Me.TXT_Cdens = New System.Windows.Forms.TextBox()
        Me.CHK_Cdens = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CHK_UseSoilBonds = New System.Windows.Forms.CheckBox()
        Me.TXT_DFR_dens = New System.Windows.Forms.TextBox()
        Me.CHK_FRdens = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TXT_DFRPconc = New System.Windows.Forms.TextBox()
        Me.Label105 = New System.Windows.Forms.Label()
        Me.TXT_DFRPsteel = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TXT_mLIM = New System.Windows.Forms.TextBox()
        Me.CHK_LimitSkin = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TXT_TensionPR = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TXT_FSbear = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TXT_FSeq = New System.Windows.Forms.TextBox()
        Me.TXT_FSall = New System.Windows.Forms.TextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.CHK_UseHbeamHead = New System.Windows.Forms.CheckBox()
        Me.CHK_PlugPipes = New System.Windows.Forms.CheckBox()
        Me.CHK_UseEndBearing = New System.Windows.Forms.CheckBox()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        Me.BTNok = New Elegant.Ui.Button()
        Me.BTNcancel = New Elegant.Ui.Button()
        Me.CBX_IgnoreDriveResType = New System.Windows.Forms.ComboBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.PAN_DepthIgnore = New System.Windows.Forms.Panel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TXT_DepthIgnore = New System.Windows.Forms.TextBox()
        Me.LAB_L1 = New System.Windows.Forms.Label()
        Me.GroupBox6.SuspendLayout()
        Me.PAN_Adhesion.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.PAN_DepthIgnore.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.CHK_UseAdhesion)
        Me.GroupBox6.Controls.Add(Me.PAN_Adhesion)
        Me.GroupBox6.Controls.Add(Me.TXT_Cdens)
        Me.GroupBox6.Controls.Add(Me.CHK_Cdens)
        Me.GroupBox6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox6.Location = New System.Drawing.Point(436, 218)
        Me.GroupBox6.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox6.Size = New System.Drawing.Size(534, 163)
        Me.GroupBox6.TabIndex = 2
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "4. Cohesional Shear Resistance"
        '
        'CHK_UseAdhesion
        '
        Me.CHK_UseAdhesion.Location = New System.Drawing.Point(12, 55)
        Me.CHK_UseAdhesion.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CHK_UseAdhesion.Name = "CHK_UseAdhesion"
        Me.CHK_UseAdhesion.Size = New System.Drawing.Size(216, 25)
        Me.CHK_UseAdhesion.TabIndex = 3
        Me.CHK_UseAdhesion.Text = "Use Adhesion Factors"
        '
        'PAN_Adhesion
        '
        Me.PAN_Adhesion.Controls.Add(Me.LAB_COH)
        Me.PAN_Adhesion.Controls.Add(Me.Label30)
        Me.PAN_Adhesion.Controls.Add(Me.TXT_Clim1)
        Me.PAN_Adhesion.Controls.Add(Me.Label33)
        Me.PAN_Adhesion.Controls.Add(Me.TXT_Ca1)
        Me.PAN_Adhesion.Controls.Add(Me.Label32)
        Me.PAN_Adhesion.Controls.Add(Me.TXT_Clim2)
        Me.PAN_Adhesion.Controls.Add(Me.TXT_Ca2)
        Me.PAN_Adhesion.Location = New System.Drawing.Point(228, 60)
        Me.PAN_Adhesion.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.PAN_Adhesion.Name = "PAN_Adhesion"
        Me.PAN_Adhesion.Size = New System.Drawing.Size(270, 100)
        Me.PAN_Adhesion.TabIndex = 13
        Me.PAN_Adhesion.Visible = False
        '
        'LAB_COH
        '
        Me.LAB_COH.Location = New System.Drawing.Point(80, 0)
        Me.LAB_COH.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LAB_COH.Name = "LAB_COH"
        Me.LAB_COH.Size = New System.Drawing.Size(82, 37)
        Me.LAB_COH.TabIndex = 4
        Me.LAB_COH.Text = "Cohesion  (ksf)"
        Me.LAB_COH.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(165, -2)
        Me.Label30.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(84, 37)
        Me.Label30.TabIndex = 2
        Me.Label30.Text = "Adhesion Factor"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TXT_Clim1
        '
        Me.TXT_Clim1.Location = New System.Drawing.Point(86, 42)
        Me.TXT_Clim1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TXT_Clim1.Name = "TXT_Clim1"
        Me.TXT_Clim1.Size = New System.Drawing.Size(70, 26)
        Me.TXT_Clim1.TabIndex = 5
        Me.TXT_Clim1.Text = "1"
        Me.TXT_Clim1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label33
        '
        Me.Label33.Location = New System.Drawing.Point(14, 72)
        Me.Label33.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(72, 25)
        Me.Label33.TabIndex = 10
        Me.Label33.Text = "for c>="
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Ca1
        '
        Me.TXT_Ca1.Location = New System.Drawing.Point(170, 42)
        Me.TXT_Ca1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TXT_Ca1.Name = "TXT_Ca1"
        Me.TXT_Ca1.Size = New System.Drawing.Size(70, 26)
        Me.TXT_Ca1.TabIndex = 6
        Me.TXT_Ca1.Text = ".8"
        Me.TXT_Ca1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label32
        '
        Me.Label32.Location = New System.Drawing.Point(2, 42)
        Me.Label32.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(72, 25)
        Me.Label32.TabIndex = 9
        Me.Label32.Text = "c=0 to"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Clim2
        '
        Me.TXT_Clim2.Location = New System.Drawing.Point(86, 72)
        Me.TXT_Clim2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TXT_Clim2.Name = "TXT_Clim2"
        Me.TXT_Clim2.Size = New System.Drawing.Size(70, 26)
        Me.TXT_Clim2.TabIndex = 7
        Me.TXT_Clim2.Text = "2"
        Me.TXT_Clim2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_Ca2
        '
        Me.TXT_Ca2.Location = New System.Drawing.Point(170, 72)
        Me.TXT_Ca2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TXT_Ca2.Name = "TXT_Ca2"
        Me.TXT_Ca2.Size = New System.Drawing.Size(70, 26)
        Me.TXT_Ca2.TabIndex = 8
        Me.TXT_Ca2.Text = ".5"
        Me.TXT_Ca2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_Cdens
        '
        Me.TXT_Cdens.Location = New System.Drawing.Point(315, 20)
        Me.TXT_Cdens.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TXT_Cdens.Name = "TXT_Cdens"
        Me.TXT_Cdens.Size = New System.Drawing.Size(64, 26)
        Me.TXT_Cdens.TabIndex = 12
        Me.TXT_Cdens.Text = "3"
        Me.TXT_Cdens.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TXT_Cdens.Visible = False
        '
        'CHK_Cdens
        '
        Me.CHK_Cdens.Location = New System.Drawing.Point(12, 20)
        Me.CHK_Cdens.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CHK_Cdens.Name = "CHK_Cdens"
        Me.CHK_Cdens.Size = New System.Drawing.Size(312, 31)
        Me.CHK_Cdens.TabIndex = 11
        Me.CHK_Cdens.Text = "Multiply cohesional resistance by"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CHK_UseSoilBonds)
        Me.GroupBox1.Controls.Add(Me.TXT_DFR_dens)
        Me.GroupBox1.Controls.Add(Me.CHK_FRdens)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.TXT_DFRPconc)
        Me.GroupBox1.Controls.Add(Me.Label105)
        Me.GroupBox1.Controls.Add(Me.TXT_DFRPsteel)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.TXT_mLIM)
        Me.GroupBox1.Controls.Add(Me.CHK_LimitSkin)
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(436, 0)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Size = New System.Drawing.Size(534, 209)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "3. Skin Friction Options"
        '
        'CHK_UseSoilBonds
        '
        Me.CHK_UseSoilBonds.Location = New System.Drawing.Point(12, 163)
        Me.CHK_UseSoilBonds.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CHK_UseSoilBonds.Name = "CHK_UseSoilBonds"
        Me.CHK_UseSoilBonds.Size = New System.Drawing.Size(508, 37)
        Me.CHK_UseSoilBonds.TabIndex = 14
        Me.CHK_UseSoilBonds.Text = "Use soil bonds for capacity calculations (when wall type permits)"
        '
        'TXT_DFR_dens
        '
        Me.TXT_DFR_dens.Location = New System.Drawing.Point(314, 123)
        Me.TXT_DFR_dens.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TXT_DFR_dens.Name = "TXT_DFR_dens"
        Me.TXT_DFR_dens.Size = New System.Drawing.Size(60, 26)
        Me.TXT_DFR_dens.TabIndex = 13
        Me.TXT_DFR_dens.Text = "3"
        Me.TXT_DFR_dens.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TXT_DFR_dens.Visible = False
        '
        'CHK_FRdens
        '
        Me.CHK_FRdens.Location = New System.Drawing.Point(10, 126)
        Me.CHK_FRdens.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CHK_FRdens.Name = "CHK_FRdens"
        Me.CHK_FRdens.Size = New System.Drawing.Size(282, 28)
        Me.CHK_FRdens.TabIndex = 12
        Me.CHK_FRdens.Text = "Multiply frictional resistance by m="
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(18, 92)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(286, 22)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Skin friction percentage for Concrete= "
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 57)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(292, 26)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Skin friction percentage for Steel="
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(374, 92)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 25)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "%"
        '
        'TXT_DFRPconc
        '
        Me.TXT_DFRPconc.Location = New System.Drawing.Point(314, 88)
        Me.TXT_DFRPconc.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TXT_DFRPconc.Name = "TXT_DFRPconc"
        Me.TXT_DFRPconc.Size = New System.Drawing.Size(58, 26)
        Me.TXT_DFRPconc.TabIndex = 8
        Me.TXT_DFRPconc.Text = "66"
        Me.TXT_DFRPconc.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label105
        '
        Me.Label105.Location = New System.Drawing.Point(374, 58)
        Me.Label105.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label105.Name = "Label105"
        Me.Label105.Size = New System.Drawing.Size(36, 25)
        Me.Label105.TabIndex = 7
        Me.Label105.Text = "%"
        '
        'TXT_DFRPsteel
        '
        Me.TXT_DFRPsteel.Location = New System.Drawing.Point(314, 54)
        Me.TXT_DFRPsteel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TXT_DFRPsteel.Name = "TXT_DFRPsteel"
        Me.TXT_DFRPsteel.Size = New System.Drawing.Size(58, 26)
        Me.TXT_DFRPsteel.TabIndex = 6
        Me.TXT_DFRPsteel.Text = "66"
        Me.TXT_DFRPsteel.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(378, 26)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 20)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "x D"
        Me.Label1.Visible = False
        '
        'TXT_mLIM
        '
        Me.TXT_mLIM.Location = New System.Drawing.Point(314, 20)
        Me.TXT_mLIM.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TXT_mLIM.Name = "TXT_mLIM"
        Me.TXT_mLIM.Size = New System.Drawing.Size(60, 26)
        Me.TXT_mLIM.TabIndex = 1
        Me.TXT_mLIM.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TXT_mLIM.Visible = False
        '
        'CHK_LimitSkin
        '
        Me.CHK_LimitSkin.AutoSize = True
        Me.CHK_LimitSkin.Location = New System.Drawing.Point(9, 22)
        Me.CHK_LimitSkin.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CHK_LimitSkin.Name = "CHK_LimitSkin"
        Me.CHK_LimitSkin.Size = New System.Drawing.Size(283, 24)
        Me.CHK_LimitSkin.TabIndex = 0
        Me.CHK_LimitSkin.Text = "Limit skin friction (limiting depth)  =  "
        Me.CHK_LimitSkin.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(6, 135)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(284, 23)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Skin friction percentage for TENSION"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(357, 137)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(36, 25)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "%"
        '
        'TXT_TensionPR
        '
        Me.TXT_TensionPR.Location = New System.Drawing.Point(297, 132)
        Me.TXT_TensionPR.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TXT_TensionPR.Name = "TXT_TensionPR"
        Me.TXT_TensionPR.Size = New System.Drawing.Size(58, 26)
        Me.TXT_TensionPR.TabIndex = 14
        Me.TXT_TensionPR.Text = "50"
        Me.TXT_TensionPR.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.TXT_FSbear)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.TXT_TensionPR)
        Me.GroupBox2.Controls.Add(Me.TXT_FSeq)
        Me.GroupBox2.Controls.Add(Me.TXT_FSall)
        Me.GroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox2.Location = New System.Drawing.Point(4, 0)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Size = New System.Drawing.Size(423, 209)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "1. Geotechnical Axial Capacity Safety Factors"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(33, 98)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(258, 25)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "End bearing safety factor FSbear"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_FSbear
        '
        Me.TXT_FSbear.Location = New System.Drawing.Point(297, 94)
        Me.TXT_FSbear.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TXT_FSbear.Name = "TXT_FSbear"
        Me.TXT_FSbear.Size = New System.Drawing.Size(58, 26)
        Me.TXT_FSbear.TabIndex = 17
        Me.TXT_FSbear.Text = "2"
        Me.TXT_FSbear.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(32, 58)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(258, 25)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "Earthquake Safety Factor FSeq"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(42, 25)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(248, 23)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "Allowable Safety Factor  FSall"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_FSeq
        '
        Me.TXT_FSeq.Location = New System.Drawing.Point(297, 57)
        Me.TXT_FSeq.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TXT_FSeq.Name = "TXT_FSeq"
        Me.TXT_FSeq.Size = New System.Drawing.Size(58, 26)
        Me.TXT_FSeq.TabIndex = 13
        Me.TXT_FSeq.Text = "2"
        Me.TXT_FSeq.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_FSall
        '
        Me.TXT_FSall.Location = New System.Drawing.Point(297, 22)
        Me.TXT_FSall.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TXT_FSall.Name = "TXT_FSall"
        Me.TXT_FSall.Size = New System.Drawing.Size(58, 26)
        Me.TXT_FSall.TabIndex = 12
        Me.TXT_FSall.Text = "3"
        Me.TXT_FSall.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.CHK_UseHbeamHead)
        Me.GroupBox3.Controls.Add(Me.CHK_PlugPipes)
        Me.GroupBox3.Controls.Add(Me.CHK_UseEndBearing)
        Me.GroupBox3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox3.Location = New System.Drawing.Point(6, 215)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox3.Size = New System.Drawing.Size(422, 166)
        Me.GroupBox3.TabIndex = 5
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "2. End Bearing (tip resistance) options"
        '
        'CHK_UseHbeamHead
        '
        Me.CHK_UseHbeamHead.AutoSize = True
        Me.CHK_UseHbeamHead.Location = New System.Drawing.Point(12, 80)
        Me.CHK_UseHbeamHead.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CHK_UseHbeamHead.Name = "CHK_UseHbeamHead"
        Me.CHK_UseHbeamHead.Size = New System.Drawing.Size(332, 24)
        Me.CHK_UseHbeamHead.TabIndex = 2
        Me.CHK_UseHbeamHead.Text = "Use Pile Head for H-Beams (Atip = D x Bf)"
        Me.CHK_UseHbeamHead.UseVisualStyleBackColor = True
        '
        'CHK_PlugPipes
        '
        Me.CHK_PlugPipes.AutoSize = True
        Me.CHK_PlugPipes.Location = New System.Drawing.Point(12, 51)
        Me.CHK_PlugPipes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CHK_PlugPipes.Name = "CHK_PlugPipes"
        Me.CHK_PlugPipes.Size = New System.Drawing.Size(275, 24)
        Me.CHK_PlugPipes.TabIndex = 1
        Me.CHK_PlugPipes.Text = "Plug in open pipes (Uses full area)"
        Me.CHK_PlugPipes.UseVisualStyleBackColor = True
        '
        'CHK_UseEndBearing
        '
        Me.CHK_UseEndBearing.AutoSize = True
        Me.CHK_UseEndBearing.Location = New System.Drawing.Point(12, 22)
        Me.CHK_UseEndBearing.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CHK_UseEndBearing.Name = "CHK_UseEndBearing"
        Me.CHK_UseEndBearing.Size = New System.Drawing.Size(338, 24)
        Me.CHK_UseEndBearing.TabIndex = 0
        Me.CHK_UseEndBearing.Text = "Include end bearing (for compression piles)"
        Me.CHK_UseEndBearing.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'FormFrameSkinner1
        '
        Me.FormFrameSkinner1.Form = Me
        '
        'BTNok
        '
        Me.BTNok.Id = "f74df657-0b53-4a92-8446-b5caa8c32fe0"
        Me.BTNok.Location = New System.Drawing.Point(740, 465)
        Me.BTNok.Name = "BTNok"
        Me.BTNok.Size = New System.Drawing.Size(106, 42)
        Me.BTNok.TabIndex = 6
        Me.BTNok.Text = "OK"
        '
        'BTNcancel
        '
        Me.BTNcancel.Id = "4f9efc4a-bbc8-4aba-9e30-278795089dfe"
        Me.BTNcancel.Location = New System.Drawing.Point(864, 466)
        Me.BTNcancel.Name = "BTNcancel"
        Me.BTNcancel.Size = New System.Drawing.Size(105, 40)
        Me.BTNcancel.TabIndex = 7
        Me.BTNcancel.Text = "Cancel"
        '
        'CBX_IgnoreDriveResType
        '
        Me.CBX_IgnoreDriveResType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_IgnoreDriveResType.FormattingEnabled = True
        Me.CBX_IgnoreDriveResType.Items.AddRange(New Object() {"Include shear resistance on driving side", "Ignore resistance above excavation on driving side", "Ignore resistance on driving side according to CIRIA 760-16", "Ignore resistance on driving side for a depth below excavation"})
        Me.CBX_IgnoreDriveResType.Location = New System.Drawing.Point(14, 30)
        Me.CBX_IgnoreDriveResType.Name = "CBX_IgnoreDriveResType"
        Me.CBX_IgnoreDriveResType.Size = New System.Drawing.Size(593, 28)
        Me.CBX_IgnoreDriveResType.TabIndex = 8
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.PAN_DepthIgnore)
        Me.GroupBox4.Controls.Add(Me.CBX_IgnoreDriveResType)
        Me.GroupBox4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox4.Location = New System.Drawing.Point(4, 386)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(964, 79)
        Me.GroupBox4.TabIndex = 9
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "5. Shear resistance on driving side (retained soil side)"
        '
        'PAN_DepthIgnore
        '
        Me.PAN_DepthIgnore.Controls.Add(Me.LAB_L1)
        Me.PAN_DepthIgnore.Controls.Add(Me.Label10)
        Me.PAN_DepthIgnore.Controls.Add(Me.TXT_DepthIgnore)
        Me.PAN_DepthIgnore.Dock = System.Windows.Forms.DockStyle.Right
        Me.PAN_DepthIgnore.Location = New System.Drawing.Point(638, 22)
        Me.PAN_DepthIgnore.Name = "PAN_DepthIgnore"
        Me.PAN_DepthIgnore.Size = New System.Drawing.Size(323, 54)
        Me.PAN_DepthIgnore.TabIndex = 9
        Me.PAN_DepthIgnore.Visible = False
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(51, 13)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(139, 23)
        Me.Label10.TabIndex = 16
        Me.Label10.Text = "Depth ignore"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_DepthIgnore
        '
        Me.TXT_DepthIgnore.Location = New System.Drawing.Point(197, 10)
        Me.TXT_DepthIgnore.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TXT_DepthIgnore.Name = "TXT_DepthIgnore"
        Me.TXT_DepthIgnore.Size = New System.Drawing.Size(58, 26)
        Me.TXT_DepthIgnore.TabIndex = 15
        Me.TXT_DepthIgnore.Text = "3"
        Me.TXT_DepthIgnore.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LAB_L1
        '
        Me.LAB_L1.Location = New System.Drawing.Point(261, 12)
        Me.LAB_L1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(36, 25)
        Me.LAB_L1.TabIndex = 17
        Me.LAB_L1.Text = "%"
        '
        'FRM_PileSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(995, 516)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.BTNcancel)
        Me.Controls.Add(Me.BTNok)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox6)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_PileSettings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Pile Calculation Settings"
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.PAN_Adhesion.ResumeLayout(False)
        Me.PAN_Adhesion.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.PAN_DepthIgnore.ResumeLayout(False)
        Me.PAN_DepthIgnore.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents TXT_Ca2 As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Clim2 As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Ca1 As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Clim1 As System.Windows.Forms.TextBox
    Friend WithEvents CHK_UseAdhesion As System.Windows.Forms.CheckBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents LAB_COH As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CHK_LimitSkin As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TXT_mLIM As System.Windows.Forms.TextBox
    Friend WithEvents Label105 As System.Windows.Forms.Label
    Friend WithEvents TXT_DFRPsteel As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TXT_DFRPconc As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TXT_FSeq As System.Windows.Forms.TextBox
    Friend WithEvents TXT_FSall As System.Windows.Forms.TextBox
    Friend WithEvents TXT_DFR_dens As System.Windows.Forms.TextBox
    Friend WithEvents CHK_FRdens As System.Windows.Forms.CheckBox
    Friend WithEvents TXT_Cdens As System.Windows.Forms.TextBox
    Friend WithEvents CHK_Cdens As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TXT_TensionPR As System.Windows.Forms.TextBox
    Friend WithEvents CHK_UseHbeamHead As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_PlugPipes As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_UseEndBearing As System.Windows.Forms.CheckBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents FormFrameSkinner1 As Elegant.Ui.FormFrameSkinner
    Friend WithEvents PAN_Adhesion As System.Windows.Forms.Panel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TXT_FSbear As System.Windows.Forms.TextBox
    Friend WithEvents BTNcancel As Elegant.Ui.Button
    Friend WithEvents BTNok As Elegant.Ui.Button
    Friend WithEvents CHK_UseSoilBonds As System.Windows.Forms.CheckBox
    Friend WithEvents CBX_IgnoreDriveResType As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents PAN_DepthIgnore As System.Windows.Forms.Panel
    Friend WithEvents LAB_L1 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TXT_DepthIgnore As System.Windows.Forms.TextBox
End Class
