<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LayerData
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LBL_Name = New System.Windows.Forms.Label()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.LBL_X = New System.Windows.Forms.Label()
        Me.TXT_X = New System.Windows.Forms.TextBox()
        Me.LBL_Y = New System.Windows.Forms.Label()
        Me.TXT_Y = New System.Windows.Forms.TextBox()
        Me.DGR_Layers = New System.Windows.Forms.DataGridView()
        Me.COL_EL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COL_Soil = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.BTN_AddLayer = New System.Windows.Forms.Button()
        Me.BTN_DeleteLayer = New System.Windows.Forms.Button()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        CType(Me.DGR_Layers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LBL_Name
        '
        Me.LBL_Name.Location = New System.Drawing.Point(12, 15)
        Me.LBL_Name.Name = "LBL_Name"
        Me.LBL_Name.Size = New System.Drawing.Size(50, 20)
        Me.LBL_Name.Text = "Name"
        '
        'TXT_Name
        '
        Me.TXT_Name.Location = New System.Drawing.Point(65, 12)
        Me.TXT_Name.Name = "TXT_Name"
        Me.TXT_Name.Size = New System.Drawing.Size(150, 20)
        '
        'LBL_X
        '
        Me.LBL_X.Location = New System.Drawing.Point(225, 15)
        Me.LBL_X.Name = "LBL_X"
        Me.LBL_X.Size = New System.Drawing.Size(20, 20)
        Me.LBL_X.Text = "X"
        '
        'TXT_X
        '
        Me.TXT_X.Location = New System.Drawing.Point(245, 12)
        Me.TXT_X.Name = "TXT_X"
        Me.TXT_X.Size = New System.Drawing.Size(70, 20)
        '
        'LBL_Y
        '
        Me.LBL_Y.Location = New System.Drawing.Point(325, 15)
        Me.LBL_Y.Name = "LBL_Y"
        Me.LBL_Y.Size = New System.Drawing.Size(20, 20)
        Me.LBL_Y.Text = "Y"
        '
        'TXT_Y
        '
        Me.TXT_Y.Location = New System.Drawing.Point(345, 12)
        Me.TXT_Y.Name = "TXT_Y"
        Me.TXT_Y.Size = New System.Drawing.Size(70, 20)
        '
        'DGR_Layers
        '
        Me.DGR_Layers.AllowUserToAddRows = False
        Me.DGR_Layers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGR_Layers.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.COL_EL, Me.COL_Soil})
        Me.DGR_Layers.Location = New System.Drawing.Point(12, 45)
        Me.DGR_Layers.Name = "DGR_Layers"
        Me.DGR_Layers.Size = New System.Drawing.Size(403, 250)
        '
        'COL_EL
        '
        Me.COL_EL.HeaderText = "Top elevation"
        Me.COL_EL.Name = "COL_EL"
        Me.COL_EL.Width = 110
        '
        'COL_Soil
        '
        Me.COL_Soil.HeaderText = "Soil"
        Me.COL_Soil.Name = "COL_Soil"
        Me.COL_Soil.Width = 240
        '
        'BTN_AddLayer
        '
        Me.BTN_AddLayer.Location = New System.Drawing.Point(12, 305)
        Me.BTN_AddLayer.Name = "BTN_AddLayer"
        Me.BTN_AddLayer.Size = New System.Drawing.Size(90, 25)
        Me.BTN_AddLayer.Text = "Add layer"
        '
        'BTN_DeleteLayer
        '
        Me.BTN_DeleteLayer.Location = New System.Drawing.Point(108, 305)
        Me.BTN_DeleteLayer.Name = "BTN_DeleteLayer"
        Me.BTN_DeleteLayer.Size = New System.Drawing.Size(90, 25)
        Me.BTN_DeleteLayer.Text = "Delete layer"
        '
        'BTN_OK
        '
        Me.BTN_OK.Location = New System.Drawing.Point(244, 305)
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_OK.Size = New System.Drawing.Size(80, 25)
        Me.BTN_OK.Text = "OK"
        '
        'BTN_Cancel
        '
        Me.BTN_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BTN_Cancel.Location = New System.Drawing.Point(335, 305)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(80, 25)
        Me.BTN_Cancel.Text = "Cancel"
        '
        'LayerData
        '
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(427, 342)
        Me.Controls.Add(Me.LBL_Name)
        Me.Controls.Add(Me.TXT_Name)
        Me.Controls.Add(Me.LBL_X)
        Me.Controls.Add(Me.TXT_X)
        Me.Controls.Add(Me.LBL_Y)
        Me.Controls.Add(Me.TXT_Y)
        Me.Controls.Add(Me.DGR_Layers)
        Me.Controls.Add(Me.BTN_AddLayer)
        Me.Controls.Add(Me.BTN_DeleteLayer)
        Me.Controls.Add(Me.BTN_OK)
        Me.Controls.Add(Me.BTN_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LayerData"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Boring"
        CType(Me.DGR_Layers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LBL_Name As System.Windows.Forms.Label
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents LBL_X As System.Windows.Forms.Label
    Friend WithEvents TXT_X As System.Windows.Forms.TextBox
    Friend WithEvents LBL_Y As System.Windows.Forms.Label
    Friend WithEvents TXT_Y As System.Windows.Forms.TextBox
    Friend WithEvents DGR_Layers As System.Windows.Forms.DataGridView
    Friend WithEvents COL_EL As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Soil As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents BTN_AddLayer As System.Windows.Forms.Button
    Friend WithEvents BTN_DeleteLayer As System.Windows.Forms.Button
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button
End Class
