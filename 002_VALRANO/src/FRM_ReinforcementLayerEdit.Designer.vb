<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_ReinforcementLayerEdit
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents TXT_X1 As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Y1 As System.Windows.Forms.TextBox
    Friend WithEvents TXT_X2 As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Y2 As System.Windows.Forms.TextBox
    Friend WithEvents TXT_nBars As System.Windows.Forms.TextBox
    Friend WithEvents CBX_Bar As System.Windows.Forms.ComboBox
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TXT_X1 = New System.Windows.Forms.TextBox()
        Me.TXT_Y1 = New System.Windows.Forms.TextBox()
        Me.TXT_X2 = New System.Windows.Forms.TextBox()
        Me.TXT_Y2 = New System.Windows.Forms.TextBox()
        Me.TXT_nBars = New System.Windows.Forms.TextBox()
        Me.CBX_Bar = New System.Windows.Forms.ComboBox()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Dim Captions() As String = {"Start X1", "Start Y1", "End X2", "End Y2", "Number of bars", "Bar"}
        Dim Boxes() As System.Windows.Forms.Control = {Me.TXT_X1, Me.TXT_Y1, Me.TXT_X2, Me.TXT_Y2, Me.TXT_nBars, Me.CBX_Bar}
        Dim Names() As String = {"TXT_X1", "TXT_Y1", "TXT_X2", "TXT_Y2", "TXT_nBars", "CBX_Bar"}
        For i As Integer = 0 To 5
            Me.Controls.Add(New System.Windows.Forms.Label With {.Text = Captions(i), .Location = New System.Drawing.Point(12, 15 + 28 * i), .Size = New System.Drawing.Size(120, 20)})
            Boxes(i).Location = New System.Drawing.Point(138, 12 + 28 * i)
            Boxes(i).Size = New System.Drawing.Size(100, 20)
            Boxes(i).Name = Names(i)
        Next
        Me.CBX_Bar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BTN_OK.Location = New System.Drawing.Point(82, 184)
        Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_OK.Text = "OK"
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_Cancel.Location = New System.Drawing.Point(163, 184)
        Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Cancel.Text = "Cancel"
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(252, 221)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TXT_X1, Me.TXT_Y1, Me.TXT_X2, Me.TXT_Y2, Me.TXT_nBars, Me.CBX_Bar, Me.BTN_OK, Me.BTN_Cancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Reinforcement layer"
        Me.Name = "FRM_ReinforcementLayerEdit"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
