<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_3dWallSegment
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_3dWallSegment))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.CBX_WI = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CBX_DS = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.CHK_APPLYALL = New System.Windows.Forms.CheckBox()
        Me.CHK_LOADWORST = New System.Windows.Forms.CheckBox()
        Me.BTNWallItems = New System.Windows.Forms.Button()
        Me.CHK_UseCustomDS = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.PIC_WALL = New System.Windows.Forms.PictureBox()
        Me.TBC_GEN = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.BTN_GenMultAnchors = New Elegant.Ui.Button()
        Me.BTN_AddGroundAnchorRow = New Elegant.Ui.Button()
        Me.BTN_AddGroundAnchor = New Elegant.Ui.Button()
        Me.BTN_AddWaler = New Elegant.Ui.Button()
        Me.BTN_GEN_FROM_DS = New Elegant.Ui.Button()
        Me.BTN_ADD = New Elegant.Ui.Button()
        Me.DGVB = New System.Windows.Forms.DataGridView()
        Me.COL_NO = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_EDIT = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.PAN_ArchCenter = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TXT_ArchCenter = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.PAN_ArchCorner = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TXT_ArchCorner = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.PAN_Arch_UserAh = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TXT_Arch_aLbyH = New System.Windows.Forms.TextBox()
        Me.Label_ASD = New System.Windows.Forms.Label()
        Me.PAN_ARCH_WHERE = New System.Windows.Forms.Panel()
        Me.CHK_ApplyToAllWallSegs = New System.Windows.Forms.CheckBox()
        Me.CHK_ArchEnd = New System.Windows.Forms.CheckBox()
        Me.CHK_ArchStart = New System.Windows.Forms.CheckBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.CBX_Arching_Mode = New System.Windows.Forms.ComboBox()
        Me.Label_A = New System.Windows.Forms.Label()
        Me.Label_LL = New System.Windows.Forms.Label()
        Me.TAB_Elevations = New System.Windows.Forms.TabPage()
        Me.CBX_TopoElevations = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.PIC_WALL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TBC_GEN.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.DGVB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.PAN_ArchCenter.SuspendLayout()
        Me.PAN_ArchCorner.SuspendLayout()
        Me.PAN_Arch_UserAh.SuspendLayout()
        Me.PAN_ARCH_WHERE.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.TAB_Elevations.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 504)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(437, 28)
        Me.Panel1.TabIndex = 3
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "08c653b6-348a-48ca-880c-afdcbede0730"
        Me.BTNOk.Location = New System.Drawing.Point(301, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(50, 28)
        Me.BTNOk.TabIndex = 21
        Me.BTNOk.Text = "OK"
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(351, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(36, 28)
        Me.Panel2.TabIndex = 23
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "d44c5cfa-328e-45be-adf3-c2bb17427ae2"
        Me.BTNCancel.Location = New System.Drawing.Point(387, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(50, 28)
        Me.BTNCancel.TabIndex = 22
        Me.BTNCancel.Text = "Cancel"
        '
        'CBX_WI
        '
        Me.CBX_WI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_WI.FormattingEnabled = True
        Me.CBX_WI.Location = New System.Drawing.Point(134, 38)
        Me.CBX_WI.Name = "CBX_WI"
        Me.CBX_WI.Size = New System.Drawing.Size(161, 21)
        Me.CBX_WI.TabIndex = 22
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(77, 39)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 18)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "Wall"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_DS
        '
        Me.CBX_DS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_DS.FormattingEnabled = True
        Me.CBX_DS.Location = New System.Drawing.Point(134, 11)
        Me.CBX_DS.Name = "CBX_DS"
        Me.CBX_DS.Size = New System.Drawing.Size(280, 21)
        Me.CBX_DS.TabIndex = 20
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(36, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(94, 18)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Design Section"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Panel3)
        Me.GroupBox1.Controls.Add(Me.CHK_UseCustomDS)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(0, 42)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(437, 182)
        Me.GroupBox1.TabIndex = 23
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Select design section and wall"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.CHK_APPLYALL)
        Me.Panel3.Controls.Add(Me.CHK_LOADWORST)
        Me.Panel3.Controls.Add(Me.CBX_WI)
        Me.Panel3.Controls.Add(Me.BTNWallItems)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Controls.Add(Me.CBX_DS)
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(3, 50)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(431, 129)
        Me.Panel3.TabIndex = 23
        '
        'CHK_APPLYALL
        '
        Me.CHK_APPLYALL.AutoSize = True
        Me.CHK_APPLYALL.Checked = True
        Me.CHK_APPLYALL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_APPLYALL.Location = New System.Drawing.Point(289, 68)
        Me.CHK_APPLYALL.Name = "CHK_APPLYALL"
        Me.CHK_APPLYALL.Size = New System.Drawing.Size(125, 17)
        Me.CHK_APPLYALL.TabIndex = 28
        Me.CHK_APPLYALL.Text = "Apply to all segments"
        Me.CHK_APPLYALL.UseVisualStyleBackColor = True
        '
        'CHK_LOADWORST
        '
        Me.CHK_LOADWORST.AutoSize = True
        Me.CHK_LOADWORST.Location = New System.Drawing.Point(10, 67)
        Me.CHK_LOADWORST.Name = "CHK_LOADWORST"
        Me.CHK_LOADWORST.Size = New System.Drawing.Size(253, 17)
        Me.CHK_LOADWORST.TabIndex = 27
        Me.CHK_LOADWORST.Text = "Use worst loading from all linked design sections"
        Me.CHK_LOADWORST.UseVisualStyleBackColor = True
        '
        'BTNWallItems
        '
        Me.BTNWallItems.Location = New System.Drawing.Point(4, 92)
        Me.BTNWallItems.Name = "BTNWallItems"
        Me.BTNWallItems.Size = New System.Drawing.Size(410, 23)
        Me.BTNWallItems.TabIndex = 26
        Me.BTNWallItems.Text = "Edit wall items"
        Me.BTNWallItems.UseVisualStyleBackColor = True
        '
        'CHK_UseCustomDS
        '
        Me.CHK_UseCustomDS.Dock = System.Windows.Forms.DockStyle.Top
        Me.CHK_UseCustomDS.Location = New System.Drawing.Point(3, 16)
        Me.CHK_UseCustomDS.Name = "CHK_UseCustomDS"
        Me.CHK_UseCustomDS.Size = New System.Drawing.Size(431, 34)
        Me.CHK_UseCustomDS.TabIndex = 24
        Me.CHK_UseCustomDS.Text = "Use a different design section and wall from the wall perimeter"
        Me.CHK_UseCustomDS.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TXT_Name)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(437, 42)
        Me.GroupBox2.TabIndex = 24
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Name"
        '
        'TXT_Name
        '
        Me.TXT_Name.Dock = System.Windows.Forms.DockStyle.Top
        Me.TXT_Name.Location = New System.Drawing.Point(3, 16)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(431, 20)
        Me.TXT_Name.TabIndex = 0
        '
        'PIC_WALL
        '
        Me.PIC_WALL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PIC_WALL.Location = New System.Drawing.Point(3, 3)
        Me.PIC_WALL.Name = "PIC_WALL"
        Me.PIC_WALL.Size = New System.Drawing.Size(423, 248)
        Me.PIC_WALL.TabIndex = 25
        Me.PIC_WALL.TabStop = False
        '
        'TBC_GEN
        '
        Me.TBC_GEN.Controls.Add(Me.TabPage1)
        Me.TBC_GEN.Controls.Add(Me.TabPage2)
        Me.TBC_GEN.Controls.Add(Me.TabPage3)
        Me.TBC_GEN.Controls.Add(Me.TAB_Elevations)
        Me.TBC_GEN.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TBC_GEN.Location = New System.Drawing.Point(0, 224)
        Me.TBC_GEN.Name = "TBC_GEN"
        Me.TBC_GEN.SelectedIndex = 0
        Me.TBC_GEN.Size = New System.Drawing.Size(437, 280)
        Me.TBC_GEN.TabIndex = 27
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.PIC_WALL)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(429, 254)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Wall section"
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage2.Controls.Add(Me.BTN_GenMultAnchors)
        Me.TabPage2.Controls.Add(Me.BTN_AddGroundAnchorRow)
        Me.TabPage2.Controls.Add(Me.BTN_AddGroundAnchor)
        Me.TabPage2.Controls.Add(Me.BTN_AddWaler)
        Me.TabPage2.Controls.Add(Me.BTN_GEN_FROM_DS)
        Me.TabPage2.Controls.Add(Me.BTN_ADD)
        Me.TabPage2.Controls.Add(Me.DGVB)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(429, 254)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Bracing levels"
        '
        'BTN_GenMultAnchors
        '
        Me.BTN_GenMultAnchors.Dock = System.Windows.Forms.DockStyle.Top
        Me.BTN_GenMultAnchors.Id = "8b8ff292-8456-4570-97a3-0c2f62d5e9c0"
        Me.BTN_GenMultAnchors.Location = New System.Drawing.Point(281, 183)
        Me.BTN_GenMultAnchors.Name = "BTN_GenMultAnchors"
        Me.BTN_GenMultAnchors.Size = New System.Drawing.Size(145, 32)
        Me.BTN_GenMultAnchors.TabIndex = 7
        Me.BTN_GenMultAnchors.Text = "Generate multiple anchors on bracing line"
        Me.BTN_GenMultAnchors.WordWrap = True
        '
        'BTN_AddGroundAnchorRow
        '
        Me.BTN_AddGroundAnchorRow.Dock = System.Windows.Forms.DockStyle.Top
        Me.BTN_AddGroundAnchorRow.Id = "3450a948-c30d-48f8-ab26-35c5978493c6"
        Me.BTN_AddGroundAnchorRow.Location = New System.Drawing.Point(281, 151)
        Me.BTN_AddGroundAnchorRow.Name = "BTN_AddGroundAnchorRow"
        Me.BTN_AddGroundAnchorRow.Size = New System.Drawing.Size(145, 32)
        Me.BTN_AddGroundAnchorRow.TabIndex = 6
        Me.BTN_AddGroundAnchorRow.Text = "Generate anchors at each wall item (i.e. pile)"
        Me.BTN_AddGroundAnchorRow.WordWrap = True
        '
        'BTN_AddGroundAnchor
        '
        Me.BTN_AddGroundAnchor.Dock = System.Windows.Forms.DockStyle.Top
        Me.BTN_AddGroundAnchor.Id = "8dd52c03-be66-43f2-b7f8-179d103ef0b3"
        Me.BTN_AddGroundAnchor.Location = New System.Drawing.Point(281, 119)
        Me.BTN_AddGroundAnchor.Name = "BTN_AddGroundAnchor"
        Me.BTN_AddGroundAnchor.Size = New System.Drawing.Size(145, 32)
        Me.BTN_AddGroundAnchor.TabIndex = 5
        Me.BTN_AddGroundAnchor.Text = "Add ground anchor to bracing level"
        Me.BTN_AddGroundAnchor.WordWrap = True
        '
        'BTN_AddWaler
        '
        Me.BTN_AddWaler.Dock = System.Windows.Forms.DockStyle.Top
        Me.BTN_AddWaler.Id = "a41cdef8-987a-4b41-9f48-2befcbc4e994"
        Me.BTN_AddWaler.Location = New System.Drawing.Point(281, 87)
        Me.BTN_AddWaler.Name = "BTN_AddWaler"
        Me.BTN_AddWaler.Size = New System.Drawing.Size(145, 32)
        Me.BTN_AddWaler.TabIndex = 4
        Me.BTN_AddWaler.Text = "Add waler to selected bracing level"
        Me.BTN_AddWaler.WordWrap = True
        '
        'BTN_GEN_FROM_DS
        '
        Me.BTN_GEN_FROM_DS.Dock = System.Windows.Forms.DockStyle.Top
        Me.BTN_GEN_FROM_DS.Id = "9ac7662b-5f2f-4e28-a320-34b33ddc9592"
        Me.BTN_GEN_FROM_DS.Location = New System.Drawing.Point(281, 54)
        Me.BTN_GEN_FROM_DS.Name = "BTN_GEN_FROM_DS"
        Me.BTN_GEN_FROM_DS.Size = New System.Drawing.Size(145, 33)
        Me.BTN_GEN_FROM_DS.TabIndex = 3
        Me.BTN_GEN_FROM_DS.Text = "Generate from current design section"
        Me.BTN_GEN_FROM_DS.WordWrap = True
        '
        'BTN_ADD
        '
        Me.BTN_ADD.Dock = System.Windows.Forms.DockStyle.Top
        Me.BTN_ADD.Id = "5aae2958-bbff-4d41-8459-2b9d5d2a3c1e"
        Me.BTN_ADD.Location = New System.Drawing.Point(281, 33)
        Me.BTN_ADD.Name = "BTN_ADD"
        Me.BTN_ADD.Size = New System.Drawing.Size(145, 21)
        Me.BTN_ADD.TabIndex = 2
        Me.BTN_ADD.Text = "Add"
        '
        'DGVB
        '
        Me.DGVB.AllowUserToAddRows = False
        Me.DGVB.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVB.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_NO, Me.COL_EDIT})
        Me.DGVB.Dock = System.Windows.Forms.DockStyle.Left
        Me.DGVB.Location = New System.Drawing.Point(3, 33)
        Me.DGVB.Name = "DGVB"
        Me.DGVB.Size = New System.Drawing.Size(278, 218)
        Me.DGVB.TabIndex = 1
        '
        'COL_NO
        '
        Me.COL_NO.HeaderText = "Name"
        Me.COL_NO.Name = "COL_NO"
        Me.COL_NO.ReadOnly = True
        Me.COL_NO.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'COL_EDIT
        '
        Me.COL_EDIT.HeaderText = "Edit"
        Me.COL_EDIT.Name = "COL_EDIT"
        Me.COL_EDIT.ReadOnly = True
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(3, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(423, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "You can use bracing levels to attach walers, ground anchors (tiebacks), struts, a" &
    "nd other elements."
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPage3.Controls.Add(Me.PAN_ArchCenter)
        Me.TabPage3.Controls.Add(Me.PAN_ArchCorner)
        Me.TabPage3.Controls.Add(Me.PAN_Arch_UserAh)
        Me.TabPage3.Controls.Add(Me.PAN_ARCH_WHERE)
        Me.TabPage3.Controls.Add(Me.Panel4)
        Me.TabPage3.Controls.Add(Me.Label_LL)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(429, 254)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Arching effects"
        '
        'PAN_ArchCenter
        '
        Me.PAN_ArchCenter.Controls.Add(Me.Label7)
        Me.PAN_ArchCenter.Controls.Add(Me.TXT_ArchCenter)
        Me.PAN_ArchCenter.Controls.Add(Me.Label8)
        Me.PAN_ArchCenter.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_ArchCenter.Location = New System.Drawing.Point(3, 189)
        Me.PAN_ArchCenter.Name = "PAN_ArchCenter"
        Me.PAN_ArchCenter.Size = New System.Drawing.Size(423, 25)
        Me.PAN_ArchCenter.TabIndex = 28
        Me.PAN_ArchCenter.Visible = False
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(249, 5)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(134, 19)
        Me.Label7.TabIndex = 24
        Me.Label7.Text = "% of full pressure"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_ArchCenter
        '
        Me.TXT_ArchCenter.Location = New System.Drawing.Point(185, 4)
        Me.TXT_ArchCenter.Name = "TXT_ArchCenter"
        Me.TXT_ArchCenter.Size = New System.Drawing.Size(58, 20)
        Me.TXT_ArchCenter.TabIndex = 23
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(6, 4)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(179, 20)
        Me.Label8.TabIndex = 22
        Me.Label8.Text = "Pressure at center"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PAN_ArchCorner
        '
        Me.PAN_ArchCorner.Controls.Add(Me.Label5)
        Me.PAN_ArchCorner.Controls.Add(Me.TXT_ArchCorner)
        Me.PAN_ArchCorner.Controls.Add(Me.Label6)
        Me.PAN_ArchCorner.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_ArchCorner.Location = New System.Drawing.Point(3, 164)
        Me.PAN_ArchCorner.Name = "PAN_ArchCorner"
        Me.PAN_ArchCorner.Size = New System.Drawing.Size(423, 25)
        Me.PAN_ArchCorner.TabIndex = 27
        Me.PAN_ArchCorner.Visible = False
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(249, 5)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(134, 19)
        Me.Label5.TabIndex = 24
        Me.Label5.Text = "% of full pressure"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_ArchCorner
        '
        Me.TXT_ArchCorner.Location = New System.Drawing.Point(185, 4)
        Me.TXT_ArchCorner.Name = "TXT_ArchCorner"
        Me.TXT_ArchCorner.Size = New System.Drawing.Size(58, 20)
        Me.TXT_ArchCorner.TabIndex = 23
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(6, 4)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(179, 20)
        Me.Label6.TabIndex = 22
        Me.Label6.Text = "Pressure at corner "
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PAN_Arch_UserAh
        '
        Me.PAN_Arch_UserAh.Controls.Add(Me.Label2)
        Me.PAN_Arch_UserAh.Controls.Add(Me.TXT_Arch_aLbyH)
        Me.PAN_Arch_UserAh.Controls.Add(Me.Label_ASD)
        Me.PAN_Arch_UserAh.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_Arch_UserAh.Location = New System.Drawing.Point(3, 120)
        Me.PAN_Arch_UserAh.Name = "PAN_Arch_UserAh"
        Me.PAN_Arch_UserAh.Size = New System.Drawing.Size(423, 44)
        Me.PAN_Arch_UserAh.TabIndex = 26
        Me.PAN_Arch_UserAh.Visible = False
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label2.Location = New System.Drawing.Point(272, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(151, 44)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "Ratio of length where arching is applied to excavation depth"
        '
        'TXT_Arch_aLbyH
        '
        Me.TXT_Arch_aLbyH.Location = New System.Drawing.Point(185, 4)
        Me.TXT_Arch_aLbyH.Name = "TXT_Arch_aLbyH"
        Me.TXT_Arch_aLbyH.Size = New System.Drawing.Size(58, 20)
        Me.TXT_Arch_aLbyH.TabIndex = 23
        '
        'Label_ASD
        '
        Me.Label_ASD.Location = New System.Drawing.Point(6, 4)
        Me.Label_ASD.Name = "Label_ASD"
        Me.Label_ASD.Size = New System.Drawing.Size(179, 20)
        Me.Label_ASD.TabIndex = 22
        Me.Label_ASD.Text = "aL/Hexc for reducing stresses "
        Me.Label_ASD.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PAN_ARCH_WHERE
        '
        Me.PAN_ARCH_WHERE.Controls.Add(Me.CHK_ApplyToAllWallSegs)
        Me.PAN_ARCH_WHERE.Controls.Add(Me.CHK_ArchEnd)
        Me.PAN_ARCH_WHERE.Controls.Add(Me.CHK_ArchStart)
        Me.PAN_ARCH_WHERE.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_ARCH_WHERE.Location = New System.Drawing.Point(3, 72)
        Me.PAN_ARCH_WHERE.Name = "PAN_ARCH_WHERE"
        Me.PAN_ARCH_WHERE.Size = New System.Drawing.Size(423, 48)
        Me.PAN_ARCH_WHERE.TabIndex = 24
        Me.PAN_ARCH_WHERE.Visible = False
        '
        'CHK_ApplyToAllWallSegs
        '
        Me.CHK_ApplyToAllWallSegs.Location = New System.Drawing.Point(267, 3)
        Me.CHK_ApplyToAllWallSegs.Name = "CHK_ApplyToAllWallSegs"
        Me.CHK_ApplyToAllWallSegs.Size = New System.Drawing.Size(143, 42)
        Me.CHK_ApplyToAllWallSegs.TabIndex = 2
        Me.CHK_ApplyToAllWallSegs.Text = "Apply to all wall segments on perimeter"
        Me.CHK_ApplyToAllWallSegs.UseVisualStyleBackColor = True
        '
        'CHK_ArchEnd
        '
        Me.CHK_ArchEnd.AutoSize = True
        Me.CHK_ArchEnd.Location = New System.Drawing.Point(3, 24)
        Me.CHK_ArchEnd.Name = "CHK_ArchEnd"
        Me.CHK_ArchEnd.Size = New System.Drawing.Size(214, 17)
        Me.CHK_ArchEnd.TabIndex = 1
        Me.CHK_ArchEnd.Text = "Consider arching at end of wall segment"
        Me.CHK_ArchEnd.UseVisualStyleBackColor = True
        '
        'CHK_ArchStart
        '
        Me.CHK_ArchStart.AutoSize = True
        Me.CHK_ArchStart.Location = New System.Drawing.Point(3, 3)
        Me.CHK_ArchStart.Name = "CHK_ArchStart"
        Me.CHK_ArchStart.Size = New System.Drawing.Size(216, 17)
        Me.CHK_ArchStart.TabIndex = 0
        Me.CHK_ArchStart.Text = "Consider arching at start of wall segment"
        Me.CHK_ArchStart.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.CBX_Arching_Mode)
        Me.Panel4.Controls.Add(Me.Label_A)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(3, 35)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(423, 37)
        Me.Panel4.TabIndex = 25
        '
        'CBX_Arching_Mode
        '
        Me.CBX_Arching_Mode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Arching_Mode.FormattingEnabled = True
        Me.CBX_Arching_Mode.Items.AddRange(New Object() {"Ignore arching effects", "EAB flexible corners - reduce loads at corners", "EAB rigid corners - reduce loads at center", "User specified reductions at corners", "User specified reductions at center"})
        Me.CBX_Arching_Mode.Location = New System.Drawing.Point(100, 8)
        Me.CBX_Arching_Mode.Name = "CBX_Arching_Mode"
        Me.CBX_Arching_Mode.Size = New System.Drawing.Size(305, 21)
        Me.CBX_Arching_Mode.TabIndex = 22
        '
        'Label_A
        '
        Me.Label_A.Location = New System.Drawing.Point(3, 3)
        Me.Label_A.Name = "Label_A"
        Me.Label_A.Size = New System.Drawing.Size(94, 32)
        Me.Label_A.TabIndex = 21
        Me.Label_A.Text = "Arching analysis mode"
        Me.Label_A.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label_LL
        '
        Me.Label_LL.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label_LL.Location = New System.Drawing.Point(3, 3)
        Me.Label_LL.Name = "Label_LL"
        Me.Label_LL.Size = New System.Drawing.Size(423, 32)
        Me.Label_LL.TabIndex = 23
        Me.Label_LL.Text = "These options allow the loads on walers or bracing lines to be reduced to account " &
    "for arching. Should be used by experienced users."
        '
        'TAB_Elevations
        '
        Me.TAB_Elevations.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.TAB_Elevations.Controls.Add(Me.Label10)
        Me.TAB_Elevations.Controls.Add(Me.CBX_TopoElevations)
        Me.TAB_Elevations.Controls.Add(Me.Label9)
        Me.TAB_Elevations.Location = New System.Drawing.Point(4, 22)
        Me.TAB_Elevations.Name = "TAB_Elevations"
        Me.TAB_Elevations.Size = New System.Drawing.Size(429, 254)
        Me.TAB_Elevations.TabIndex = 3
        Me.TAB_Elevations.Text = "Elevations"
        '
        'CBX_TopoElevations
        '
        Me.CBX_TopoElevations.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_TopoElevations.FormattingEnabled = True
        Me.CBX_TopoElevations.Items.AddRange(New Object() {"Don't change elevations", "Change elevations only for the current wall segment", "Change elevations for the whole wall perimeter"})
        Me.CBX_TopoElevations.Location = New System.Drawing.Point(133, 65)
        Me.CBX_TopoElevations.Name = "CBX_TopoElevations"
        Me.CBX_TopoElevations.Size = New System.Drawing.Size(280, 21)
        Me.CBX_TopoElevations.TabIndex = 22
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(35, 66)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(94, 18)
        Me.Label9.TabIndex = 21
        Me.Label9.Text = "Reset elevations"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label10.Location = New System.Drawing.Point(0, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(429, 45)
        Me.Label10.TabIndex = 23
        Me.Label10.Text = resources.GetString("Label10.Text")
        '
        'FRM_3dWallSegment
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(437, 532)
        Me.Controls.Add(Me.TBC_GEN)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.GroupBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_3dWallSegment"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Edit wall segment"
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.PIC_WALL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TBC_GEN.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        CType(Me.DGVB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.PAN_ArchCenter.ResumeLayout(False)
        Me.PAN_ArchCenter.PerformLayout()
        Me.PAN_ArchCorner.ResumeLayout(False)
        Me.PAN_ArchCorner.PerformLayout()
        Me.PAN_Arch_UserAh.ResumeLayout(False)
        Me.PAN_Arch_UserAh.PerformLayout()
        Me.PAN_ARCH_WHERE.ResumeLayout(False)
        Me.PAN_ARCH_WHERE.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.TAB_Elevations.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As Panel
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Panel2 As Panel
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents CBX_WI As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents CBX_DS As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents CHK_UseCustomDS As CheckBox
    Friend WithEvents Panel3 As Panel
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents TXT_Name As TextBox
    Friend WithEvents PIC_WALL As PictureBox
    Friend WithEvents BTNWallItems As Button
    Friend WithEvents TBC_GEN As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents Label1 As Label
    Friend WithEvents DGVB As DataGridView
    Friend WithEvents BTN_GEN_FROM_DS As Elegant.Ui.Button
    Friend WithEvents BTN_ADD As Elegant.Ui.Button
    Friend WithEvents COL_NO As DataGridViewTextBoxColumn
    Friend WithEvents COL_EDIT As DataGridViewButtonColumn
    Friend WithEvents BTN_AddWaler As Elegant.Ui.Button
    Friend WithEvents BTN_AddGroundAnchor As Elegant.Ui.Button
    Friend WithEvents BTN_AddGroundAnchorRow As Elegant.Ui.Button
    Friend WithEvents BTN_GenMultAnchors As Elegant.Ui.Button
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents Label_LL As Label
    Friend WithEvents CBX_Arching_Mode As ComboBox
    Friend WithEvents Label_A As Label
    Friend WithEvents PAN_ARCH_WHERE As Panel
    Friend WithEvents CHK_ArchEnd As CheckBox
    Friend WithEvents CHK_ArchStart As CheckBox
    Friend WithEvents Panel4 As Panel
    Friend WithEvents PAN_Arch_UserAh As Panel
    Friend WithEvents Label2 As Label
    Friend WithEvents TXT_Arch_aLbyH As TextBox
    Friend WithEvents Label_ASD As Label
    Friend WithEvents PAN_ArchCenter As Panel
    Friend WithEvents Label7 As Label
    Friend WithEvents TXT_ArchCenter As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents PAN_ArchCorner As Panel
    Friend WithEvents Label5 As Label
    Friend WithEvents TXT_ArchCorner As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents CHK_ApplyToAllWallSegs As CheckBox
    Friend WithEvents CHK_APPLYALL As CheckBox
    Friend WithEvents CHK_LOADWORST As CheckBox
    Friend WithEvents TAB_Elevations As TabPage
    Friend WithEvents Label10 As Label
    Friend WithEvents CBX_TopoElevations As ComboBox
    Friend WithEvents Label9 As Label
End Class
