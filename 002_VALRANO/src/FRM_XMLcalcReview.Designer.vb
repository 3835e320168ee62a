<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class FRM_XMLcalcReview
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents TXT_Report As System.Windows.Forms.TextBox
    Friend WithEvents BTN_Close As System.Windows.Forms.Button

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TXT_Report = New System.Windows.Forms.TextBox()
        Me.BTN_Close = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.TXT_Report.Name = "TXT_Report"
        Me.TXT_Report.Multiline = True
        Me.TXT_Report.ReadOnly = True
        Me.TXT_Report.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TXT_Report.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BTN_Close.Name = "BTN_Close"
        Me.BTN_Close.Text = "Close"
        Me.BTN_Close.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CancelButton = Me.BTN_Close
        Me.ClientSize = New System.Drawing.Size(640, 480)
        Me.Controls.Add(Me.TXT_Report)
        Me.Controls.Add(Me.BTN_Close)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FRM_XMLcalcReview"
        Me.Text = "Calculation report"
        Me.ResumeLayout(False)
    End Sub

End Class
