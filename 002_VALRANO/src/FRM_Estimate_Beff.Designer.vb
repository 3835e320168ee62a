<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_Estimate_Beff
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents TXT_l0 As System.Windows.Forms.TextBox
    Friend WithEvents TXT_bw As System.Windows.Forms.TextBox
    Friend WithEvents TXT_b1 As System.Windows.Forms.TextBox
    Friend WithEvents TXT_b2 As System.Windows.Forms.TextBox
    Friend WithEvents LBL_Result As System.Windows.Forms.Label
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TXT_l0 = New System.Windows.Forms.TextBox()
        Me.TXT_bw = New System.Windows.Forms.TextBox()
        Me.TXT_b1 = New System.Windows.Forms.TextBox()
        Me.TXT_b2 = New System.Windows.Forms.TextBox()
        Me.LBL_Result = New System.Windows.Forms.Label()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Dim Captions() As String = {"Span between zero moments l0", "Web width bw", "Half clear distance to next web b1", "Half clear distance to next web b2"}
        Dim Boxes() As System.Windows.Forms.TextBox = {Me.TXT_l0, Me.TXT_bw, Me.TXT_b1, Me.TXT_b2}
        For i As Integer = 0 To 3
            Me.Controls.Add(New System.Windows.Forms.Label With {.Text = Captions(i), .Location = New System.Drawing.Point(12, 15 + 28 * i), .Size = New System.Drawing.Size(220, 20)})
            Boxes(i).Location = New System.Drawing.Point(238, 12 + 28 * i)
            Boxes(i).Size = New System.Drawing.Size(80, 20)
            Boxes(i).Text = "0"
        Next
        Me.TXT_l0.Name = "TXT_l0" : Me.TXT_bw.Name = "TXT_bw" : Me.TXT_b1.Name = "TXT_b1" : Me.TXT_b2.Name = "TXT_b2"
        Me.LBL_Result.Location = New System.Drawing.Point(12, 130)
        Me.LBL_Result.Size = New System.Drawing.Size(306, 20)
        Me.LBL_Result.Name = "LBL_Result"
        Me.BTN_OK.Location = New System.Drawing.Point(162, 158)
        Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_OK.Text = "OK"
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_Cancel.Location = New System.Drawing.Point(243, 158)
        Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Cancel.Text = "Cancel"
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(332, 195)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TXT_l0, Me.TXT_bw, Me.TXT_b1, Me.TXT_b2, Me.LBL_Result, Me.BTN_OK, Me.BTN_Cancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Effective flange width"
        Me.Name = "FRM_Estimate_Beff"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
