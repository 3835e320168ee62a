<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_CalcProgress
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents LBL_Items As System.Windows.Forms.Label
    Friend WithEvents PRG_Items As System.Windows.Forms.ProgressBar
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents PNL_Top As System.Windows.Forms.Panel

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LBL_Items = New System.Windows.Forms.Label()
        Me.PRG_Items = New System.Windows.Forms.ProgressBar()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.PNL_Top = New System.Windows.Forms.Panel()
        Me.PNL_Top.SuspendLayout()
        Me.SuspendLayout()
        Me.LBL_Items.Name = "LBL_Items" : Me.LBL_Items.Text = "" : Me.LBL_Items.Location = New System.Drawing.Point(12, 9) : Me.LBL_Items.Size = New System.Drawing.Size(560, 20)
        Me.PRG_Items.Name = "PRG_Items" : Me.PRG_Items.Location = New System.Drawing.Point(12, 32) : Me.PRG_Items.Size = New System.Drawing.Size(560, 23)
        Me.PNL_Top.Dock = System.Windows.Forms.DockStyle.Top : Me.PNL_Top.Height = 61
        Me.PNL_Top.Controls.AddRange(New System.Windows.Forms.Control() {Me.LBL_Items, Me.PRG_Items})
        Me.BTN_OK.Name = "BTN_OK" : Me.BTN_OK.Text = "Stop" : Me.BTN_OK.Location = New System.Drawing.Point(497, 67) : Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_OK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.AcceptButton = Me.BTN_OK
        Me.ClientSize = New System.Drawing.Size(584, 103)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.BTN_OK, Me.PNL_Top})
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_CalcProgress"
        Me.Text = "Calculating"
        Me.PNL_Top.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
