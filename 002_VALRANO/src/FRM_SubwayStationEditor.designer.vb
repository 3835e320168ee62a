<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_SubwayStationEditor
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
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.CBX_SHAPE = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LAB_L5 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TXT_ST_INS = New System.Windows.Forms.TextBox()
        Me.GRB_RECT = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TXT_Width = New System.Windows.Forms.TextBox()
        Me.LAB_L1 = New System.Windows.Forms.Label()
        Me.LAB_L2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TXT_Length = New System.Windows.Forms.TextBox()
        Me.GRB_CIRC = New System.Windows.Forms.GroupBox()
        Me.LAB_L3 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TXT_R = New System.Windows.Forms.TextBox()
        Me.GRB_PTS = New System.Windows.Forms.GroupBox()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.COL_X = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Y = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_SHAPE = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.LAB_L4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TXT_ELbase = New System.Windows.Forms.TextBox()
        Me.Panel3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GRB_RECT.SuspendLayout()
        Me.GRB_CIRC.SuspendLayout()
        Me.GRB_PTS.SuspendLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.BTNOk)
        Me.Panel3.Controls.Add(Me.Panel8)
        Me.Panel3.Controls.Add(Me.BTNCancel)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 416)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(567, 34)
        Me.Panel3.TabIndex = 86
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "daf5cc06-4ca7-4250-b3f1-d0439222172e"
        Me.BTNOk.Location = New System.Drawing.Point(398, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 34)
        Me.BTNOk.TabIndex = 68
        Me.BTNOk.Text = "OK"
        '
        'Panel8
        '
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel8.Location = New System.Drawing.Point(473, 0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(19, 34)
        Me.Panel8.TabIndex = 71
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "8166386b-beeb-4ac2-a4ff-bee126cce981"
        Me.BTNCancel.Location = New System.Drawing.Point(492, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 34)
        Me.BTNCancel.TabIndex = 69
        Me.BTNCancel.Text = "Cancel"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LAB_L4)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.TXT_ELbase)
        Me.GroupBox1.Controls.Add(Me.LAB_L5)
        Me.GroupBox1.Controls.Add(Me.Label17)
        Me.GroupBox1.Controls.Add(Me.TXT_ST_INS)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.CBX_SHAPE)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.TXT_Name)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(567, 81)
        Me.GroupBox1.TabIndex = 87
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "1. Name and Basic Data"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(7, 21)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(79, 16)
        Me.Label8.TabIndex = 70
        Me.Label8.Text = "Name"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Name
        '
        Me.TXT_Name.Location = New System.Drawing.Point(91, 19)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(196, 20)
        Me.TXT_Name.TabIndex = 8
        '
        'CBX_SHAPE
        '
        Me.CBX_SHAPE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_SHAPE.FormattingEnabled = True
        Me.CBX_SHAPE.Items.AddRange(New Object() {"Rectangular", "Circular", "User Defined"})
        Me.CBX_SHAPE.Location = New System.Drawing.Point(92, 53)
        Me.CBX_SHAPE.Name = "CBX_SHAPE"
        Me.CBX_SHAPE.Size = New System.Drawing.Size(194, 21)
        Me.CBX_SHAPE.TabIndex = 71
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(7, 55)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 16)
        Me.Label1.TabIndex = 72
        Me.Label1.Text = "Shape"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_L5
        '
        Me.LAB_L5.Location = New System.Drawing.Point(474, 19)
        Me.LAB_L5.Name = "LAB_L5"
        Me.LAB_L5.Size = New System.Drawing.Size(44, 16)
        Me.LAB_L5.TabIndex = 83
        Me.LAB_L5.Text = "%"
        Me.LAB_L5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(317, 19)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(79, 16)
        Me.Label17.TabIndex = 82
        Me.Label17.Text = "Station"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_ST_INS
        '
        Me.TXT_ST_INS.Location = New System.Drawing.Point(397, 17)
        Me.TXT_ST_INS.Name = "TXT_ST_INS"
        Me.TXT_ST_INS.Size = New System.Drawing.Size(75, 20)
        Me.TXT_ST_INS.TabIndex = 81
        Me.TXT_ST_INS.Text = "0"
        '
        'GRB_RECT
        '
        Me.GRB_RECT.Controls.Add(Me.LAB_L2)
        Me.GRB_RECT.Controls.Add(Me.Label4)
        Me.GRB_RECT.Controls.Add(Me.TXT_Length)
        Me.GRB_RECT.Controls.Add(Me.LAB_L1)
        Me.GRB_RECT.Controls.Add(Me.Label2)
        Me.GRB_RECT.Controls.Add(Me.TXT_Width)
        Me.GRB_RECT.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_RECT.Location = New System.Drawing.Point(0, 81)
        Me.GRB_RECT.Name = "GRB_RECT"
        Me.GRB_RECT.Size = New System.Drawing.Size(567, 50)
        Me.GRB_RECT.TabIndex = 88
        Me.GRB_RECT.TabStop = False
        Me.GRB_RECT.Text = "2. Dimensions"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 21)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(79, 16)
        Me.Label2.TabIndex = 72
        Me.Label2.Text = "Width"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Width
        '
        Me.TXT_Width.Location = New System.Drawing.Point(92, 19)
        Me.TXT_Width.Name = "TXT_Width"
        Me.TXT_Width.Size = New System.Drawing.Size(74, 20)
        Me.TXT_Width.TabIndex = 71
        '
        'LAB_L1
        '
        Me.LAB_L1.Location = New System.Drawing.Point(169, 21)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(44, 16)
        Me.LAB_L1.TabIndex = 84
        Me.LAB_L1.Text = "%"
        Me.LAB_L1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LAB_L2
        '
        Me.LAB_L2.Location = New System.Drawing.Point(475, 19)
        Me.LAB_L2.Name = "LAB_L2"
        Me.LAB_L2.Size = New System.Drawing.Size(44, 16)
        Me.LAB_L2.TabIndex = 87
        Me.LAB_L2.Text = "%"
        Me.LAB_L2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(314, 19)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(79, 16)
        Me.Label4.TabIndex = 86
        Me.Label4.Text = "Length"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Length
        '
        Me.TXT_Length.Location = New System.Drawing.Point(398, 17)
        Me.TXT_Length.Name = "TXT_Length"
        Me.TXT_Length.Size = New System.Drawing.Size(74, 20)
        Me.TXT_Length.TabIndex = 85
        '
        'GRB_CIRC
        '
        Me.GRB_CIRC.Controls.Add(Me.LAB_L3)
        Me.GRB_CIRC.Controls.Add(Me.Label7)
        Me.GRB_CIRC.Controls.Add(Me.TXT_R)
        Me.GRB_CIRC.Dock = System.Windows.Forms.DockStyle.Top
        Me.GRB_CIRC.Location = New System.Drawing.Point(0, 131)
        Me.GRB_CIRC.Name = "GRB_CIRC"
        Me.GRB_CIRC.Size = New System.Drawing.Size(567, 47)
        Me.GRB_CIRC.TabIndex = 89
        Me.GRB_CIRC.TabStop = False
        Me.GRB_CIRC.Text = "2. Dimensions"
        Me.GRB_CIRC.Visible = False
        '
        'LAB_L3
        '
        Me.LAB_L3.Location = New System.Drawing.Point(169, 21)
        Me.LAB_L3.Name = "LAB_L3"
        Me.LAB_L3.Size = New System.Drawing.Size(44, 16)
        Me.LAB_L3.TabIndex = 84
        Me.LAB_L3.Text = "%"
        Me.LAB_L3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 21)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(79, 16)
        Me.Label7.TabIndex = 72
        Me.Label7.Text = "Radius"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_R
        '
        Me.TXT_R.Location = New System.Drawing.Point(92, 19)
        Me.TXT_R.Name = "TXT_R"
        Me.TXT_R.Size = New System.Drawing.Size(74, 20)
        Me.TXT_R.TabIndex = 71
        '
        'GRB_PTS
        '
        Me.GRB_PTS.Controls.Add(Me.DGV)
        Me.GRB_PTS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB_PTS.Enabled = False
        Me.GRB_PTS.Location = New System.Drawing.Point(0, 178)
        Me.GRB_PTS.Name = "GRB_PTS"
        Me.GRB_PTS.Size = New System.Drawing.Size(567, 238)
        Me.GRB_PTS.TabIndex = 90
        Me.GRB_PTS.TabStop = False
        Me.GRB_PTS.Text = "3. Points"
        '
        'DGV
        '
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_X, Me.COL_Y, Me.COL_SHAPE})
        Me.DGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV.Location = New System.Drawing.Point(3, 16)
        Me.DGV.Name = "DGV"
        Me.DGV.Size = New System.Drawing.Size(561, 219)
        Me.DGV.TabIndex = 0
        '
        'COL_X
        '
        Me.COL_X.HeaderText = "x"
        Me.COL_X.Name = "COL_X"
        '
        'COL_Y
        '
        Me.COL_Y.HeaderText = "y"
        Me.COL_Y.Name = "COL_Y"
        '
        'COL_SHAPE
        '
        Me.COL_SHAPE.HeaderText = "Shape"
        Me.COL_SHAPE.Items.AddRange(New Object() {"Line", "Arc"})
        Me.COL_SHAPE.Name = "COL_SHAPE"
        '
        'LAB_L4
        '
        Me.LAB_L4.Location = New System.Drawing.Point(474, 56)
        Me.LAB_L4.Name = "LAB_L4"
        Me.LAB_L4.Size = New System.Drawing.Size(44, 16)
        Me.LAB_L4.TabIndex = 86
        Me.LAB_L4.Text = "%"
        Me.LAB_L4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(317, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(79, 16)
        Me.Label5.TabIndex = 85
        Me.Label5.Text = "El. Base"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_ELbase
        '
        Me.TXT_ELbase.Location = New System.Drawing.Point(397, 54)
        Me.TXT_ELbase.Name = "TXT_ELbase"
        Me.TXT_ELbase.Size = New System.Drawing.Size(75, 20)
        Me.TXT_ELbase.TabIndex = 84
        Me.TXT_ELbase.Text = "0"
        '
        'FRM_SubwayStationEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(567, 450)
        Me.Controls.Add(Me.GRB_PTS)
        Me.Controls.Add(Me.GRB_CIRC)
        Me.Controls.Add(Me.GRB_RECT)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_SubwayStationEditor"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Subway Station-Shaft Editor"
        Me.Panel3.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GRB_RECT.ResumeLayout(False)
        Me.GRB_RECT.PerformLayout()
        Me.GRB_CIRC.ResumeLayout(False)
        Me.GRB_CIRC.PerformLayout()
        Me.GRB_PTS.ResumeLayout(False)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Private WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Private WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CBX_SHAPE As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents LAB_L5 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents TXT_ST_INS As System.Windows.Forms.TextBox
    Friend WithEvents GRB_RECT As System.Windows.Forms.GroupBox
    Friend WithEvents LAB_L2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TXT_Length As System.Windows.Forms.TextBox
    Friend WithEvents LAB_L1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TXT_Width As System.Windows.Forms.TextBox
    Friend WithEvents GRB_CIRC As System.Windows.Forms.GroupBox
    Friend WithEvents LAB_L3 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TXT_R As System.Windows.Forms.TextBox
    Friend WithEvents GRB_PTS As System.Windows.Forms.GroupBox
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents COL_X As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Y As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_SHAPE As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents LAB_L4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TXT_ELbase As System.Windows.Forms.TextBox
End Class
