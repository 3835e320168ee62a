<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_GeogridData
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button
    Friend WithEvents PNL_Top As System.Windows.Forms.Panel
    Friend WithEvents CBX_Catalogue As System.Windows.Forms.ComboBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.PNL_Top = New System.Windows.Forms.Panel()
        Me.CBX_Catalogue = New System.Windows.Forms.ComboBox()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PNL_Top.SuspendLayout()
        Me.SuspendLayout()
        Me.PNL_Top.Dock = System.Windows.Forms.DockStyle.Top : Me.PNL_Top.Height = 32
        Me.CBX_Catalogue.Name = "CBX_Catalogue" : Me.CBX_Catalogue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Catalogue.Location = New System.Drawing.Point(12, 5) : Me.CBX_Catalogue.Size = New System.Drawing.Size(560, 21)
        Me.PNL_Top.Controls.Add(Me.CBX_Catalogue)
        Me.DGV.Name = "DGV" : Me.DGV.Location = New System.Drawing.Point(12, 38) : Me.DGV.Size = New System.Drawing.Size(560, 228)
        Me.DGV.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.DGV.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.BTN_OK.Name = "BTN_OK" : Me.BTN_OK.Text = "OK" : Me.BTN_OK.Location = New System.Drawing.Point(416, 274) : Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_OK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.BTN_Cancel.Name = "BTN_Cancel" : Me.BTN_Cancel.Text = "Cancel" : Me.BTN_Cancel.Location = New System.Drawing.Point(497, 274) : Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Cancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(584, 310)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.DGV, Me.BTN_OK, Me.BTN_Cancel, Me.PNL_Top})
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_GeogridData"
        Me.Text = "Geogrid data"
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PNL_Top.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
