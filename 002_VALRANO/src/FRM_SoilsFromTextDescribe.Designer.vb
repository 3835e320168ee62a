<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_SoilsFromTextDescribe
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents LBL_TXT As System.Windows.Forms.Label
    Friend WithEvents TXT As System.Windows.Forms.TextBox
    Friend WithEvents CHK_Erase As System.Windows.Forms.CheckBox
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button
    Friend WithEvents PNL_Top As System.Windows.Forms.Panel

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LBL_TXT = New System.Windows.Forms.Label()
        Me.TXT = New System.Windows.Forms.TextBox()
        Me.CHK_Erase = New System.Windows.Forms.CheckBox()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.PNL_Top = New System.Windows.Forms.Panel()
        Me.PNL_Top.SuspendLayout()
        Me.SuspendLayout()
        Me.LBL_TXT.Text = "Soil layers (description)" : Me.LBL_TXT.Location = New System.Drawing.Point(12, 9) : Me.LBL_TXT.Size = New System.Drawing.Size(200, 20)
        Me.TXT.Name = "TXT" : Me.TXT.Location = New System.Drawing.Point(220, 6) : Me.TXT.Size = New System.Drawing.Size(352, 180)
        Me.TXT.Multiline = True : Me.TXT.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.CHK_Erase.Name = "CHK_Erase" : Me.CHK_Erase.Text = "Replace the soils already defined" : Me.CHK_Erase.Location = New System.Drawing.Point(12, 192) : Me.CHK_Erase.Size = New System.Drawing.Size(560, 22)
        Me.PNL_Top.Dock = System.Windows.Forms.DockStyle.Top : Me.PNL_Top.Height = 220
        Me.PNL_Top.Controls.AddRange(New System.Windows.Forms.Control() {Me.LBL_TXT, Me.TXT, Me.CHK_Erase})
        Me.BTN_OK.Name = "BTN_OK" : Me.BTN_OK.Text = "OK" : Me.BTN_OK.Location = New System.Drawing.Point(416, 226) : Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_OK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.BTN_Cancel.Name = "BTN_Cancel" : Me.BTN_Cancel.Text = "Cancel" : Me.BTN_Cancel.Location = New System.Drawing.Point(497, 226) : Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Cancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.CancelButton = Me.BTN_Cancel
        Me.AcceptButton = Me.BTN_OK
        Me.ClientSize = New System.Drawing.Size(584, 262)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.BTN_OK, Me.BTN_Cancel, Me.PNL_Top})
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_SoilsFromTextDescribe"
        Me.Text = "Soils from text"
        Me.PNL_Top.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
