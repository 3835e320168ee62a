<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_SpeechWhatCanIsay
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TXT_Words = New System.Windows.Forms.TextBox()
        Me.BTN_Close = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TXT_Words
        '
        Me.TXT_Words.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_Words.Location = New System.Drawing.Point(12, 12)
        Me.TXT_Words.Multiline = True
        Me.TXT_Words.Name = "TXT_Words"
        Me.TXT_Words.ReadOnly = True
        Me.TXT_Words.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TXT_Words.Size = New System.Drawing.Size(460, 380)
        Me.TXT_Words.TabIndex = 0
        Me.TXT_Words.WordWrap = False
        '
        'BTN_Close
        '
        Me.BTN_Close.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BTN_Close.Location = New System.Drawing.Point(397, 402)
        Me.BTN_Close.Name = "BTN_Close"
        Me.BTN_Close.Size = New System.Drawing.Size(75, 25)
        Me.BTN_Close.TabIndex = 1
        Me.BTN_Close.Text = "Close"
        Me.BTN_Close.UseVisualStyleBackColor = True
        '
        'FRM_SpeechWhatCanIsay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 439)
        Me.Controls.Add(Me.BTN_Close)
        Me.Controls.Add(Me.TXT_Words)
        Me.Name = "FRM_SpeechWhatCanIsay"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "What can I say"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TXT_Words As System.Windows.Forms.TextBox
    Friend WithEvents BTN_Close As System.Windows.Forms.Button
End Class
