<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_SPT
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents LBL_Record As System.Windows.Forms.Label
    Friend WithEvents CBX_Record As System.Windows.Forms.ComboBox
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button
    Friend WithEvents BTN_New As System.Windows.Forms.Button
    Friend WithEvents BTN_Delete As System.Windows.Forms.Button
    Friend WithEvents PNL_Top As System.Windows.Forms.Panel
    Friend WithEvents DGV_Points As System.Windows.Forms.DataGridView

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LBL_Record = New System.Windows.Forms.Label()
        Me.CBX_Record = New System.Windows.Forms.ComboBox()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.BTN_New = New System.Windows.Forms.Button()
        Me.BTN_Delete = New System.Windows.Forms.Button()
        Me.PNL_Top = New System.Windows.Forms.Panel()
        Me.DGV_Points = New System.Windows.Forms.DataGridView()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGV_Points, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PNL_Top.SuspendLayout()
        Me.SuspendLayout()
        Me.LBL_Record.Text = "SPT record" : Me.LBL_Record.Location = New System.Drawing.Point(12, 9) : Me.LBL_Record.Size = New System.Drawing.Size(200, 20)
        Me.CBX_Record.Name = "CBX_Record" : Me.CBX_Record.Location = New System.Drawing.Point(220, 6) : Me.CBX_Record.Size = New System.Drawing.Size(352, 20)
        Me.CBX_Record.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PNL_Top.Dock = System.Windows.Forms.DockStyle.Top : Me.PNL_Top.Height = 32
        Me.PNL_Top.Controls.AddRange(New System.Windows.Forms.Control() {Me.LBL_Record, Me.CBX_Record})
        Me.DGV.Name = "DGV" : Me.DGV.Location = New System.Drawing.Point(12, 38) : Me.DGV.Size = New System.Drawing.Size(560, 70)
        Me.DGV.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.DGV_Points.Name = "DGV_Points" : Me.DGV_Points.Location = New System.Drawing.Point(12, 114) : Me.DGV_Points.Size = New System.Drawing.Size(560, 184)
        Me.DGV_Points.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.DGV_Points.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGV_Points.Columns.Add("Z", "Depth below ground surface")
        Me.DGV_Points.Columns.Add("SPT", "Blow count N60")
        Me.DGV.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.BTN_OK.Name = "BTN_OK" : Me.BTN_OK.Text = "OK" : Me.BTN_OK.Location = New System.Drawing.Point(416, 306) : Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_OK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.BTN_Cancel.Name = "BTN_Cancel" : Me.BTN_Cancel.Text = "Cancel" : Me.BTN_Cancel.Location = New System.Drawing.Point(497, 306) : Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Cancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.BTN_New.Name = "BTN_New" : Me.BTN_New.Text = "New" : Me.BTN_New.Location = New System.Drawing.Point(12, 306) : Me.BTN_New.Size = New System.Drawing.Size(75, 25)
        Me.BTN_New.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.BTN_Delete.Name = "BTN_Delete" : Me.BTN_Delete.Text = "Delete" : Me.BTN_Delete.Location = New System.Drawing.Point(93, 306) : Me.BTN_Delete.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Delete.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(584, 342)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.DGV, Me.DGV_Points, Me.BTN_OK, Me.BTN_Cancel, Me.BTN_New, Me.BTN_Delete, Me.PNL_Top})
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_SPT"
        Me.Text = "SPT records"
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGV_Points, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PNL_Top.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
