<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_ActivatePC_Guard
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents LBL_Status As System.Windows.Forms.Label
    Friend WithEvents TXT_Status As System.Windows.Forms.TextBox
    Friend WithEvents LBL_Code As System.Windows.Forms.Label
    Friend WithEvents TXT_Code As System.Windows.Forms.TextBox
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button
    Friend WithEvents PNL_Top As System.Windows.Forms.Panel

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LBL_Status = New System.Windows.Forms.Label()
        Me.TXT_Status = New System.Windows.Forms.TextBox()
        Me.LBL_Code = New System.Windows.Forms.Label()
        Me.TXT_Code = New System.Windows.Forms.TextBox()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.PNL_Top = New System.Windows.Forms.Panel()
        Me.PNL_Top.SuspendLayout()
        Me.SuspendLayout()
        Me.LBL_Status.Text = "Licence status" : Me.LBL_Status.Location = New System.Drawing.Point(12, 9) : Me.LBL_Status.Size = New System.Drawing.Size(200, 20)
        Me.TXT_Status.Name = "TXT_Status" : Me.TXT_Status.Location = New System.Drawing.Point(220, 6) : Me.TXT_Status.Size = New System.Drawing.Size(352, 20)
        Me.TXT_Status.ReadOnly = True
        Me.LBL_Code.Text = "Activation code" : Me.LBL_Code.Location = New System.Drawing.Point(12, 35) : Me.LBL_Code.Size = New System.Drawing.Size(200, 20)
        Me.TXT_Code.Name = "TXT_Code" : Me.TXT_Code.Location = New System.Drawing.Point(220, 32) : Me.TXT_Code.Size = New System.Drawing.Size(352, 20)
        Me.PNL_Top.Dock = System.Windows.Forms.DockStyle.Top : Me.PNL_Top.Height = 58
        Me.PNL_Top.Controls.AddRange(New System.Windows.Forms.Control() {Me.LBL_Status, Me.TXT_Status, Me.LBL_Code, Me.TXT_Code})
        Me.BTN_OK.Name = "BTN_OK" : Me.BTN_OK.Text = "Activate" : Me.BTN_OK.Location = New System.Drawing.Point(416, 64) : Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_OK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.BTN_Cancel.Name = "BTN_Cancel" : Me.BTN_Cancel.Text = "Cancel" : Me.BTN_Cancel.Location = New System.Drawing.Point(497, 64) : Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Cancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.CancelButton = Me.BTN_Cancel
        Me.AcceptButton = Me.BTN_OK
        Me.ClientSize = New System.Drawing.Size(584, 100)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.BTN_OK, Me.BTN_Cancel, Me.PNL_Top})
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_ActivatePC_Guard"
        Me.Text = "Activation"
        Me.PNL_Top.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
