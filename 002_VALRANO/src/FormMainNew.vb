''' <summary>
''' The main window: the project plan (FRM_DrawPlanNew) on the left, the current design section and the
''' analysis log on the right, and a menu that reaches the program's screens and calculations. Each
''' entry acts on the global Project3D and the current design section nDesignSection.
''' </summary>
Public Class FormMainNew

    Public PlanView As FRM_DrawPlanNew
    ''' <summary>The trial surface of a running wedge search, drawn over the section view.</summary>
    Friend TemporarySurface As MOD_SlopeActivePassive.CriticalFailureSearch
    ''' <summary>The drawing of the current design section (side view) in PIC_Section; its context menu exports DXF and images.</summary>
    Friend SectionProject As CalnotoCad.classProject
    Friend SectionUI As CalnotoCad.classDrawingUI

    Public Sub New()
        InitializeComponent()
        SPLIT_Main.SplitterDistance = 560
        PlanView = New FRM_DrawPlanNew(nDesignSection, True)
        PlanView.Dock = DockStyle.Fill
        SPLIT_Main.Panel1.Controls.Add(PlanView)
        BuildMenu()
        LBL_Status.Text = GeneralLicStatus
        ShowSection()
    End Sub

    ''' <summary>Draws the current design section with the drawing engine, over the project's own arrays.</summary>
    Private Sub ShowSection()
        Dim P As MOD_3D_Project.Project3D_Deep = Project3D
        SectionProject = New CalnotoCad.classProject("dxfViewSide")
        SectionUI = New CalnotoCad.classDrawingUI(SectionProject, ParentDirectory)
        SectionUI.init(PIC_Section)
        SectionProject.importDeepXproject(New CalnotoCad.globalArrayReferenceClass(SectionUI, P.DesignSections, P.Tiebacks, P.Struts, P.Slabs, Nothing, P.WaleSections,
            P.WallSections, P.TimberLaggingSections, P.ConcreteLaggingSections, P.Borings, P.Soils, P.HydraulicStruts, DrawResultsSettings, ParentDirectory, P.TimberStrutSections))
        SectionProject.setCurrentSection(nDesignSection)
        SectionProject.render(CalnotoCad.classProject.VIEW_TYPE_SIDE, False, P)
        SectionUI.zoomToExtend(SectionProject.getDrawingBoundBox, 10.0)
        SectionUI.updateView()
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
                                   If IsDisposed Then Exit Sub
                                   Enabled = True ' Mono leaves the owner disabled after a dialog that hides itself
                                   PlanView.Refresh()
                                   ShowSection()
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

        Entry(MenuFile, "Export section DXF...", Sub() If ModuleActive(Enable_DXF, "DXF module") Then SectionUI.exportDXF())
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
        Entry(MenuSection, "Sheet-pile corrosion...", Sub()
                                                          Dim F As New FRM_SheetPileCorrosion(nDesignSection, 0)
                                                      End Sub)
        Entry(MenuSection, "Pile settings...", Sub()
                                                   Dim F As New FRM_PileSettings(nDesignSection)
                                               End Sub)
        Entry(MenuSection, "FE stage options...", Sub()
                                                      Dim F As New FRM_FEM_ARC_LENGTH(nDesignSection, 0)
                                                  End Sub)
        Entry(MenuSection, "FE mesh settings...", Sub()
                                                      Dim DS As MOD_DesignSectionClass.DesignSection = Project3D.DesignSections(nDesignSection)
                                                      Dim Coarse As Integer = 2, Algo As Integer = 0, RefDX As Double = -1
                                                      Dim F As New MeshProperties(Coarse, Algo, DS.FE_RefineMeshSurfaces, RefDX, DS.FE_HardeningSoil_Solution, DS.FEMenableK0Conditions)
                                                  End Sub)
        Entry(MenuSection, "Soils from SPT: average of each soil...", Sub() SoilsFromSPTtoLog(0))
        Entry(MenuSection, "Soils from SPT: one soil per layer...", Sub() SoilsFromSPTtoLog(1))
        Entry(MenuSection, "Report...", Sub()
                                            Dim F As New ReportForm(nDesignSection)
                                        End Sub)

        ' Project (3D) screens.
        Entry(MenuProject, "Nodes with variable elevation...", Sub()
                                                                   Dim F As New FRM_NodesVAR()
                                                               End Sub)
        Entry(MenuProject, "Perimeter points...", Sub()
                                                      Dim F As New FRM_3DPerimeterWiz(Project3D.Perimeters3D(0), True)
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
        Entry(MenuProject, "Soils from SPT (all sections)...", Sub() SoilsFromSPTtoLog(2))
        Entry(MenuProject, "Soil statistics...", Sub()
                                                     Dim F As New FRM_SoilStatistics()
                                                 End Sub)

        Entry(MenuCalc, "Analyze current design section", Sub() CalculateCurrentSection())
        Entry(MenuCalc, "3D frame analysis (walers, struts, anchors, connections)", Sub() Call New MOD_3DCalculator.Calculator3D().Analyze(Project3D.DesignSections, Project3D))
        Entry(MenuCalc, "Optimize 3D struts from existing sections", Sub()
                                                                          If Project3D.Frame3DisCalculated Then Call New MOD_3DCalculator.Calculator3D().OptimizeStrutsFromExistingSections(Project3D.Struts3D, Project3D.WaleSegments, Project3D.DesignSections, Project3D.WallPerimeters, Project3D)
                                                                      End Sub)
        Entry(MenuCalc, "Optimize steel connections", Sub()
                                                          Dim R As List(Of String) = MOD_SteelConnectionDeep.SteelConnectionDeepCalculator.OptimizeAllConnections(Project3D.SteelConnections, Project3D)
                                                          If R IsNot Nothing AndAlso R.Count > 0 Then MsgBox(String.Join(vbNewLine, R), MsgBoxStyle.OkOnly, MyProgName + ":  Steel Connection Optimization")
                                                      End Sub)
        Entry(MenuCalc, "Tunnel and drawdown settlements (project)", Sub() If ModuleActive(EnableTunnelSettlement, "Tunnel settlement module") Then TunnelSettlements3D())
        Entry(MenuCalc, "Building, structure and utility damage", Sub() BuildingDamageCalc.CalculateAllBuildingsAndStructures(Project3D.Buildings, Project3D.DesignSections, GlobalSettlements3D, Project3D.WallPerimeters, Project3D.ExtrudedStructures, Project3D))
        Entry(MenuCalc, "Concrete elements design (RC solver)", Sub()
                                                                    ' With no problem type chosen, the beams and then the columns are designed; the log lists each member's required steel.
                                                                    Dim OK As Boolean, PT As Integer = MyRCsolver.Problem_Type
                                                                    TXT_Anal_PRG.Text = "RC solver: " & ConcreteCodes(MyRCsolver.CurrentConcreteCode).Name & vbNewLine
                                                                    For Each T As Integer In If(PT = RCsolver.Problem_Type_Not_Defined, {RCsolver.Problem_Type_Beams, RCsolver.Problem_Type_Columns}, {PT})
                                                                        MyRCsolver.Problem_Type = T
                                                                        MyRCsolver.AnalyzeConcreteElementsForAllItems(False, True, OK, New MOD_XmlResults.MyXML_Result, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo)
                                                                        For Each E As MOD_ConcreteElements.ConcreteElement In If(T = RCsolver.Problem_Type_Columns, Elements_Columns, If(T = RCsolver.Problem_Type_Beams OrElse T = RCsolver.problem_Type_Frame, Elements_Beams, {}))
                                                                            TXT_Anal_PRG.AppendText(E.Name_Elem & ": " & If(E.IsCalculated, "designed", "not designed") & ", As required start / middle / end = " & E.As_required_start & " / " & E.As_required_middle & " / " & E.As_required_End & " " & Project3D.GeneralInfo.UnitA & vbNewLine)
                                                                        Next
                                                                    Next
                                                                    MyRCsolver.Problem_Type = PT
                                                                End Sub)
        Entry(MenuCalc, "Text command...", Sub() TextCommand())

        Entry(MenuHelp, "Licence status...", Sub()
                                                 Dim F As New FRM_Marks()
                                             End Sub)
    End Sub

    ''' <summary>A licensed module's entry runs only when the licence enabled it; else the user is told, in FRM_Marks's words.</summary>
    Friend Shared Function ModuleActive(ByVal Enabled As Boolean, ByVal ModuleName As String) As Boolean
        If Not Enabled AndAlso RunInSilentMode = False Then MsgBox(ModuleName + " is not active", MsgBoxStyle.OkOnly, MyProgName + ":  Module not activated")
        Return Enabled
    End Function

    Private Sub SoilsFromSPTtoLog(ByVal Mode As Integer)
        Dim R As String = EstimateSoilsFromSPT(Mode, True)
        If R <> "" Then TXT_Anal_PRG.Text = R
    End Sub

    ''' <summary>
    ''' The soil estimate from the SPT records (licensed module): Mode 0 averages the tests of the
    ''' current section's SPT record (chosen in the wizard) per soil of its boring, 1 gives each layer
    ''' of the boring its own soil, 2 pools the records of all sections per soil. With Ask the SPT
    ''' friction correlation is asked first; the unit weights, E and Su are estimated too. Returns
    ''' the soils of the layers, or "" when nothing was estimated.
    ''' </summary>
    Friend Shared Function EstimateSoilsFromSPT(ByVal Mode As Integer, ByVal Ask As Boolean) As String
        If Not ModuleActive(Enable_SoilEst, "Soil estimation module") Then Return ""
        Dim P3 As MOD_3D_Project.Project3D_Deep = Project3D
        Dim DS As MOD_DesignSectionClass.DesignSection = P3.DesignSections(nDesignSection)
        If P3.SPT_Records.Count = 0 OrElse (Mode < 2 AndAlso (DS.SPTindex < 0 OrElse DS.SPTindex >= P3.SPT_Records.Count)) Then
            If Not RunInSilentMode Then MsgBox("Enter the SPT records and choose the section's record in the wizard (Soil layers) first.", MsgBoxStyle.OkOnly, MyProgName)
            Return ""
        End If
        Dim EQ As MOD_Soil_Equations.Soil_Equations = DS.Soil_Equation
        If Ask Then
            Dim F As New FRM_GenericInput("Soils from SPT", "Friction correlation: 1 Perko, 2 FTC, 3 Kulhawy-Chen 2007, 4 Peck, 5 PILOT, 6 Parry 1977 (clays), 7 Kulhawy-Mayne 1990, 8 Sabatini 2000",
                                          If(EQ.SoilFrictionSPT_Equation > 0, EQ.SoilFrictionSPT_Equation, 3))
            F.ShowDialog()
            Dim k As Integer
            If Not Integer.TryParse(F.getValue, k) OrElse k < 1 OrElse k > 8 Then Return ""
            EQ.SoilFrictionSPT_Equation = k
            EQ.EstimateE_FromSPT = True
            EQ.EstimateSu_FromSPT = True
        End If
        Dim B As MOD_BoringClass.Boring = P3.Borings(DS.BoringIndex)
        Select Case Mode
            Case 0
                DeepCommandCenter.EstimateSoilsForLayersFromSPT(B, DS, P3.Soils, P3.SPT_Records(DS.SPTindex), EQ, P3.Slabs, P3)
            Case 1
                Dim B_out As MOD_BoringClass.Boring = Nothing, SoilsOut() As MODsoils.Soil = Nothing
                DeepCommandCenter.SetBoringAndAverageSoilsSPT(DS, B, B_out, P3.SPT_Records(DS.SPTindex), P3.Soils, SoilsOut, P3.Slabs, P3)
                P3.Borings(DS.BoringIndex) = B_out
                P3.Soils = SoilsOut
                B = B_out
            Case Else
                DeepCommandCenter.EstimateSoilLayersFromSPT_AllDS(P3.DesignSections, P3.Borings, P3.SPT_Records, EQ, P3.Soils, P3)
        End Select
        Dim T As New System.Text.StringBuilder("Soils from SPT, boring " & B.Name & vbNewLine)
        For i As Integer = 1 To B.Nlayers()
            Dim S As MODsoils.Soil = P3.Soils(B.MyLayers(i).LayerIndx)
            T.AppendLine("Layer " & i & " from EL " & B.MyLayers(i).EL & ": " & S.Name & ", phi = " & Math.Round(S.FR, 1) & " deg, Su = " & Math.Round(S.Su, 1) &
                         ", E = " & Math.Round(S.E, 0) & ", gt = " & Math.Round(S.gt, 1) & ", gd = " & Math.Round(S.gd, 1))
        Next
        Return T.ToString
    End Function

    ''' <summary>A typed command goes the way a voice command does.</summary>
    Private Sub TextCommand()
        Dim F As New FRM_GenericInput("Command", "Command", "")
        F.ShowDialog()
        If F.getValue = "" Then Exit Sub
        Dim MyVC As New MOD_DeepSpeech.MyVoiceCommandActionResult(F.getValue)
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(Project3D, MyVC, Project3D.DesignSections, nDesignSection, 0)
        ' The section's supports and support elements as the command left them (the drawing shows no support elements).
        Dim DS As MOD_DesignSectionClass.DesignSection = Project3D.DesignSections(nDesignSection)
        Dim T As New System.Text.StringBuilder("Command: " & F.getValue & vbNewLine)
        For Each Sp In DS.Supports
            T.AppendLine("Support " & Sp.Tag & " type " & Sp.Type & " at X " & Sp.X & ", EL " & Sp.Z & ", angle " & Sp.Angle & ", Lfree " & Sp.Lfree & ", Lfix " & Sp.Lfix)
        Next
        For Each SE In DS.SupportElements
            T.AppendLine("Support element " & SE.Tag & " type " & SE.Type & " from X " & Math.Round(SE.x1, 2) & ", EL " & Math.Round(SE.z1, 2) & ", angle " & Math.Round(SE.Angle, 1) & ", Lfree " & SE.Lfree & ", Lfix " & SE.Lfix)
        Next
        If DS.MSEwalls IsNot Nothing Then
            For Each M In DS.MSEwalls
                If M IsNot Nothing Then T.AppendLine(M.Name & ": face from X " & M.Pbot.X & ", EL " & Math.Round(M.Pbot.Y, 2) & " to EL " & Math.Round(M.Ptop.Y, 2) & ", " & (M.nBlocks + 1) & " block rows")
            Next
        End If
        TXT_Anal_PRG.Text = T.ToString
    End Sub

    ''' <summary>The project's settlement points along its tunnel networks, per stage, into GlobalSettlements3D (read by the damage calculation and the plan).</summary>
    Private Sub TunnelSettlements3D()
        GlobalSettlements3D.StageSettl.Clear()
        For n As Integer = 0 To Project3D.MaxNumberOfStages()
            Dim PL As List(Of MOD_SettlementSegment.SettlementPoint) = MOD_TunnelSettlementCalcs.TunnelSettlementCalculator.ReturnSettlementPointsUtilityNetworkList(Project3D.UtilityNetworks, Project3D)
            If PL Is Nothing Then Exit For
            MOD_TunnelSettlementCalcs.TunnelSettlementCalculator.CalculateSettlementOnPointDueToTunnels3D(Project3D.UtilityNetworks, Project3D, n, PL)
            GlobalSettlements3D.StageSettl.Add(New MOD_BuildingDamage.StageGlobalSettlement With {.StageIndex = n, .pointList = PL})
        Next
        GlobalSettlements3D.SetMaxDV()
    End Sub

    Private Sub CalculateCurrentSection()
        Dim DS As MOD_DesignSectionClass.DesignSection = Project3D.DesignSections(nDesignSection)
        Dim Scratch As New MOD_ScratchWriter.ScratchWriter
        Dim Me1 As FormMainNew = Me
        TXT_Anal_PRG.Text = ""
        Scratch.StartFile(nDesignSection)
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(Project3D, Scratch, DS, TXT_Anal_PRG, TXT_Anal_PRG, nDesignSection, PBAR, 0, Me1, True, False)
        Scratch.CloseFile()
        TXT_Anal_PRG.AppendText(FootingPileLoads(DS))
        If DS.MSEwalls IsNot Nothing Then
            For Each M In DS.MSEwalls
                If M IsNot Nothing Then TXT_Anal_PRG.AppendText(String.Join(vbNewLine, MOD_MSE.CalculateMSEwallStability(M, DS, Project3D)) & vbNewLine)
            Next
        End If
        ' The sheet pile that the wall needs (with the corrosion losses when they are examined).
        If WallSectionOf(DS).WallType = 1 AndAlso DS.ReqWall_IsDetermined IsNot Nothing AndAlso DS.ReqWall_IsDetermined(0) Then TXT_Anal_PRG.AppendText("Required sheet pile: " & DS.ReqWall(0).Sheet.Designation & ", Sxx = " & DS.ReqWall(0).Sheet.Sxx & vbNewLine)
    End Sub

    Private Shared Function WallSectionOf(ByVal DS As MOD_DesignSectionClass.DesignSection) As MOD_Walls.Wall
        Return Project3D.WallSections(Math.Max(0, Math.Min(DS.Staging(0).MyWall.MyWallIndex, Project3D.WallSections.GetUpperBound(0))))
    End Function

    ''' <summary>The loads and capacities of the piles under the footings, at the stage of each pile's largest load, as the analysis left them.</summary>
    Friend Shared Function FootingPileLoads(ByVal DS As MOD_DesignSectionClass.DesignSection) As String
        Dim T As New System.Text.StringBuilder
        For Each FR In DS.Results.FootPileRes
            Dim F As MOD_Footings.Footing = Project3D.Footings(FR.FootingIndex)
            For i As Integer = 0 To Math.Min(FR.PileRes.Length, F.Piles.Count) - 1
                Dim R = FR.PileRes(i)
                Dim n As Integer = 0
                For k As Integer = 0 To DS.GetNumberOfStages
                    If Math.Abs(MOD_SlopeStabl.SlopeStageValue(R.Fx, k)) > Math.Abs(MOD_SlopeStabl.SlopeStageValue(R.Fx, n)) Then n = k
                Next
                T.AppendLine(F.Name & ", pile " & F.Piles(i).Pile.Name & " (stage " & n & "): axial load = " & Math.Round(MOD_SlopeStabl.SlopeStageValue(R.Fx, n), 2) &
                             ", ultimate geotechnical capacity = " & Math.Round(MOD_SlopeStabl.SlopeStageValue(R.PultGEO, n), 2) & ", allowable = " & Math.Round(MOD_SlopeStabl.SlopeStageValue(R.PallGEO, n), 2))
            Next
        Next
        Return T.ToString
    End Function

End Class
