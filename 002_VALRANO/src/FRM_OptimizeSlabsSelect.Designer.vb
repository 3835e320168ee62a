<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FRM_OptimizeSlabsSelect
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents LBL_Caption As System.Windows.Forms.Label
    Friend WithEvents LBL_List As System.Windows.Forms.Label
    Friend WithEvents LST_List As System.Windows.Forms.ListBox
    Friend WithEvents LBL_Caption2 As System.Windows.Forms.Label
    Friend WithEvents LBL_List2 As System.Windows.Forms.Label
    Friend WithEvents LST_List2 As System.Windows.Forms.ListBox
    Friend WithEvents BTN_OK As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button
    Friend WithEvents PNL_Top As System.Windows.Forms.Panel

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LBL_Caption = New System.Windows.Forms.Label()
        Me.LBL_List = New System.Windows.Forms.Label()
        Me.LST_List = New System.Windows.Forms.ListBox()
        Me.LBL_Caption2 = New System.Windows.Forms.Label()
        Me.LBL_List2 = New System.Windows.Forms.Label()
        Me.LST_List2 = New System.Windows.Forms.ListBox()
        Me.BTN_OK = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.PNL_Top = New System.Windows.Forms.Panel()
        Me.PNL_Top.SuspendLayout()
        Me.SuspendLayout()
        Me.LBL_Caption.Name = "LBL_Caption" : Me.LBL_Caption.Text = "" : Me.LBL_Caption.Location = New System.Drawing.Point(12, 9) : Me.LBL_Caption.Size = New System.Drawing.Size(560, 20)
        Me.LBL_List.Text = "Sections" : Me.LBL_List.Location = New System.Drawing.Point(12, 35) : Me.LBL_List.Size = New System.Drawing.Size(200, 20)
        Me.LST_List.Name = "LST_List" : Me.LST_List.Location = New System.Drawing.Point(220, 32) : Me.LST_List.Size = New System.Drawing.Size(352, 200)
        Me.LST_List.IntegralHeight = False
        Me.LBL_Caption2.Name = "LBL_Caption2" : Me.LBL_Caption2.Text = "" : Me.LBL_Caption2.Location = New System.Drawing.Point(12, 241) : Me.LBL_Caption2.Size = New System.Drawing.Size(560, 20)
        Me.LBL_List2.Text = "" : Me.LBL_List2.Location = New System.Drawing.Point(12, 267) : Me.LBL_List2.Size = New System.Drawing.Size(200, 20)
        Me.LST_List2.Name = "LST_List2" : Me.LST_List2.Location = New System.Drawing.Point(220, 264) : Me.LST_List2.Size = New System.Drawing.Size(352, 120)
        Me.LST_List2.IntegralHeight = False
        Me.PNL_Top.Dock = System.Windows.Forms.DockStyle.Top : Me.PNL_Top.Height = 390
        Me.PNL_Top.Controls.AddRange(New System.Windows.Forms.Control() {Me.LBL_Caption, Me.LBL_List, Me.LST_List, Me.LBL_Caption2, Me.LBL_List2, Me.LST_List2})
        Me.BTN_OK.Name = "BTN_OK" : Me.BTN_OK.Text = "OK" : Me.BTN_OK.Location = New System.Drawing.Point(416, 396) : Me.BTN_OK.Size = New System.Drawing.Size(75, 25)
        Me.BTN_OK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.BTN_Cancel.Name = "BTN_Cancel" : Me.BTN_Cancel.Text = "Cancel" : Me.BTN_Cancel.Location = New System.Drawing.Point(497, 396) : Me.BTN_Cancel.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Cancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.CancelButton = Me.BTN_Cancel
        Me.AcceptButton = Me.BTN_OK
        Me.ClientSize = New System.Drawing.Size(584, 432)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.BTN_OK, Me.BTN_Cancel, Me.PNL_Top})
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_OptimizeSlabsSelect"
        Me.Text = "Select section"
        Me.PNL_Top.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
