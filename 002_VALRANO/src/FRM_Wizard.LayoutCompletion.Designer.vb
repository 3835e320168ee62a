Partial Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart6()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_Wizard))
        Me.CHK_ModelHalf.Text = "Model half space of excavation (B/2)"
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(ProblemType_SegmentedUnderpin, 4)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(117, 104)
        Me.PictureBox3.TabIndex = 18
        Me.PictureBox3.TabStop = False
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(ProblemType_SegmentedUnderpin, 4)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(117, 104)
        Me.PictureBox2.TabIndex = 3
        Me.PictureBox2.TabStop = False
        Me.PictureBox2.Visible = False
        Me.ImageList111.ImageStream = CType(resources.GetObject("ImageList111.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList111.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList111.Images.SetKeyName(0, "")
        Me.ImageList111.Images.SetKeyName(1, "")
        Me.ImageList111.Images.SetKeyName(2, "")
        Me.ImageList111.Images.SetKeyName(3, "")
        Me.ImageList111.Images.SetKeyName(4, "")
        Me.ImageList111.Images.SetKeyName(5, "")
        Me.ImageList111.Images.SetKeyName(6, "")
        Me.ImageList_Structures2.ImageStream = CType(resources.GetObject("ImageList_Structures2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList_Structures2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList_Structures2.Images.SetKeyName(0, "")
        Me.ImageList_Structures2.Images.SetKeyName(1, "")
        Me.ImageList_Structures2.Images.SetKeyName(2, "")
        Me.ImageList_Structures2.Images.SetKeyName(3, "")
        Me.ImageList_Structures2.Images.SetKeyName(4, "")
        Me.ImageList_Structures2.Images.SetKeyName(5, "")
        Me.ImageList_Structures2.Images.SetKeyName(6, "")
        Me.ImageList_Structures2.Images.SetKeyName(7, "")
        Me.ImageList_Structures2.Images.SetKeyName(8, "")
        Me.ErrorProvider1.ContainerControl = Me
        Me.IMGL_TB_Bench.ImageStream = CType(resources.GetObject("IMGL_TB_Bench.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IMGL_TB_Bench.TransparentColor = System.Drawing.Color.Transparent
        Me.IMGL_TB_Bench.Images.SetKeyName(0, "Tieback_Wiz.jpg")
        Me.IMGL_TB_Bench.Images.SetKeyName(1, "")
        Me.FormFrameSkinner1.AllowGlass = False
        Me.FormFrameSkinner1.Form = Me
        Me.BTN_Previous.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTN_Previous.Id = "a3a149c2-340b-4826-b449-77ebe3dfe7f0"
        Me.BTN_Previous.Location = New System.Drawing.Point(955, 0)
        Me.BTN_Previous.Name = "BTN_Previous"
        Me.BTN_Previous.Size = New System.Drawing.Size(75, 36)
        Me.BTN_Previous.TabIndex = 3
        Me.BTN_Previous.Text = "Previous"
        Me.BTN_Previous.Visible = False
        Me.BTN_Next.Dock = System.Windows.Forms.DockStyle.Right
        Me.BTN_Next.Id = "678ba83b-a96c-45d1-8d3c-daef8990eed2"
        Me.BTN_Next.Location = New System.Drawing.Point(1064, 0)
        Me.BTN_Next.Name = "BTN_Next"
        Me.BTN_Next.Size = New System.Drawing.Size(75, 36)
        Me.BTN_Next.TabIndex = 4
        Me.BTN_Next.Text = "Next"
        Me.Panel1.Controls.Add(Me.BTN_Previous)
        Me.Panel1.Controls.Add(Me.Panel10)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.BTN_Next)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 687)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1139, 36)
        Me.Panel1.TabIndex = 10
        Me.Panel10.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel10.Location = New System.Drawing.Point(1030, 0)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(34, 36)
        Me.Panel10.TabIndex = 25
        Me.IMGL_Surcharges.ImageStream = CType(resources.GetObject("IMGL_Surcharges.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IMGL_Surcharges.TransparentColor = System.Drawing.Color.Transparent
        Me.IMGL_Surcharges.Images.SetKeyName(0, "TwoStepSurcharge.png")
        Me.IMGL_Surcharges.Images.SetKeyName(1, "TiangularSurcharge.png")
        Me.IMGL_Surcharges.Images.SetKeyName(2, "SurfaceStripSurcharge.png")
        Me.IMGL_SUR.ImageStream = CType(resources.GetObject("IMGL_SUR.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IMGL_SUR.TransparentColor = System.Drawing.Color.Transparent
        Me.IMGL_SUR.Images.SetKeyName(0, "LoadDistribution_Default.png")
        Me.IMGL_SUR.Images.SetKeyName(1, "LoadDistribution_TwoWay.png")
        Me.IMGL_SUR.Images.SetKeyName(2, "LoadDistribution_OneWayTH.png")
        Me.IMGL_SUR.Images.SetKeyName(3, "LoadDistribution_OneWayPHI.png")
        Me.IMGL_SUR.Images.SetKeyName(4, "LoadDistribution_ElasticToSVthenKa.png")
        Me.IMGL_SUR.Images.SetKeyName(5, "LoadDistribution_CIRIA_TRIANG.png")
        Me.IMGL_SUR.Images.SetKeyName(6, "LoadDistribution_WMATA.png")
        Me.IMGL_SUR.Images.SetKeyName(7, "LoadDistribution_OneWayNYCDEP.png")
        Me.CBX_FHWA_PECK_SOFT_CLAY_GH.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBX_FHWA_PECK_SOFT_CLAY_GH.FormattingEnabled = True
        Me.CBX_FHWA_PECK_SOFT_CLAY_GH.Items.AddRange(New Object() {"Use effective gamma H (soft clays)", "Use total gamma H (soft clays)", "Classify with g.tot use g.eff for pressure"})
        Me.CBX_FHWA_PECK_SOFT_CLAY_GH.Location = New System.Drawing.Point(547, 71)
        Me.CBX_FHWA_PECK_SOFT_CLAY_GH.Name = "CBX_FHWA_PECK_SOFT_CLAY_GH"
        Me.CBX_FHWA_PECK_SOFT_CLAY_GH.Size = New System.Drawing.Size(237, 21)
        Me.CBX_FHWA_PECK_SOFT_CLAY_GH.TabIndex = 58
        Me.Label97b.Location = New System.Drawing.Point(401, 72)
        Me.Label97b.Name = "Label97b"
        Me.Label97b.Size = New System.Drawing.Size(142, 17)
        Me.Label97b.TabIndex = 59
        Me.Label97b.Text = "gH classification"
        Me.Label97b.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, ProblemType_TieredWall)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1139, 723)
        Me.Controls.Add(Me.TBC_Wizard)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FRM_Wizard"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DEEP Wizard"
        Me.TBC_Wizard.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.GRB_Toe.ResumeLayout(False)
        Me.PAN_ToeFS.ResumeLayout(False)
        Me.PAN_ToeFS.PerformLayout()
        Me.EfgGroupBox5.ResumeLayout(False)
        Me.EfgGroupBox5.PerformLayout()
        Me.EfgGroupBox6.ResumeLayout(False)
        Me.PAN_FE_FULL.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.PAN_NL.ResumeLayout(False)
        CType(Me.PIC_NL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PAN_LEM_NL.ResumeLayout(False)
        Me.PAN_LEM_NL.PerformLayout()
        CType(Me.PIC_LEM_NL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PAN_LEM_PIC.ResumeLayout(False)
        CType(Me.PIC_LEM, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GRB_ClassicalMethods.ResumeLayout(False)
        Me.GRB_ClassicalMethods.PerformLayout()
        Me.PAN_AdaptKaKo.ResumeLayout(False)
        Me.PAN_AdaptKaKo.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.EfgGroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        CType(Me.PBX_WallType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.GAL_PROB_TYPE.Popup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GAL_PROB_TYPE, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel5.ResumeLayout(False)
        Me.GRB_SUPPORT_DIMENSIONS.ResumeLayout(False)
        Me.GRB_Angles.ResumeLayout(False)
        Me.GRB_Angles.PerformLayout()
        Me.GRB_SUP_SECTIONS.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.GRB_FREE_LENGTH.ResumeLayout(False)
        Me.PAN_LFIX.ResumeLayout(False)
        Me.PAN_LFIX.PerformLayout()
        Me.PAN_HORIZONTAL_SPACING.ResumeLayout(False)
        Me.PAN_HORIZONTAL_SPACING.PerformLayout()
        Me.PAN_GRV_TOP.ResumeLayout(False)
        Me.PAN_GRV_TOP.PerformLayout()
        Me.PAN_BLOCKS.ResumeLayout(False)
        Me.PAN_BLOCKS.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.PAN_Hwall2.ResumeLayout(False)
        Me.PAN_Hwall2.PerformLayout()
        Me.PAN_B2.ResumeLayout(False)
        Me.PAN_B2.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.PAN_QUAY.ResumeLayout(False)
        Me.PAN_QUAY.PerformLayout()
        Me.Panel8.ResumeLayout(False)
        Me.GRB_StrutOpt.ResumeLayout(False)
        Me.PAN_HYD_WALERS.ResumeLayout(False)
        Me.GRB_Temperature.ResumeLayout(False)
        Me.GRB_Temperature.PerformLayout()
        Me.GRB_2.ResumeLayout(False)
        Me.PAN_Tiebacks.ResumeLayout(False)
        Me.PAN_Tiebacks.PerformLayout()
        Me.TabPageSoils.ResumeLayout(False)
        Me.TabPageSoils.PerformLayout()
        Me.PAN_QUAY_SOILS.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        CType(Me.PIC_Draw1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GRB_WallSections.ResumeLayout(False)
        Me.PAN_RT_WALL.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.GRB_Circular.ResumeLayout(False)
        Me.GRB_Walers.ResumeLayout(False)
        Me.PAN_CircWalers.ResumeLayout(False)
        Me.PAN_CircWalers.PerformLayout()
        Me.GRB_LinerOptions.ResumeLayout(False)
        Me.GRB_LinerOptions.PerformLayout()
        Me.GRB_CapBeam.ResumeLayout(False)
        Me.GRB_CapBeam.PerformLayout()
        Me.GRB_6.ResumeLayout(False)
        Me.PAN_LB.ResumeLayout(False)
        Me.PAN_LB.PerformLayout()
        CType(Me.PBX_Tie_Setback, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GRB_5.ResumeLayout(False)
        Me.PAN_FREE_L.ResumeLayout(False)
        Me.PAN_FREE_L.PerformLayout()
        Me.GRB_1.ResumeLayout(False)
        Me.PAN_SUPPORTS.ResumeLayout(False)
        CType(Me.PBX_Supports, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PAN_Springs.ResumeLayout(False)
        Me.PAN_Springs.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.PAN_SUP_STAGES.ResumeLayout(False)
        Me.GRB_TIERS.ResumeLayout(False)
        Me.GRB_TIERS.PerformLayout()
        CType(Me.DGV_Tiers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GRB_Segmented.ResumeLayout(False)
        Me.GRB_Segmented.PerformLayout()
        Me.EFG_SUP2.ResumeLayout(False)
        Me.EFG_SUP2.PerformLayout()
        CType(Me.DGR, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EFG_SUP1.ResumeLayout(False)
        Me.EFG_SUP1.PerformLayout()
        Me.PAN_hNextStage.ResumeLayout(False)
        Me.PAN_hNextStage.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.GRB_Mooring_Loads.ResumeLayout(False)
        Me.GRB_Mooring_Loads.PerformLayout()
        Me.PAN_MOORING.ResumeLayout(False)
        Me.PAN_MOORING.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.PBX_SUR_MODEL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PAN_STRIP_BETA.ResumeLayout(False)
        Me.PAN_STRIP_BETA.PerformLayout()
        CType(Me.PBX_Surcharge, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PAN_Q_STRIP.ResumeLayout(False)
        Me.PAN_Q_STRIP.PerformLayout()
        Me.PAN_SUR_TRIANGULAR.ResumeLayout(False)
        Me.PAN_SUR_TRIANGULAR.PerformLayout()
        Me.PAN_SUR_TWOSTEP.ResumeLayout(False)
        Me.PAN_SUR_TWOSTEP.PerformLayout()
        Me.TabPage7.ResumeLayout(False)
        Me.EfgGroupBox3.ResumeLayout(False)
        Me.EfgGroupBox4.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        CType(Me.PIC_Circular, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
