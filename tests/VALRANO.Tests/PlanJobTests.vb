Imports VALRANO.MOD_3D_Project

Public Class PlanJobTests

    ''' <summary>The plan's "wall perimeter from topo elevations with anchors" on a 30 x 20 perimeter drawn on the start's plan.</summary>
    Friend Shared Function GeneratedProject(ByVal AnchorOption As Integer, Optional ByVal Wizard2D As Boolean = True) As Project3D_Deep
        Dim P3 = TestProjects.SandProject()
        If Wizard2D Then Dim Wiz As New FRM_Wizard(0, 100.0, 96.0, 95.0, New List(Of Double) From {98.0}, 2.5, 6.0)
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        MOD_Wales.SetDefaultWales(P3.WaleSections, P3)
        P3.UpdateAllInModel(True)
        Dim PT() As ModMain.Dpoint = {New ModMain.Dpoint With {.X = 0, .Y = 0}, New ModMain.Dpoint With {.X = 30, .Y = 0},
            New ModMain.Dpoint With {.X = 30, .Y = 20}, New ModMain.Dpoint With {.X = 0, .Y = 20}, New ModMain.Dpoint With {.X = 0, .Y = 0}}
        Dim p As New MOD_Perimeters3D.Perimeter3D
        Project3D_Utilities.Perimeters.GeneratePerimeterAndNodesFromDpoints(p, P3.NODES, PT, 0, True, 0.5)
        P3.Perimeters3D.Add(New MOD_Perimeters3D.Perimeter3D)
        Dim iP As Integer = P3.Perimeters3D.Count - 1
        Project3D_Deep.AdjustPerimeterElevationsForTopo(p, P3)
        p.Copy(P3.Perimeters3D(iP))
        Project3D_Deep.AdjustPerimeterElevationsForTopo(P3.Perimeters3D(iP), P3)
        ' as FRM_DrawPlanNew.Handle_Perimeter3DdrawCompleted does for the fourth choice
        Dim MinStage As Integer = P3.DesignSections(0).GetNumberOfStages(), MaxStage As Integer = 0
        Dim WALL = P3.WallSections(P3.DesignSections(0).MyWallIndex(0))
        Dim WP As New MOD_WallPerimeters.WallPerimeter(True, P3)
        P3.WallPerimeters.Add(WP)
        Dim iW As Integer = P3.WallPerimeters.Count - 1
        ReDim Preserve WP.IsActive(MinStage)
        WP.SetFromPerimeter(P3.Perimeters3D(iP), iP, 0, 0, MinStage, MaxStage, P3, 0, p.N1.GetUpperBound(0))
        Mod_Math.ArraySetVal(WP.IsActive, -1)
        P3.InitializeFromProject()
        P3.UpdateWallSectionsInModel()
        Project3D_Utilities.WallPerimeterWiz.GenerateWallItemsForWallPerimeter(WP, P3, WALL)
        P3.UpdateWallPerimetersInModel()
        Project3D_Deep.AdjustWallPerimeterElevationsForTopo(WP, P3)
        P3.UpdateWallPerimetersInModel()
        P3.DxLinkWrap.UpdateFromProject(P3)
        Dim S As New MOD_Surfaces3D.Surface3D With {.UsePerimeter = True, .iPER = iP}
        S = S.SetDefault_ExcavationSurface(P3.NODES_VAR, P3.DesignSections(0), P3.NODES, P3.Perimeters3D(iP), iP, 1)
        ReDim Preserve S.Zuser(1)
        S.Zuser(1) = 96.0
        P3.Surfaces3D.Add(S)
        MOD_3D_Wizard.WizardDeepEX3D.GenerateLevelsAnchorsTopoWallPerimeter(3.5, 3.5, 0.5, WP, P3.Surfaces3D(P3.Surfaces3D.Count - 1), P3, AnchorOption, iW)
        P3.UpdateSupportsInModel(False)
        P3.RESET_3D_LEVELS()
        Return P3
    End Function

    ' Job: "Draw Waler Full3 D" on a wall segment adds a waler (Wall perimeter.AddWalerSegment) and
    ' sets it at the lowest active level; the first waler of a project is active, so the level is its own.
    <Fact>
    Public Sub FirstWalerDrawnOnThePlanSetsTheLowestLevel()
        Dim P3 = TestProjects.SandProject()
        Dim WP As New MOD_WallPerimeters.WallPerimeter(True, P3)
        WP.AddWalerSegment(P3.WaleSegments, True, P3)
        P3.WaleSegments(0).Z = 97.0
        Assert.Equal(97.0, Project3D_Deep.Return_3D_LowestLevel(0, P3.WaleSegments, -1, P3))
    End Sub

    ' Job: "Add Strut3 D" between two walers drawn on the plan (FRM_DrawPlanNew.Handle_Add_Strut3D): the
    ' strut is active from the plan's stage 1 on and its dialog opens. The activation grid shows those
    ' stages ticked, and a stage clicked (0 ticked, 2 unticked, as Mono's grid hands a click on the box to
    ' the cell) is the strut's after OK; Mono's checkbox cell shows and hands back only True and False.
    ' The 3D frame analysis then loads the strut from the walers, but not in stage 2, where it is
    ' unticked: in stage 3 the section's tieback at 97 (3 m apart, 20 degrees) gives the 30 m waler
    ' q = Fx cos 20 / 3, and the strut 7 m along it is the middle support of spans a = 7 and b = 23
    ' with pinned ends: M = q (a^3 + b^3) / 8 (a + b), R = q (a + b) / 2 + M (1/a + 1/b) = 24.71 q.
    <Fact>
    Public Sub StrutBetweenTwoWalersKeepsTheStagesTickedInItsDialog()
        Dim P3 = TestProjects.WizardProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        AddStrutBetweenTwoWalers(P3)
        Dim Ticked As Object() = Nothing
        FormTests.OnDialog(Of FRM_3DStruts)(Sub(F)
                                                Dim G As DataGridView = F.DGR_ACT
                                                Ticked = Enumerable.Range(0, 4).Select(Function(r) G(0, r).FormattedValue).ToArray
                                                G.Focus()
                                                For Each r In {2, 0}
                                                    G.CurrentCell = G(0, r)
                                                    GetType(DataGridViewCell).GetMethod("OnContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(G(0, r), {New DataGridViewCellEventArgs(0, r)})
                                                Next
                                                F.BTNOk.Focus()
                                                F.BTNOk.PerformClick()
                                            End Sub, Sub()
                                                         Dim D As New FRM_3DStruts(0, P3.Struts3D, P3)
                                                     End Sub)
        Assert.Equal(New Object() {False, True, True, True}, Ticked)
        Assert.Equal({True, True, False, True, True, True}, P3.Struts3D(0).IsActive)
        AnalyzeSectionsAndFrame(P3)
        Dim SP As MOD_Supports.Support = P3.DesignSections(0).Supports(0)
        Dim q As Double = SP.Fx(3) * Math.Cos(SP.Angle * Math.PI / 180) / SP.S
        Assert.Equal(0.0, P3.Struts3D(0).MySupport.FxST(2))
        Assert.Equal(24.71 * q, P3.Struts3D(0).MySupport.FxST(3), 0.01 * 24.71 * q)
    End Sub

    ' Walers at 97 on the wall segments 0 and 2 and a strut between them, 7 m along each, active from stage 1.
    Private Shared Sub AddStrutBetweenTwoWalers(P3 As MOD_3D_Project.Project3D_Deep)
        MOD_Wales.SetDefaultWales(P3.WaleSections, P3)
        For Each k In {0, 2}
            P3.WallPerimeters(0).AddWalerSegment(P3.WaleSegments, True, P3)
            With P3.WaleSegments.Last
                .Name = "W" & k : .WS_Index = k : .N1 = P3.WallPerimeters(0).SEGS(k).N1 : .N2 = P3.WallPerimeters(0).SEGS(k).N2 : .Z = 97
            End With
        Next
        Dim T As New Strut3DD(True, P3) With {.UseWaleN1 = True, .N1 = P3.WaleSegments(0).N1, .OFFset1 = 7, .UseWaleN2 = True, .WL2_Index = 1, .N2 = P3.WaleSegments(1).N2, .OFFset2 = 7}
        T.Add_NewStrut3D(P3.Struts3D, 1, P3.DesignSections(0).GetNumberOfStages, P3)
    End Sub

    ' Job: the plan's context menu "Deactivate support" on a strut picked on the plan (FRM_DrawPlanNew.
    ' Handle_Activate_Deactivate): the strut between two walers, picked a third of the way along, is the
    ' one item hit, and it turns inactive in the plan's stage only.
    <Fact>
    Public Sub StrutPickedOnThePlanIsDeactivatedInTheStage()
        Dim P3 = TestProjects.WizardProject()
        MainWindowTests.InMainWindow(P3, Sub(Main)
            AddStrutBetweenTwoWalers(P3)
            Dim V As FRM_DrawPlanNew = Main.PlanView
            V.TBC_Stages.SelectedIndex = 3
            V.Refresh()
            Dim R = P3.Struts3D(0).DetectPath.GRP.GetBounds(), d = If(R.Width > R.Height, 3, 2)
            Dim F = GetType(FRM_DrawPlanNew).GetField("MouseCurSelected", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            F.SetValue(V, New Point(CInt(R.X + R.Width / d), CInt(R.Y + R.Height / (5 - d))))
            GetType(FRM_DrawPlanNew).GetMethod("DeactivateSupport_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(V, {Nothing, EventArgs.Empty})
        End Sub)
        Assert.Equal({False, True, True, False, True, True}, P3.Struts3D(0).IsActive)
    End Sub

    ' Job: "Draw Wall Segment3 D" on the plan, three points drawn (FRM_DrawPlanNew.Handle_WallSegment3DdrawCompleted):
    ' the points are not edited, and in the dialog of the first new segment "Use a different design
    ' section and wall from the wall perimeter" is unticked before OK; the second new segment follows it.
    <Fact>
    Public Sub WallSegmentsDrawnOnThePlanFollowTheDialogOfTheFirst()
        Dim P3 = TestProjects.WizardProject()
        MainWindowTests.InMainWindow(P3, Sub(Main)
            Dim V As FRM_DrawPlanNew = Main.PlanView
            Dim n As Integer = P3.WallPerimeters(0).SEGS.Count
            Dim S As New ModBorings.SurfaceLine
            S.PT = {New ModMain.Dpoint With {.X = 40, .Y = 0}, New ModMain.Dpoint With {.X = 50, .Y = 0}, New ModMain.Dpoint With {.X = 50, .Y = 10}}
            Dim Tm As New Timer With {.Interval = 100}
            AddHandler Tm.Tick, Sub()
                                    For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
                                        If F.GetType.Name.Contains("MessageBox") AndAlso F.Visible Then F.Close() : Exit For
                                        Dim W = TryCast(F, FRM_3dWallSegment)
                                        If W IsNot Nothing AndAlso W.Visible Then
                                            Tm.Stop()
                                            W.CHK_UseCustomDS.Checked = False
                                            W.BTNOk.PerformClick()
                                            Exit For
                                        End If
                                    Next
                                End Sub
            Tm.Start()
            FormTests.OnDialog(Of Form)(Nothing, Sub()
                                                     GetType(FRM_DrawPlanNew).GetMethod("Handle_WallSegment3DdrawCompleted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(V, {S, P3, True})
                                                 End Sub)
            Tm.Dispose()
            Main.Enabled = True ' Mono leaves the owner disabled after a dialog that hides itself
            Assert.Equal(n + 2, P3.WallPerimeters(0).SEGS.Count)
            Assert.False(P3.WallPerimeters(0).SEGS(n).UseCustomDS)
            Assert.False(P3.WallPerimeters(0).SEGS(n + 1).UseCustomDS)
        End Sub)
    End Sub

    ' Every design section analysed, then the 3D frame analysis behind its gate.
    Private Shared Sub AnalyzeSectionsAndFrame(ByVal P3 As MOD_3D_Project.Project3D_Deep)
        Dim Log As New TextBox With {.Multiline = True}
        For Each DS In P3.DesignSections
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)
        Next
        ModMain.EnableFrame3Dcalcs = True
        Try
            Call New MOD_3DCalculator.Calculator3D().Analyze(P3.DesignSections, P3)
        Finally
            ModMain.EnableFrame3Dcalcs = False
        End Try
    End Sub

    ' Job: walls and anchors generated from a perimeter on the start's wall section, then the 3D
    ' frame analysis (behind its gate). An anchor at each pile (piles 1 m apart) carries the 2D
    ' section's support force per metre (Fx / S) times its 1 m of wall.
    <Fact>
    Public Sub AnchorsGeneratedFromAPerimeterCarryTheSectionForces()
        Dim P3 = GeneratedProject(0)
        Assert.Equal(83, P3.WallPerimeters.Last.SEGS.Sum(Function(sg) sg.GetSegmentDx(P3).ItemList.Count))
        Assert.Equal(52, P3.Anchors3D.Count)
        AnalyzeSectionsAndFrame(P3)
        Dim SP As MOD_Supports.Support = P3.DesignSections(1).Supports(0)
        Dim A2 = P3.Anchors3D(1)
        Assert.Equal(1.0, P3.Anchors3D(2).X_START.X - A2.X_START.X, 6)
        Assert.True(SP.Fx(3) > 100)
        Assert.Equal(SP.Fx(3) / SP.S * 1.0, A2.MySupport.FxST(3), 6)
    End Sub

    ' Job: the FE analysis (behind its gate) of the wizard's tieback section (dug to 96, tieback at
    ' 98) with the water at 95,
    ' inside the model: the soils carry a permeability, so the wall bends and the tieback holds it.
    ' A soil given no permeability makes the heads fail, and the first stage is reported failed.
    <Fact>
    Public Sub FeAnalysisWithWaterInsideTheModelGivesWallMomentsAndSupportForces()
        Dim P3 = TestProjects.SandProject(2, New MODsoils.Soil With {.Name = "Sand", .FR = 32, .Gt = 20, .Gd = 19, .E = 30000, .v = 0.3, .C = 1},
                                          New MOD_Tiebacks.Tieback With {.Name = "Tieback 1", .Nstrands = 4, .Afree = 5.6, .Fy = 1860, .Dfix = 15})
        Dim Wiz As New FRM_Wizard(0, 100.0, 96.0, 95.0, New List(Of Double) From {98.0}, 2.5, 5.0)
        Dim DS = P3.DesignSections(0)
        DS.UseFE = True
        Dim Log As New TextBox With {.Multiline = True}
        Dim last As Integer = DS.GetNumberOfStages()
        ModMain.Enable_FEM = True
        Try
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)
            Dim R = DS.Staging(0).Wres
            Assert.True(DS.Staging(0).S(last).FEM_IsCalculated)
            Assert.True(Enumerable.Range(0, R.Nd + 1).Max(Function(k) Math.Abs(R.M(k, last))) > 10)
            Assert.True(DS.Supports(0).Fx(last) > 10)

            P3.Soils(1).Kx = 0 : P3.Soils(1).Kz = 0
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)
            Assert.False(DS.Staging(0).S(0).FEM_IsCalculated)
        Finally
            ModMain.Enable_FEM = False
        End Try
    End Sub

    ' Job: walers and anchors generated from a perimeter, one waler and anchor for every two piles,
    ' under the 3D frame analysis. The section's support force at the last stage, horizontal (anchor
    ' at 20 degrees) per metre, q = Fx cos 20 / S, reaches each 1.5 m waler (two piles 1 m apart and
    ' a pile width) as pile loads of its stretch (0.5 q and q, at 0 and 1); the anchor at 0.75 takes
    ' them all and the waler is a cantilever either side of it: M = 0.75 x the first pile's load.
    <Fact>
    Public Sub WalersGeneratedFromAPerimeterCarryThePileLoadsToTheirAnchors()
        Dim P3 = GeneratedProject(1)
        AnalyzeSectionsAndFrame(P3)
        Dim SP As MOD_Supports.Support = P3.DesignSections(1).Supports(0)
        Dim q As Double = SP.Fx(3) * Math.Cos(SP.Angle * Math.PI / 180) / SP.S
        Dim W2 = P3.WaleSegments(1)
        Dim QL = W2.MyWaler.RES(3).QL.Where(Function(v) v <> 0).ToList
        Assert.Equal(2, QL.Count)
        Assert.Equal(0.5 * q, QL(0), 0.01 * q)
        Assert.Equal(q, QL(1), 0.01 * q)
        Assert.Equal(QL(0) + QL(1), P3.Anchors3D(1).MySupport.FxST(3), 3)
        Assert.Equal(0.75 * QL(0), W2.MyWaler.MMax, 2)
    End Sub

    ' Job: Project -> Import perimeter from file: a header line, then name, X, Y, Z rows; a last
    ' row back on the first point closes the perimeter, and the points become new plan nodes.
    <Fact>
    Public Sub PerimeterImportedFromAFileClosesOnItsFirstPoint()
        Dim P3 = TestProjects.SandProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        Dim n0 As Integer = P3.NODES.Length
        Dim F As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(F, "Name" & vbTab & "X" & vbTab & "Y" & vbTab & "Z" & vbCrLf & "A" & vbTab & "0" & vbTab & "0" & vbTab & "100" & vbCrLf &
                             "B" & vbTab & "30" & vbTab & "0" & vbTab & "100" & vbCrLf & "C" & vbTab & "30" & vbTab & "20" & vbTab & "99" & vbCrLf & "A" & vbTab & "0" & vbTab & "0" & vbTab & "100" & vbCrLf)
        Dim PER = Project3D_Utilities.Perimeters.ImportPerimeterFromFile(F, P3)
        Assert.False(PER.IsOpen)
        Assert.Equal({n0, n0 + 1, n0 + 2}, PER.N1)
        Assert.Equal("C", P3.NODES(n0 + 2).Name)
        Assert.Equal(99.0, P3.NODES(n0 + 2).Z)
    End Sub

    ' A strut of four stages on a waler of two, asked at its last stage for the waler's level: the
    ' waler, inactive at its own last stage, makes no active item there.
    <Fact>
    Public Sub FrameItemOfAStrutWithMoreStagesThanItsWaler()
        Dim W As New List(Of MOD_Wales3D.WaleSegment) From {New MOD_Wales3D.WaleSegment(False, 1, Nothing) With {.Z = 95}}
        Dim S As New List(Of MOD_Struts3D.Strut3DD) From {New MOD_Struts3D.Strut3DD With {.UseWaleN1 = True, .WL1_Index = 0, .IsActive = {True, True, True, True}}}
        Assert.False(New MOD_3DCalculator.Calculator3D().ItemIsActive(3, W, Nothing, S, False, 95.0))
    End Sub

    ' Job: Project > Wall perimeters... The dialog edits copies of the project's wall perimeters: a
    ' perimeter renamed and then Cancel leaves it as it was; renamed and OK, the project takes the name
    ' and keeps the perimeter's segments and their nodes.
    <Fact>
    Public Sub WallPerimeterRenamedInItsDialogStaysOnCancel()
        Dim P3 = TestProjects.SandProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        Dim Name0 As String = P3.WallPerimeters(0).Name
        Dim Nodes = P3.WallPerimeters(0).SEGS.Select(Function(sg) sg.N1).ToArray
        For Each Ok In {False, True}
            FormTests.OnDialog(Of FRM_WallPerimeter)(Sub(F)
                                                         F.TXT_Name.Focus()
                                                         F.TXT_Name.Text = "Renamed"
                                                         If Ok Then F.BTNok.Focus() : F.BTNok.PerformClick() Else F.BTNcancel.Focus() : F.BTNcancel.PerformClick()
                                                     End Sub, Sub()
                                                                  Dim D As New FRM_WallPerimeter(0)
                                                              End Sub)
            Assert.Equal(If(Ok, "Renamed", Name0), P3.WallPerimeters(0).Name)
        Next
        Assert.Equal(Nodes, P3.WallPerimeters(0).SEGS.Select(Function(sg) sg.N1).ToArray)
    End Sub

    ' Job: Project > 3D perimeters... The first perimeter deleted and OK: the excavation surface, drawn on
    ' the excavation perimeter (the second), follows it to its new place, the first.
    <Fact>
    Public Sub SurfaceFollowsItsPerimeterWhenAnEarlierOneIsDeleted()
        Dim P3 = TestProjects.SandProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        Dim S As MOD_Surfaces3D.Surface3D = P3.Surfaces3D.First(Function(sf) sf.UsePerimeter AndAlso sf.iPER = 1)
        FormTests.OnDialog(Of FRM_3DPerimeters)(Sub(F)
                                                    F.LST.SelectedIndex = 0
                                                    F.BTNdelete.PerformClick()
                                                    F.BTNOk.PerformClick()
                                                End Sub, Sub()
                                                             Dim D As New FRM_3DPerimeters(0)
                                                         End Sub)
        Assert.Equal("Excavation Perimeter", P3.Perimeters3D(0).Name)
        Assert.True(S.UsePerimeter)
        Assert.Equal(0, S.iPER)
    End Sub

    ' Job: the plan over the map (FRM_DrawPlanNew in map view paints through DrawOnGMAPcontrol). With the
    ' reference point (1000, 2000) at 40 N 20 E and the map at zoom 17 a little north-east of it, the
    ' project region's corners, the reference point and a point 100 m east and 50 m north of it, are
    ' drawn on the map's pixels of their lat/long.
    <Fact>
    Public Sub PlanOnTheMapLiesOnTheMapPixelsOfItsPoints()
        Dim P3 = TestProjects.SandProject()
        P3.MapRef.RefLatitude = 40.0 : P3.MapRef.RefLongitude = 20.0 : P3.MapRef.RefX = 1000.0 : P3.MapRef.RefY = 2000.0
        P3.ProjectRegion.Perimeter.IsOpen = True
        P3.ProjectRegion.Perimeter.PT.Add(New sNodeCl With {.x = 1000.0, .y = 2000.0})
        P3.ProjectRegion.Perimeter.PT.Add(New sNodeCl With {.x = 1100.0, .y = 2050.0})
        Using GMP As New GMap.NET.WindowsForms.GMapControl With {.Width = 800, .Height = 600}
            GMP.Zoom = 17
            GMP.Position = New GMap.NET.PointLatLng(40.001, 20.002)
            Dim G As New MODgraphs.GraphSetting, W, H As Integer, SCLP, Xc, Yc As Double
            Using Bmp As New Bitmap(800, 600), Gr As Graphics = Graphics.FromImage(Bmp)
                MOD_3D_ProjectDraw.ProjectPlanDraw.DrawOnGMAPcontrol(0, Gr, GMP, P3, G, W, H, SCLP, Xc, Yc, False)
            End Using
            Dim Drawn() As PointF = P3.ProjectRegion.Perimeter.DetectPath.GRP.PathPoints
            Dim DLat As Double = MOD_MapReferences.MapReference.DistanceToLongitudeDifferenceDegrees(0.0, 50.0, P3.GeneralInfo)
            Dim DLong As Double = MOD_MapReferences.MapReference.DistanceToLongitudeDifferenceDegrees(40.0, 100.0, P3.GeneralInfo)
            Dim OnMap() As GMap.NET.GPoint = {GMP.FromLatLngToLocal(New GMap.NET.PointLatLng(40.0, 20.0)), GMP.FromLatLngToLocal(New GMap.NET.PointLatLng(40.0 + DLat, 20.0 + DLong))}
            For i As Integer = 0 To 1
                Assert.InRange(Drawn(i).X, OnMap(i).X - 1.5, OnMap(i).X + 1.5)
                Assert.InRange(Drawn(i).Y, OnMap(i).Y - 1.5, OnMap(i).Y + 1.5)
                Dim Pt = P3.ProjectRegion.Perimeter.PT(i)
                Assert.InRange((Pt.x - G.Xmin) * G.ScaleX, OnMap(i).X - 1.5, OnMap(i).X + 1.5)
                Assert.InRange((G.Ymax - Pt.y) * G.ScaleY, OnMap(i).Y - 1.5, OnMap(i).Y + 1.5)
            Next
        End Using
    End Sub

    ' Job: the map image centred on a plan point (GenerateGMAPimage with the focus in project units):
    ' with the reference point (1000, 2000) at 40 N 20 E, the point 100 m east and 50 m north of it
    ' centres the map at the same lat/long as the plan draws it on the map above.
    <Fact>
    Public Sub MapImageIsCentredOnTheLatLongOfItsFocusPoint()
        Dim P3 = TestProjects.SandProject()
        P3.MapRef.RefLatitude = 40.0 : P3.MapRef.RefLongitude = 20.0 : P3.MapRef.RefX = 1000.0 : P3.MapRef.RefY = 2000.0
        Using GMP As New GMap.NET.WindowsForms.GMapControl With {.Width = 800, .Height = 600}, Bmp As New Bitmap(800, 600), Gr As Graphics = Graphics.FromImage(Bmp)
            MOD_3D_ProjectDraw.ProjectPlanDraw.GenerateGMAPimage(P3, 0, Nothing, 800, 600, New ModMain.Dpoint With {.X = 1100.0, .Y = 2050.0}, False, 200.0, GMP, Gr, True, 17.0, Nothing)
            Assert.Equal(40.0 + MOD_MapReferences.MapReference.DistanceToLongitudeDifferenceDegrees(0.0, 50.0, P3.GeneralInfo), GMP.Position.Lat, 9)
            Assert.Equal(20.0 + MOD_MapReferences.MapReference.DistanceToLongitudeDifferenceDegrees(40.0, 100.0, P3.GeneralInfo), GMP.Position.Lng, 9)
        End Using
    End Sub

    ' Job: an anchor of the plan from a waler to a plan node (its end set on a node in its dialog): the
    ' anchor, drawn or put in the 3D frame, ends on that node and keeps it.
    <Fact>
    Public Sub AnchorFromAWalerToANodeEndsOnThatNode()
        Dim P3 = GeneratedProject(1)
        Dim A = P3.Anchors3D(0)
        Dim k As Integer = P3.NODES.GetUpperBound(0)
        A.ConnectedAtEndType = MOD_Anchors3D.Anchor3D.ConnectionType_NODE
        A.N2 = k
        Dim E = A.GetStartEndNodes(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, False, P3)
        Assert.True(A.UseWale1())
        Assert.Equal(k, A.N2)
        Assert.Equal(P3.NODES(k).X, E.Last.X, 9)
        Assert.Equal(P3.NODES(k).Y, E.Last.Y, 9)
        Assert.Equal(P3.NODES(k).Z, E.Last.Z, 9)
    End Sub

    ' Job: the 3D structural check of a strut with two splays ending on it (Strut3DD.PerformStructuralChecks
    ' -> SetupSplayedStrutBeamChecksCompleteLoad). Each splay hangs half its weight on the strut where it
    ' ends, a third and two thirds along, and the moment at each is that of the simply supported strut
    ' under both point loads and its own weight w: V a (L - x) / L for a <= x, V (L - a) x / L for a > x,
    ' plus w x (L - x) / 2.
    <Fact>
    Public Sub StrutWithTwoSplaysTakesTheMomentOfBothSplays()
        Dim P3 = TestProjects.WizardProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        AddStrutBetweenTwoWalers(P3)
        Dim M = P3.Struts3D(0), n As Integer = P3.DesignSections(0).GetNumberOfStages
        Dim E = M.GetStartEndNodes(0, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3)
        Dim Lm As Double = Mod_Math.Node_DistancePlan(E(0), E(1))
        Dim X() As Double = {Lm / 3, 2 * Lm / 3}
        P3.Struts(M.SP_Index).BM.W = 0.5
        M.Reset_Support_Results(n)
        For k As Integer = 0 To 1
            M.Add_NewStrutSplay3D(P3.Struts3D, 1, n, M.Tag, P3)
            With P3.Struts3D.Last
                .OFFset1 = 3 + 6 * k
                .OFFset2 = X(k)
                .Reset_Support_Results(n)
                .MySupport.Lfree = 4.0 * (k + 1)
            End With
        Next
        Dim B As New List(Of MOD_TimberSections.Beam_Check), L As New List(Of MOD_Loads.BeamLoad)
        M.SetupSplayedStrutBeamChecksCompleteLoad(3, P3.Struts3D, P3.NODES, P3.GeneralInfo, P3.WallPerimeters, P3.WaleSegments, B, L, P3)
        Dim V() As Double = {P3.Struts3D(1).Return_Weight_ForceUnits(P3) / 2, P3.Struts3D(2).Return_Weight_ForceUnits(P3) / 2}
        Dim w As Double = M.Return_Weight_ForceUnits(P3) / Lm
        Assert.True(V(0) > 0 And V(1) > V(0))
        For i As Integer = 0 To 1
            Dim Mx As Double = w * X(i) * (Lm - X(i)) / 2
            For k As Integer = 0 To 1
                Mx += V(k) * If(X(k) <= X(i), X(k) * (Lm - X(i)), (Lm - X(k)) * X(i)) / Lm
            Next
            Assert.Equal(Mx, L(i).Mx, 6)
        Next
    End Sub

    ' Job: a plan node moved with struts on the plan (FRM_DrawPlanNew: "hydraulic struts exist ...
    ' regenerate?" and Yes, Strut3DD.AutocompleteHydStruts): a timber strut is no hydraulic strut, so
    ' the plan does not ask, and the regeneration passes over it without looking it up among the
    ' hydraulic struts.
    <Fact>
    Public Sub HydraulicStrutRegenerationPassesOverATimberStrut()
        Dim P3 = TestProjects.WizardProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        AddStrutBetweenTwoWalers(P3)
        P3.Struts3D(0).StrutSectionType = 2
        Assert.Empty(P3.HydraulicStruts)
        Assert.False(MOD_Struts3D.Strut3DD.HYDstrutExist(P3.Struts3D))
        MOD_Struts3D.Strut3DD.AutocompleteHydStruts(P3.Struts3D, P3)
        Assert.Empty(P3.Struts3D(0).HYDcomponents)
    End Sub

    ' Job: "Optimize" of a 3D strut (Strut3DD.OptimizeStrut3D) scales its load by the wall factor of
    ' its critical stage (Return_STR_SafetyFactor). A strut with more stages than its design section
    ' takes the section's last stage, and its factor, for the stages past it.
    <Fact>
    Public Sub StrutPastTheLastStageOfItsSectionTakesTheLastWallFactor()
        Dim P3 = TestProjects.WizardProject()
        Dim DS As MOD_DesignSectionClass.DesignSection = P3.DesignSections(0)
        Dim n As Integer = DS.GetNumberOfStages
        DS.Staging(0).S(n).UseWallFS = True
        DS.Staging(0).S(n).FS_STR_Wall = 1.3
        Dim T As New MOD_Struts3D.Strut3DD(True, P3)
        Assert.Equal(1.3, T.Return_STR_SafetyFactor(n + 1, DS, MOD_SteelCodes.SteelCodes(MOD_SteelCodes.SteelCodesListSelectable.AISC_360_16)))
    End Sub

    ' Job: a second strut added between the same two walers at the same place, 7 m along each, as the
    ' first one: both sit on one support point of each waler and share its reaction, 24.71 q (see above).
    <Fact>
    Public Sub TwoStrutsAtOnePointOfTheirWalersShareItsReaction()
        Dim P3 = TestProjects.WizardProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        AddStrutBetweenTwoWalers(P3)
        Dim T As New Strut3DD(True, P3) With {.UseWaleN1 = True, .N1 = P3.WaleSegments(0).N1, .OFFset1 = 7, .UseWaleN2 = True, .WL2_Index = 1, .N2 = P3.WaleSegments(1).N2, .OFFset2 = 7}
        T.Add_NewStrut3D(P3.Struts3D, 1, P3.DesignSections(0).GetNumberOfStages, P3)
        AnalyzeSectionsAndFrame(P3)
        Dim SP As MOD_Supports.Support = P3.DesignSections(0).Supports(0)
        Dim q As Double = SP.Fx(3) * Math.Cos(SP.Angle * Math.PI / 180) / SP.S
        Assert.All(P3.Struts3D, Sub(S) Assert.Equal(24.71 * q / 2, S.MySupport.FxST(3), 0.01 * 24.71 * q))
    End Sub

    ' Job: Report... with the 3D struts section, on the plan of two walers and a strut where the second
    ' waler is of a timber section: the report's input table of the wale segments (as MOD_Reports
    ' builds it) names that section.
    <Fact>
    Public Sub ReportNamesTheTimberSectionOfATimberWaler()
        Dim P3 = TestProjects.WizardProject()
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        AddStrutBetweenTwoWalers(P3)
        P3.TimberWalerSections.Add(New MOD_TimberSections.TimberSection With {.Name = "T 8x10"})
        P3.WaleSegments(1).WalerSectionType = 2
        Dim T(,) As String = Nothing
        P3.WaleSegments(0).GenerateInputTable(T, P3.WaleSegments, P3)
        Assert.Equal("T 8x10", T(2, 3))
    End Sub

    ' The plan's private member Name of V, called with Args.
    Private Shared Function CallPlan(ByVal V As FRM_DrawPlanNew, ByVal Name As String, ParamArray Args() As Object) As Object
        Return GetType(FRM_DrawPlanNew).GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(V, Args)
    End Function

    ' Job: a left click on an inclinometer graph on the plan (FRM_DrawPlanNew.Handle_InclinoGraphs_Clicks)
    ' selects it for dragging as an inclinometer graph, as a press on it does, not as a sensor graph.
    <Fact>
    Public Sub InclinometerGraphClickedOnThePlanIsSelectedAsOne()
        MainWindowTests.InMainWindow(TestProjects.WizardProject(), Sub(Main)
            Dim V As FRM_DrawPlanNew = Main.PlanView
            MOD_InclinoViewer.MySite = New Saite With {.Name = "Site"}
            Try
                V.InclinoGraphController.Items.Add(New InclinoGraphContainer With {.InclinoIndex = 0})
                V.InclinoGraphController.Items(0).MyGraph.MyDetectPath = New MOD_NewDrawingFunctions.DetectionPath(0, 0, 100, 100)
                GetType(FRM_DrawPlanNew).GetField("MouseCur", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(V, New Point(50, 50))
                Assert.True(CBool(CallPlan(V, "Handle_InclinoGraphs_Clicks", True, False, "")))
                Assert.Equal(FRM_DrawPlanNew.SEL_ITEM_INCLINOGRAPH, V.SEL_T)
                Assert.Equal(0, V.SEL_i)
            Finally
                MOD_InclinoViewer.MySite = Nothing
            End Try
        End Sub)
    End Sub

    ' Job: "Draw 2D design section" with the plan on the map (FRM_DrawPlanNew.Me_Move_GMP): after the
    ' second point the mouse moves out across the wall, and "Yes" to creating a design section from the
    ' line adds one; on the project plan Enter (HandleEnterPress) ends the line and asks the same.
    <Fact>
    Public Sub DesignSectionLineAnsweredYesAddsASection()
        Dim P3 = TestProjects.WizardProject()
        MainWindowTests.InMainWindow(P3, Sub(Main)
            Dim V As FRM_DrawPlanNew = Main.PlanView
            V.Refresh()
            Dim n As Integer = P3.DesignSections.Length
            Dim Xs = Enumerable.Range(0, 4).Select(Function(k) P3.NODES(k).X).ToList, Ys = Enumerable.Range(0, 4).Select(Function(k) P3.NODES(k).Y).ToList
            Dim B = P3.NODES(0).DetectPath.GRP.GetBounds(), C = P3.NODES(2).DetectPath.GRP.GetBounds()
            Dim L = CType(GetType(FRM_DrawPlanNew).GetField("tempLINE", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(V), ModBorings.SurfaceLine)
            L.PT = {New ModMain.Dpoint With {.X = Xs.Average, .Y = Ys.Average}, New ModMain.Dpoint}
            GetType(FRM_DrawPlanNew).GetField("ClickIs", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(V, 2)
            DeepCommandManager.Activate("PushDraw2DDesignsSection")
            Dim Pt As New Point(CInt(2 * C.X - B.X), CInt((B.Y + C.Y) / 2))
            Using DataTableTests.Answer("Yes")
                CallPlan(V, "Me_Move_GMP", V, New MouseEventArgs(MouseButtons.None, 0, Pt.X, Pt.Y, 0))
            End Using
            DeepCommandManager.ResetAllCommand()
            Assert.Equal(n + 1, P3.DesignSections.Length)
            ' On the plan, Enter ends the line (two clicks and the point following the cursor) and asks.
            L.PT = {New ModMain.Dpoint With {.X = Xs.Min - 5, .Y = Ys.Average}, New ModMain.Dpoint With {.X = Xs.Max + 5, .Y = Ys.Average}, New ModMain.Dpoint With {.X = Xs.Max + 5, .Y = Ys.Max + 20}}
            DeepCommandManager.Activate("PushDraw2DDesignsSection")
            Using DataTableTests.Answer("Yes")
                CallPlan(V, "HandleEnterPress", " ")
            End Using
            Assert.Equal(n + 2, P3.DesignSections.Length)
        End Sub)
    End Sub

    ' Job: a double-click on the plan where one basement wall and a design section line meet
    ' (FRM_DrawPlanNew.HandleDoubleClickItemDetected with two items): the wall's editor opens.
    <Fact>
    Public Sub BasementWallDoubleClickedWithAnotherItemOpensItsEditor()
        Dim P3 = TestProjects.WizardProject()
        MainWindowTests.InMainWindow(P3, Sub(Main)
            P3.BasementWalls.Add(New MOD_BasementWall.BasementWall With {.NAME = "BW 1"})
            Dim D As New DetectionCollection With {.valDS = New List(Of Integer) From {0}, .valBasementWalls = New List(Of Integer) From {0}}
            FormTests.OnDialog(Of FRM_BasementWall)(Sub(F) F.BTN_Cancel.PerformClick(), Sub() CallPlan(Main.PlanView, "HandleDoubleClickItemDetected", 1, D, P3))
        End Sub)
    End Sub

    ' Job: a strut between two walers (30 m long) ticked to generate multiple struts, 5 m apart, in its
    ' dialog: the plan draws one every 5 m from 7 m along the walers as far as they reach, the last at
    ' 27 m, where a single strut placed 27 m along each would be.
    <Fact>
    Public Sub MultipleStrutIsDrawnAlongItsWalers()
        Dim P3 = TestProjects.WizardProject()
        MainWindowTests.InMainWindow(P3, Sub(Main)
            AddStrutBetweenTwoWalers(P3)
            Dim V As FRM_DrawPlanNew = Main.PlanView, S = P3.Struts3D(0)
            V.TBC_Stages.SelectedIndex = 3
            S.GenMultiple = True : S.S = 5
            V.Refresh()
            Dim Multiple = S.DetectPath.GRP.GetBounds()
            S.GenMultiple = False : S.OFFset1 = 27 : S.OFFset2 = 27
            V.Refresh()
            Assert.Equal(S.DetectPath.GRP.GetBounds(), Multiple)
        End Sub)
    End Sub

    ' Job: the net length of a strut between two walers (a hydraulic strut's autocomplete,
    ' Strut3DD.Return_NetLengthMinusWalersAndConnectors). The walers face each other on plan nodes
    ' 10 apart, on no wall perimeter, and use the project's second waler section, 60 cm wide: the strut loses
    ' 0.6 m at each end and is 8.8 m long. Such a waler given a custom angle of 30 degrees (its
    ' azimuth 60) carries it into the axial loads from its supports.
    <Fact>
    Public Sub WalersOffAPerimeterKeepTheirSectionAndCustomAngle()
        Dim P3 = TestProjects.SandProject()
        MOD_Wales.SetDefaultWales(P3.WaleSections, P3)
        ReDim Preserve P3.WaleSections(1)
        MOD_Wales.WaleSection_Copy(P3.WaleSections(0), P3.WaleSections(1))
        P3.WaleSections(1).BM.bf = 60
        ReDim P3.NODES(3)
        P3.NODES(1).X = 30 : P3.NODES(2).Y = 10 : P3.NODES(3).X = 30 : P3.NODES(3).Y = 10
        For Each k In {(1, 0), (2, 3)}
            P3.WaleSegments.Add(New MOD_Wales3D.WaleSegment(True, P3) With {.N1 = k.Item1, .N2 = k.Item2, .WL_Index = 1, .Z = 97})
        Next
        Dim T As New Strut3DD(True, P3) With {.UseWaleN1 = True, .N1 = 0, .OFFset1 = 7, .UseWaleN2 = True, .WL2_Index = 1, .N2 = 2, .OFFset2 = 7}
        Assert.Equal(8.8, T.Return_NetLengthMinusWalersAndConnectors(P3.NODES, P3.GeneralInfo, 0, 0, False, P3.WaleSegments, 0, P3), 9)
        P3.WaleSegments(0).UseCustomAngle = True : P3.WaleSegments(0).CustomAngle = 30
        Assert.Equal(60.0, P3.WaleSegments(0).WaleSegment_AzAngle(P3.WaleSections, P3.DesignSections, P3.WallPerimeters))
    End Sub

End Class
