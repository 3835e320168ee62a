<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Diagnostic
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Picture = New System.Windows.Forms.PictureBox()
        Me.StageBox = New System.Windows.Forms.ComboBox()
        Me.ViewBox = New System.Windows.Forms.ComboBox()
        Me.FitButton = New System.Windows.Forms.Button()
        CType(Me.Picture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Picture
        '
        Me.Picture.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Picture.BackColor = System.Drawing.Color.White
        Me.Picture.Location = New System.Drawing.Point(12, 41)
        Me.Picture.Name = "Picture"
        Me.Picture.Size = New System.Drawing.Size(760, 508)
        Me.Picture.TabIndex = 0
        Me.Picture.TabStop = False
        '
        'StageBox
        '
        Me.StageBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StageBox.Location = New System.Drawing.Point(12, 12)
        Me.StageBox.Name = "StageBox"
        Me.StageBox.Size = New System.Drawing.Size(150, 21)
        Me.StageBox.TabIndex = 1
        '
        'ViewBox
        '
        Me.ViewBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ViewBox.Items.AddRange(New Object() {"Mechanical", "Flow"})
        Me.ViewBox.Location = New System.Drawing.Point(172, 12)
        Me.ViewBox.Name = "ViewBox"
        Me.ViewBox.Size = New System.Drawing.Size(150, 21)
        Me.ViewBox.TabIndex = 2
        '
        'FitButton
        '
        Me.FitButton.Location = New System.Drawing.Point(332, 11)
        Me.FitButton.Name = "FitButton"
        Me.FitButton.Size = New System.Drawing.Size(75, 23)
        Me.FitButton.TabIndex = 3
        Me.FitButton.Text = "Fit"
        Me.FitButton.UseVisualStyleBackColor = True
        '
        'Diagnostic
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.FitButton)
        Me.Controls.Add(Me.ViewBox)
        Me.Controls.Add(Me.StageBox)
        Me.Controls.Add(Me.Picture)
        Me.Name = "Diagnostic"
        Me.Text = "Diagnostic"
        CType(Me.Picture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
    Friend WithEvents Picture As System.Windows.Forms.PictureBox
    Friend WithEvents StageBox As System.Windows.Forms.ComboBox
    Friend WithEvents ViewBox As System.Windows.Forms.ComboBox
    Friend WithEvents FitButton As System.Windows.Forms.Button
End Class
