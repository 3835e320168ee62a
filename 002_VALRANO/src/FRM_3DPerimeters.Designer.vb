<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_3DPerimeters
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
        Me.LST = New System.Windows.Forms.ListBox()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.DGR = New System.Windows.Forms.DataGridView()
        Me.Col_N1 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Col_L1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1 = New Elegant.Ui.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.BTNdelete = New Elegant.Ui.Button()
        Me.BTNNew = New Elegant.Ui.Button()
        Me.GRB_1 = New System.Windows.Forms.GroupBox()
        Me.BTN_Reverse = New Elegant.Ui.Button()
        Me.CHK_IsOpen = New Elegant.Ui.CheckBox()
        Me.TXT_Name = New Elegant.Ui.TextBox()
        Me.LabelName = New System.Windows.Forms.Label()
        Me.LabelPerimeters = New System.Windows.Forms.Label()
        Me.FormFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGR, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.GRB_1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LST
        '
        Me.LST.FormattingEnabled = True
        Me.LST.Location = New System.Drawing.Point(3, 19)
        Me.LST.Name = "LST"
        Me.LST.Size = New System.Drawing.Size(99, 303)
        Me.LST.TabIndex = 0
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'DGR
        '
        Me.DGR.AllowUserToResizeColumns = False
        Me.DGR.AllowUserToResizeRows = False
        Me.DGR.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.DGR.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGR.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Col_N1, Me.Col_L1})
        Me.DGR.Location = New System.Drawing.Point(6, 74)
        Me.DGR.Name = "DGR"
        Me.DGR.Size = New System.Drawing.Size(210, 213)
        Me.DGR.TabIndex = 43
        '
        'Col_N1
        '
        Me.Col_N1.HeaderText = "Node"
        Me.Col_N1.Name = "Col_N1"
        Me.Col_N1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Col_N1.ToolTipText = "Perimeter Node"
        Me.Col_N1.Width = 90
        '
        'Col_L1
        '
        Me.Col_L1.HeaderText = "Offset"
        Me.Col_L1.Name = "Col_L1"
        Me.Col_L1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Col_L1.ToolTipText = "(optional 0 default)"
        Me.Col_L1.Width = 60
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BTNCancel)
        Me.Panel1.Controls.Add(Me.BTNOk)
        Me.Panel1.Controls.Add(Me.BTNdelete)
        Me.Panel1.Controls.Add(Me.BTNNew)
        Me.Panel1.Controls.Add(Me.GRB_1)
        Me.Panel1.Controls.Add(Me.LabelPerimeters)
        Me.Panel1.Controls.Add(Me.LST)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Id = "95e5a3cf-ebc3-49b6-a756-acb88fc8f4ee"
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(334, 354)
        Me.Panel1.TabIndex = 2
        Me.Panel1.Text = "Panel1"
        '
        'BTNCancel
        '
        Me.BTNCancel.Id = "21b87e68-b059-4464-81c0-6ebe1f131d23"
        Me.BTNCancel.Location = New System.Drawing.Point(282, 325)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(48, 23)
        Me.BTNCancel.TabIndex = 49
        Me.BTNCancel.Text = "Cancel"
        '
        'BTNOk
        '
        Me.BTNOk.Id = "3817bcfa-1f70-4397-b32f-710108cda127"
        Me.BTNOk.Location = New System.Drawing.Point(224, 325)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(48, 23)
        Me.BTNOk.TabIndex = 48
        Me.BTNOk.Text = "OK"
        '
        'BTNdelete
        '
        Me.BTNdelete.Id = "f7691c4d-3fe2-45ea-b5bc-e3bc9ccd8361"
        Me.BTNdelete.Location = New System.Drawing.Point(58, 325)
        Me.BTNdelete.Name = "BTNdelete"
        Me.BTNdelete.Size = New System.Drawing.Size(44, 23)
        Me.BTNdelete.TabIndex = 47
        Me.BTNdelete.Text = "Delete"
        '
        'BTNNew
        '
        Me.BTNNew.Id = "2d8515d2-707f-4bf8-a9ee-976a802ef271"
        Me.BTNNew.Location = New System.Drawing.Point(3, 325)
        Me.BTNNew.Name = "BTNNew"
        Me.BTNNew.Size = New System.Drawing.Size(49, 23)
        Me.BTNNew.TabIndex = 46
        Me.BTNNew.Text = "New"
        '
        'GRB_1
        '
        Me.GRB_1.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GRB_1.Controls.Add(Me.BTN_Reverse)
        Me.GRB_1.Controls.Add(Me.CHK_IsOpen)
        Me.GRB_1.Controls.Add(Me.TXT_Name)
        Me.GRB_1.Controls.Add(Me.LabelName)
        Me.GRB_1.Controls.Add(Me.DGR)
        Me.GRB_1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GRB_1.Location = New System.Drawing.Point(108, 6)
        Me.GRB_1.Name = "GRB_1"
        Me.GRB_1.Size = New System.Drawing.Size(222, 316)
        Me.GRB_1.TabIndex = 45
        Me.GRB_1.TabStop = False
        Me.GRB_1.Text = "Perimeter Data"
        '
        'BTN_Reverse
        '
        Me.BTN_Reverse.Id = "8eb285be-463b-4f7d-a4ff-0aa5a6b21b78"
        Me.BTN_Reverse.Location = New System.Drawing.Point(6, 290)
        Me.BTN_Reverse.Name = "BTN_Reverse"
        Me.BTN_Reverse.Size = New System.Drawing.Size(115, 23)
        Me.BTN_Reverse.TabIndex = 46
        Me.BTN_Reverse.Text = "Reverse node order"
        '
        'CHK_IsOpen
        '
        Me.CHK_IsOpen.Id = "2517b751-4f29-42a4-8e73-0362e9ddd223"
        Me.CHK_IsOpen.Location = New System.Drawing.Point(3, 42)
        Me.CHK_IsOpen.Name = "CHK_IsOpen"
        Me.CHK_IsOpen.Size = New System.Drawing.Size(215, 30)
        Me.CHK_IsOpen.TabIndex = 2
        Me.CHK_IsOpen.Text = "Open perimeter ends (do not connect start and end nodes)"
        '
        'TXT_Name
        '
        Me.TXT_Name.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_Name.Id = "a71b9345-4087-4fc9-b5bb-cc362d489e87"
        Me.TXT_Name.LabelText = ""
        Me.TXT_Name.Location = New System.Drawing.Point(45, 21)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(173, 21)
        Me.TXT_Name.TabIndex = 1
        Me.TXT_Name.TextEditorWidth = 167
        '
        'LabelName
        '
        Me.LabelName.AutoSize = True
        Me.LabelName.Location = New System.Drawing.Point(6, 23)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(35, 13)
        Me.LabelName.TabIndex = 0
        Me.LabelName.Text = "Name"
        '
        'LabelPerimeters
        '
        Me.LabelPerimeters.AutoSize = True
        Me.LabelPerimeters.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.LabelPerimeters.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.LabelPerimeters.Location = New System.Drawing.Point(3, 3)
        Me.LabelPerimeters.Name = "LabelPerimeters"
        Me.LabelPerimeters.Size = New System.Drawing.Size(56, 13)
        Me.LabelPerimeters.TabIndex = 44
        Me.LabelPerimeters.Text = "Perimeters"
        '
        'FormFrameSkinner1
        '
        Me.FormFrameSkinner1.Form = Me
        '
        'FRM_3DPerimeters
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(334, 354)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_3DPerimeters"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "3D Perimeters"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGR, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GRB_1.ResumeLayout(False)
        Me.GRB_1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LST As System.Windows.Forms.ListBox
    Friend WithEvents DGR As System.Windows.Forms.DataGridView
    Friend WithEvents Col_N1 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Col_L1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider

    Friend WithEvents Panel1 As Elegant.Ui.Panel
    Friend WithEvents LabelPerimeters As System.Windows.Forms.Label

    Friend WithEvents GRB_1 As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_Name As Elegant.Ui.TextBox
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents CHK_IsOpen As Elegant.Ui.CheckBox
    Friend WithEvents BTN_Reverse As Elegant.Ui.Button
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents BTNdelete As Elegant.Ui.Button
    Friend WithEvents BTNNew As Elegant.Ui.Button
    Friend WithEvents FormFrameSkinner1 As Elegant.Ui.FormFrameSkinner
End Class
