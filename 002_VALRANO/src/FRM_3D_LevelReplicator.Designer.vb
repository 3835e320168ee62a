<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_3D_LevelReplicator
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents LBL_Levels As System.Windows.Forms.Label
    Friend WithEvents LST_Levels As System.Windows.Forms.ListBox
    Friend WithEvents LBL_Level As System.Windows.Forms.Label
    Friend WithEvents TXT_Level As System.Windows.Forms.TextBox
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button
    Friend WithEvents PNL_Top As System.Windows.Forms.Panel

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LBL_Levels = New System.Windows.Forms.Label()
        Me.LST_Levels = New System.Windows.Forms.ListBox()
        Me.LBL_Level = New System.Windows.Forms.Label()
        Me.TXT_Level = New System.Windows.Forms.TextBox()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.PNL_Top = New System.Windows.Forms.Panel()
        Me.PNL_Top.SuspendLayout()
        Me.SuspendLayout()
        Me.LBL_Levels.Text = "Levels" : Me.LBL_Levels.Location = New System.Drawing.Point(12, 9) : Me.LBL_Levels.Size = New System.Drawing.Size(200, 20)
        Me.LST_Levels.Name = "LST_Levels" : Me.LST_Levels.Location = New System.Drawing.Point(220, 6) : Me.LST_Levels.Size = New System.Drawing.Size(352, 120)
        Me.LST_Levels.IntegralHeight = False
        Me.LBL_Level.Text = "Level to add" : Me.LBL_Level.Location = New System.Drawing.Point(12, 135) : Me.LBL_Level.Size = New System.Drawing.Size(200, 20)
        Me.TXT_Level.Name = "TXT_Level" : Me.TXT_Level.Location = New System.Drawing.Point(220, 132) : Me.TXT_Level.Size = New System.Drawing.Size(352, 20)
        Me.PNL_Top.Dock = System.Windows.Forms.DockStyle.Top : Me.PNL_Top.Height = 158
        Me.PNL_Top.Controls.AddRange(New System.Windows.Forms.Control() {Me.LBL_Levels, Me.LST_Levels, Me.LBL_Level, Me.TXT_Level})
        Me.BTN_OK.Name = "BTN_OK" : Me.BTN_OK.Text = "OK" : Me.BTN_OK.Location = New System.Drawing.Point(416, 164) : Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_OK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.BTN_Cancel.Name = "BTN_Cancel" : Me.BTN_Cancel.Text = "Cancel" : Me.BTN_Cancel.Location = New System.Drawing.Point(497, 164) : Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Cancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.CancelButton = Me.BTN_Cancel
        Me.AcceptButton = Me.BTN_OK
        Me.ClientSize = New System.Drawing.Size(584, 200)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.BTN_OK, Me.BTN_Cancel, Me.PNL_Top})
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_3D_LevelReplicator"
        Me.Text = "3D levels"
        Me.PNL_Top.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
