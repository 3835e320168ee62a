<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_3D_ANCHOR_ROW_ADD
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents LBL_nAnchor As System.Windows.Forms.Label
    Friend WithEvents TXT_nAnchor As System.Windows.Forms.TextBox
    Friend WithEvents LBL_xStart As System.Windows.Forms.Label
    Friend WithEvents TXT_xStart As System.Windows.Forms.TextBox
    Friend WithEvents LBL_HorSpace As System.Windows.Forms.Label
    Friend WithEvents TXT_HorSpace As System.Windows.Forms.TextBox
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button
    Friend WithEvents PNL_Top As System.Windows.Forms.Panel

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LBL_nAnchor = New System.Windows.Forms.Label()
        Me.TXT_nAnchor = New System.Windows.Forms.TextBox()
        Me.LBL_xStart = New System.Windows.Forms.Label()
        Me.TXT_xStart = New System.Windows.Forms.TextBox()
        Me.LBL_HorSpace = New System.Windows.Forms.Label()
        Me.TXT_HorSpace = New System.Windows.Forms.TextBox()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.PNL_Top = New System.Windows.Forms.Panel()
        Me.PNL_Top.SuspendLayout()
        Me.SuspendLayout()
        Me.LBL_nAnchor.Text = "Number of anchors" : Me.LBL_nAnchor.Location = New System.Drawing.Point(12, 9) : Me.LBL_nAnchor.Size = New System.Drawing.Size(200, 20)
        Me.TXT_nAnchor.Name = "TXT_nAnchor" : Me.TXT_nAnchor.Location = New System.Drawing.Point(220, 6) : Me.TXT_nAnchor.Size = New System.Drawing.Size(352, 20)
        Me.LBL_xStart.Text = "Start position" : Me.LBL_xStart.Location = New System.Drawing.Point(12, 35) : Me.LBL_xStart.Size = New System.Drawing.Size(200, 20)
        Me.TXT_xStart.Name = "TXT_xStart" : Me.TXT_xStart.Location = New System.Drawing.Point(220, 32) : Me.TXT_xStart.Size = New System.Drawing.Size(352, 20)
        Me.LBL_HorSpace.Text = "Horizontal spacing" : Me.LBL_HorSpace.Location = New System.Drawing.Point(12, 61) : Me.LBL_HorSpace.Size = New System.Drawing.Size(200, 20)
        Me.TXT_HorSpace.Name = "TXT_HorSpace" : Me.TXT_HorSpace.Location = New System.Drawing.Point(220, 58) : Me.TXT_HorSpace.Size = New System.Drawing.Size(352, 20)
        Me.PNL_Top.Dock = System.Windows.Forms.DockStyle.Top : Me.PNL_Top.Height = 84
        Me.PNL_Top.Controls.AddRange(New System.Windows.Forms.Control() {Me.LBL_nAnchor, Me.TXT_nAnchor, Me.LBL_xStart, Me.TXT_xStart, Me.LBL_HorSpace, Me.TXT_HorSpace})
        Me.BTN_OK.Name = "BTN_OK" : Me.BTN_OK.Text = "OK" : Me.BTN_OK.Location = New System.Drawing.Point(416, 90) : Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_OK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.BTN_Cancel.Name = "BTN_Cancel" : Me.BTN_Cancel.Text = "Cancel" : Me.BTN_Cancel.Location = New System.Drawing.Point(497, 90) : Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Cancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.CancelButton = Me.BTN_Cancel
        Me.AcceptButton = Me.BTN_OK
        Me.ClientSize = New System.Drawing.Size(584, 126)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.BTN_OK, Me.BTN_Cancel, Me.PNL_Top})
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_3D_ANCHOR_ROW_ADD"
        Me.Text = "Ground anchor row"
        Me.PNL_Top.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
