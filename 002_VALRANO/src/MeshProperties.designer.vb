<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MeshProperties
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
        Me.components = New System.ComponentModel.Container()
        Me.BTN_ok = New System.Windows.Forms.Button()
        Me.BTN_Cancel = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CHK_KoImposed = New System.Windows.Forms.CheckBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CBX_Solver = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.PAN_MESH_REF = New System.Windows.Forms.Panel()
        Me.TXT_DX = New System.Windows.Forms.TextBox()
        Me.LAB_L1 = New System.Windows.Forms.Label()
        Me.Label78 = New System.Windows.Forms.Label()
        Me.CHK_RefineSurfaces = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CBX_Coarse = New System.Windows.Forms.ComboBox()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.CBX_HS_MODEL = New System.Windows.Forms.ComboBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.PAN_MESH_REF.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'BTN_ok
        '
        Me.BTN_ok.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_ok.Location = New System.Drawing.Point(295, 19)
        Me.BTN_ok.Name = "BTN_ok"
        Me.BTN_ok.Size = New System.Drawing.Size(75, 23)
        Me.BTN_ok.TabIndex = 0
        Me.BTN_ok.Text = "Ok"
        Me.BTN_ok.UseVisualStyleBackColor = False
        '
        'BTN_Cancel
        '
        Me.BTN_Cancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BTN_Cancel.Location = New System.Drawing.Point(214, 19)
        Me.BTN_Cancel.Name = "BTN_Cancel"
        Me.BTN_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.BTN_Cancel.TabIndex = 1
        Me.BTN_Cancel.Text = "Cancel"
        Me.BTN_Cancel.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CHK_KoImposed)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.CBX_Solver)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(0, 125)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(386, 106)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Analysis preferences"
        '
        'CHK_KoImposed
        '
        Me.CHK_KoImposed.Location = New System.Drawing.Point(15, 44)
        Me.CHK_KoImposed.Name = "CHK_KoImposed"
        Me.CHK_KoImposed.Size = New System.Drawing.Size(348, 42)
        Me.CHK_KoImposed.TabIndex = 5
        Me.CHK_KoImposed.Text = "Calculate initial stress by imposing Ko conditions (gravity loading analysis othe" & _
    "rwise)"
        Me.CHK_KoImposed.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(12, 17)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(166, 21)
        Me.Label10.TabIndex = 4
        Me.Label10.Text = "Non Linear Solver:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CBX_Solver
        '
        Me.CBX_Solver.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CBX_Solver.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Solver.Items.AddRange(New Object() {"Newton with Linesearch", "Modified Newton", "Krylov Newton"})
        Me.CBX_Solver.Location = New System.Drawing.Point(184, 17)
        Me.CBX_Solver.Name = "CBX_Solver"
        Me.CBX_Solver.Size = New System.Drawing.Size(186, 21)
        Me.CBX_Solver.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.BTN_Cancel)
        Me.GroupBox2.Controls.Add(Me.BTN_ok)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox2.Location = New System.Drawing.Point(0, 295)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(386, 48)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.PAN_MESH_REF)
        Me.GroupBox3.Controls.Add(Me.CHK_RefineSurfaces)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.CBX_Coarse)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox3.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(386, 125)
        Me.GroupBox3.TabIndex = 4
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Mesh Preferences"
        '
        'PAN_MESH_REF
        '
        Me.PAN_MESH_REF.Controls.Add(Me.TXT_DX)
        Me.PAN_MESH_REF.Controls.Add(Me.LAB_L1)
        Me.PAN_MESH_REF.Controls.Add(Me.Label78)
        Me.PAN_MESH_REF.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_MESH_REF.Location = New System.Drawing.Point(3, 76)
        Me.PAN_MESH_REF.Name = "PAN_MESH_REF"
        Me.PAN_MESH_REF.Size = New System.Drawing.Size(380, 46)
        Me.PAN_MESH_REF.TabIndex = 6
        Me.PAN_MESH_REF.Visible = False
        '
        'TXT_DX
        '
        Me.TXT_DX.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TXT_DX.Location = New System.Drawing.Point(181, 3)
        Me.TXT_DX.Name = "TXT_DX"
        Me.TXT_DX.Size = New System.Drawing.Size(40, 20)
        Me.TXT_DX.TabIndex = 46
        Me.TXT_DX.Text = "0"
        '
        'LAB_L1
        '
        Me.LAB_L1.Location = New System.Drawing.Point(224, 4)
        Me.LAB_L1.Name = "LAB_L1"
        Me.LAB_L1.Size = New System.Drawing.Size(48, 16)
        Me.LAB_L1.TabIndex = 47
        Me.LAB_L1.Text = "degrees"
        Me.LAB_L1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label78
        '
        Me.Label78.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label78.Location = New System.Drawing.Point(12, 5)
        Me.Label78.Name = "Label78"
        Me.Label78.Size = New System.Drawing.Size(166, 16)
        Me.Label78.TabIndex = 48
        Me.Label78.Text = "Additional points at DX"
        Me.Label78.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHK_RefineSurfaces
        '
        Me.CHK_RefineSurfaces.AutoSize = True
        Me.CHK_RefineSurfaces.Location = New System.Drawing.Point(15, 51)
        Me.CHK_RefineSurfaces.Name = "CHK_RefineSurfaces"
        Me.CHK_RefineSurfaces.Size = New System.Drawing.Size(230, 17)
        Me.CHK_RefineSurfaces.TabIndex = 5
        Me.CHK_RefineSurfaces.Text = "Refine stage surfaces with additional points"
        Me.CHK_RefineSurfaces.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(62, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(116, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Level of Mesh:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CBX_Coarse
        '
        Me.CBX_Coarse.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CBX_Coarse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_Coarse.Items.AddRange(New Object() {"Very Coarse", "Coarse", "Medium", "Fine", "Very Fine"})
        Me.CBX_Coarse.Location = New System.Drawing.Point(184, 24)
        Me.CBX_Coarse.Name = "CBX_Coarse"
        Me.CBX_Coarse.Size = New System.Drawing.Size(186, 21)
        Me.CBX_Coarse.TabIndex = 0
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.CBX_HS_MODEL)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox4.Location = New System.Drawing.Point(0, 231)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(386, 64)
        Me.GroupBox4.TabIndex = 5
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Hardening Soil Model Solution"
        '
        'CBX_HS_MODEL
        '
        Me.CBX_HS_MODEL.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CBX_HS_MODEL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_HS_MODEL.Items.AddRange(New Object() {"Approximate solution (faster and easier convergence)", "Exact theoretical (slower-more difficult convergence)"})
        Me.CBX_HS_MODEL.Location = New System.Drawing.Point(18, 19)
        Me.CBX_HS_MODEL.Name = "CBX_HS_MODEL"
        Me.CBX_HS_MODEL.Size = New System.Drawing.Size(352, 21)
        Me.CBX_HS_MODEL.TabIndex = 0
        '
        'MeshProperties
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(386, 343)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MeshProperties"
        Me.ShowIcon = False
        Me.Text = "Edit FEM General Properties"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.PAN_MESH_REF.ResumeLayout(False)
        Me.PAN_MESH_REF.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BTN_ok As System.Windows.Forms.Button
    Friend WithEvents BTN_Cancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CBX_Solver As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CBX_Coarse As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_MESH_REF As System.Windows.Forms.Panel
    Friend WithEvents CHK_RefineSurfaces As System.Windows.Forms.CheckBox
    Friend WithEvents TXT_DX As System.Windows.Forms.TextBox
    Friend WithEvents LAB_L1 As System.Windows.Forms.Label
    Friend WithEvents Label78 As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents CBX_HS_MODEL As System.Windows.Forms.ComboBox
    Friend WithEvents CHK_KoImposed As CheckBox
End Class
