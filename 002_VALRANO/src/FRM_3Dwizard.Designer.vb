<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_3Dwizard
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents LBL_DS As System.Windows.Forms.Label
    Friend WithEvents CBX_DS As System.Windows.Forms.ComboBox
    Friend WithEvents LBL_Wall As System.Windows.Forms.Label
    Friend WithEvents CBX_Wall As System.Windows.Forms.ComboBox
    Friend WithEvents LBL_MinStage As System.Windows.Forms.Label
    Friend WithEvents TXT_MinStage As System.Windows.Forms.TextBox
    Friend WithEvents LBL_MaxStage As System.Windows.Forms.Label
    Friend WithEvents TXT_MaxStage As System.Windows.Forms.TextBox
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button
    Friend WithEvents PNL_Top As System.Windows.Forms.Panel

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LBL_DS = New System.Windows.Forms.Label()
        Me.CBX_DS = New System.Windows.Forms.ComboBox()
        Me.LBL_Wall = New System.Windows.Forms.Label()
        Me.CBX_Wall = New System.Windows.Forms.ComboBox()
        Me.LBL_MinStage = New System.Windows.Forms.Label()
        Me.TXT_MinStage = New System.Windows.Forms.TextBox()
        Me.LBL_MaxStage = New System.Windows.Forms.Label()
        Me.TXT_MaxStage = New System.Windows.Forms.TextBox()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.PNL_Top = New System.Windows.Forms.Panel()
        Me.PNL_Top.SuspendLayout()
        Me.SuspendLayout()
        Me.LBL_DS.Text = "Design section" : Me.LBL_DS.Location = New System.Drawing.Point(12, 9) : Me.LBL_DS.Size = New System.Drawing.Size(200, 20)
        Me.CBX_DS.Name = "CBX_DS" : Me.CBX_DS.Location = New System.Drawing.Point(220, 6) : Me.CBX_DS.Size = New System.Drawing.Size(352, 20)
        Me.CBX_DS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LBL_Wall.Text = "Wall section" : Me.LBL_Wall.Location = New System.Drawing.Point(12, 35) : Me.LBL_Wall.Size = New System.Drawing.Size(200, 20)
        Me.CBX_Wall.Name = "CBX_Wall" : Me.CBX_Wall.Location = New System.Drawing.Point(220, 32) : Me.CBX_Wall.Size = New System.Drawing.Size(352, 20)
        Me.CBX_Wall.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LBL_MinStage.Text = "Min stage" : Me.LBL_MinStage.Location = New System.Drawing.Point(12, 61) : Me.LBL_MinStage.Size = New System.Drawing.Size(200, 20)
        Me.TXT_MinStage.Name = "TXT_MinStage" : Me.TXT_MinStage.Location = New System.Drawing.Point(220, 58) : Me.TXT_MinStage.Size = New System.Drawing.Size(352, 20)
        Me.LBL_MaxStage.Text = "Max stage" : Me.LBL_MaxStage.Location = New System.Drawing.Point(12, 87) : Me.LBL_MaxStage.Size = New System.Drawing.Size(200, 20)
        Me.TXT_MaxStage.Name = "TXT_MaxStage" : Me.TXT_MaxStage.Location = New System.Drawing.Point(220, 84) : Me.TXT_MaxStage.Size = New System.Drawing.Size(352, 20)
        Me.PNL_Top.Dock = System.Windows.Forms.DockStyle.Top : Me.PNL_Top.Height = 110
        Me.PNL_Top.Controls.AddRange(New System.Windows.Forms.Control() {Me.LBL_DS, Me.CBX_DS, Me.LBL_Wall, Me.CBX_Wall, Me.LBL_MinStage, Me.TXT_MinStage, Me.LBL_MaxStage, Me.TXT_MaxStage})
        Me.BTN_OK.Name = "BTN_OK" : Me.BTN_OK.Text = "OK" : Me.BTN_OK.Location = New System.Drawing.Point(416, 116) : Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_OK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.BTN_Cancel.Name = "BTN_Cancel" : Me.BTN_Cancel.Text = "Cancel" : Me.BTN_Cancel.Location = New System.Drawing.Point(497, 116) : Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Cancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.CancelButton = Me.BTN_Cancel
        Me.AcceptButton = Me.BTN_OK
        Me.ClientSize = New System.Drawing.Size(584, 152)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.BTN_OK, Me.BTN_Cancel, Me.PNL_Top})
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_3Dwizard"
        Me.Text = "New wall perimeter"
        Me.PNL_Top.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
