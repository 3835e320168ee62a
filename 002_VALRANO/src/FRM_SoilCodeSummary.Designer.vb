Partial Class FRM_SoilCodeSummary
    Inherits System.Windows.Forms.Form

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents DGV1 As System.Windows.Forms.DataGridView
    Friend WithEvents DGV_Case As System.Windows.Forms.DataGridView
    Friend WithEvents COL_Factor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BTN_Exit As Elegant.Ui.Button
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents COL_DS As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Stages As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_DA As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_DAcase As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents GRB_Codes As System.Windows.Forms.GroupBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents CBX_SoilCodeCase As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_SoilCode As System.Windows.Forms.ComboBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents BTN_Apply As Elegant.Ui.Button
    Friend WithEvents BTNok As Elegant.Ui.Button
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents FormFrameSkinner1 As Elegant.Ui.FormFrameSkinner
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents DGR As System.Windows.Forms.DataGridView
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents BTN_SaveDatabase As Elegant.Ui.Button
    Friend WithEvents BTN_ImportDatabase As Elegant.Ui.Button
    Friend WithEvents BTN_ImportFromTXT As Elegant.Ui.Button
    Friend WithEvents BTN_Import_Combination As Elegant.Ui.Button
    Friend WithEvents BTN_Add_Combination As Elegant.Ui.Button
    Friend WithEvents GRB_Codes2 As System.Windows.Forms.GroupBox
    Friend WithEvents BTN_Okstandard As Elegant.Ui.Button
    Friend WithEvents BTN_CancelStand As Elegant.Ui.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CBX_SoilCodeCase2 As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_SoilCode2 As System.Windows.Forms.ComboBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents Button1 As Elegant.Ui.Button
    Friend WithEvents LAB_DECRIBE As System.Windows.Forms.Label
    Friend WithEvents DGV_DSuserNew As DataGridView
    Friend WithEvents COL_UseComb1 As DataGridViewCheckBoxColumn
    Friend WithEvents COL_UseList As DataGridViewComboBoxColumn
    Friend WithEvents Col1B As DataGridViewTextBoxColumn
    Friend WithEvents Col1C As DataGridViewTextBoxColumn
    Friend WithEvents COL_SLS As DataGridViewCheckBoxColumn
    Friend WithEvents Col2 As DataGridViewTextBoxColumn
    Friend WithEvents Col3 As DataGridViewTextBoxColumn
    Friend WithEvents Col4 As DataGridViewTextBoxColumn
    Friend WithEvents Col9 As DataGridViewTextBoxColumn
    Friend WithEvents Col6 As DataGridViewTextBoxColumn
    Friend WithEvents Col7 As DataGridViewTextBoxColumn
    Friend WithEvents Col8 As DataGridViewTextBoxColumn
    Friend WithEvents Col10 As DataGridViewTextBoxColumn
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Two pages: the soil code and case of each design section and stage (DGV1, changed with the
    ''' code boxes and Apply, the factors of the case picked in DGV_Case), and the user combinations
    ''' (DGR, one column per factor in the order UpdateDGRuserCodes writes them) with the combination
    ''' each design section uses (DGV_DSuserNew).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.DGV1 = New System.Windows.Forms.DataGridView()
        Me.COL_DS = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Stages = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_DA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_DAcase = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GRB_Codes = New System.Windows.Forms.GroupBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.CBX_SoilCode = New System.Windows.Forms.ComboBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.CBX_SoilCodeCase = New System.Windows.Forms.ComboBox()
        Me.BTN_Apply = New Elegant.Ui.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.LAB_DECRIBE = New System.Windows.Forms.Label()
        Me.DGV_Case = New System.Windows.Forms.DataGridView()
        Me.COL_Factor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGR = New System.Windows.Forms.DataGridView()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.BTN_Add_Combination = New Elegant.Ui.Button()
        Me.BTN_Import_Combination = New Elegant.Ui.Button()
        Me.BTN_ImportDatabase = New Elegant.Ui.Button()
        Me.BTN_ImportFromTXT = New Elegant.Ui.Button()
        Me.BTN_SaveDatabase = New Elegant.Ui.Button()
        Me.Button1 = New Elegant.Ui.Button()
        Me.DGV_DSuserNew = New System.Windows.Forms.DataGridView()
        Me.COL_UseComb1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_UseList = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.GRB_Codes2 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CBX_SoilCode2 = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CBX_SoilCodeCase2 = New System.Windows.Forms.ComboBox()
        Me.BTN_Okstandard = New Elegant.Ui.Button()
        Me.BTN_CancelStand = New Elegant.Ui.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BTNok = New Elegant.Ui.Button()
        Me.BTN_Exit = New Elegant.Ui.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Col1B = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col1C = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_SLS = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Col2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_FSearthRes = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_FdriveEarth = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_WatDR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_WatRES = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_FHYD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_FHYD_dSTAB = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_MultInParatie = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_UseWallFS = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.CBX_Qskin = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_FS_Qskin = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Qnails = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_PL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_NailsFR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Cnails = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_SuNail = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_UseFS_STR_Nails = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_FS_STR_NAILS = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_DivideRatEnd = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_UseFS_Str_SNFacing = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_FS_SNFacing = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_FS_SNFacingPermanent = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Use_SR_FS = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_FS_steelstrips_static = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_FS_steelstrips_eq = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_FS_steelgrids_static = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_FS_steelgrids_eq = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_FS_geosynthetic_static = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_FS_geosynthetic_eq = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_DoNotUseNetWater = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.COL_FS_Bearing = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_FS_Sliding = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_F_VAR_FAR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_F_PERM_FAV = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.DGV1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGV_Case, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGV_DSuserNew, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.SuspendLayout()
        ' page 1: design sections and stages
        Me.DGV1.Name = "DGV1" : Me.DGV1.AllowUserToAddRows = False : Me.DGV1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV1.Dock = System.Windows.Forms.DockStyle.Fill : Me.DGV1.ReadOnly = True : Me.DGV1.AllowUserToDeleteRows = False
        Me.DGV1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect : Me.DGV1.MultiSelect = True
        Me.COL_DS.Name = "COL_DS" : Me.COL_DS.HeaderText = "Design section" : Me.COL_DS.Width = 200
        Me.COL_Stages.Name = "COL_Stages" : Me.COL_Stages.HeaderText = "Stage" : Me.COL_Stages.Width = 160
        Me.COL_DA.Name = "COL_DA" : Me.COL_DA.HeaderText = "Code" : Me.COL_DA.Width = 160
        Me.COL_DAcase.Name = "COL_DAcase" : Me.COL_DAcase.HeaderText = "Case" : Me.COL_DAcase.Width = 160
        Me.DGV1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_DS, Me.COL_Stages, Me.COL_DA, Me.COL_DAcase})
        Me.GRB_Codes.Name = "GRB_Codes" : Me.GRB_Codes.Text = "Code and case for the rows selected" : Me.GRB_Codes.Dock = System.Windows.Forms.DockStyle.Bottom : Me.GRB_Codes.Height = 60
        Me.Label23.Name = "Label23" : Me.Label23.Text = "Code" : Me.Label23.Location = New System.Drawing.Point(10, 27) : Me.Label23.Size = New System.Drawing.Size(40, 20)
        Me.CBX_SoilCode.Name = "CBX_SoilCode" : Me.CBX_SoilCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList : Me.CBX_SoilCode.Location = New System.Drawing.Point(52, 24) : Me.CBX_SoilCode.Size = New System.Drawing.Size(200, 21)
        Me.Label24.Name = "Label24" : Me.Label24.Text = "Case" : Me.Label24.Location = New System.Drawing.Point(262, 27) : Me.Label24.Size = New System.Drawing.Size(40, 20)
        Me.CBX_SoilCodeCase.Name = "CBX_SoilCodeCase" : Me.CBX_SoilCodeCase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList : Me.CBX_SoilCodeCase.Location = New System.Drawing.Point(304, 24) : Me.CBX_SoilCodeCase.Size = New System.Drawing.Size(200, 21)
        Me.BTN_Apply.Name = "BTN_Apply" : Me.BTN_Apply.Text = "Apply" : Me.BTN_Apply.Location = New System.Drawing.Point(514, 22) : Me.BTN_Apply.Size = New System.Drawing.Size(90, 25)
        Me.GRB_Codes.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label23, Me.CBX_SoilCode, Me.Label24, Me.CBX_SoilCodeCase, Me.BTN_Apply})
        Me.GroupBox2.Name = "GroupBox2" : Me.GroupBox2.Text = "Factors of the case" : Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Right : Me.GroupBox2.Width = 330
        Me.LAB_DECRIBE.Name = "LAB_DECRIBE" : Me.LAB_DECRIBE.Dock = System.Windows.Forms.DockStyle.Top : Me.LAB_DECRIBE.Height = 40
        Me.DGV_Case.Name = "DGV_Case" : Me.DGV_Case.AllowUserToAddRows = False : Me.DGV_Case.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Case.Dock = System.Windows.Forms.DockStyle.Fill : Me.DGV_Case.ReadOnly = True : Me.DGV_Case.AllowUserToDeleteRows = False : Me.DGV_Case.RowHeadersWidth = 200
        Me.COL_Factor.Name = "COL_Factor" : Me.COL_Factor.HeaderText = "Factor" : Me.COL_Factor.Width = 90
        Me.DGV_Case.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_Factor})
        Me.GroupBox2.Controls.AddRange(New System.Windows.Forms.Control() {Me.DGV_Case, Me.LAB_DECRIBE})
        Me.TabPage1.Name = "TabPage1" : Me.TabPage1.Text = "Design sections"
        Me.TabPage1.Controls.AddRange(New System.Windows.Forms.Control() {Me.DGV1, Me.GRB_Codes, Me.GroupBox2})
        ' page 2: user combinations
        Me.DGR.Name = "DGR" : Me.DGR.AllowUserToAddRows = False : Me.DGR.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGR.Dock = System.Windows.Forms.DockStyle.Fill : Me.DGR.AllowUserToDeleteRows = True : Me.DGR.RowHeadersWidth = 50
        Me.Col1B.Name = "Col1B" : Me.Col1B.HeaderText = "Code" : Me.Col1B.Width = 90
        Me.Col1C.Name = "Col1C" : Me.Col1C.HeaderText = "Case" : Me.Col1C.Width = 90
        Me.COL_SLS.Name = "COL_SLS" : Me.COL_SLS.HeaderText = "SLS" : Me.COL_SLS.Width = 60
        Me.COL_SLS.TrueValue = 1 : Me.COL_SLS.FalseValue = 0
        Me.Col2.Name = "Col2" : Me.Col2.HeaderText = "F FR" : Me.Col2.Width = 90
        Me.Col3.Name = "Col3" : Me.Col3.HeaderText = "F c'" : Me.Col3.Width = 90
        Me.Col4.Name = "Col4" : Me.Col4.HeaderText = "F Su" : Me.Col4.Width = 90
        Me.Col9.Name = "Col9" : Me.Col9.HeaderText = "F Wall" : Me.Col9.Width = 90
        Me.Col6.Name = "Col6" : Me.Col6.HeaderText = "F LV" : Me.Col6.Width = 90
        Me.Col7.Name = "Col7" : Me.Col7.HeaderText = "F LP" : Me.Col7.Width = 90
        Me.Col8.Name = "Col8" : Me.Col8.HeaderText = "F Anch T" : Me.Col8.Width = 90
        Me.Col10.Name = "Col10" : Me.Col10.HeaderText = "F Anch P" : Me.Col10.Width = 90
        Me.Col11.Name = "Col11" : Me.Col11.HeaderText = "F EQ" : Me.Col11.Width = 90
        Me.Col12.Name = "Col12" : Me.Col12.HeaderText = "F g dstab" : Me.Col12.Width = 90
        Me.Col13.Name = "Col13" : Me.Col13.HeaderText = "F g stab" : Me.Col13.Width = 90
        Me.COL_FSearthRes.Name = "COL_FSearthRes" : Me.COL_FSearthRes.HeaderText = "F earth res" : Me.COL_FSearthRes.Width = 90
        Me.COL_FdriveEarth.Name = "COL_FdriveEarth" : Me.COL_FdriveEarth.HeaderText = "F drive earth" : Me.COL_FdriveEarth.Width = 90
        Me.COL_WatDR.Name = "COL_WatDR" : Me.COL_WatDR.HeaderText = "F water drive" : Me.COL_WatDR.Width = 90
        Me.COL_WatRES.Name = "COL_WatRES" : Me.COL_WatRES.HeaderText = "F water res" : Me.COL_WatRES.Width = 90
        Me.COL_FHYD.Name = "COL_FHYD" : Me.COL_FHYD.HeaderText = "F HYD stab" : Me.COL_FHYD.Width = 90
        Me.COL_FHYD_dSTAB.Name = "COL_FHYD_dSTAB" : Me.COL_FHYD_dSTAB.HeaderText = "F HYD dstab" : Me.COL_FHYD_dSTAB.Width = 90
        Me.COL_MultInParatie.Name = "COL_MultInParatie" : Me.COL_MultInParatie.HeaderText = "Mult. in Paratie" : Me.COL_MultInParatie.Width = 60
        Me.COL_MultInParatie.TrueValue = 1 : Me.COL_MultInParatie.FalseValue = 0
        Me.COL_UseWallFS.Name = "COL_UseWallFS" : Me.COL_UseWallFS.HeaderText = "Use wall FS" : Me.COL_UseWallFS.Width = 60
        Me.COL_UseWallFS.TrueValue = 1 : Me.COL_UseWallFS.FalseValue = 0
        Me.CBX_Qskin.Name = "CBX_Qskin" : Me.CBX_Qskin.HeaderText = "Use F Qskin" : Me.CBX_Qskin.Width = 60
        Me.CBX_Qskin.TrueValue = 1 : Me.CBX_Qskin.FalseValue = 0
        Me.COL_FS_Qskin.Name = "COL_FS_Qskin" : Me.COL_FS_Qskin.HeaderText = "FS Qskin" : Me.COL_FS_Qskin.Width = 90
        Me.COL_Qnails.Name = "COL_Qnails" : Me.COL_Qnails.HeaderText = "F Qskin nails" : Me.COL_Qnails.Width = 90
        Me.COL_PL.Name = "COL_PL" : Me.COL_PL.HeaderText = "F PL" : Me.COL_PL.Width = 90
        Me.COL_NailsFR.Name = "COL_NailsFR" : Me.COL_NailsFR.HeaderText = "F FR nails" : Me.COL_NailsFR.Width = 90
        Me.COL_Cnails.Name = "COL_Cnails" : Me.COL_Cnails.HeaderText = "F c' nails" : Me.COL_Cnails.Width = 90
        Me.COL_SuNail.Name = "COL_SuNail" : Me.COL_SuNail.HeaderText = "F Su nails" : Me.COL_SuNail.Width = 90
        Me.COL_UseFS_STR_Nails.Name = "COL_UseFS_STR_Nails" : Me.COL_UseFS_STR_Nails.HeaderText = "Use FS str. nails" : Me.COL_UseFS_STR_Nails.Width = 60
        Me.COL_UseFS_STR_Nails.TrueValue = 1 : Me.COL_UseFS_STR_Nails.FalseValue = 0
        Me.COL_FS_STR_NAILS.Name = "COL_FS_STR_NAILS" : Me.COL_FS_STR_NAILS.HeaderText = "FS str. nails" : Me.COL_FS_STR_NAILS.Width = 90
        Me.COL_DivideRatEnd.Name = "COL_DivideRatEnd" : Me.COL_DivideRatEnd.HeaderText = "Divide at end" : Me.COL_DivideRatEnd.Width = 60
        Me.COL_DivideRatEnd.TrueValue = 1 : Me.COL_DivideRatEnd.FalseValue = 0
        Me.COL_UseFS_Str_SNFacing.Name = "COL_UseFS_Str_SNFacing" : Me.COL_UseFS_Str_SNFacing.HeaderText = "Use FS facing" : Me.COL_UseFS_Str_SNFacing.Width = 60
        Me.COL_UseFS_Str_SNFacing.TrueValue = 1 : Me.COL_UseFS_Str_SNFacing.FalseValue = 0
        Me.COL_FS_SNFacing.Name = "COL_FS_SNFacing" : Me.COL_FS_SNFacing.HeaderText = "FS facing" : Me.COL_FS_SNFacing.Width = 90
        Me.COL_FS_SNFacingPermanent.Name = "COL_FS_SNFacingPermanent" : Me.COL_FS_SNFacingPermanent.HeaderText = "FS facing permanent" : Me.COL_FS_SNFacingPermanent.Width = 90
        Me.COL_Use_SR_FS.Name = "COL_Use_SR_FS" : Me.COL_Use_SR_FS.HeaderText = "Use FS soil reinf." : Me.COL_Use_SR_FS.Width = 60
        Me.COL_Use_SR_FS.TrueValue = 1 : Me.COL_Use_SR_FS.FalseValue = 0
        Me.COL_FS_steelstrips_static.Name = "COL_FS_steelstrips_static" : Me.COL_FS_steelstrips_static.HeaderText = "FS steel strips static" : Me.COL_FS_steelstrips_static.Width = 90
        Me.COL_FS_steelstrips_eq.Name = "COL_FS_steelstrips_eq" : Me.COL_FS_steelstrips_eq.HeaderText = "FS steel strips EQ" : Me.COL_FS_steelstrips_eq.Width = 90
        Me.COL_FS_steelgrids_static.Name = "COL_FS_steelgrids_static" : Me.COL_FS_steelgrids_static.HeaderText = "FS steel grids static" : Me.COL_FS_steelgrids_static.Width = 90
        Me.COL_FS_steelgrids_eq.Name = "COL_FS_steelgrids_eq" : Me.COL_FS_steelgrids_eq.HeaderText = "FS steel grids EQ" : Me.COL_FS_steelgrids_eq.Width = 90
        Me.COL_FS_geosynthetic_static.Name = "COL_FS_geosynthetic_static" : Me.COL_FS_geosynthetic_static.HeaderText = "FS geosynthetics static" : Me.COL_FS_geosynthetic_static.Width = 90
        Me.COL_FS_geosynthetic_eq.Name = "COL_FS_geosynthetic_eq" : Me.COL_FS_geosynthetic_eq.HeaderText = "FS geosynthetics EQ" : Me.COL_FS_geosynthetic_eq.Width = 90
        Me.COL_DoNotUseNetWater.Name = "COL_DoNotUseNetWater" : Me.COL_DoNotUseNetWater.HeaderText = "No net water" : Me.COL_DoNotUseNetWater.Width = 60
        Me.COL_DoNotUseNetWater.TrueValue = 1 : Me.COL_DoNotUseNetWater.FalseValue = 0
        Me.COL_FS_Bearing.Name = "COL_FS_Bearing" : Me.COL_FS_Bearing.HeaderText = "FS bearing" : Me.COL_FS_Bearing.Width = 90
        Me.COL_FS_Sliding.Name = "COL_FS_Sliding" : Me.COL_FS_Sliding.HeaderText = "FS sliding" : Me.COL_FS_Sliding.Width = 90
        Me.COL_F_VAR_FAR.Name = "COL_F_VAR_FAR" : Me.COL_F_VAR_FAR.HeaderText = "F variable favourable" : Me.COL_F_VAR_FAR.Width = 90
        Me.COL_F_PERM_FAV.Name = "COL_F_PERM_FAV" : Me.COL_F_PERM_FAV.HeaderText = "F permanent favourable" : Me.COL_F_PERM_FAV.Width = 90
        Me.DGR.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Col1B, Me.Col1C, Me.COL_SLS, Me.Col2, Me.Col3, Me.Col4, Me.Col9, Me.Col6, Me.Col7, Me.Col8, Me.Col10, Me.Col11, Me.Col12, Me.Col13, Me.COL_FSearthRes, Me.COL_FdriveEarth, Me.COL_WatDR, Me.COL_WatRES, Me.COL_FHYD, Me.COL_FHYD_dSTAB, Me.COL_MultInParatie, Me.COL_UseWallFS, Me.CBX_Qskin, Me.COL_FS_Qskin, Me.COL_Qnails, Me.COL_PL, Me.COL_NailsFR, Me.COL_Cnails, Me.COL_SuNail, Me.COL_UseFS_STR_Nails, Me.COL_FS_STR_NAILS, Me.COL_DivideRatEnd, Me.COL_UseFS_Str_SNFacing, Me.COL_FS_SNFacing, Me.COL_FS_SNFacingPermanent, Me.COL_Use_SR_FS, Me.COL_FS_steelstrips_static, Me.COL_FS_steelstrips_eq, Me.COL_FS_steelgrids_static, Me.COL_FS_steelgrids_eq, Me.COL_FS_geosynthetic_static, Me.COL_FS_geosynthetic_eq, Me.COL_DoNotUseNetWater, Me.COL_FS_Bearing, Me.COL_FS_Sliding, Me.COL_F_VAR_FAR, Me.COL_F_PERM_FAV})
        Me.Panel7.Name = "Panel7" : Me.Panel7.Dock = System.Windows.Forms.DockStyle.Bottom : Me.Panel7.Height = 36
        Me.BTN_Add_Combination.Name = "BTN_Add_Combination" : Me.BTN_Add_Combination.Text = "Add combination" : Me.BTN_Add_Combination.Location = New System.Drawing.Point(6, 5) : Me.BTN_Add_Combination.Size = New System.Drawing.Size(130, 25)
        Me.BTN_Import_Combination.Name = "BTN_Import_Combination" : Me.BTN_Import_Combination.Text = "Copy from a code" : Me.BTN_Import_Combination.Location = New System.Drawing.Point(142, 5) : Me.BTN_Import_Combination.Size = New System.Drawing.Size(130, 25)
        Me.BTN_ImportDatabase.Name = "BTN_ImportDatabase" : Me.BTN_ImportDatabase.Text = "Import database" : Me.BTN_ImportDatabase.Location = New System.Drawing.Point(278, 5) : Me.BTN_ImportDatabase.Size = New System.Drawing.Size(130, 25)
        Me.BTN_ImportFromTXT.Name = "BTN_ImportFromTXT" : Me.BTN_ImportFromTXT.Text = "Import from file" : Me.BTN_ImportFromTXT.Location = New System.Drawing.Point(414, 5) : Me.BTN_ImportFromTXT.Size = New System.Drawing.Size(130, 25)
        Me.BTN_SaveDatabase.Name = "BTN_SaveDatabase" : Me.BTN_SaveDatabase.Text = "Save database" : Me.BTN_SaveDatabase.Location = New System.Drawing.Point(550, 5) : Me.BTN_SaveDatabase.Size = New System.Drawing.Size(130, 25)
        Me.Button1.Name = "Button1" : Me.Button1.Text = "Save to file" : Me.Button1.Location = New System.Drawing.Point(686, 5) : Me.Button1.Size = New System.Drawing.Size(130, 25)
        Me.Panel7.Controls.AddRange(New System.Windows.Forms.Control() {Me.BTN_Add_Combination, Me.BTN_Import_Combination, Me.BTN_ImportDatabase, Me.BTN_ImportFromTXT, Me.BTN_SaveDatabase, Me.Button1})
        Me.DGV_DSuserNew.Name = "DGV_DSuserNew" : Me.DGV_DSuserNew.AllowUserToAddRows = False : Me.DGV_DSuserNew.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_DSuserNew.Dock = System.Windows.Forms.DockStyle.Right : Me.DGV_DSuserNew.Width = 420 : Me.DGV_DSuserNew.AllowUserToDeleteRows = False : Me.DGV_DSuserNew.RowHeadersWidth = 150
        Me.COL_UseComb1.Name = "COL_UseComb1" : Me.COL_UseComb1.HeaderText = "Multiple" : Me.COL_UseComb1.Width = 60
        Me.COL_UseComb1.TrueValue = 1 : Me.COL_UseComb1.FalseValue = 0
        Me.COL_UseList.Name = "COL_UseList" : Me.COL_UseList.HeaderText = "Combination" : Me.COL_UseList.Width = 200
        Me.DGV_DSuserNew.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_UseComb1, Me.COL_UseList})
        Me.GRB_Codes2.Name = "GRB_Codes2" : Me.GRB_Codes2.Text = "Copy the factors of a code and case into the current combination" : Me.GRB_Codes2.Location = New System.Drawing.Point(20, 20) : Me.GRB_Codes2.Size = New System.Drawing.Size(540, 100) : Me.GRB_Codes2.Visible = False
        Me.Label1.Name = "Label1" : Me.Label1.Text = "Code" : Me.Label1.Location = New System.Drawing.Point(10, 27) : Me.Label1.Size = New System.Drawing.Size(40, 20)
        Me.CBX_SoilCode2.Name = "CBX_SoilCode2" : Me.CBX_SoilCode2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList : Me.CBX_SoilCode2.Location = New System.Drawing.Point(52, 24) : Me.CBX_SoilCode2.Size = New System.Drawing.Size(200, 21)
        Me.Label2.Name = "Label2" : Me.Label2.Text = "Case" : Me.Label2.Location = New System.Drawing.Point(262, 27) : Me.Label2.Size = New System.Drawing.Size(40, 20)
        Me.CBX_SoilCodeCase2.Name = "CBX_SoilCodeCase2" : Me.CBX_SoilCodeCase2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList : Me.CBX_SoilCodeCase2.Location = New System.Drawing.Point(304, 24) : Me.CBX_SoilCodeCase2.Size = New System.Drawing.Size(220, 21)
        Me.BTN_Okstandard.Name = "BTN_Okstandard" : Me.BTN_Okstandard.Text = "OK" : Me.BTN_Okstandard.Location = New System.Drawing.Point(354, 62) : Me.BTN_Okstandard.Size = New System.Drawing.Size(80, 25)
        Me.BTN_CancelStand.Name = "BTN_CancelStand" : Me.BTN_CancelStand.Text = "Cancel" : Me.BTN_CancelStand.Location = New System.Drawing.Point(444, 62) : Me.BTN_CancelStand.Size = New System.Drawing.Size(80, 25)
        Me.GRB_Codes2.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.CBX_SoilCode2, Me.Label2, Me.CBX_SoilCodeCase2, Me.BTN_Okstandard, Me.BTN_CancelStand})
        Me.TabPage2.Name = "TabPage2" : Me.TabPage2.Text = "User combinations"
        Me.TabPage2.Controls.AddRange(New System.Windows.Forms.Control() {Me.GRB_Codes2, Me.DGR, Me.DGV_DSuserNew, Me.Panel7})
        Me.TabControl1.Name = "TabControl1" : Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabPage1, Me.TabPage2})
        ' OK and Exit
        Me.Panel1.Name = "Panel1" : Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom : Me.Panel1.Size = New System.Drawing.Size(1000, 38)
        Me.BTNok.Name = "BTNok" : Me.BTNok.Text = "OK" : Me.BTNok.Location = New System.Drawing.Point(790, 6) : Me.BTNok.Size = New System.Drawing.Size(90, 25)
        Me.BTN_Exit.Name = "BTN_Exit" : Me.BTN_Exit.Text = "Exit" : Me.BTN_Exit.Location = New System.Drawing.Point(890, 6) : Me.BTN_Exit.Size = New System.Drawing.Size(90, 25)
        Me.BTNok.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.BTN_Exit.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.BTNok, Me.BTN_Exit})
        Me.OpenFileDialog1.Filter = "Text tab delimited file (*.TXT)|*.TXT"
        Me.ClientSize = New System.Drawing.Size(1000, 600)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabControl1, Me.Panel1})
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_SoilCodeSummary"
        Me.Text = "Soil codes (design approaches)"
        CType(Me.DGV1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGV_Case, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGV_DSuserNew, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
