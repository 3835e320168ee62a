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
        ' The plan's commands open dialogs on a click or on Enter in its command box, its items' editors on a double click: enable the window again after them, as after the menu entries.
        AddHandler PlanView.MouseClick, AddressOf PlanClicked
        AddHandler PlanView.MouseDoubleClick, AddressOf PlanClicked
        AddHandler PlanView.KeyDown, Sub(s, e) PlanClicked(s, Nothing)
        AddHandler PlanView.MTXT_Command.KeyDown, Sub(s, e) PlanClicked(s, Nothing)
        If PlanView.GMP IsNot Nothing Then AddHandler PlanView.GMP.MouseClick, AddressOf PlanClicked
        If PlanView.GMP IsNot Nothing Then AddHandler PlanView.GMP.MouseDoubleClick, AddressOf PlanClicked
        BuildMenu()
        LBL_Status.Text = GeneralLicStatus
        ' The section drawing is made once; ShowSection imports the project into it again and renders it.
        SectionProject = New CalnotoCad.classProject("dxfViewSide")
        ' The result diagrams drawn beside the walls of an analysed section: pressures, moments, shears, deflections, support reactions.
        For Each i As Integer In {0, 8, 9, 10, 13}
            DrawMyResults(i) = True
            SectionProject.settings.settingDiagramEnabled(i) = True
        Next
        SectionUI = New CalnotoCad.classDrawingUI(SectionProject, ParentDirectory)
        SectionUI.init(PIC_Section)
        DrawingMenu = SectionUI.contextMenuMan
        AddHandler PIC_Section.MouseDown, AddressOf Section_MouseDown
        AddHandler PIC_Section.MouseDoubleClick, AddressOf Section_MouseDoubleClick
        AddHandler PIC_Section.Paint, AddressOf Section_PaintResults
        AddHandler PlanView.TBC_Stages.SelectedIndexChanged, AddressOf PlanStage_Changed
        ShowSection()
    End Sub

    Private Sub PlanClicked(ByVal sender As Object, ByVal e As MouseEventArgs)
        If Not IsDisposed Then Enabled = True ' Mono leaves the owner disabled after a dialog that hides itself
        ' A design section picked or made on the plan becomes the current one (the plan stores its index).
        If UpdateSelectLastDesignSectionTab < 0 OrElse UpdateSelectLastDesignSectionTab > Project3D.DesignSections.GetUpperBound(0) Then Exit Sub
        nDesignSection = UpdateSelectLastDesignSectionTab
        UpdateSelectLastDesignSectionTab = -1
        FollowStageInPlan()
        ShowSection()
    End Sub

    ''' <summary>
    ''' Draws the current stage (DS.StageCur) of the current design section with the drawing engine, over the
    ''' project's own arrays; an analysed section is drawn with its result diagrams beside the walls.
    ''' </summary>
    Friend Sub ShowSection()
        Dim P As MOD_3D_Project.Project3D_Deep = Project3D
        Dim DS As MOD_DesignSectionClass.DesignSection = P.DesignSections(nDesignSection)
        SectionProject.importDeepXproject(New CalnotoCad.globalArrayReferenceClass(SectionUI, P.DesignSections, P.Tiebacks, P.Struts, P.Slabs, Nothing, P.WaleSections,
            P.WallSections, P.TimberLaggingSections, P.ConcreteLaggingSections, P.Borings, P.Soils, P.HydraulicStruts, DrawResultsSettings, ParentDirectory, P.TimberStrutSections))
        SectionProject.setCurrentSection(nDesignSection)
        SectionProject.setCurrentSectionStage(Math.Max(0, Math.Min(DS.StageCur, DS.GetNumberOfStages)))
        SectionProject.render(If(DS.IsCalculated, CalnotoCad.classProject.VIEW_TYPE_PRESSURE, CalnotoCad.classProject.VIEW_TYPE_SIDE), False, P)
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
                                   FollowStageInPlan()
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

        Entry(MenuFile, "Open...", Sub() OpenProject(False))
        Entry(MenuFile, "Save", Sub() SaveProject(False))
        Entry(MenuFile, "Save as...", Sub() SaveProject(True))
        Entry(MenuFile, "Merge design sections from project...", Sub() OpenProject(True))
        Entry(MenuFile, "Export section DXF...", Sub() If ModuleActive(Enable_DXF, "DXF module") Then SectionUI.exportDXF())
        Entry(MenuFile, "Exit", Sub() Close())

        ' Design section screens: each acts on the current section nDesignSection, at its current stage where they take one.
        Entry(MenuSection, "Wizard...", Sub()
                                            Dim F As New FRM_Wizard(nDesignSection)
                                        End Sub)
        Entry(MenuSection, "Surcharges...", Sub()
                                                Dim F As New FRM_Surcharges_Man(Project3D.DesignSections(nDesignSection).StageCur, nDesignSection)
                                                MOD_DesignSections.ResetCalculatedDesignSection(Project3D.DesignSections(nDesignSection), False)
                                            End Sub)
        Entry(MenuSection, "Stage coordinates...", Sub()
                                                       Dim DS As MOD_DesignSectionClass.DesignSection = Project3D.DesignSections(nDesignSection)
                                                       Dim F As New FRM_StageCoord(0, nDesignSection, DS.GetNumberOfStages, DS.StageCur)
                                                       MOD_DesignSections.ResetCalculatedDesignSection(DS, False)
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
                                                   Dim F As New FRM_PileSettings(0) ' the project's one pile setting (MOD_Piles.Reset_PileSettings)
                                               End Sub)
        Entry(MenuSection, "FE stage options...", Sub()
                                                      Dim F As New FRM_FEM_ARC_LENGTH(nDesignSection, Project3D.DesignSections(nDesignSection).StageCur)
                                                  End Sub)
        Entry(MenuSection, "FE mesh settings...", Sub()
                                                      Dim DS As MOD_DesignSectionClass.DesignSection = Project3D.DesignSections(nDesignSection)
                                                      Dim F As New MeshProperties(DS.FE_MeshCoarseness, DS.FE_SolverAlgorithm, DS.FE_RefineMeshSurfaces, DS.FE_MeshRefineDX, DS.FE_HardeningSoil_Solution, DS.FEMenableK0Conditions)
                                                  End Sub)
        Entry(MenuSection, "Tunnels of the section...", Sub()
                                                           For Each T As MOD_Tunnels.TunnelInstance In Project3D.DesignSections(nDesignSection).TunnelInstances
                                                               Dim F As New FRM_TunnelInstance(T, 0)
                                                           Next
                                                       End Sub)
        Entry(MenuSection, "Tunnel settlement analysis on/off", Sub() If ModuleActive(EnableTunnelSettlement, "Tunnel settlement module") Then TunnelSettlementsOnOff())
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
        Entry(MenuProject, "Import perimeter from file...", Sub()
                                                                ' a header line, then name, X, Y, Z (or X, Y, Z) separated by tabs
                                                                Using D As New OpenFileDialog With {.Filter = "Perimeter points (*.txt)|*.txt|All files (*.*)|*.*"}
                                                                    If D.ShowDialog() <> DialogResult.OK Then Exit Sub
                                                                    Dim PER = MOD_3D_Project.Project3D_Utilities.Perimeters.ImportPerimeterFromFile(D.FileName, Project3D)
                                                                    If PER IsNot Nothing Then Project3D.Perimeters3D.Add(PER)
                                                                End Using
                                                            End Sub)
        ' Topography: the topo points of the first surface come with a project file and are triangulated as it is read.
        Entry(MenuProject, "Topography: triangulate the points as a grid...", Sub()
                                                                                   Dim F As New FRM_GenericInput("Topography grid", "Points in a grid row", 10)
                                                                                   If F.ShowDialog() = DialogResult.OK AndAlso Val(F.getValue) > 1 Then Project3D.GenerateInitialSurfaceDTMGrid(CInt(Val(F.getValue)))
                                                                               End Sub)
        Entry(MenuProject, "Topography: move design sections to the ground", Sub() MOD_3D_Wizard.WizardDeepEX3D.MoveDesignSectionsForTopoGround(Project3D))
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
        Entry(MenuProject, "Add building...", Sub() AddBuilding())
        Entry(MenuProject, "Load-cell reading...", Sub() LoadCellReading())
        Entry(MenuProject, "Link load cell to support...", Sub() LinkLoadCell())
        Entry(MenuProject, "Show the cost on the map view on/off", Sub() Project3D.ShowCost3D = Not Project3D.ShowCost3D)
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
                                                          If Not ModuleActive(EnableSteelConnections, "Steel connections module") Then Exit Sub
                                                          Dim R As List(Of String) = MOD_SteelConnectionDeep.SteelConnectionDeepCalculator.OptimizeAllConnections(Project3D.SteelConnections, Project3D)
                                                          If R IsNot Nothing AndAlso R.Count > 0 Then MsgBox(String.Join(vbNewLine, R), MsgBoxStyle.OkOnly, MyProgName + ":  Steel Connection Optimization")
                                                      End Sub)
        Entry(MenuCalc, "Tunnel and drawdown settlements (project)", Sub() If ModuleActive(EnableTunnelSettlement, "Tunnel settlement module") Then TunnelSettlements3D())
        Entry(MenuCalc, "Building, structure and utility damage", Sub() DamageCalc())
        Entry(MenuCalc, "Support loads from load cells", Sub() SensorSupportLoads())
        Entry(MenuCalc, "Concrete sections, members and loads (RC solver)...", Sub() EditRcSolverMembers())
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

    ''' <summary>The RC solver's beams and then columns: the section editor on the project's sections of the type, then
    ''' for each member its section and design loads (the same loads at the three beam sections' minimum and maximum).</summary>
    Private Sub EditRcSolverMembers()
        Dim U As MODprojectInfo.ProjectInformation = Project3D.GeneralInfo
        For Each T As Integer In {ConcreteElement.Member_type_beam, ConcreteElement.Member_type_column}
            Dim F As New FRM_ConcreteSectionsOld(T, 0)
            Dim SEC() As ConcreteSection = If(T = ConcreteElement.Member_type_beam, Sections_Beams, Sections_Columns)
            For Each E As ConcreteElement In If(T = ConcreteElement.Member_type_beam, Elements_Beams, Elements_Columns)
                Dim I As New FRM_GenericInput(E.Name_Elem, "Section number (1 to " & SEC.Length & ")", E.Sec_Index + 1)
                I.ShowDialog()
                If I.getValue = "" Then Continue For
                E.Sec_Index = Math.Max(0, Math.Min(CInt(Val(I.getValue)) - 1, SEC.Length - 1))
                Dim Beam As Boolean = (T = ConcreteElement.Member_type_beam)
                Dim P() As PointLoading = E.Load_Max
                Dim Names() As String = If(Beam, {"M start", "M middle", "M end", "V start", "V end"}, {"N", "Mx", "My", "V"})
                Dim V() As Double = If(Beam, {P(0).Mxx, P(1).Mxx, P(2).Mxx, P(0).Vyy, P(2).Vyy}, {P(0).N, P(0).Mxx, P(0).Myy, P(0).Vyy})
                For j As Integer = 0 To Names.Length - 1
                    I = New FRM_GenericInput(E.Name_Elem, E.Name_Elem & ": " & Names(j) & " (" & If(Names(j).StartsWith("M"), U.UnitM, U.UnitF).Split("/"c)(0) & ")", V(j))
                    I.ShowDialog()
                    If I.getValue <> "" Then V(j) = Val(I.getValue)
                Next
                For k As Integer = 0 To 2
                    Dim L As New PointLoading
                    If Beam Then L.Mxx = V(k) : L.Vyy = V(If(k = 2, 4, 3)) Else L.N = V(0) : L.Mxx = V(1) : L.Myy = V(2) : L.Vyy = V(3)
                    E.Load_Max(k) = L : E.Load_Min(k) = L
                Next
                E.Loads_Defined = True
                E.IsCalculated = False
            Next
        Next
    End Sub

    ''' <summary>Writes the project to its file; asks for the file the first time or with AskFile (Save as).</summary>
    Private Sub SaveProject(ByVal AskFile As Boolean)
        If AskFile OrElse ProjectFileName = "" Then
            Dim D As New SaveFileDialog With {.Filter = "VALRANO project (*.xml)|*.xml|All files (*.*)|*.*", .FileName = IO.Path.GetFileName(ProjectFileName)}
            If D.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            ProjectFileName = D.FileName
        End If
        SaveProjectFile(Project3D, ProjectFileName)
        Text = MyProgName & " - " & IO.Path.GetFileName(ProjectFileName)
    End Sub

    ''' <summary>Opens a project file in place of the current project, or with Merge adds its design sections (with their soils, borings, materials and sections) to the current one.</summary>
    Private Sub OpenProject(ByVal Merge As Boolean)
        Dim D As New OpenFileDialog With {.Filter = "VALRANO project (*.xml)|*.xml|All files (*.*)|*.*"}
        If D.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        Dim P As MOD_3D_Project.Project3D_Deep = OpenProjectFile(D.FileName)
        If Merge Then
            Project3D.MergeOtherProject2D(P)
        Else
            Project3D = P
            nDesignSection = 0
            ProjectFileName = D.FileName
            Text = MyProgName & " - " & IO.Path.GetFileName(ProjectFileName)
        End If
        Project3D.UpdateAllInModel(True)
        Project3D.GenerateInitialSurfaceDTM() ' the elevation range of the plan's topography shading
    End Sub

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
        RunTextCommand(F.getValue)
    End Sub

    ''' <summary>Command Text acts on the current stage of the current section; the plan's tabs and the drawing follow.</summary>
    Friend Sub RunTextCommand(ByVal Text As String, Optional ByVal LaunchEditForms As Boolean = True)
        Dim MyVC As New MOD_DeepSpeech.MyVoiceCommandActionResult(Text)
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(Project3D, MyVC, Project3D.DesignSections, nDesignSection, Project3D.DesignSections(nDesignSection).StageCur, LaunchEditForms)
        ' The section has changed: its results no longer hold until it is analysed again.
        MOD_DesignSections.ResetCalculatedDesignSection(Project3D.DesignSections(nDesignSection), False)
        ' The section's supports and support elements as the command left them (the drawing shows no support elements).
        Dim DS As MOD_DesignSectionClass.DesignSection = Project3D.DesignSections(nDesignSection)
        Dim T As New System.Text.StringBuilder("Command: " & Text & vbNewLine)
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
        Enabled = True ' Mono leaves the owner disabled after an edit dialog that hides itself
        FollowStageInPlan()
        ShowSection()
    End Sub

    ''' <summary>The plan's stage tabs list the section's stages (a stage added shows its tab) and select its current stage.</summary>
    Private Sub FollowStageInPlan()
        Dim DS As MOD_DesignSectionClass.DesignSection = Project3D.DesignSections(nDesignSection)
        PlanView.UpdateTBCStages()
        If DS.StageCur < PlanView.TBC_Stages.TabCount Then PlanView.TBC_Stages.SelectedIndex = DS.StageCur
    End Sub

    ''' <summary>The stage picked in the plan's tabs becomes the section's current stage, drawn and acted on by the text commands.</summary>
    Private Sub PlanStage_Changed(ByVal sender As Object, ByVal e As EventArgs)
        Dim DS As MOD_DesignSectionClass.DesignSection = Project3D.DesignSections(nDesignSection)
        Dim n As Integer = PlanView.TBC_Stages.SelectedIndex
        If n < 0 OrElse n > DS.GetNumberOfStages OrElse n = DS.StageCur Then Exit Sub
        DS.StageCur = n
        ShowSection()
    End Sub

    ''' <summary>The project's settlement points along its tunnel networks, per stage, into GlobalSettlements3D (read by the damage calculation and the plan).</summary>
    Private Sub TunnelSettlements3D()
        GlobalSettlements3D.StageSettl.Clear()
        For n As Integer = 0 To Project3D.MaxNumberOfStages()
            Dim PL As List(Of MOD_SettlementSegment.SettlementPoint) = MOD_TunnelSettlementCalcs.TunnelSettlementCalculator.ReturnSettlementPointsUtilityNetworkList(Project3D.UtilityNetworks, Project3D)
            If PL Is Nothing Then Exit For
            MOD_TunnelSettlementCalcs.TunnelSettlementCalculator.CalculateSettlementOnPointDueToTunnels3D(Project3D.UtilityNetworks, Project3D, n, PL)
            GlobalSettlements3D.StageSettl.Add(New MOD_BuildingDamage.StageGlobalSettlement With {.StageIndex = n, .pointList = PL})
            If PL.Count > 0 Then TXT_Anal_PRG.AppendText("Tunnel settlements, stage " & n & ": " & PL.Count & " points, largest settlement " & Math.Round(PL.Max(Function(q) q.DV), 4) & " " & Project3D.GeneralInfo.UnitD & vbNewLine)
        Next
        GlobalSettlements3D.SetMaxDV()
        DrawMyResults(24) = True ' the settlement points in the plan
    End Sub

    ''' <summary>Switches the tunnel settlement analysis (TunnelOpts.PerformAnalysis) of every stage of the current section on or off.</summary>
    Private Sub TunnelSettlementsOnOff()
        Dim DS As MOD_DesignSectionClass.DesignSection = Project3D.DesignSections(nDesignSection)
        Dim OnOff As Boolean = Not DS.Staging(0).S(0).TunnelOpts.PerformAnalysis
        For n As Integer = 0 To DS.GetNumberOfStages
            DS.Staging(0).S(n).TunnelOpts.PerformAnalysis = OnOff
        Next
        MsgBox("Tunnel settlement analysis: " & If(OnOff, "on", "off"), MsgBoxStyle.OkOnly, MyProgName)
    End Sub

    ''' <summary>The surface settlement trough of the section's tunnels at each analysed stage, in the log.</summary>
    Private Sub LogTunnelSettlements(ByRef DS As MOD_DesignSectionClass.DesignSection)
        For Each R As MOD_TunnelSettlementCalcs.TunnelSettlementResults2D In DS.TunnelSettlementResults
            If R.P.Count = 0 Then Continue For
            Dim iMax As Integer = 0
            For k As Integer = 1 To R.P.Count - 1
                If R.P(k).Y > R.P(iMax).Y Then iMax = k
            Next
            TXT_Anal_PRG.AppendText(vbNewLine & "Tunnel settlements, stage " & R.StageNumber & ": Smax = " & Math.Round(R.P(iMax).Y, 3) & " " & DS.ProjectInfo.UnitD & " at x = " & Math.Round(R.P(iMax).X, 2) & vbNewLine)
            Dim Stp As Integer = Math.Max(1, R.P.Count \ 25)
            For k As Integer = 0 To R.P.Count - 1 Step Stp
                TXT_Anal_PRG.AppendText("  x = " & Math.Round(R.P(k).X, 2) & "  S = " & Math.Round(R.P(k).Y, 4) & vbNewLine)
            Next
        Next
    End Sub

    ''' <summary>
    ''' A building of continuous exterior walls on four footings at the plan corners the user types (by default beside the
    ''' current section, 10 to 30 past its wall), its damage taken from the section's settlements; its fields then in the
    ''' building editor.
    ''' </summary>
    Private Sub AddBuilding()
        Dim DS As MOD_DesignSectionClass.DesignSection = Project3D.DesignSections(nDesignSection)
        Dim W As MOD_WallTemplate.WallInstance = DS.Staging(0).MyWall
        Dim C(3) As Double
        DS.PlanPointAtX(W.X + W.W() + 10, C(0), C(1))
        DS.PlanPointAtX(W.X + W.W() + 30, C(2), C(3))
        Dim F As New FRM_GenericInput("Add building", "Plan corners x1 y1 x2 y2", Math.Round(C(0), 2) & " " & Math.Round(C(1) - 5, 2) & " " & Math.Round(C(2), 2) & " " & Math.Round(C(3) + 5, 2))
        F.ShowDialog()
        Dim V() As String = CStr(F.getValue).Split(New Char() {" "c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
        If V.Length < 4 Then Exit Sub
        For k As Integer = 0 To 3
            If Not Double.TryParse(V(k), C(k)) Then Exit Sub
        Next
        Dim nST As Integer = DS.GetNumberOfStages
        Dim B As New MOD_Buildings.Building With {.Name = "Building " & (Project3D.Buildings.Count + 1), .TAG = "BLD_" & (Project3D.Buildings.Count + 1), .H = 6, .GradeEL = W.Top,
            .DamageAnalysisMode = 1, .DSindex = nDesignSection, .X0 = C(0), .Y0 = C(1), .Xwidth = Math.Abs(C(2) - C(0))}
        ReDim B.Foot(1, 1), B.IsActive(nST)
        For n As Integer = 0 To nST
            B.IsActive(n) = True
        Next
        For i As Integer = 0 To 1
            For j As Integer = 0 To 1
                B.Foot(i, j) = New MOD_Buildings.BuildingFooting With {.Name = "F" & i & j, .x = C(2 * i), .y = C(1 + 2 * j), .z = New Double() {W.Top}}
                B.Foot(i, j).RedimStages(nST)
            Next
        Next
        Project3D.Buildings.Add(B)
        Dim FB As New FRM_Footing(0, -1, Project3D.GeneralInfo.UnitSystem, 0, True, Project3D.Buildings.Count - 1, 0, 0, nDesignSection)
    End Sub

    ''' <summary>The damage of the buildings, structures and utility lines, with each building's damage category and each line's largest movement in the log, the lines coloured by settlement in the plan.</summary>
    Private Sub DamageCalc()
        BuildingDamageCalc.CalculateAllBuildingsAndStructures(Project3D.Buildings, Project3D.DesignSections, GlobalSettlements3D, Project3D.WallPerimeters, Project3D.ExtrudedStructures, Project3D)
        MOD_LineResults3d.LineResults3d.ShowContour = MOD_LineResults3d.LineResults3d.Contour_Settlement
        Dim Cat = Function(i As Integer) If(i < 0, "not computed", MOD_BuildingDamage.BuildingDamageAssessmentMethods.Names(Math.Min(i, 5)))
        For Each B As MOD_Buildings.Building In Project3D.Buildings
            TXT_Anal_PRG.AppendText(B.Name & ": damage category " & Cat(B.WallDamageSummary.DamageIndexMax) & ", largest settlement " & Math.Round(B.WallDamageSummary.DZmax, 4) & ", deflection ratio " & B.WallDamageSummary.DeflectionRatio.ToString("0.00E+0") & vbNewLine)
        Next
        For Each E As MOD_ExtrudedStructure.ExtrudedStructure In Project3D.ExtrudedStructures
            TXT_Anal_PRG.AppendText(E.Name & ": damage category " & Cat(E.WallDamageSummary.DamageIndexMax) & vbNewLine)
        Next
        For Each L As MOD_LineResults3d.LineResults3d In Project3D.LineDisplacementResults
            For Each R As MOD_LineResults3d.NodeResult3DSET In L.RES
                If R.RES.Count = 0 Then Continue For
                TXT_Anal_PRG.AppendText(If(L.MyRef.Index1 >= 0 AndAlso L.MyRef.Index1 < Project3D.UtilityLines.Count, Project3D.UtilityLines(L.MyRef.Index1).name, L.TAG_OWNER) & ", stage " & R.StageIndex & ": largest settlement " & Math.Round(R.RES.Max(Function(q) q.Displacement.Z), 4) & ", largest horizontal movement " & Math.Round(R.RES.Max(Function(q) q.Dxy), 4) & vbNewLine)
            Next
        Next
    End Sub

    ''' <summary>Asks for several values on one line (separated by spaces); Nothing when cancelled or too few.</summary>
    Private Shared Function AskValues(ByVal Title As String, ByVal Caption As String, ByVal Value As String, ByVal n As Integer) As String()
        Dim F As New FRM_GenericInput(Title, Caption, Value)
        F.ShowDialog()
        Dim V() As String = CStr(F.getValue).Split(New Char() {" "c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
        Return If(V.Length < n, Nothing, V)
    End Function

    ''' <summary>A reading of a load cell of the monitoring site (made when the project has none).</summary>
    Private Sub LoadCellReading()
        Dim V() As String = AskValues("Load-cell reading", "Load cell, date (yyyy-mm-dd), load", "LC_1 " & Today.ToString("yyyy-MM-dd") & " 0", 3)
        Dim D As Date, F As Double
        If V Is Nothing OrElse Not Date.TryParse(V(1), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, D) OrElse Not Double.TryParse(V(2), F) Then Exit Sub
        If MySite Is Nothing Then MySite = New Saite With {.Name = "Site"}
        MOD_TiltMeter.SensorCollection.AddReading(MySite.Sensors, V(0), MOD_TiltMeter.ENUM_GENERAL_TYPE.LOAD_CELL, D, F)
    End Sub

    ''' <summary>Links a load cell, with its partial factor, to a 3D strut or anchor by its tag.</summary>
    Private Sub LinkLoadCell()
        Dim Sup As String = If(Project3D.Struts3D.Count > 0, Project3D.Struts3D(0).Tag, If(Project3D.Anchors3D.Count > 0, Project3D.Anchors3D(0).Tag, "STR_1"))
        Dim V() As String = AskValues("Link load cell", "Support tag, load cell, partial factor", Sup & " LC_1 1", 3)
        Dim PF As Double
        If V Is Nothing OrElse Not Double.TryParse(V(2), PF) Then Exit Sub
        SensorToSupportConnector.Link(Project3D.SensorSupportConnectors, V(0), V(1), PF, Project3D)
    End Sub

    ''' <summary>The support loads from the load cells at their latest reading (SensorSupportCalculator), with the checks of the supports found, in the log and as notes on the plan.</summary>
    Private Sub SensorSupportLoads()
        If MySite Is Nothing OrElse MySite.Sensors.All(Function(q) q.Readings.Count = 0) Then Exit Sub
        Dim D As Date = MySite.Sensors.Where(Function(q) q.Readings.Count > 0).Max(Function(q) q.Readings.Last.DATE_READ)
        MOD_SensorSupportCalculator.SensorSupportCalculator.CalculateOnUpdatedDate = True
        MOD_SensorSupportCalculator.SensorSupportCalculator.CalculateForProject3D(Project3D, D, MySite)
        MOD_SensorSupportResultDraw.SensorSupportResultsDraw.ShowStressCheckMax = True
        TXT_Anal_PRG.AppendText("Support loads from load cells on " & D.ToString("yyyy-MM-dd") & ":" & vbNewLine)
        For Each C As SensorToSupportConnector In Project3D.SensorSupportConnectors
            TXT_Anal_PRG.AppendText("  " & C.ITEM_TAG & ": load " & Math.Round(MOD_SensorSupportCalculator.SensorSupportCalculator.ReturnDesignForce(C, Project3D, D, MySite), 3) & " from " & C.SENSOR_CONNECT.Count & " load cell(s)" & vbNewLine)
        Next
        For Each R As MOD_SensorSupportCalculator.SensorSupportResult In Project3D.SensorSupportResults
            TXT_Anal_PRG.AppendText("  checked support: load " & Math.Round(R.Force, 3) & ", capacity " & Math.Round(R.CAP_DES, 3) & ", ratio " & Math.Round(R.RAT_MAX, 3) & vbNewLine)
        Next
    End Sub

    Friend Sub CalculateCurrentSection()
        Dim DS As MOD_DesignSectionClass.DesignSection = Project3D.DesignSections(nDesignSection)
        Dim Scratch As New MOD_ScratchWriter.ScratchWriter
        Dim Me1 As FormMainNew = Me
        TXT_Anal_PRG.Text = ""
        Scratch.StartFile(nDesignSection)
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(Project3D, Scratch, DS, TXT_Anal_PRG, TXT_Anal_PRG, nDesignSection, PBAR, 0, Me1, True, False)
        ' The results that the calculation log holds are shown in the window's log too.
        Dim Start As Integer = Scratch.Text.Length
        If DS.IsCalculated Then Scratch.WriteResultSummary(DS)
        Scratch.CloseFile()
        TXT_Anal_PRG.AppendText(vbNewLine & Scratch.Text.ToString(Start, Scratch.Text.Length - Start).Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf) & "Calculation log: " & Scratch.FileName & vbNewLine)
        ' The analysis's warnings (each once), as the calculation log lists them.
        For Each W As String In DS.MyWarnings.Select(Function(Wn) "  Warning " & Wn.BaseID & ": " & Wn.Subject & ". " & Wn.Description & ", value " & Wn.Value & ". " & Wn.Recommend).Distinct()
            TXT_Anal_PRG.AppendText(W & vbNewLine)
        Next
        TXT_Anal_PRG.AppendText(FootingPileLoads(DS) & AbutmentPileTable(DS))
        If DS.MSEwalls IsNot Nothing Then
            For Each M In DS.MSEwalls
                If M IsNot Nothing Then TXT_Anal_PRG.AppendText(String.Join(vbNewLine, MOD_MSE.CalculateMSEwallStability(M, DS, Project3D)) & vbNewLine)
            Next
        End If
        ' The sheet pile that the wall needs (with the corrosion losses when they are examined).
        If WallSectionOf(DS).WallType = 1 AndAlso DS.ReqWall_IsDetermined IsNot Nothing AndAlso DS.ReqWall_IsDetermined(0) Then TXT_Anal_PRG.AppendText("Required sheet pile: " & DS.ReqWall(0).Sheet.Designation & ", Sxx = " & DS.ReqWall(0).Sheet.Sxx & vbNewLine)
        LogTunnelSettlements(DS)
    End Sub

    ''' <summary>The section's MSE walls and the pile support elements' result diagrams of an analysed section, over the section drawing at the drawn stage.</summary>
    Private Sub Section_PaintResults(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim DS As MOD_DesignSectionClass.DesignSection = Project3D.DesignSections(nDesignSection)
        Dim HasPiles As Boolean = DS.IsCalculated AndAlso DS.SupportElements IsNot Nothing AndAlso DS.SupportElements.Count > 0
        If Not HasPiles AndAlso DS.MSEwalls Is Nothing Then Exit Sub
        e.Graphics.ResetTransform()
        ' Drawing units to the screen as the drawing engine maps them: x·scale + dx, dy - z·scale.
        Dim T As CalnotoCad.sTransform = SectionUI.draw_transform
        Dim MyG As New MODgraphs.GraphSetting With {.Xmin = 0, .Ymax = 0, .ScaleX = T.scale, .ScaleY = T.scale}
        Dim Xo As Integer = CInt(T.dx), Yo As Integer = CInt(T.dy), n As Integer = SectionProject.getCurrentSection.currentStageIndex
        MOD_MSE.DrawMSEWalls(DS, n, e.Graphics, Xo, Yo, MyG, DS.ProjectInfo, False, 255, False, Font) ' the engine draws no MSE wall
        If HasPiles Then MOD_DrawHelicalPileResults.DrawHelicalPileResults.Draw_SupportElement_Pile(DS.ProjectInfo, e.Graphics, n, DrawMyResults, MyG, Xo, Yo, 60.0, 0.0, DS,
            New List(Of MODgraphs.GraphSettingArrays) From {New MODgraphs.GraphSettingArrays}, New Integer() {}, 0.0, 0.0)
    End Sub

    ''' <summary>The item of the section drawing under screen point (X, Y) at the drawn stage: its kind (wall, support, surcharge) and index, or Nothing.</summary>
    Friend Function ItemAt(ByVal X As Integer, ByVal Y As Integer, ByRef Index As Integer) As String
        Dim DS As MOD_DesignSectionClass.DesignSection = Project3D.DesignSections(nDesignSection)
        Dim Pt As PointF = SectionUI.translateScreenCoord(X, Y)
        Dim Xc As Double = Pt.X, Zc As Double = Pt.Y, n As Integer = DS.StageCur
        Dim GL As New MODgraphs.GraphSetting With {.ScaleX = SectionUI.draw_transform.scale, .ScaleY = SectionUI.draw_transform.scale}
        Index = MOD_DetectItems.DetectSupport(DS, GL, Xc, Zc, Project3D)
        If Index >= 0 Then Return "support"
        Index = MOD_DetectItems.DetectWall(DS, Xc, Zc, False, True, n)
        If Index >= 0 Then Return "wall"
        Index = MOD_DetectItems.DetectSurcharges(DS, n, Xc, Zc)
        If Index >= 0 Then Return "surcharge"
        Return Nothing
    End Function

    Friend ItemKind As String, ItemIndex As Integer
    Private DrawingMenu As CalnotoCad.classContextMenuManager
    Private ReadOnly ItemMenu As New CalnotoCad.classContextMenuManager

    ''' <summary>A double click on a wall, support or surcharge of the section drawing opens its dialog.</summary>
    Private Sub Section_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button <> MouseButtons.Left Then Exit Sub
        ItemKind = ItemAt(e.X, e.Y, ItemIndex)
        If ItemKind IsNot Nothing Then ItemCommand(3)
    End Sub

    ''' <summary>A right click on an item gives the item's context actions in place of the drawing's own menu.</summary>
    Private Sub Section_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button <> MouseButtons.Right Then Exit Sub
        ItemKind = ItemAt(e.X, e.Y, ItemIndex)
        If ItemKind Is Nothing Then
            SectionUI.contextMenuMan = DrawingMenu
            Exit Sub
        End If
        Dim Def(,) As String = {{"Edit " & ItemKind & " " & ItemIndex & "...", "3", "ON", "ENABLED"}, {"Active in this stage", "1", "OFF", "ENABLED"},
            {"Inactive in this stage", "2", "OFF", "ENABLED"}, {"Active from this stage on", "4", "OFF", "ENABLED"}, {"Inactive from this stage on", "5", "OFF", "ENABLED"},
            {"Active up to this stage", "6", "OFF", "ENABLED"}, {"Inactive up to this stage", "7", "OFF", "ENABLED"}, {"Active in all stages", "8", "OFF", "ENABLED"},
            {"Inactive in all stages", "9", "ON", "ENABLED"}, {"Delete wall", "10", "OFF", If(ItemKind = "wall", "ENABLED", "DISABLED")}}
        ItemMenu.initContextMenu(Sub() ItemCommand(CInt(ItemMenu.getMenuCommand)), Def)
        SectionUI.contextMenuMan = ItemMenu
    End Sub

    ''' <summary>
    ''' Context command CommandType (3 edit, 10 delete, else a stage command of MOD_DetectItems) on the item picked in
    ''' the section drawing, at the drawn stage; a change resets the section's results and the drawing follows.
    ''' </summary>
    Friend Sub ItemCommand(ByVal CommandType As Integer)
        Dim DS As MOD_DesignSectionClass.DesignSection = Project3D.DesignSections(nDesignSection)
        Dim n As Integer = DS.StageCur, nMax As Integer = DS.GetNumberOfStages, Changed As Boolean = (CommandType <> 3)
        Select Case ItemKind
            Case "wall"
                UpdateGenTreeNow = False
                MOD_DetectItems.Handle_ItemContextCommand(5, ItemIndex, CommandType, n, nMax, DS, 0, Project3D)
                Changed = Changed OrElse UpdateGenTreeNow
            Case "support"
                If CommandType = 3 Then
                    Dim F As New FRM_ModSupport(ItemIndex, n, nDesignSection, Changed)
                Else
                    MOD_DetectItems.Handle_ItemOptions(DS.Supports(ItemIndex), CommandType, n, nMax, ItemIndex)
                End If
            Case "surcharge"
                If CommandType = 3 Then
                    Dim F As New FRM_EditSurfaceLoad(ItemIndex, n, nDesignSection)
                    Changed = F.GetValues
                Else
                    MOD_DetectItems.Handle_ItemOptions(DS.Surcharges(ItemIndex), CommandType, n, nMax, ItemIndex)
                End If
        End Select
        Enabled = True ' Mono leaves the owner disabled after a dialog that hides itself
        If Not Changed Then Exit Sub
        MOD_DesignSections.ResetCalculatedDesignSection(DS, False)
        MOD_DesignSections.ExamineAllLinks(nDesignSection, Project3D.DesignSections)
        PlanView.Refresh()
        ShowSection()
    End Sub

    Private Shared Function WallSectionOf(ByVal DS As MOD_DesignSectionClass.DesignSection) As MOD_Walls.Wall
        Return Project3D.WallSections(Math.Max(0, Math.Min(DS.Staging(0).MyWall.MyWallIndex, Project3D.WallSections.GetUpperBound(0))))
    End Function

    ''' <summary>The piles under the section's gravity wall at the stage of the highest ratio, one row a pile, tab separated.</summary>
    Friend Shared Function AbutmentPileTable(ByVal DS As MOD_DesignSectionClass.DesignSection) As String
        Dim R As MOD_RT_WALL.RT_Wall = DS.Staging(0).RT_Wal, n As Integer = 0
        If Not DS.UseRT_Wall(0) OrElse R.Piles.Count = 0 OrElse R.MyResults.PileRES Is Nothing Then Return ""
        Dim T(,) As String = R.GeneratePileSummaryTableAllStages(n, Project3D.HelicalAnchors, Project3D.NonHelicalSections, DS.ProjectInfo)
        If T Is Nothing Then Return ""
        Return "Gravity wall piles (stage " & n & "):" & vbNewLine & String.Join(vbNewLine, Enumerable.Range(0, T.GetLength(1)).Select(Function(j) String.Join(vbTab, Enumerable.Range(0, T.GetLength(0)).Select(Function(c) T(c, j))))) & vbNewLine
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
