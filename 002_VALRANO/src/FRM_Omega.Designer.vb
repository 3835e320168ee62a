<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_Omega
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents LBL_Given As System.Windows.Forms.Label
    Friend WithEvents TXT_Given As System.Windows.Forms.TextBox
    Friend WithEvents LBL_Omega As System.Windows.Forms.Label
    Friend WithEvents TXT_Omega As System.Windows.Forms.TextBox
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button
    Friend WithEvents PNL_Top As System.Windows.Forms.Panel

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LBL_Given = New System.Windows.Forms.Label()
        Me.TXT_Given = New System.Windows.Forms.TextBox()
        Me.LBL_Omega = New System.Windows.Forms.Label()
        Me.TXT_Omega = New System.Windows.Forms.TextBox()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.PNL_Top = New System.Windows.Forms.Panel()
        Me.PNL_Top.SuspendLayout()
        Me.SuspendLayout()
        Me.LBL_Given.Text = "Section values" : Me.LBL_Given.Location = New System.Drawing.Point(12, 9) : Me.LBL_Given.Size = New System.Drawing.Size(200, 20)
        Me.TXT_Given.Name = "TXT_Given" : Me.TXT_Given.Location = New System.Drawing.Point(220, 6) : Me.TXT_Given.Size = New System.Drawing.Size(352, 20)
        Me.TXT_Given.ReadOnly = True
        Me.LBL_Omega.Text = "Omega" : Me.LBL_Omega.Location = New System.Drawing.Point(12, 35) : Me.LBL_Omega.Size = New System.Drawing.Size(200, 20)
        Me.TXT_Omega.Name = "TXT_Omega" : Me.TXT_Omega.Location = New System.Drawing.Point(220, 32) : Me.TXT_Omega.Size = New System.Drawing.Size(352, 20)
        Me.PNL_Top.Dock = System.Windows.Forms.DockStyle.Top : Me.PNL_Top.Height = 58
        Me.PNL_Top.Controls.AddRange(New System.Windows.Forms.Control() {Me.LBL_Given, Me.TXT_Given, Me.LBL_Omega, Me.TXT_Omega})
        Me.BTN_OK.Name = "BTN_OK" : Me.BTN_OK.Text = "OK" : Me.BTN_OK.Location = New System.Drawing.Point(416, 64) : Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_OK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.BTN_Cancel.Name = "BTN_Cancel" : Me.BTN_Cancel.Text = "Cancel" : Me.BTN_Cancel.Location = New System.Drawing.Point(497, 64) : Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Cancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.CancelButton = Me.BTN_Cancel
        Me.AcceptButton = Me.BTN_OK
        Me.ClientSize = New System.Drawing.Size(584, 100)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.BTN_OK, Me.BTN_Cancel, Me.PNL_Top})
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_Omega"
        Me.Text = "Mechanical reinforcement ratio"
        Me.PNL_Top.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
