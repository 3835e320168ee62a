<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_ClearenceCalculations
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents TXT_Cnom As System.Windows.Forms.TextBox
    Friend WithEvents CBX_Stirrup As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_Main As System.Windows.Forms.ComboBox
    Friend WithEvents LBL_Result As System.Windows.Forms.Label
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TXT_Cnom = New System.Windows.Forms.TextBox()
        Me.CBX_Stirrup = New System.Windows.Forms.ComboBox()
        Me.CBX_Main = New System.Windows.Forms.ComboBox()
        Me.LBL_Result = New System.Windows.Forms.Label()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Dim Captions() As String = {"Nominal cover (to the stirrups)", "Stirrup bar", "Main bar"}
        Dim Boxes() As System.Windows.Forms.Control = {Me.TXT_Cnom, Me.CBX_Stirrup, Me.CBX_Main}
        For i As Integer = 0 To 2
            Me.Controls.Add(New System.Windows.Forms.Label With {.Text = Captions(i), .Location = New System.Drawing.Point(12, 15 + 28 * i), .Size = New System.Drawing.Size(200, 20)})
            Boxes(i).Location = New System.Drawing.Point(218, 12 + 28 * i)
            Boxes(i).Size = New System.Drawing.Size(100, 20)
        Next
        Me.CBX_Stirrup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Main.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TXT_Cnom.Name = "TXT_Cnom" : Me.CBX_Stirrup.Name = "CBX_Stirrup" : Me.CBX_Main.Name = "CBX_Main"
        Me.LBL_Result.Location = New System.Drawing.Point(12, 100)
        Me.LBL_Result.Size = New System.Drawing.Size(306, 20)
        Me.LBL_Result.Name = "LBL_Result"
        Me.BTN_OK.Location = New System.Drawing.Point(162, 128)
        Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_OK.Text = "OK"
        Me.BTN_OK.Name = "BTN_OK"
        Me.BTN_Cancel.Location = New System.Drawing.Point(243, 128)
        Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Cancel.Text = "Cancel"
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.AcceptButton = Me.BTN_OK
        Me.CancelButton = Me.BTN_Cancel
        Me.ClientSize = New System.Drawing.Size(332, 165)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TXT_Cnom, Me.CBX_Stirrup, Me.CBX_Main, Me.LBL_Result, Me.BTN_OK, Me.BTN_Cancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Cover to the main bars"
        Me.Name = "FRM_ClearenceCalculations"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
