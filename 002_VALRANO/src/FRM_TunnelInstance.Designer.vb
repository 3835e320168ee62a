<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_TunnelInstance
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TXT_Name = New System.Windows.Forms.TextBox()
        Me.TXT_X = New System.Windows.Forms.TextBox()
        Me.TXT_Z = New System.Windows.Forms.TextBox()
        Me.CBX_Section = New System.Windows.Forms.ComboBox()
        Me.CBX_Water = New System.Windows.Forms.ComboBox()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.LBL_Name = New System.Windows.Forms.Label()
        Me.LBL_XZ = New System.Windows.Forms.Label()
        Me.LBL_Section = New System.Windows.Forms.Label()
        Me.LBL_Water = New System.Windows.Forms.Label()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.LBL_Name.Location = New System.Drawing.Point(12, 15) : Me.LBL_Name.Size = New System.Drawing.Size(100, 20) : Me.LBL_Name.Text = "Name"
        Me.TXT_Name.Location = New System.Drawing.Point(120, 12) : Me.TXT_Name.Size = New System.Drawing.Size(200, 20)
        Me.LBL_XZ.Location = New System.Drawing.Point(12, 41) : Me.LBL_XZ.Size = New System.Drawing.Size(100, 20) : Me.LBL_XZ.Text = "Centre x, z"
        Me.TXT_X.Location = New System.Drawing.Point(120, 38) : Me.TXT_X.Size = New System.Drawing.Size(95, 20)
        Me.TXT_Z.Location = New System.Drawing.Point(225, 38) : Me.TXT_Z.Size = New System.Drawing.Size(95, 20)
        Me.LBL_Section.Location = New System.Drawing.Point(12, 67) : Me.LBL_Section.Size = New System.Drawing.Size(100, 20) : Me.LBL_Section.Text = "Tunnel section"
        Me.CBX_Section.Location = New System.Drawing.Point(120, 64) : Me.CBX_Section.Size = New System.Drawing.Size(200, 21) : Me.CBX_Section.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LBL_Water.Location = New System.Drawing.Point(12, 94) : Me.LBL_Water.Size = New System.Drawing.Size(100, 20) : Me.LBL_Water.Text = "Water boundary"
        Me.CBX_Water.Location = New System.Drawing.Point(120, 91) : Me.CBX_Water.Size = New System.Drawing.Size(200, 21) : Me.CBX_Water.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Water.Items.AddRange(New Object() {"Impermeable", "Permeable at all stages", "Permeable at marked stages"})
        Me.DGV.Location = New System.Drawing.Point(12, 120) : Me.DGV.Size = New System.Drawing.Size(560, 200)
        Me.DGV.Columns.Add("MyN", "Stage")
        Me.DGV.Columns.Add("ModelArea", "Region")
        Me.DGV.Columns.Add(New System.Windows.Forms.DataGridViewCheckBoxColumn() With {.Name = "Partial", .HeaderText = "Partial removal"})
        Me.DGV.Columns.Add("Percent", "Removed (%)")
        Me.DGV.Columns.Add(New System.Windows.Forms.DataGridViewCheckBoxColumn() With {.Name = "Contraction", .HeaderText = "Contraction"})
        Me.DGV.Columns.Add("SoilLoss", "Volume loss (%)")
        Me.DGV.Columns.Add("Pressure", "Internal pressure")
        Me.BTN_OK.Location = New System.Drawing.Point(416, 330) : Me.BTN_OK.Size = New System.Drawing.Size(75, 25) : Me.BTN_OK.Text = "OK"
        Me.BTN_Cancel.Location = New System.Drawing.Point(497, 330) : Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25) : Me.BTN_Cancel.Text = "Cancel"
        Me.ClientSize = New System.Drawing.Size(584, 365)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LBL_Name, Me.TXT_Name, Me.LBL_XZ, Me.TXT_X, Me.TXT_Z, Me.LBL_Section, Me.CBX_Section, Me.LBL_Water, Me.CBX_Water, Me.DGV, Me.BTN_OK, Me.BTN_Cancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Tunnel instance"
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents TXT_X As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Z As System.Windows.Forms.TextBox
    Friend WithEvents CBX_Section As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_Water As System.Windows.Forms.ComboBox
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button
    Friend WithEvents LBL_Name As System.Windows.Forms.Label
    Friend WithEvents LBL_XZ As System.Windows.Forms.Label
    Friend WithEvents LBL_Section As System.Windows.Forms.Label
    Friend WithEvents LBL_Water As System.Windows.Forms.Label
End Class
