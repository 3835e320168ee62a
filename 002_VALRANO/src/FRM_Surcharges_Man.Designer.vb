<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_Surcharges_Man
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Surcharges_Man))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LST_ST = New System.Windows.Forms.ListBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.DGR = New System.Windows.Forms.DataGridView()
        Me.Col1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Col2 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Col3 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Col4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Col11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BTNOk = New System.Windows.Forms.Button()
        Me.BTN_Add_SurW = New System.Windows.Forms.Button()
        Me.BTN_Add_SurS = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.BTN_ApplySameMag = New System.Windows.Forms.Button()
        Me.BTN_Delete = New System.Windows.Forms.Button()
        Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.DGR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LST_ST)
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(0, 1)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(103, 349)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Stages"
        '
        'LST_ST
        '
        Me.LST_ST.FormattingEnabled = True
        Me.LST_ST.HorizontalScrollbar = True
        Me.LST_ST.Location = New System.Drawing.Point(2, 13)
        Me.LST_ST.Name = "LST_ST"
        Me.LST_ST.Size = New System.Drawing.Size(99, 329)
        Me.LST_ST.TabIndex = 9
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.DGR)
        Me.GroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GroupBox2.Location = New System.Drawing.Point(105, 1)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(609, 348)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Enter or Modify Surcharge Data"
        '
        'DGR
        '
        Me.DGR.AllowUserToAddRows = False
        Me.DGR.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGR.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Col1, Me.Col2, Me.Col3, Me.Col4, Me.Col5, Me.Col6, Me.Col7, Me.Col8, Me.Col9, Me.Col10, Me.Col11})
        Me.DGR.Location = New System.Drawing.Point(5, 17)
        Me.DGR.Name = "DGR"
        Me.DGR.Size = New System.Drawing.Size(598, 324)
        Me.DGR.TabIndex = 0
        '
        'Col1
        '
        Me.Col1.FalseValue = "0"
        Me.Col1.HeaderText = "Is Active"
        Me.Col1.IndeterminateValue = "-1"
        Me.Col1.Name = "Col1"
        Me.Col1.TrueValue = "1"
        Me.Col1.Width = 50
        '
        'Col2
        '
        Me.Col2.FalseValue = "0"
        Me.Col2.HeaderText = "Is at Wall"
        Me.Col2.IndeterminateValue = "-1"
        Me.Col2.Name = "Col2"
        Me.Col2.TrueValue = "1"
        Me.Col2.Width = 50
        '
        'Col3
        '
        Me.Col3.FalseValue = "0"
        Me.Col3.HeaderText = "Is at Surface"
        Me.Col3.IndeterminateValue = "-1"
        Me.Col3.Name = "Col3"
        Me.Col3.TrueValue = "1"
        Me.Col3.Width = 50
        '
        'Col4
        '
        Me.Col4.HeaderText = "X1"
        Me.Col4.Name = "Col4"
        Me.Col4.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Col4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col4.Width = 50
        '
        'Col5
        '
        Me.Col5.HeaderText = "Z1"
        Me.Col5.Name = "Col5"
        Me.Col5.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Col5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col5.Width = 50
        '
        'Col6
        '
        Me.Col6.HeaderText = "X2"
        Me.Col6.Name = "Col6"
        Me.Col6.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Col6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col6.Width = 50
        '
        'Col7
        '
        Me.Col7.HeaderText = "Z2"
        Me.Col7.Name = "Col7"
        Me.Col7.Width = 50
        '
        'Col8
        '
        Me.Col8.HeaderText = "qx1"
        Me.Col8.Name = "Col8"
        Me.Col8.Width = 50
        '
        'Col9
        '
        Me.Col9.HeaderText = "qz1"
        Me.Col9.Name = "Col9"
        Me.Col9.Width = 50
        '
        'Col10
        '
        Me.Col10.HeaderText = "qx2"
        Me.Col10.Name = "Col10"
        Me.Col10.Width = 50
        '
        'Col11
        '
        Me.Col11.HeaderText = "qz2"
        Me.Col11.Name = "Col11"
        Me.Col11.Width = 50
        '
        'BTNOk
        '
        Me.BTNOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.BTNOk.Location = New System.Drawing.Point(652, 355)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(56, 24)
        Me.BTNOk.TabIndex = 8
        Me.BTNOk.Text = "OK"
        Me.BTNOk.UseVisualStyleBackColor = False
        '
        'BTN_Add_SurW
        '
        Me.BTN_Add_SurW.BackColor = System.Drawing.Color.Silver
        Me.BTN_Add_SurW.Location = New System.Drawing.Point(110, 353)
        Me.BTN_Add_SurW.Name = "BTN_Add_SurW"
        Me.BTN_Add_SurW.Size = New System.Drawing.Size(105, 35)
        Me.BTN_Add_SurW.TabIndex = 9
        Me.BTN_Add_SurW.Text = "Add a new wall surcharge"
        Me.BTN_Add_SurW.UseVisualStyleBackColor = False
        '
        'BTN_Add_SurS
        '
        Me.BTN_Add_SurS.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.BTN_Add_SurS.Location = New System.Drawing.Point(229, 353)
        Me.BTN_Add_SurS.Name = "BTN_Add_SurS"
        Me.BTN_Add_SurS.Size = New System.Drawing.Size(105, 35)
        Me.BTN_Add_SurS.TabIndex = 10
        Me.BTN_Add_SurS.Text = "Add a new surface surcharge"
        Me.BTN_Add_SurS.UseVisualStyleBackColor = False
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'BTN_ApplySameMag
        '
        Me.BTN_ApplySameMag.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.BTN_ApplySameMag.Location = New System.Drawing.Point(445, 353)
        Me.BTN_ApplySameMag.Name = "BTN_ApplySameMag"
        Me.BTN_ApplySameMag.Size = New System.Drawing.Size(175, 35)
        Me.BTN_ApplySameMag.TabIndex = 11
        Me.BTN_ApplySameMag.Text = "Apply same surcharge magnitudes for all stages"
        Me.BTN_ApplySameMag.UseVisualStyleBackColor = False
        '
        'BTN_Delete
        '
        Me.BTN_Delete.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.BTN_Delete.Location = New System.Drawing.Point(343, 353)
        Me.BTN_Delete.Name = "BTN_Delete"
        Me.BTN_Delete.Size = New System.Drawing.Size(96, 35)
        Me.BTN_Delete.TabIndex = 15
        Me.BTN_Delete.Text = "Delete Selected Line Load"
        Me.BTN_Delete.UseVisualStyleBackColor = False
        '
        'FormFrameSkinner1
        '
        Me.FormFrameSkinner1.Form = Me
        '
        'FRM_Surcharges_Man
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(708, 389)
        Me.Controls.Add(Me.BTN_Delete)
        Me.Controls.Add(Me.BTN_ApplySameMag)
        Me.Controls.Add(Me.BTN_Add_SurS)
        Me.Controls.Add(Me.BTN_Add_SurW)
        Me.Controls.Add(Me.BTNOk)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_Surcharges_Man"
        Me.ShowInTaskbar = False
        Me.Text = "Surface Surcharges"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.DGR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LST_ST As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents DGR As System.Windows.Forms.DataGridView
    Friend WithEvents BTNOk As System.Windows.Forms.Button
    Friend WithEvents BTN_Add_SurW As System.Windows.Forms.Button
    Friend WithEvents BTN_Add_SurS As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents BTN_ApplySameMag As System.Windows.Forms.Button
    Friend WithEvents Col1 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Col2 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Col3 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Col4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col10 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BTN_Delete As System.Windows.Forms.Button
    Friend WithEvents FormFrameSkinner1 As Elegant.Ui.FormFrameSkinner
End Class
