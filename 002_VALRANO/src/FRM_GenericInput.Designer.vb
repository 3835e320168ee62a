<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_GenericInput
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents LBL_Caption As System.Windows.Forms.Label
    Friend WithEvents TXT_Value As System.Windows.Forms.TextBox
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LBL_Caption = New System.Windows.Forms.Label()
        Me.TXT_Value = New System.Windows.Forms.TextBox()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.LBL_Caption.Location = New System.Drawing.Point(12, 15)
        Me.LBL_Caption.Size = New System.Drawing.Size(170, 20)
        Me.LBL_Caption.Name = "LBL_Caption"
        Me.TXT_Value.Location = New System.Drawing.Point(188, 12)
        Me.TXT_Value.Size = New System.Drawing.Size(120, 20)
        Me.TXT_Value.Name = "TXT_Value"
        Me.BTN_OK.Location = New System.Drawing.Point(152, 48)
        Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_OK.Text = "OK"
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_Cancel.Location = New System.Drawing.Point(233, 48)
        Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Cancel.Text = "Cancel"
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(322, 85)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LBL_Caption, Me.TXT_Value, Me.BTN_OK, Me.BTN_Cancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_GenericInput"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
