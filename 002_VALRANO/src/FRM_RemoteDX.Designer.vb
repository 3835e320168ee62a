<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_RemoteDX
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
        Me.Label5 = New System.Windows.Forms.Label
        Me.TXT_UserName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TXT_Pass = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.TXT_ActCode = New System.Windows.Forms.TextBox
        Me.BTNOk = New Elegant.Ui.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.CHK_Save = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(28, 42)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(93, 17)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "User name"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_UserName
        '
        Me.TXT_UserName.Location = New System.Drawing.Point(127, 41)
        Me.TXT_UserName.Name = "TXT_UserName"
        Me.TXT_UserName.Size = New System.Drawing.Size(336, 20)
        Me.TXT_UserName.TabIndex = 10
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(28, 68)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(93, 17)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Password"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Pass
        '
        Me.TXT_Pass.Location = New System.Drawing.Point(127, 67)
        Me.TXT_Pass.Name = "TXT_Pass"
        Me.TXT_Pass.Size = New System.Drawing.Size(336, 20)
        Me.TXT_Pass.TabIndex = 12
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(28, 94)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(93, 17)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Activation Code"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_ActCode
        '
        Me.TXT_ActCode.Location = New System.Drawing.Point(127, 93)
        Me.TXT_ActCode.Name = "TXT_ActCode"
        Me.TXT_ActCode.Size = New System.Drawing.Size(336, 20)
        Me.TXT_ActCode.TabIndex = 14
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTNOk.Id = "15173c4c-4bab-45a6-aa82-c9f99418dbc3"
        Me.BTNOk.Location = New System.Drawing.Point(0, 166)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(489, 29)
        Me.BTNOk.TabIndex = 44
        Me.BTNOk.Text = "OK"
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(489, 38)
        Me.Label3.TabIndex = 45
        Me.Label3.Text = "Use your credentials to connect to the license server. You must allow the program" & _
            " to have internet access otherwise the license cannot be obtained."
        '
        'CHK_Save
        '
        Me.CHK_Save.AutoSize = True
        Me.CHK_Save.Checked = True
        Me.CHK_Save.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_Save.Location = New System.Drawing.Point(127, 136)
        Me.CHK_Save.Name = "CHK_Save"
        Me.CHK_Save.Size = New System.Drawing.Size(186, 17)
        Me.CHK_Save.TabIndex = 46
        Me.CHK_Save.Text = "Save credentials on this computer"
        Me.CHK_Save.UseVisualStyleBackColor = True
        '
        'FRM_RemoteDX
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(222, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(489, 195)
        Me.Controls.Add(Me.CHK_Save)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.BTNOk)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TXT_ActCode)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TXT_Pass)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TXT_UserName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_RemoteDX"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Enter your credentials to access your license"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TXT_UserName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TXT_Pass As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TXT_ActCode As System.Windows.Forms.TextBox
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CHK_Save As System.Windows.Forms.CheckBox
End Class
