<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_SelectFromList
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents LST_Items As System.Windows.Forms.ListBox
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LST_Items = New System.Windows.Forms.ListBox()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.LST_Items.Location = New System.Drawing.Point(12, 12)
        Me.LST_Items.Size = New System.Drawing.Size(296, 160)
        Me.LST_Items.Name = "LST_Items"
        Me.BTN_OK.Location = New System.Drawing.Point(152, 182)
        Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_OK.Text = "OK"
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_Cancel.Location = New System.Drawing.Point(233, 182)
        Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Cancel.Text = "Cancel"
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(322, 218)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LST_Items, Me.BTN_OK, Me.BTN_Cancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_SelectFromList"
        Me.Text = "Select"
        Me.ResumeLayout(False)
    End Sub

End Class
