Partial Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_DrawPlanNew))
        Me.RightMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.R_ACT = New System.Windows.Forms.ToolStripMenuItem()
        Me.R_DEACT = New System.Windows.Forms.ToolStripMenuItem()
        Me.R_EDIT = New System.Windows.Forms.ToolStripMenuItem()
        Me.CTNM_Right = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CTNM_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.TLR_Print = New System.Windows.Forms.ToolStripMenuItem()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.TBC_Stages = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.STB = New System.Windows.Forms.StatusBar()
        Me.Stage = New System.Windows.Forms.StatusBarPanel()
        Me.X = New System.Windows.Forms.StatusBarPanel()
        Me.Y = New System.Windows.Forms.StatusBarPanel()
        Me.Command = New System.Windows.Forms.StatusBarPanel()
        Me.MouseIsOver = New System.Windows.Forms.StatusBarPanel()
        Me.UNITS = New System.Windows.Forms.StatusBarPanel()
        Me.Scale = New System.Windows.Forms.StatusBarPanel()
        Me.MTXT_Command = New System.Windows.Forms.MaskedTextBox()
        Me.SupportMenu = New System.Windows.Forms.ContextMenu()
        Me.ActivateSupport = New System.Windows.Forms.MenuItem()
        Me.DeactivateSupport = New System.Windows.Forms.MenuItem()
        Me.MNU_ActPrevious = New System.Windows.Forms.MenuItem()
        Me.MNU_DeactPreviousStage = New System.Windows.Forms.MenuItem()
        Me.EditSupport = New System.Windows.Forms.MenuItem()
        Me.PrestressSupport = New System.Windows.Forms.MenuItem()
        Me.Menu6 = New System.Windows.Forms.MenuItem()
        Me.ActivateFromStage = New System.Windows.Forms.MenuItem()
        Me.DeactivateFromStage = New System.Windows.Forms.MenuItem()
        Me.Menu7 = New System.Windows.Forms.MenuItem()
        Me.ActivateBeforeStage = New System.Windows.Forms.MenuItem()
        Me.DeactivateBeforeStage = New System.Windows.Forms.MenuItem()
        Me.Menu8 = New System.Windows.Forms.MenuItem()
        Me.ActivateAllStages = New System.Windows.Forms.MenuItem()
        Me.DeactivateAllStages = New System.Windows.Forms.MenuItem()
        Me.ShowXMLcalcs = New System.Windows.Forms.MenuItem()
        Me.MNU_ReplicateSupportLevel = New System.Windows.Forms.MenuItem()
        Me.MNU_OptStrutsFromExist = New System.Windows.Forms.MenuItem()
        Me.GMP = New GMap.NET.WindowsForms.GMapControl()
        Me.CNTM_Sections = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ViewSectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteSectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CoordinatesSelectionBox = New Elegant.Ui.ListBox()
        Me.PointSelection = New Elegant.Ui.ListBox()
        Me.CNTM_SubwayAlignment = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CNTM_SUB_ELEV_PROFILE = New System.Windows.Forms.ToolStripMenuItem()
        Me.CNTM_SUB_Genarate3D = New System.Windows.Forms.ToolStripMenuItem()
        Me.GenerateExcavationForSelectedStationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RightMenu.SuspendLayout()
        Me.CTNM_Right.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TBC_Stages.SuspendLayout()
        CType(Me.Stage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.X, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Y, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Command, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MouseIsOver, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UNITS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Scale, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CNTM_Sections.SuspendLayout()
        CType(Me.CoordinatesSelectionBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PointSelection, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CNTM_SubwayAlignment.SuspendLayout()
        Me.SuspendLayout()
        '
        'RightMenu
        '
        Me.RightMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.R_ACT, Me.R_DEACT, Me.R_EDIT})
        Me.RightMenu.Name = "BuildingMenu"
        Me.RightMenu.Size = New System.Drawing.Size(130, 70)
        '
        'R_ACT
        '
        Me.R_ACT.Name = "R_ACT"
        Me.R_ACT.Size = New System.Drawing.Size(129, SEL_ITEM_INCLINOGRAPH)
        Me.R_ACT.Text = "Activate"
        '
        'R_DEACT
        '
        Me.R_DEACT.Name = "R_DEACT"
        Me.R_DEACT.Size = New System.Drawing.Size(129, SEL_ITEM_INCLINOGRAPH)
        Me.R_DEACT.Text = "Deactivate"
        '
        'R_EDIT
        '
        Me.R_EDIT.Name = "R_EDIT"
        Me.R_EDIT.Size = New System.Drawing.Size(129, SEL_ITEM_INCLINOGRAPH)
        Me.R_EDIT.Text = "Edit"
        '
        'CTNM_Right
        '
        Me.CTNM_Right.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CTNM_Copy, Me.TLR_Print})
        Me.CTNM_Right.Name = "CTNM_Right"
        Me.CTNM_Right.Size = New System.Drawing.Size(139, 48)
        '
        'CTNM_Copy
        '
        Me.CTNM_Copy.Name = "CTNM_Copy"
        Me.CTNM_Copy.Size = New System.Drawing.Size(138, SEL_ITEM_INCLINOGRAPH)
        Me.CTNM_Copy.Text = "Copy Image"
        '
        'TLR_Print
        '
        Me.TLR_Print.Name = "TLR_Print"
        Me.TLR_Print.Size = New System.Drawing.Size(138, SEL_ITEM_INCLINOGRAPH)
        Me.TLR_Print.Text = "Print"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(258, 113)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(SEL_ITEM_SUBWAYLINE, SEL_ITEM_INCLINOGRAPH)
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'TBC_Stages
        '
        Me.TBC_Stages.Controls.Add(Me.TabPage1)
        Me.TBC_Stages.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TBC_Stages.HotTrack = True
        Me.TBC_Stages.Location = New System.Drawing.Point(0, 404)
        Me.TBC_Stages.Name = "TBC_Stages"
        Me.TBC_Stages.SelectedIndex = 0
        Me.TBC_Stages.Size = New System.Drawing.Size(638, SEL_ITEM_SENSORGRAPH)
        Me.TBC_Stages.TabIndex = SEL_ITEM_SENSORGRAPH
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, SEL_ITEM_INCLINOGRAPH)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(630, 0)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Stage 0"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'STB
        '
        Me.STB.Location = New System.Drawing.Point(0, 425)
        Me.STB.Name = "STB"
        Me.STB.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.Stage, Me.X, Me.Y, Me.Command, Me.MouseIsOver, Me.UNITS, Me.Scale})
        Me.STB.ShowPanels = True
        Me.STB.Size = New System.Drawing.Size(638, SEL_ITEM_TOPOGRAPH)
        Me.STB.SizingGrip = False
        Me.STB.TabIndex = SEL_ITEM_INCLINOGRAPH
        '
        'Stage
        '
        Me.Stage.Name = "Stage"
        Me.Stage.Width = 70
        '
        'X
        '
        Me.X.Name = "X"
        Me.X.Text = "X"
        Me.X.Width = 60
        '
        'Y
        '
        Me.Y.Name = "Y"
        Me.Y.Text = "Y"
        Me.Y.Width = 60
        '
        'Command
        '
        Me.Command.Name = "Command"
        Me.Command.Width = 330
        '
        'MouseIsOver
        '
        Me.MouseIsOver.Name = "MouseIsOver"
        Me.MouseIsOver.Width = 300
        '
        'UNITS
        '
        Me.UNITS.MinWidth = 30
        Me.UNITS.Name = "UNITS"
        Me.UNITS.Width = 80
        '
        'Scale
        '
        Me.Scale.MinWidth = SEL_ITEM_TOPOGRAPH
        Me.Scale.Name = "Scale"
        Me.Scale.Text = "SCL: "
        Me.Scale.Width = 60
        '
        'MTXT_Command
        '
        Me.MTXT_Command.BackColor = System.Drawing.Color.White
        Me.MTXT_Command.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MTXT_Command.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.MTXT_Command.Location = New System.Drawing.Point(0, 445)
        Me.MTXT_Command.Margin = New System.Windows.Forms.Padding(0)
        Me.MTXT_Command.Name = "MTXT_Command"
        Me.MTXT_Command.Size = New System.Drawing.Size(638, SEL_ITEM_TOPOGRAPH)
        Me.MTXT_Command.TabIndex = SEL_ITEM_SUBWAYLINE
        '
        'SupportMenu
        '
        Me.SupportMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ActivateSupport, Me.DeactivateSupport, Me.MNU_ActPrevious, Me.MNU_DeactPreviousStage, Me.EditSupport, Me.PrestressSupport, Me.Menu6, Me.Menu7, Me.Menu8, Me.ShowXMLcalcs, Me.MNU_ReplicateSupportLevel, Me.MNU_OptStrutsFromExist})
        '
        'ActivateSupport
        '
        Me.ActivateSupport.Index = 0
        Me.ActivateSupport.Text = "Activate"
        '
        'DeactivateSupport
        '
        Me.DeactivateSupport.Index = 1
        Me.DeactivateSupport.Text = "Deactivate"
        '
        'MNU_ActPrevious
        '
        Me.MNU_ActPrevious.Index = 2
        Me.MNU_ActPrevious.Text = "Activate on previous stage"
        '
        'MNU_DeactPreviousStage
        '
        Me.MNU_DeactPreviousStage.Index = 3
        Me.MNU_DeactPreviousStage.Text = "Deactivate on previous stage"
        '
        'EditSupport
        '
        Me.EditSupport.Index = 4
        Me.EditSupport.Text = "Edit Options"
        '
        'PrestressSupport
        '
        Me.PrestressSupport.Index = 5
        Me.PrestressSupport.Text = "Prestress"
        '
        'Menu6
        '
        Me.Menu6.Index = 6
        Me.Menu6.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ActivateFromStage, Me.DeactivateFromStage})
        Me.Menu6.Text = "from this Stage"
        '
        'ActivateFromStage
        '
        Me.ActivateFromStage.Index = 0
        Me.ActivateFromStage.Text = "Activate "
        '
        'DeactivateFromStage
        '
        Me.DeactivateFromStage.Index = 1
        Me.DeactivateFromStage.Text = "Deactivate"
        '
        'Menu7
        '
        Me.Menu7.Index = 7
        Me.Menu7.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ActivateBeforeStage, Me.DeactivateBeforeStage})
        Me.Menu7.Text = "this Stage and Before"
        '
        'ActivateBeforeStage
        '
        Me.ActivateBeforeStage.Index = 0
        Me.ActivateBeforeStage.Text = "Activate"
        '
        'DeactivateBeforeStage
        '
        Me.DeactivateBeforeStage.Index = 1
        Me.DeactivateBeforeStage.Text = "Deactivate"
        '
        'Menu8
        '
        Me.Menu8.Index = 8
        Me.Menu8.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ActivateAllStages, Me.DeactivateAllStages})
        Me.Menu8.Text = "All Stages"
        '
        'ActivateAllStages
        '
        Me.ActivateAllStages.Index = 0
        Me.ActivateAllStages.Text = "Activate"
        '
        'DeactivateAllStages
        '
        Me.DeactivateAllStages.Index = 1
        Me.DeactivateAllStages.Text = "Deactivate"
        '
        'ShowXMLcalcs
        '
        Me.ShowXMLcalcs.Index = 9
        Me.ShowXMLcalcs.Text = "Show calculations"
        '
        'MNU_ReplicateSupportLevel
        '
        Me.MNU_ReplicateSupportLevel.Index = 10
        Me.MNU_ReplicateSupportLevel.Text = "Replicate level"
        '
        'MNU_OptStrutsFromExist
        '
        Me.MNU_OptStrutsFromExist.Index = 11
        Me.MNU_OptStrutsFromExist.Text = "Optimize from existing sections"
        '
        'GMP
        '
        Me.GMP.Bearing = CType(0, Single)
        Me.GMP.CanDragMap = True
        Me.GMP.EmptyTileColor = System.Drawing.Color.Navy
        Me.GMP.GrayScaleMode = False
        Me.GMP.HelperLineOption = GMap.NET.WindowsForms.HelperLineOptions.DontShow
        Me.GMP.Location = New System.Drawing.Point(211, 270)
        Me.GMP.MarkersEnabled = True
        Me.GMP.MaxZoom = 2
        Me.GMP.MinZoom = 2
        Me.GMP.MouseWheelZoomEnabled = True
        Me.GMP.MouseWheelZoomType = GMap.NET.MouseWheelZoomType.MousePositionAndCenter
        Me.GMP.Name = "GMP"
        Me.GMP.NegativeMode = False
        Me.GMP.PolygonsEnabled = True
        Me.GMP.RetryLoadTile = 0
        Me.GMP.RoutesEnabled = True
        Me.GMP.ScaleMode = GMap.NET.WindowsForms.ScaleModes.[Integer]
        Me.GMP.SelectedAreaFillColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(65, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.GMP.ShowTileGridLines = False
        Me.GMP.Size = New System.Drawing.Size(215, 87)
        Me.GMP.TabIndex = SEL_ITEM_SUBWAYSTATION
        Me.GMP.Visible = False
        Me.GMP.Zoom = 0R
        '
        'CNTM_Sections
        '
        Me.CNTM_Sections.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewSectionToolStripMenuItem, Me.DeleteSectionToolStripMenuItem})
        Me.CNTM_Sections.Name = "CNTM_Sections"
        Me.CNTM_Sections.Size = New System.Drawing.Size(181, 48)
        '
        'ViewSectionToolStripMenuItem
        '
        Me.ViewSectionToolStripMenuItem.Name = "ViewSectionToolStripMenuItem"
        Me.ViewSectionToolStripMenuItem.Size = New System.Drawing.Size(180, SEL_ITEM_INCLINOGRAPH)
        Me.ViewSectionToolStripMenuItem.Text = "View cross-section"
        '
        'DeleteSectionToolStripMenuItem
        '
        Me.DeleteSectionToolStripMenuItem.Name = "DeleteSectionToolStripMenuItem"
        Me.DeleteSectionToolStripMenuItem.Size = New System.Drawing.Size(180, SEL_ITEM_INCLINOGRAPH)
        Me.DeleteSectionToolStripMenuItem.Text = "Delete cross-section"
        '
        'CoordinatesSelectionBox
        '
        Me.CoordinatesSelectionBox.AutoScroll = True
        Me.CoordinatesSelectionBox.Id = "bd4d0bde-5679-446a-8d8d-78e45bf4eac1"
        Me.CoordinatesSelectionBox.Items.AddRange(New Object() {"Point x = ", "Point y = ", "Point z = "})
        Me.CoordinatesSelectionBox.Location = New System.Drawing.Point(368, 270)
        Me.CoordinatesSelectionBox.Name = "CoordinatesSelectionBox"
        Me.CoordinatesSelectionBox.Size = New System.Drawing.Size(100, 57)
        Me.CoordinatesSelectionBox.TabIndex = SEL_ITEM_UTILITYLINE
        Me.CoordinatesSelectionBox.Text = "ListBox1"
        Me.CoordinatesSelectionBox.Visible = False
        '
        'PointSelection
        '
        Me.PointSelection.AutoScroll = True
        Me.PointSelection.Id = "427ade2c-7f3a-4738-8614-5c87691a0f32"
        Me.PointSelection.Location = New System.Drawing.Point(220, 270)
        Me.PointSelection.Name = "PointSelection"
        Me.PointSelection.Size = New System.Drawing.Size(91, 75)
        Me.PointSelection.TabIndex = 26
        Me.PointSelection.Text = "ListBox1"
        Me.PointSelection.Visible = False
        '
        'CNTM_SubwayAlignment
        '
        Me.CNTM_SubwayAlignment.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CNTM_SUB_ELEV_PROFILE, Me.CNTM_SUB_Genarate3D, Me.GenerateExcavationForSelectedStationToolStripMenuItem})
        Me.CNTM_SubwayAlignment.Name = "CNTM_SubwayAlignment"
        Me.CNTM_SubwayAlignment.Size = New System.Drawing.Size(291, 92)
        '
        'CNTM_SUB_ELEV_PROFILE
        '
        Me.CNTM_SUB_ELEV_PROFILE.Name = "CNTM_SUB_ELEV_PROFILE"
        Me.CNTM_SUB_ELEV_PROFILE.Size = New System.Drawing.Size(290, SEL_ITEM_INCLINOGRAPH)
        Me.CNTM_SUB_ELEV_PROFILE.Text = "View Elevation Profile"
        '
        'CNTM_SUB_Genarate3D
        '
        Me.CNTM_SUB_Genarate3D.Name = "CNTM_SUB_Genarate3D"
        Me.CNTM_SUB_Genarate3D.Size = New System.Drawing.Size(290, SEL_ITEM_INCLINOGRAPH)
        Me.CNTM_SUB_Genarate3D.Text = "Generate tunnels and station excavations"
        '
        'GenerateExcavationForSelectedStationToolStripMenuItem
        '
        Me.GenerateExcavationForSelectedStationToolStripMenuItem.Name = "GenerateExcavationForSelectedStationToolStripMenuItem"
        Me.GenerateExcavationForSelectedStationToolStripMenuItem.Size = New System.Drawing.Size(290, SEL_ITEM_INCLINOGRAPH)
        Me.GenerateExcavationForSelectedStationToolStripMenuItem.Text = "Generate Excavation for selected station"
        '
        'FRM_DrawPlanNew
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Controls.Add(Me.PointSelection)
        Me.Controls.Add(Me.CoordinatesSelectionBox)
        Me.Controls.Add(Me.GMP)
        Me.Controls.Add(Me.TBC_Stages)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.STB)
        Me.Controls.Add(Me.MTXT_Command)
        Me.Name = "FRM_DrawPlanNew"
        Me.Size = New System.Drawing.Size(638, 465)
        Me.RightMenu.ResumeLayout(False)
        Me.CTNM_Right.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TBC_Stages.ResumeLayout(False)
        CType(Me.Stage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.X, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Y, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Command, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MouseIsOver, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UNITS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Scale, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CNTM_Sections.ResumeLayout(False)
        CType(Me.CoordinatesSelectionBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PointSelection, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CNTM_SubwayAlignment.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RightMenu As ContextMenuStrip
    Friend WithEvents R_ACT As ToolStripMenuItem
    Friend WithEvents R_DEACT As ToolStripMenuItem
    Friend WithEvents R_EDIT As ToolStripMenuItem
    Friend WithEvents CTNM_Right As ContextMenuStrip
    Friend WithEvents CTNM_Copy As ToolStripMenuItem
    Friend WithEvents TLR_Print As ToolStripMenuItem
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents TBC_Stages As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents STB As StatusBar
    Friend WithEvents Stage As StatusBarPanel
    Friend WithEvents X As StatusBarPanel
    Friend WithEvents Y As StatusBarPanel
    Friend WithEvents Command As StatusBarPanel
    Friend WithEvents MouseIsOver As StatusBarPanel
    Friend WithEvents LEVEL As StatusBarPanel
    Friend WithEvents Scale As StatusBarPanel
    Friend WithEvents MTXT_Command As MaskedTextBox
    Friend WithEvents UNITS As StatusBarPanel
    Friend WithEvents SupportMenu As ContextMenu
    Friend WithEvents ActivateSupport As MenuItem
End Class
