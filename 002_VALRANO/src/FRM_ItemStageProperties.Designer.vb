<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_ItemStageProperties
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
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BTNOk = New Elegant.Ui.Button()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.BTNCancel = New Elegant.Ui.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LST = New System.Windows.Forms.ListBox()
        Me.BTN_ADD = New Elegant.Ui.Button()
        Me.BTN_DELETE = New Elegant.Ui.Button()
        Me.GRB = New System.Windows.Forms.GroupBox()
        Me.PAN_Permeability = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.LAB_Kx = New System.Windows.Forms.Label()
        Me.TXT_Permeability = New System.Windows.Forms.TextBox()
        Me.CHK_Permeability = New System.Windows.Forms.CheckBox()
        Me.PAN_TIME = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TXT_time = New System.Windows.Forms.TextBox()
        Me.CHK_HasConsolidationTime = New System.Windows.Forms.CheckBox()
        Me.PAN_PARTIAL_ACT = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TXT_PercentActive = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CBX_StageActivation = New System.Windows.Forms.ComboBox()
        Me.PAN_VOL_LOSS = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TXT_VolLoss = New System.Windows.Forms.TextBox()
        Me.CHK_UseSoilLoss = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CBX_Stage = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.CBX_DrainageMode = New System.Windows.Forms.ComboBox()
        Me.PAN_DRAWDOWNP = New System.Windows.Forms.Panel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TXT_DrawDownPercent = New System.Windows.Forms.TextBox()
        Me.Panel3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GRB.SuspendLayout()
        Me.PAN_Permeability.SuspendLayout()
        Me.PAN_TIME.SuspendLayout()
        Me.PAN_PARTIAL_ACT.SuspendLayout()
        Me.PAN_VOL_LOSS.SuspendLayout()
        Me.PAN_DRAWDOWNP.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.BTNOk)
        Me.Panel3.Controls.Add(Me.Panel8)
        Me.Panel3.Controls.Add(Me.BTNCancel)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 416)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(568, 34)
        Me.Panel3.TabIndex = 85
        '
        'BTNOk
        '
        Me.BTNOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNOk.Id = "0e636534-80ac-4861-9eb4-8945241f9260"
        Me.BTNOk.Location = New System.Drawing.Point(399, 0)
        Me.BTNOk.Name = "BTNOk"
        Me.BTNOk.Size = New System.Drawing.Size(75, 34)
        Me.BTNOk.TabIndex = 68
        Me.BTNOk.Text = "OK"
        '
        'Panel8
        '
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel8.Location = New System.Drawing.Point(474, 0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(19, 34)
        Me.Panel8.TabIndex = 71
        '
        'BTNCancel
        '
        Me.BTNCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTNCancel.Id = "b5ee9a58-6f2f-40ee-a48f-6638f09de196"
        Me.BTNCancel.Location = New System.Drawing.Point(493, 0)
        Me.BTNCancel.Name = "BTNCancel"
        Me.BTNCancel.Size = New System.Drawing.Size(75, 34)
        Me.BTNCancel.TabIndex = 69
        Me.BTNCancel.Text = "Cancel"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LST)
        Me.GroupBox1.Controls.Add(Me.BTN_ADD)
        Me.GroupBox1.Controls.Add(Me.BTN_DELETE)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(160, 416)
        Me.GroupBox1.TabIndex = 86
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Stages"
        '
        'LST
        '
        Me.LST.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LST.FormattingEnabled = True
        Me.LST.Location = New System.Drawing.Point(3, 16)
        Me.LST.Name = "LST"
        Me.LST.Size = New System.Drawing.Size(154, 329)
        Me.LST.TabIndex = 71
        '
        'BTN_ADD
        '
        Me.BTN_ADD.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_ADD.Id = "36318cb2-5fed-41bd-b78f-3aa0c17b4d96"
        Me.BTN_ADD.Location = New System.Drawing.Point(3, 345)
        Me.BTN_ADD.Name = "BTN_ADD"
        Me.BTN_ADD.Size = New System.Drawing.Size(154, 34)
        Me.BTN_ADD.TabIndex = 70
        Me.BTN_ADD.Text = "Add"
        '
        'BTN_DELETE
        '
        Me.BTN_DELETE.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BTN_DELETE.Id = "776a3507-495e-4ad2-9043-70c65ed6b179"
        Me.BTN_DELETE.Location = New System.Drawing.Point(3, 379)
        Me.BTN_DELETE.Name = "BTN_DELETE"
        Me.BTN_DELETE.Size = New System.Drawing.Size(154, 34)
        Me.BTN_DELETE.TabIndex = 69
        Me.BTN_DELETE.Text = "Delete"
        '
        'GRB
        '
        Me.GRB.Controls.Add(Me.PAN_DRAWDOWNP)
        Me.GRB.Controls.Add(Me.Label9)
        Me.GRB.Controls.Add(Me.CBX_DrainageMode)
        Me.GRB.Controls.Add(Me.PAN_Permeability)
        Me.GRB.Controls.Add(Me.CHK_Permeability)
        Me.GRB.Controls.Add(Me.PAN_TIME)
        Me.GRB.Controls.Add(Me.CHK_HasConsolidationTime)
        Me.GRB.Controls.Add(Me.PAN_PARTIAL_ACT)
        Me.GRB.Controls.Add(Me.Label3)
        Me.GRB.Controls.Add(Me.CBX_StageActivation)
        Me.GRB.Controls.Add(Me.PAN_VOL_LOSS)
        Me.GRB.Controls.Add(Me.CHK_UseSoilLoss)
        Me.GRB.Controls.Add(Me.Label8)
        Me.GRB.Controls.Add(Me.CBX_Stage)
        Me.GRB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GRB.Enabled = False
        Me.GRB.Location = New System.Drawing.Point(160, 0)
        Me.GRB.Name = "GRB"
        Me.GRB.Size = New System.Drawing.Size(408, 416)
        Me.GRB.TabIndex = 87
        Me.GRB.TabStop = False
        Me.GRB.Text = "Stage Properties"
        '
        'PAN_Permeability
        '
        Me.PAN_Permeability.Controls.Add(Me.Label7)
        Me.PAN_Permeability.Controls.Add(Me.LAB_Kx)
        Me.PAN_Permeability.Controls.Add(Me.TXT_Permeability)
        Me.PAN_Permeability.Location = New System.Drawing.Point(26, 273)
        Me.PAN_Permeability.Name = "PAN_Permeability"
        Me.PAN_Permeability.Size = New System.Drawing.Size(345, 34)
        Me.PAN_Permeability.TabIndex = 83
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(3, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(107, 30)
        Me.Label7.TabIndex = 78
        Me.Label7.Text = "Permeability"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LAB_Kx
        '
        Me.LAB_Kx.AutoSize = True
        Me.LAB_Kx.Location = New System.Drawing.Point(210, 9)
        Me.LAB_Kx.Name = "LAB_Kx"
        Me.LAB_Kx.Size = New System.Drawing.Size(37, 13)
        Me.LAB_Kx.TabIndex = 77
        Me.LAB_Kx.Text = "m/sec"
        '
        'TXT_Permeability
        '
        Me.TXT_Permeability.Location = New System.Drawing.Point(112, 6)
        Me.TXT_Permeability.Name = "TXT_Permeability"
        Me.TXT_Permeability.Size = New System.Drawing.Size(94, 20)
        Me.TXT_Permeability.TabIndex = 76
        '
        'CHK_Permeability
        '
        Me.CHK_Permeability.AutoSize = True
        Me.CHK_Permeability.Location = New System.Drawing.Point(138, 253)
        Me.CHK_Permeability.Name = "CHK_Permeability"
        Me.CHK_Permeability.Size = New System.Drawing.Size(119, 17)
        Me.CHK_Permeability.TabIndex = 82
        Me.CHK_Permeability.Text = "Specify permeability"
        Me.CHK_Permeability.UseVisualStyleBackColor = True
        '
        'PAN_TIME
        '
        Me.PAN_TIME.Controls.Add(Me.Label6)
        Me.PAN_TIME.Controls.Add(Me.Label5)
        Me.PAN_TIME.Controls.Add(Me.TXT_time)
        Me.PAN_TIME.Location = New System.Drawing.Point(26, 210)
        Me.PAN_TIME.Name = "PAN_TIME"
        Me.PAN_TIME.Size = New System.Drawing.Size(345, 37)
        Me.PAN_TIME.TabIndex = 81
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(3, 6)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(107, 30)
        Me.Label6.TabIndex = 78
        Me.Label6.Text = "Total consolidation time"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(210, 15)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(31, 13)
        Me.Label5.TabIndex = 77
        Me.Label5.Text = "Days"
        '
        'TXT_time
        '
        Me.TXT_time.Location = New System.Drawing.Point(112, 12)
        Me.TXT_time.Name = "TXT_time"
        Me.TXT_time.Size = New System.Drawing.Size(94, 20)
        Me.TXT_time.TabIndex = 76
        '
        'CHK_HasConsolidationTime
        '
        Me.CHK_HasConsolidationTime.AutoSize = True
        Me.CHK_HasConsolidationTime.Location = New System.Drawing.Point(138, 187)
        Me.CHK_HasConsolidationTime.Name = "CHK_HasConsolidationTime"
        Me.CHK_HasConsolidationTime.Size = New System.Drawing.Size(171, 17)
        Me.CHK_HasConsolidationTime.TabIndex = 80
        Me.CHK_HasConsolidationTime.Text = "Specify total consolidation time"
        Me.CHK_HasConsolidationTime.UseVisualStyleBackColor = True
        '
        'PAN_PARTIAL_ACT
        '
        Me.PAN_PARTIAL_ACT.Controls.Add(Me.Label4)
        Me.PAN_PARTIAL_ACT.Controls.Add(Me.TXT_PercentActive)
        Me.PAN_PARTIAL_ACT.Location = New System.Drawing.Point(26, 143)
        Me.PAN_PARTIAL_ACT.Name = "PAN_PARTIAL_ACT"
        Me.PAN_PARTIAL_ACT.Size = New System.Drawing.Size(345, 34)
        Me.PAN_PARTIAL_ACT.TabIndex = 79
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(210, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(15, 13)
        Me.Label4.TabIndex = 77
        Me.Label4.Text = "%"
        '
        'TXT_PercentActive
        '
        Me.TXT_PercentActive.Location = New System.Drawing.Point(112, 4)
        Me.TXT_PercentActive.Name = "TXT_PercentActive"
        Me.TXT_PercentActive.Size = New System.Drawing.Size(94, 20)
        Me.TXT_PercentActive.TabIndex = 76
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(0, 110)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(135, 34)
        Me.Label3.TabIndex = 78
        Me.Label3.Text = "From this stage set activation"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_StageActivation
        '
        Me.CBX_StageActivation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_StageActivation.FormattingEnabled = True
        Me.CBX_StageActivation.Items.AddRange(New Object() {"Not defined, use default", "Item is inactive from this stage and on", "Item is active from this stage and on", "Item is partially activated from this stage (%)"})
        Me.CBX_StageActivation.Location = New System.Drawing.Point(138, 118)
        Me.CBX_StageActivation.Name = "CBX_StageActivation"
        Me.CBX_StageActivation.Size = New System.Drawing.Size(233, 21)
        Me.CBX_StageActivation.TabIndex = 77
        '
        'PAN_VOL_LOSS
        '
        Me.PAN_VOL_LOSS.Controls.Add(Me.Label2)
        Me.PAN_VOL_LOSS.Controls.Add(Me.Label1)
        Me.PAN_VOL_LOSS.Controls.Add(Me.TXT_VolLoss)
        Me.PAN_VOL_LOSS.Location = New System.Drawing.Point(26, 64)
        Me.PAN_VOL_LOSS.Name = "PAN_VOL_LOSS"
        Me.PAN_VOL_LOSS.Size = New System.Drawing.Size(345, 42)
        Me.PAN_VOL_LOSS.TabIndex = 76
        Me.PAN_VOL_LOSS.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(210, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(15, 13)
        Me.Label2.TabIndex = 75
        Me.Label2.Text = "%"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(31, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 16)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "Volume loss"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_VolLoss
        '
        Me.TXT_VolLoss.Location = New System.Drawing.Point(112, 5)
        Me.TXT_VolLoss.Name = "TXT_VolLoss"
        Me.TXT_VolLoss.Size = New System.Drawing.Size(94, 20)
        Me.TXT_VolLoss.TabIndex = 73
        '
        'CHK_UseSoilLoss
        '
        Me.CHK_UseSoilLoss.AutoSize = True
        Me.CHK_UseSoilLoss.Location = New System.Drawing.Point(138, 46)
        Me.CHK_UseSoilLoss.Name = "CHK_UseSoilLoss"
        Me.CHK_UseSoilLoss.Size = New System.Drawing.Size(151, 17)
        Me.CHK_UseSoilLoss.TabIndex = 72
        Me.CHK_UseSoilLoss.Text = "Specify volumetric soil loss"
        Me.CHK_UseSoilLoss.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(56, 22)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(79, 16)
        Me.Label8.TabIndex = 71
        Me.Label8.Text = "Stage Number"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_Stage
        '
        Me.CBX_Stage.FormattingEnabled = True
        Me.CBX_Stage.Location = New System.Drawing.Point(138, 19)
        Me.CBX_Stage.Name = "CBX_Stage"
        Me.CBX_Stage.Size = New System.Drawing.Size(164, 21)
        Me.CBX_Stage.TabIndex = 0
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(0, 316)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(135, 34)
        Me.Label9.TabIndex = 85
        Me.Label9.Text = "From this stage set drainage mode"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_DrainageMode
        '
        Me.CBX_DrainageMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_DrainageMode.FormattingEnabled = True
        Me.CBX_DrainageMode.Items.AddRange(New Object() {"Not defined, use default", "Tunnel is fully drained", "Tunnel is fully sealed"})
        Me.CBX_DrainageMode.Location = New System.Drawing.Point(138, 324)
        Me.CBX_DrainageMode.Name = "CBX_DrainageMode"
        Me.CBX_DrainageMode.Size = New System.Drawing.Size(233, 21)
        Me.CBX_DrainageMode.TabIndex = 84
        '
        'PAN_DRAWDOWNP
        '
        Me.PAN_DRAWDOWNP.Controls.Add(Me.Label10)
        Me.PAN_DRAWDOWNP.Controls.Add(Me.Label11)
        Me.PAN_DRAWDOWNP.Controls.Add(Me.TXT_DrawDownPercent)
        Me.PAN_DRAWDOWNP.Location = New System.Drawing.Point(26, 351)
        Me.PAN_DRAWDOWNP.Name = "PAN_DRAWDOWNP"
        Me.PAN_DRAWDOWNP.Size = New System.Drawing.Size(345, 42)
        Me.PAN_DRAWDOWNP.TabIndex = 86
        Me.PAN_DRAWDOWNP.Visible = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(210, 9)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(15, 13)
        Me.Label10.TabIndex = 75
        Me.Label10.Text = "%"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(31, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(79, 36)
        Me.Label11.TabIndex = 74
        Me.Label11.Text = "Drawdown Percentage"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_DrawDownPercent
        '
        Me.TXT_DrawDownPercent.Location = New System.Drawing.Point(112, 5)
        Me.TXT_DrawDownPercent.Name = "TXT_DrawDownPercent"
        Me.TXT_DrawDownPercent.Size = New System.Drawing.Size(94, 20)
        Me.TXT_DrawDownPercent.TabIndex = 73
        '
        'FRM_ItemStageProperties
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(568, 450)
        Me.Controls.Add(Me.GRB)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_ItemStageProperties"
        Me.ShowIcon = False
        Me.Text = "Stage Properties"
        Me.Panel3.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GRB.ResumeLayout(False)
        Me.GRB.PerformLayout()
        Me.PAN_Permeability.ResumeLayout(False)
        Me.PAN_Permeability.PerformLayout()
        Me.PAN_TIME.ResumeLayout(False)
        Me.PAN_TIME.PerformLayout()
        Me.PAN_PARTIAL_ACT.ResumeLayout(False)
        Me.PAN_PARTIAL_ACT.PerformLayout()
        Me.PAN_VOL_LOSS.ResumeLayout(False)
        Me.PAN_VOL_LOSS.PerformLayout()
        Me.PAN_DRAWDOWNP.ResumeLayout(False)
        Me.PAN_DRAWDOWNP.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Private WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Private WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LST As System.Windows.Forms.ListBox
    Private WithEvents BTN_ADD As Elegant.Ui.Button
    Private WithEvents BTN_DELETE As Elegant.Ui.Button
    Friend WithEvents GRB As System.Windows.Forms.GroupBox
    Friend WithEvents CBX_Stage As System.Windows.Forms.ComboBox
    Friend WithEvents CHK_UseSoilLoss As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents PAN_VOL_LOSS As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TXT_VolLoss As System.Windows.Forms.TextBox
    Friend WithEvents PAN_PARTIAL_ACT As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TXT_PercentActive As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CBX_StageActivation As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_TIME As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TXT_time As System.Windows.Forms.TextBox
    Friend WithEvents CHK_HasConsolidationTime As System.Windows.Forms.CheckBox
    Friend WithEvents PAN_Permeability As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents LAB_Kx As System.Windows.Forms.Label
    Friend WithEvents TXT_Permeability As System.Windows.Forms.TextBox
    Friend WithEvents CHK_Permeability As System.Windows.Forms.CheckBox
    Friend WithEvents PAN_DRAWDOWNP As System.Windows.Forms.Panel
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TXT_DrawDownPercent As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents CBX_DrainageMode As ComboBox
End Class
