<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportForm))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BTN_Down = New System.Windows.Forms.Button()
        Me.BTN_Up = New System.Windows.Forms.Button()
        Me.BTN_DEL = New System.Windows.Forms.Button()
        Me.LST_PrintSections = New System.Windows.Forms.ListBox()
        Me.BTN_ADD = New System.Windows.Forms.Button()
        Me.LST_Sections = New System.Windows.Forms.ListBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.RB_PrintCriticalSlope = New System.Windows.Forms.RadioButton()
        Me.RB_PrintSlopeALL = New System.Windows.Forms.RadioButton()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CHKL_DR = New System.Windows.Forms.CheckedListBox()
        Me.TXT_R_Space = New System.Windows.Forms.TextBox()
        Me.CHK_Space = New System.Windows.Forms.CheckBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.CHK_PrintGraph = New System.Windows.Forms.CheckBox()
        Me.BTNdelete = New System.Windows.Forms.Button()
        Me.BTNNew = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TXT_Line2 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TXT_Line1 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LST_Graphs = New System.Windows.Forms.ListBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CHK_GraphResults = New System.Windows.Forms.CheckedListBox()
        Me.BTNcancel = New System.Windows.Forms.Button()
        Me.BTNok = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.BTN_DefaultReport = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(464, 424)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(456, 398)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "General"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.BTN_Down)
        Me.GroupBox1.Controls.Add(Me.BTN_Up)
        Me.GroupBox1.Controls.Add(Me.BTN_DEL)
        Me.GroupBox1.Controls.Add(Me.LST_PrintSections)
        Me.GroupBox1.Controls.Add(Me.BTN_ADD)
        Me.GroupBox1.Controls.Add(Me.LST_Sections)
        Me.GroupBox1.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(464, 400)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Report Sections"
        '
        'Label2
        '
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(240, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(144, 16)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Sections In Current Report"
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 16)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Available Report Sections"
        '
        'BTN_Down
        '
        Me.BTN_Down.BackgroundImage = CType(resources.GetObject("BTN_Down.BackgroundImage"), System.Drawing.Image)
        Me.BTN_Down.Location = New System.Drawing.Point(384, 136)
        Me.BTN_Down.Name = "BTN_Down"
        Me.BTN_Down.Size = New System.Drawing.Size(60, 40)
        Me.BTN_Down.TabIndex = 11
        '
        'BTN_Up
        '
        Me.BTN_Up.BackgroundImage = CType(resources.GetObject("BTN_Up.BackgroundImage"), System.Drawing.Image)
        Me.BTN_Up.Location = New System.Drawing.Point(384, 72)
        Me.BTN_Up.Name = "BTN_Up"
        Me.BTN_Up.Size = New System.Drawing.Size(60, 40)
        Me.BTN_Up.TabIndex = 10
        '
        'BTN_DEL
        '
        Me.BTN_DEL.BackgroundImage = CType(resources.GetObject("BTN_DEL.BackgroundImage"), System.Drawing.Image)
        Me.BTN_DEL.Location = New System.Drawing.Point(176, 136)
        Me.BTN_DEL.Name = "BTN_DEL"
        Me.BTN_DEL.Size = New System.Drawing.Size(60, 40)
        Me.BTN_DEL.TabIndex = 9
        '
        'LST_PrintSections
        '
        Me.LST_PrintSections.Location = New System.Drawing.Point(240, 32)
        Me.LST_PrintSections.Name = "LST_PrintSections"
        Me.LST_PrintSections.Size = New System.Drawing.Size(144, 368)
        Me.LST_PrintSections.TabIndex = 8
        '
        'BTN_ADD
        '
        Me.BTN_ADD.BackgroundImage = CType(resources.GetObject("BTN_ADD.BackgroundImage"), System.Drawing.Image)
        Me.BTN_ADD.Location = New System.Drawing.Point(176, 72)
        Me.BTN_ADD.Name = "BTN_ADD"
        Me.BTN_ADD.Size = New System.Drawing.Size(60, 40)
        Me.BTN_ADD.TabIndex = 7
        '
        'LST_Sections
        '
        Me.LST_Sections.Items.AddRange(New Object() {"Project Information", "Design codes", "Borings", "Soil layers", "Wall properties", "Struts", "Slabs", "Tiebacks", "Rakers", "Stage Sketch", "Stage Assumptions", "Stage detail results", "Stage graphs", "Support reactions", "Support stress checks", "Support Capacities", "Toe stability FS & Slope FS", "Water pressure shading", "Water head shading", "Slope stability assumptions", "Slope stability contours", "Slope stability slice results", "Footing Data (3D Loads)", "Basic Cost Data", "Cost Estimate Summary", "Cost Est. Vs Time Graph", "Cost Est. Vs. Stage", "Actual Expense Tables", "Construction Team Data ", "Construction Team Crews", "Quick Summary", "Statistical Soil Data", "Statistical Results All Stages"})
        Me.LST_Sections.Location = New System.Drawing.Point(8, 32)
        Me.LST_Sections.Name = "LST_Sections"
        Me.LST_Sections.Size = New System.Drawing.Size(160, 368)
        Me.LST_Sections.TabIndex = 6
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Controls.Add(Me.CHKL_DR)
        Me.TabPage2.Controls.Add(Me.TXT_R_Space)
        Me.TabPage2.Controls.Add(Me.CHK_Space)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(456, 398)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Detailed Results"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.RB_PrintCriticalSlope)
        Me.GroupBox2.Controls.Add(Me.RB_PrintSlopeALL)
        Me.GroupBox2.Location = New System.Drawing.Point(208, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(232, 128)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Slope Stability Slice Results"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(8, 64)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(216, 56)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "This section controls the printout of detailed results for each individual slice for the critical slope stability surface that has been determined at each stage."
        '
        'RB_PrintCriticalSlope
        '
        Me.RB_PrintCriticalSlope.Location = New System.Drawing.Point(8, 40)
        Me.RB_PrintCriticalSlope.Name = "RB_PrintCriticalSlope"
        Me.RB_PrintCriticalSlope.Size = New System.Drawing.Size(208, 24)
        Me.RB_PrintCriticalSlope.TabIndex = 1
        Me.RB_PrintCriticalSlope.Text = "Print for most critical stage only"
        '
        'RB_PrintSlopeALL
        '
        Me.RB_PrintSlopeALL.Location = New System.Drawing.Point(8, 16)
        Me.RB_PrintSlopeALL.Name = "RB_PrintSlopeALL"
        Me.RB_PrintSlopeALL.Size = New System.Drawing.Size(208, 24)
        Me.RB_PrintSlopeALL.TabIndex = 0
        Me.RB_PrintSlopeALL.Text = "Print for all stages"
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(8, 8)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(184, 16)
        Me.Label8.TabIndex = 6
        Me.Label8.Text = "Detailed Results for Wall Nodes"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'CHKL_DR
        '
        Me.CHKL_DR.Items.AddRange(New Object() {"Total Pressures", "Soil pressures", "Surcharge pressures", "Water pressures", "Bending moments", "Shear reactions", "Wall deflections", "Wall bending capacity", "Wall shear capacity"})
        Me.CHKL_DR.Location = New System.Drawing.Point(16, 56)
        Me.CHKL_DR.Name = "CHKL_DR"
        Me.CHKL_DR.Size = New System.Drawing.Size(136, 259)
        Me.CHKL_DR.TabIndex = 5
        '
        'TXT_R_Space
        '
        Me.TXT_R_Space.Location = New System.Drawing.Point(112, 32)
        Me.TXT_R_Space.Name = "TXT_R_Space"
        Me.TXT_R_Space.Size = New System.Drawing.Size(48, 20)
        Me.TXT_R_Space.TabIndex = 4
        Me.TXT_R_Space.Text = "2"
        '
        'CHK_Space
        '
        Me.CHK_Space.Checked = True
        Me.CHK_Space.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_Space.Location = New System.Drawing.Point(8, 32)
        Me.CHK_Space.Name = "CHK_Space"
        Me.CHK_Space.Size = New System.Drawing.Size(208, 16)
        Me.CHK_Space.TabIndex = 3
        Me.CHK_Space.Text = "Print results every                    points"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.CHK_PrintGraph)
        Me.TabPage3.Controls.Add(Me.BTNdelete)
        Me.TabPage3.Controls.Add(Me.BTNNew)
        Me.TabPage3.Controls.Add(Me.Label7)
        Me.TabPage3.Controls.Add(Me.Label6)
        Me.TabPage3.Controls.Add(Me.TXT_Line2)
        Me.TabPage3.Controls.Add(Me.Label5)
        Me.TabPage3.Controls.Add(Me.TXT_Line1)
        Me.TabPage3.Controls.Add(Me.Label4)
        Me.TabPage3.Controls.Add(Me.LST_Graphs)
        Me.TabPage3.Controls.Add(Me.Label3)
        Me.TabPage3.Controls.Add(Me.CHK_GraphResults)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(456, 398)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Graphs"
        '
        'CHK_PrintGraph
        '
        Me.CHK_PrintGraph.Location = New System.Drawing.Point(280, 88)
        Me.CHK_PrintGraph.Name = "CHK_PrintGraph"
        Me.CHK_PrintGraph.Size = New System.Drawing.Size(96, 16)
        Me.CHK_PrintGraph.TabIndex = 17
        Me.CHK_PrintGraph.Text = "Print Graph"
        '
        'BTNdelete
        '
        Me.BTNdelete.Location = New System.Drawing.Point(72, 272)
        Me.BTNdelete.Name = "BTNdelete"
        Me.BTNdelete.Size = New System.Drawing.Size(48, 24)
        Me.BTNdelete.TabIndex = 16
        Me.BTNdelete.Text = "Delete"
        '
        'BTNNew
        '
        Me.BTNNew.Location = New System.Drawing.Point(8, 272)
        Me.BTNNew.Name = "BTNNew"
        Me.BTNNew.Size = New System.Drawing.Size(48, 24)
        Me.BTNNew.TabIndex = 15
        Me.BTNNew.Text = "New"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(136, 48)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(40, 24)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Line 2"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(136, 24)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(40, 24)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Line 1"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TXT_Line2
        '
        Me.TXT_Line2.Location = New System.Drawing.Point(176, 48)
        Me.TXT_Line2.Name = "TXT_Line2"
        Me.TXT_Line2.Size = New System.Drawing.Size(272, 20)
        Me.TXT_Line2.TabIndex = 12
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(176, 8)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(168, 16)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Graph Title"
        '
        'TXT_Line1
        '
        Me.TXT_Line1.Location = New System.Drawing.Point(176, 24)
        Me.TXT_Line1.Name = "TXT_Line1"
        Me.TXT_Line1.Size = New System.Drawing.Size(272, 20)
        Me.TXT_Line1.TabIndex = 10
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(112, 16)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Graphs to be printed"
        '
        'LST_Graphs
        '
        Me.LST_Graphs.Location = New System.Drawing.Point(8, 24)
        Me.LST_Graphs.Name = "LST_Graphs"
        Me.LST_Graphs.Size = New System.Drawing.Size(112, 238)
        Me.LST_Graphs.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(136, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(128, 16)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Included graph results"
        '
        'CHK_GraphResults
        '
        Me.CHK_GraphResults.Items.AddRange(New Object() {"Total Pressures", "Soil pressures", "Surcharge pressures", "Water pressures", "Bending moments", "Shear reactions", "Wall deflections", "Seismic pressures"})
        Me.CHK_GraphResults.Location = New System.Drawing.Point(136, 88)
        Me.CHK_GraphResults.Name = "CHK_GraphResults"
        Me.CHK_GraphResults.Size = New System.Drawing.Size(136, 169)
        Me.CHK_GraphResults.TabIndex = 6
        '
        'BTNcancel
        '
        Me.BTNcancel.Location = New System.Drawing.Point(408, 432)
        Me.BTNcancel.Name = "BTNcancel"
        Me.BTNcancel.Size = New System.Drawing.Size(56, 24)
        Me.BTNcancel.TabIndex = 17
        Me.BTNcancel.Text = "Cancel"
        '
        'BTNok
        '
        Me.BTNok.Location = New System.Drawing.Point(344, 432)
        Me.BTNok.Name = "BTNok"
        Me.BTNok.Size = New System.Drawing.Size(56, 24)
        Me.BTNok.TabIndex = 16
        Me.BTNok.Text = "Close"
        '
        'Button5
        '
        Me.Button5.Image = CType(resources.GetObject("Button5.Image"), System.Drawing.Image)
        Me.Button5.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Button5.Location = New System.Drawing.Point(8, 424)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(112, 40)
        Me.Button5.TabIndex = 18
        Me.Button5.Text = "Print Report"
        Me.Button5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        Me.ErrorProvider1.DataMember = ""
        '
        'BTN_DefaultReport
        '
        Me.BTN_DefaultReport.Location = New System.Drawing.Point(160, 432)
        Me.BTN_DefaultReport.Name = "BTN_DefaultReport"
        Me.BTN_DefaultReport.Size = New System.Drawing.Size(72, 32)
        Me.BTN_DefaultReport.TabIndex = 19
        Me.BTN_DefaultReport.Text = "Default Report"
        '
        'ReportForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(466, 464)
        Me.Controls.Add(Me.BTN_DefaultReport)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.BTNcancel)
        Me.Controls.Add(Me.BTNok)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ReportForm"
        Me.Text = "Report and Print Options"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents BTNcancel As System.Windows.Forms.Button
    Friend WithEvents BTNok As System.Windows.Forms.Button
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents CHK_Space As System.Windows.Forms.CheckBox
    Friend WithEvents TXT_R_Space As System.Windows.Forms.TextBox
    Friend WithEvents CHKL_DR As System.Windows.Forms.CheckedListBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LST_PrintSections As System.Windows.Forms.ListBox
    Friend WithEvents LST_Sections As System.Windows.Forms.ListBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TXT_Line1 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TXT_Line2 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents CHK_GraphResults As System.Windows.Forms.CheckedListBox
    Friend WithEvents LST_Graphs As System.Windows.Forms.ListBox
    Friend WithEvents BTNdelete As System.Windows.Forms.Button
    Friend WithEvents BTNNew As System.Windows.Forms.Button
    Friend WithEvents CHK_PrintGraph As System.Windows.Forms.CheckBox
    Friend WithEvents BTN_Down As System.Windows.Forms.Button
    Friend WithEvents BTN_Up As System.Windows.Forms.Button
    Friend WithEvents BTN_DEL As System.Windows.Forms.Button
    Friend WithEvents BTN_ADD As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents BTN_DefaultReport As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents RB_PrintCriticalSlope As System.Windows.Forms.RadioButton
    Friend WithEvents RB_PrintSlopeALL As System.Windows.Forms.RadioButton
End Class
