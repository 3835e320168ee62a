<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_Node3D
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents LBL_X As System.Windows.Forms.Label
    Friend WithEvents LBL_Y As System.Windows.Forms.Label
    Friend WithEvents LBL_Z As System.Windows.Forms.Label
    Friend WithEvents TXT_X As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Y As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Z As System.Windows.Forms.TextBox
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LBL_X = New System.Windows.Forms.Label()
        Me.LBL_Y = New System.Windows.Forms.Label()
        Me.LBL_Z = New System.Windows.Forms.Label()
        Me.TXT_X = New System.Windows.Forms.TextBox()
        Me.TXT_Y = New System.Windows.Forms.TextBox()
        Me.TXT_Z = New System.Windows.Forms.TextBox()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.LBL_X.Text = "X" : Me.LBL_X.Location = New System.Drawing.Point(12, 15) : Me.LBL_X.Size = New System.Drawing.Size(30, 20)
        Me.LBL_Y.Text = "Y" : Me.LBL_Y.Location = New System.Drawing.Point(12, 41) : Me.LBL_Y.Size = New System.Drawing.Size(30, 20)
        Me.LBL_Z.Text = "Z" : Me.LBL_Z.Location = New System.Drawing.Point(12, 67) : Me.LBL_Z.Size = New System.Drawing.Size(30, 20)
        Me.TXT_X.Name = "TXT_X" : Me.TXT_X.Location = New System.Drawing.Point(48, 12) : Me.TXT_X.Size = New System.Drawing.Size(140, 20)
        Me.TXT_Y.Name = "TXT_Y" : Me.TXT_Y.Location = New System.Drawing.Point(48, 38) : Me.TXT_Y.Size = New System.Drawing.Size(140, 20)
        Me.TXT_Z.Name = "TXT_Z" : Me.TXT_Z.Location = New System.Drawing.Point(48, 64) : Me.TXT_Z.Size = New System.Drawing.Size(140, 20)
        Me.BTN_OK.Text = "OK" : Me.BTN_OK.Location = New System.Drawing.Point(32, 98) : Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Cancel.Text = "Cancel" : Me.BTN_Cancel.Location = New System.Drawing.Point(113, 98) : Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25)
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(202, 134)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LBL_X, Me.LBL_Y, Me.LBL_Z, Me.TXT_X, Me.TXT_Y, Me.TXT_Z, Me.BTN_OK, Me.BTN_Cancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_Node3D"
        Me.Text = "Node"
        Me.ResumeLayout(False)
    End Sub

End Class
