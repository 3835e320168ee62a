''' <summary>
''' The main window: the project plan (FRM_DrawPlanNew) on the left, the current design section and the
''' analysis log on the right, and a menu that reaches the program's screens and calculations. Each
''' entry acts on the global Project3D and the current design section nDesignSection.
''' </summary>
Public Class FormMainNew

    Public PlanView As FRM_DrawPlanNew
    ''' <summary>The trial surface of a running wedge search, drawn over the section view.</summary>
    Friend TemporarySurface As MOD_SlopeActivePassive.CriticalFailureSearch

    Public Sub New()
        InitializeComponent()
        PlanView = New FRM_DrawPlanNew(nDesignSection, True)
        PlanView.Dock = DockStyle.Fill
        SPLIT_Main.Panel1.Controls.Add(PlanView)
        BuildMenu()
        LBL_Status.Text = GeneralLicStatus
    End Sub

    Friend Sub SetTemporarySurfaceForAutoIteration(ByRef CFS As MOD_SlopeActivePassive.CriticalFailureSearch)
        TemporarySurface = CFS
        PIC_Section.Invalidate()
    End Sub

    Private Shared ReadOnly PlanCommands() As String = {"PushMovePlan", "PushErase", "PushDrawPerimeter3D", "PushDrawWallSegment3D",
        "PushSplit3D", "PushAddStrut3D", "PushAddAnchor3D", "PushAddWaleStrutConfig3D", "PushDrawWalerFull3D", "PushDesignSupport",
        "PushAddFooting", "PushAddUniformAreaLoad", "PushAddTunnel3D", "PushDraw2DDesignsSection", "PushDraw2DDesignSectionsAtTunnels",
        "PushDraw2DDesignSectionsAtEmbankment", "PushDrawCrossSection", "PushDrawEmbankmentAlignment", "PushDrawMapRegion",
        "PushDrawSubwayAllignment", "PushDrawSubwayStationAtLine", "PushDrawUtilityAllignment", "PushPositionBoringOnMap",
        "PushPositionAddBoringOnMap"}

    Private Function Entry(ByVal Parent As ToolStripMenuItem, ByVal Text As String, ByVal Action As Action) As ToolStripMenuItem
        Dim Item As New ToolStripMenuItem(Text)
        AddHandler Item.Click, Sub(s, e)
                                   Action()
                                   PlanView.Refresh()
                                   PIC_Section.Invalidate()
                               End Sub
        Parent.DropDownItems.Add(Item)
        Return Item
    End Function

    Private Sub BuildMenu()
        Dim MenuFile As New ToolStripMenuItem("File")
        Dim MenuSection As New ToolStripMenuItem("Design section")
        Dim MenuProject As New ToolStripMenuItem("Project")
        Dim MenuCalc As New ToolStripMenuItem("Calculate")
        Dim MenuPlan As New ToolStripMenuItem("Plan commands")
        Dim MenuHelp As New ToolStripMenuItem("Licence")
        MenuMain.Items.AddRange(New ToolStripItem() {MenuFile, MenuSection, MenuProject, MenuPlan, MenuCalc, MenuHelp})

        ' The plan view acts on a mouse click according to the command that is active.
        For Each Cmd As String In PlanCommands
            Dim Name As String = Cmd
            Entry(MenuPlan, System.Text.RegularExpressions.Regex.Replace(Name.Substring(4), "([a-z0-9])([A-Z])", "$1 $2"), Sub() DeepCommandManager.Activate(Name))
        Next
        Entry(MenuPlan, "End command", Sub() DeepCommandManager.ResetAllCommand())

        Entry(MenuFile, "Exit", Sub() Close())

        ' Design section screens: each acts on the current section nDesignSection, stage 0.
        Entry(MenuSection, "Wizard...", Sub()
                                            Dim F As New FRM_Wizard(nDesignSection)
                                        End Sub)
        Entry(MenuSection, "Surcharges...", Sub()
                                                Dim F As New FRM_Surcharges_Man(0, nDesignSection)
                                            End Sub)
        Entry(MenuSection, "Stage coordinates...", Sub()
                                                       Dim DS As MOD_DesignSectionClass.DesignSection = Project3D.DesignSections(nDesignSection)
                                                       Dim F As New FRM_StageCoord(0, nDesignSection, DS.GetNumberOfStages, 0)
                                                   End Sub)
        Entry(MenuSection, "Soil codes and factors...", Sub()
                                                            Dim F As New FRM_SoilCodeSummary(nDesignSection, False)
                                                        End Sub)
        Entry(MenuSection, "Geogrids...", Sub()
                                              Dim F As New FRM_Geogrids(0, nDesignSection, 0)
                                          End Sub)
        Entry(MenuSection, "Geotextiles...", Sub()
                                                 Dim F As New FRM_Geotextiles(0, nDesignSection, 0)
                                             End Sub)
        Entry(MenuSection, "Helical anchors...", Sub()
                                                     Dim F As New FRM_Helical(0, nDesignSection)
                                                 End Sub)
        Entry(MenuSection, "Pile settings...", Sub()
                                                   Dim F As New FRM_PileSettings(nDesignSection)
                                               End Sub)
        Entry(MenuSection, "FE stage options...", Sub()
                                                      Dim F As New FRM_FEM_ARC_LENGTH(nDesignSection, 0)
                                                  End Sub)
        Entry(MenuSection, "Report...", Sub()
                                            Dim F As New ReportForm(nDesignSection)
                                        End Sub)

        ' Project (3D) screens.
        Entry(MenuProject, "Nodes with variable elevation...", Sub()
                                                                   Dim F As New FRM_NodesVAR()
                                                               End Sub)
        Entry(MenuProject, "Perimeter points...", Sub()
                                                      Dim F As New FRM_3DPerimeterWiz(Project3D)
                                                  End Sub)
        Entry(MenuProject, "3D perimeters...", Sub()
                                                   Dim F As New FRM_3DPerimeters(0)
                                               End Sub)
        Entry(MenuProject, "Wall perimeters...", Sub()
                                                     Dim F As New FRM_WallPerimeter(0)
                                                 End Sub)
        Entry(MenuProject, "3D struts...", Sub()
                                               Dim F As New FRM_3DStruts(0, Project3D.Struts3D, Project3D)
                                           End Sub)
        Entry(MenuProject, "Tunnel wizard...", Sub()
                                                   Dim F As New Tunnel_Wizard(Project3D.DesignSections(nDesignSection))
                                                   F.ShowDialog()
                                               End Sub)
        Entry(MenuProject, "Tunnel sections...", Sub()
                                                     Dim F As New FRM_TunnelSec(Project3D.TunnelSections, 0)
                                                 End Sub)
        Entry(MenuProject, "Lining sections...", Sub()
                                                     Dim F As New FRM_liningSections(0)
                                                     F.ShowDialog()
                                                 End Sub)
        Entry(MenuProject, "Tunnel settlement spacings...", Sub()
                                                                Dim F As New FRM_TunnelSettlementGeneralSpacings(Project3D)
                                                            End Sub)
        Entry(MenuProject, "Soil statistics...", Sub()
                                                     Dim F As New FRM_SoilStatistics()
                                                 End Sub)

        Entry(MenuCalc, "Analyze current design section", Sub() CalculateCurrentSection())
        Entry(MenuCalc, "Text command...", Sub() TextCommand())

        Entry(MenuHelp, "Licence status...", Sub()
                                                 Dim F As New FRM_Marks()
                                             End Sub)
    End Sub

    ''' <summary>A typed command goes the way a voice command does.</summary>
    Private Sub TextCommand()
        Dim F As New FRM_GenericInput("Command", "Command", "")
        F.ShowDialog()
        If F.getValue = "" Then Exit Sub
        Dim MyVC As New MOD_DeepSpeech.MyVoiceCommandActionResult(F.getValue)
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(Project3D, MyVC, Project3D.DesignSections, nDesignSection, 0)
    End Sub

    Private Sub CalculateCurrentSection()
        Dim DS As MOD_DesignSectionClass.DesignSection = Project3D.DesignSections(nDesignSection)
        Dim Scratch As New MOD_ScratchWriter.ScratchWriter
        Dim Me1 As FormMainNew = Me
        TXT_Anal_PRG.Text = ""
        Scratch.StartFile(nDesignSection)
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(Project3D, Scratch, DS, TXT_Anal_PRG, TXT_Anal_PRG, nDesignSection, PBAR, 0, Me1, True, False)
        Scratch.CloseFile()
    End Sub

End Class
