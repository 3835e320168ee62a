<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_IP
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents LBL_Server As System.Windows.Forms.Label
    Friend WithEvents TXT_Server As System.Windows.Forms.TextBox
    Friend WithEvents LBL_Port As System.Windows.Forms.Label
    Friend WithEvents TXT_Port As System.Windows.Forms.TextBox
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button
    Friend WithEvents PNL_Top As System.Windows.Forms.Panel

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LBL_Server = New System.Windows.Forms.Label()
        Me.TXT_Server = New System.Windows.Forms.TextBox()
        Me.LBL_Port = New System.Windows.Forms.Label()
        Me.TXT_Port = New System.Windows.Forms.TextBox()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.PNL_Top = New System.Windows.Forms.Panel()
        Me.PNL_Top.SuspendLayout()
        Me.SuspendLayout()
        Me.LBL_Server.Text = "Server name or address" : Me.LBL_Server.Location = New System.Drawing.Point(12, 9) : Me.LBL_Server.Size = New System.Drawing.Size(200, 20)
        Me.TXT_Server.Name = "TXT_Server" : Me.TXT_Server.Location = New System.Drawing.Point(220, 6) : Me.TXT_Server.Size = New System.Drawing.Size(352, 20)
        Me.LBL_Port.Text = "Port" : Me.LBL_Port.Location = New System.Drawing.Point(12, 35) : Me.LBL_Port.Size = New System.Drawing.Size(200, 20)
        Me.TXT_Port.Name = "TXT_Port" : Me.TXT_Port.Location = New System.Drawing.Point(220, 32) : Me.TXT_Port.Size = New System.Drawing.Size(352, 20)
        Me.PNL_Top.Dock = System.Windows.Forms.DockStyle.Top : Me.PNL_Top.Height = 58
        Me.PNL_Top.Controls.AddRange(New System.Windows.Forms.Control() {Me.LBL_Server, Me.TXT_Server, Me.LBL_Port, Me.TXT_Port})
        Me.BTN_OK.Name = "BTN_OK" : Me.BTN_OK.Text = "OK" : Me.BTN_OK.Location = New System.Drawing.Point(416, 64) : Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_OK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.BTN_Cancel.Name = "BTN_Cancel" : Me.BTN_Cancel.Text = "Cancel" : Me.BTN_Cancel.Location = New System.Drawing.Point(497, 64) : Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Cancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.CancelButton = Me.BTN_Cancel
        Me.AcceptButton = Me.BTN_OK
        Me.ClientSize = New System.Drawing.Size(584, 100)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.BTN_OK, Me.BTN_Cancel, Me.PNL_Top})
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_IP"
        Me.Text = "Network key server"
        Me.PNL_Top.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
