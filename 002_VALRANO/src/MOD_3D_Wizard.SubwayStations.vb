' Places subway stations along an alignment from plan clicks and turns them into 3D excavation
' models. The placement methods snap clicked points onto the alignment's path polyline. They then
' build a rectangular, circular or cloned StationTemplate and append it to the alignment's
' Stations list. The Adjust methods rebuild an existing template's outline while the second point
' moves. Generation walks u.Stations and builds a perimeter, design section, wall data and 3D
' model for each cut-and-cover station, then a tunnel network from the alignment. Project
' initialization and the 3D level reset run only after all station geometry exists.
Imports VALRANO.ModMain
Imports VALRANO.MOD_GoogleMapsImports
Imports VALRANO.MOD_2Dplan3Dmodel
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MOD_DesignSections
Imports VALRANO.MOD_RC_Slab
Imports VALRANO.MOD_Soils
Imports VALRANO.MOD_Perimeters

Partial Module MOD_3D_Wizard
    Partial Public Class WizardDeepEX3D
        ''' <summary>
        ''' TYPE 0 makes a rectangle between two snapped points, TYPE 1 a circle centred on the
        ''' snapped first point, and TYPE 2 a copy of template o at the snapped first point; any
        ''' other value adds nothing. Each new station is named from the current count, so with two
        ''' stations present the next is "Station 3".
        ''' </summary>
        Public Shared Sub HandleSubwayStationAdding(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, _
                                                    ByRef u As SubwayAlignment, ByRef TYPE As Integer, ByRef o As StationTemplate, _
                                                    ByRef tempWidth As Double)

            Select Case TYPE
                Case 0
                    Dim AlignPath As List(Of Node3D)
                    AlignPath = u.GenereratePathPointList()
                    Dim FromIndex As Integer = -1
                    Dim FromPointAdjusted As Node3D
                    Dim ToPointAdjusted As Node3D
                    ' The same FromIndex variable goes to both projections, so any value the first
                    ' call writes into it is what the second call receives.
                    FromPointAdjusted = ProjectionPointAtPath(AlignPath, x1, y1, FromIndex)
                    ToPointAdjusted = ProjectionPointAtPath(AlignPath, x2, y2, FromIndex)
                    ' A click that cannot be projected onto the path returns Nothing, and then no
                    ' station is added.
                    If FromPointAdjusted Is Nothing OrElse ToPointAdjusted Is Nothing Then Exit Sub

                    ' Length is the plan distance between the snapped points, and the angle sets
                    ' the rectangle's long axis along that chord; snapped points (0,0) and (30,40)
                    ' give length 50.
                    Dim newlength As Double = Node_DistancePlan(FromPointAdjusted, ToPointAdjusted)
                    Dim o1 As New StationTemplate With {.Length = newlength, .width = tempWidth}
                    o1.PointOfRef = FromPointAdjusted.Clone()
                    o1.GENERAL_SHAPE_TYPE = TYPE

                    Dim AnF As Double = FindAnglefromX(FromPointAdjusted, ToPointAdjusted)
                    o1.AngleFromX = AnF
                    o1.addRectangle(newlength, tempWidth)
                    o1.Name = "Station " & u.Stations.Count + 1
                    Dim l As Double = 0
                    ' The chainage of the reference point along the alignment is stored so the
                    ' station can be located by position later.
                    l = u.GetNodeStationAtProjection(o1.PointOfRef)
                    o1.StationLengthPosition = l
                    u.Stations.Add(o1)
                Case 1
                    Dim AlignPath As List(Of Node3D)
                    AlignPath = u.GenereratePathPointList()
                    Dim FromIndex As Integer = -1
                    Dim FromPointAdjusted As Node3D
                    Dim ToPointAdjusted As Node3D
                    FromPointAdjusted = ProjectionPointAtPath(AlignPath, x1, y1, FromIndex)
                    ' The second point is not snapped, so the radius runs from the snapped centre
                    ' to the raw cursor position and the circle may extend off the alignment.
                    ToPointAdjusted = New Node3D With {.X = x2, .Y = y2}
                    If FromPointAdjusted Is Nothing Then Exit Sub
                    Dim newlength As Double = Node_DistancePlan(FromPointAdjusted, ToPointAdjusted)
                    ' Length, width and Radius all receive the same radius value, and the angle is
                    ' fixed at 0.
                    Dim o1 As New StationTemplate With {.Length = newlength, .width = newlength, .Radius = newlength}
                    o1.PointOfRef = FromPointAdjusted.Clone()
                    o1.GENERAL_SHAPE_TYPE = TYPE

                    Dim AnF As Double = 0.0
                    o1.AngleFromX = AnF
                    o1.AddCircle(newlength)
                    o1.Name = "Station " & u.Stations.Count + 1
                    Dim l As Double = 0
                    l = u.GetNodeStationAtProjection(o1.PointOfRef)
                    o1.StationLengthPosition = l
                    u.Stations.Add(o1)
                Case 2
                    ' When no template is supplied nothing happens. The clone keeps the template's
                    ' outline, size and angle; only the reference point, chainage, shape type and
                    ' name are replaced.
                    If Not o Is Nothing Then
                        Dim newc As New StationTemplate
                        newc = o.Clone()
                        Dim AlignPath As List(Of Node3D)
                        AlignPath = u.GenereratePathPointList()
                        Dim FromIndex As Integer = -1
                        Dim FromPointAdjusted As Node3D = ProjectionPointAtPath(AlignPath, x1, y1, FromIndex)
                        If FromPointAdjusted Is Nothing Then Exit Sub
                        newc.PointOfRef = FromPointAdjusted.Clone()
                        Dim l As Double = 0
                        l = u.GetNodeStationAtProjection(newc.PointOfRef)
                        newc.StationLengthPosition = l
                        newc.GENERAL_SHAPE_TYPE = TYPE
                        newc.Name = "Station " & u.Stations.Count + 1
                        u.Stations.Add(newc)
                    End If
                Case Else
            End Select
        End Sub
        ''' <summary>
        ''' Rebuilds a rectangle while dragging. The end point is snapped to the alignment when
        ''' projection succeeds and falls back to the raw cursor otherwise. PointOfRef stays fixed,
        ''' and the point list is cleared before rebuilding so the outline is not appended twice.
        ''' </summary>
        Public Shared Sub AdjustSubwayStationRect(ByRef x2 As Double, ByRef y2 As Double, _
                                                  ByRef u As SubwayAlignment, ByRef TYPE As Integer, ByRef o As StationTemplate, _
                                                  ByRef tempWidth As Double)
            ' MyIndx starts at 0 here, unlike the -1 used by the placement code.
            Dim MyIndx As Integer
            Dim AlignPath As List(Of Node3D)
            AlignPath = u.GenereratePathPointList()

            Dim ToPointAdjusted As Node3D = ProjectionPointAtPath(AlignPath, x2, y2, MyIndx)
            Dim ToPointN3D As New Node3D With {.X = x2, .Y = y2}
            If Not ToPointAdjusted Is Nothing Then
                ToPointN3D = ToPointAdjusted.Clone()
            End If
            Dim newlength As Double = Node_DistancePlan(o.PointOfRef, ToPointN3D)
            Dim AnF As Double = FindAnglefromX(o.PointOfRef, ToPointN3D)
            o.Points.Clear()
            o.AngleFromX = AnF
            o.addRectangle(newlength, tempWidth)
        End Sub
        ''' <summary>
        ''' The radius is the plan distance from the fixed PointOfRef to the raw cursor, with no
        ''' snapping. The angle is reset to 0 before the circle is rebuilt.
        ''' </summary>
        Public Shared Sub AdjustSubwayStationCircular(ByRef x2 As Double, ByRef y2 As Double, _
                                                      ByRef u As SubwayAlignment, ByRef TYPE As Integer, ByRef o As StationTemplate)
            Dim ToPointN3D As New Node3D With {.X = x2, .Y = y2}
            Dim newlength As Double = Node_DistancePlan(o.PointOfRef, ToPointN3D)
            o.Points.Clear()
            o.AngleFromX = 0
            o.Points.Clear()
            o.AddCircle(newlength)
        End Sub

        ''' <summary>
        ''' For rectangular and circular templates, only PointOfRef moves to the projection of the
        ''' click, and only when projection succeeds. Points and StationLengthPosition are left
        ''' unchanged, and type 2 does nothing.
        ''' </summary>
        Public Shared Sub HandleSubwayStationSetPointOfReference(ByRef x1 As Double, ByRef y1 As Double, _
                                                                 ByRef u As SubwayAlignment, ByRef TYPE As Integer, _
                                                                 ByRef o As StationTemplate, ByRef tempWidth As Double)
            Select Case TYPE
                Case 0, 1
                    Dim AlignPath As List(Of Node3D)
                    AlignPath = u.GenereratePathPointList()
                    Dim FromIndex As Integer = -1
                    Dim FromPointAdjusted As Node3D

                    FromPointAdjusted = ProjectionPointAtPath(AlignPath, x1, y1, FromIndex)
                    If Not FromPointAdjusted Is Nothing Then
                        o.PointOfRef = FromPointAdjusted.Clone()
                    End If
                Case 2
            End Select
        End Sub
        ''' <summary>
        ''' Station geometry is built first. Unless skipped, the project is then re-initialized and
        ''' wall perimeters and supports are refreshed. Levels are reset in either case, and the
        ''' upper bound of DesignSections is stored so the last design section tab gets selected.
        ''' </summary>
        Public Shared Sub Generate3DItemsFromSubwayLine(ByRef u As SubwayAlignment, ByRef P3 As Project3D_Deep,
                                                        ByVal OptAddStationStruct As Boolean, Optional SkipProject3DInitialization As Boolean = False)
            Generate3DStationsFromSubwayStations(u, P3, OptAddStationStruct)
            If SkipProject3DInitialization = False Then
                P3.InitializeFromProject()
                P3.UpdateWallPerimetersInModel()
                P3.UpdateSupportsInModel(False)
            End If
            P3.RESET_3D_LEVELS()
            ModMain.UpdateSelectLastDesignSectionTab = P3.DesignSections.GetUpperBound(0)
        End Sub
        Public Shared Sub Generate3DStationsFromSubwayStations(ByRef u As SubwayAlignment, ByRef P3 As Project3D_Deep,
                                                                   ByVal OptAddStationStruct As Boolean)
            ' j is passed ByRef to every station call and then to the tunnel generation, so
            ' whatever those calls write into it carries forward.
            Dim j As Integer = 0

            For Each o As StationTemplate In u.Stations
                Generate3DStationTemplateAndLine(u, o, j, P3, OptAddStationStruct)
            Next
            ' Tunnel errors are caught and shown in a message box, and stations already generated
            ' remain in the project. The network is regenerated and added only when it has items.
            ' Geotechnical sections are generated only when the alignment has a GeoSectionTag.
            Try
                Dim NewSubLine As UtilityNetwork = GenerateTunnelItemLinesFromSubwayLine(u, 0, j, P3)
                If NewSubLine.Items.Count > 0 Then
                    UtilityNetwork.Regenerate(P3.GeneralInfo, P3.Linings, P3.TunnelSections, NewSubLine)
                    'Generate Tunnel Geotechnical Cross Sections Data
                    If u.GeoSectionTag <> "" Then
                        GenerateGeotechSectionsAlongTunnel(NewSubLine, P3, "Tunnel " & NewSubLine.NAME)
                    End If
                    P3.UtilityNetworks.Add(NewSubLine)
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ": Error tunnel generation")
            End Try


        End Sub

        ''' <summary>
        ''' Generates a single station with the same finishing sequence as the whole-line method.
        ''' </summary>
        Public Shared Sub Generate3DStationSOE(ByRef u As SubwayAlignment, ByRef o As StationTemplate, ByRef MyN0 As Integer,
                                               ByRef P3 As Project3D_Deep,
                                               ByVal OptAddStationStruct As Boolean, Optional SkipProject3DInitialization As Boolean = False)
            Generate3DStationTemplateAndLine(u, o, MyN0, P3, OptAddStationStruct)
            If SkipProject3DInitialization = False Then
                P3.InitializeFromProject()
                P3.UpdateWallPerimetersInModel()
                P3.UpdateSupportsInModel(False)
            End If
            P3.RESET_3D_LEVELS()
            ModMain.UpdateSelectLastDesignSectionTab = P3.DesignSections.GetUpperBound(0)
        End Sub
        Public Shared Sub Generate3DStationTemplateAndLine(ByRef u As SubwayAlignment, ByRef o As StationTemplate, ByRef MyN0 As Integer,
                                                           ByRef P3 As Project3D_Deep,
                                                           ByVal OptAddStationStruct As Boolean)
            ' Only construction type 0 produces geometry here; any other value also does nothing.
            Select Case o.CONSTRUCTION_TYPE
                Case 0
                    Generate3DExcavationFromStationTemplate(u, o, MyN0, P3, OptAddStationStruct)
                Case 1  'we don't create temporaty tunnel DS for station NATM. These DP data are created based on tunnel alignment so is natm
                Case 2 ' we have special cases of tunnel stations using access of cut and cover. Create these DS
            End Select

        End Sub

        ''' <summary>
        ''' Builds the station's plan perimeter and, when DS_INDEX is negative, creates and
        ''' configures a new design section sized from topography, borings and the station base. It
        ''' then hands both to Gen3D_ModelWizard and optionally adds basement walls.
        ''' </summary>
        Public Shared Sub Generate3DExcavationFromStationTemplate(ByRef u As SubwayAlignment, ByRef o As StationTemplate, ByRef MyN0 As Integer,
                                                                  ByRef P3 As Project3D_Deep,
                                                                  ByVal OptAddStationStruct As Boolean, Optional ByRef DS_INDEX As Integer = -1)


            Dim p As New Perimeter3D
            Dim vPRR As List(Of Node3D) = o.GenerateNodes
            Dim MyN01 As Integer = -1
            Dim MyN1, hN1 As Integer
            ' MyN1 starts at the current upper bound of NODES and is incremented once per AddNode,
            ' so each perimeter entry matches the node just appended.
            MyN1 = P3.NODES.GetUpperBound(0)
            hN1 = MyN1
            Dim hi As Integer
            If o.GENERAL_SHAPE_TYPE <> 1 Then
                ' The last node from GenerateNodes is not added. Node names look like "NStation
                ' 1-0" for the first node of "Station 1".
                For hi = 0 To vPRR.Count - 2
                    MyN01 = MyN01 + 1
                    vPRR(hi).Name = "N" & o.Name & "-" & MyN01
                    MyN1 = MyN1 + 1
                    P3.AddNode(vPRR(hi))
                    p.AddNode(MyN1)
                Next
                ' The perimeter is forced into clockwise order before it is stored.
                If p.IsClockWise(P3.NODES, P3.NODES_VAR) = False Then
                    p.ReverseOrder(False, "")
                End If
            Else
                ' Circular stations get a perimeter generated around PointOfRef with the template
                ' Radius instead of the template nodes, but vPRR(0) is still used below for the
                ' boring search.
                Gen3D_WizardCircularPerimeter(p, P3.NODES, P3.NODES_VAR, o.PointOfRef.X, o.PointOfRef.Y, 0, o.Radius, 12, True)
            End If
            p.Name = "Station " & o.Name
            Project3D_Deep.AdjustPerimeterElevationsForTopo(p, P3)

            P3.Perimeters3D.Add(p)
            Dim MyPerimeterIndex As Integer = P3.Perimeters3D.Count - 1
            Dim DS_idx As Integer = DS_INDEX
            Dim ds1 As DesignSection
            Dim GenFlag As Boolean
            If DS_INDEX < 0 Then
                ADD_DesignSectionEmpty(P3.DesignSections, False, P3)
                DS_idx = P3.DesignSections.GetUpperBound(0)
                ' ELTOP is the highest perimeter node elevation after the topography adjustment,
                ' rounded to two decimals; nodes at 101.237 and 102.004 give 102.0.
                Dim ELTOP As Double = P3.NODES(p.N1(0)).Z, i As Integer
                If p.N1.GetUpperBound(0) > 0 Then
                    For i = 1 To p.N1.GetUpperBound(0)
                        ELTOP = Math.Max(ELTOP, P3.NODES(p.N1(i)).Z)
                    Next
                End If
                ELTOP = Math.Round(ELTOP, 2)
                ds1 = P3.DesignSections(DS_idx)
                Dim lsL As List(Of Integer)
                ' The nearest boring becomes the section's boring when any is returned; otherwise
                ' BoringIndex keeps its existing value.
                lsL = P3.GetBoringListClosest(vPRR(0).X, vPRR(0).Y, 3)
                If lsL.Count > 0 Then
                    ds1.BoringIndex = lsL(0)
                End If
                ' The first stage's wall section is the default, and it is replaced only when the
                ' tag matches an existing wall section.
                Dim WALL_SECTION_min As Integer = ds1.Staging(0).MyWall.MyWallIndex
                If o.WALL_SECTION_TAG <> "" Then
                    Dim tWallIndex As Integer = GetWallSectionIndexByTag(P3.WallSections, o.WALL_SECTION_TAG)
                    If tWallIndex >= 0 Then
                        WALL_SECTION_min = tWallIndex
                    End If
                End If
                Dim tTempArr As New List(Of Double)
                Dim wall_e_top As Double = 10, wall_e_dist As Double = 8, WALL_PILE_SECT_INDEX As Integer = -1
                ' Et is the retained height from the top down to the station base, never below
                ' zero. When UnitSystem is above 1, the spacing and extra-length defaults switch
                ' to the smaller values.
                Dim Et As Double = Math.Max((ELTOP - o.EL_BASE), 0.0)
                Dim extraEtAHeadofFirstBoringUnderStationBase As Double = 5.0
                If P3.GeneralInfo.UnitSystem > 1 Then
                    wall_e_top = 3.5
                    wall_e_dist = 3.0
                    extraEtAHeadofFirstBoringUnderStationBase = 1.5
                End If
                Dim Et1 As Double = Et
                Dim EtLAG As Double
                Dim HasLagging As Boolean
                ' For embed type 0, boring layers from index 1 are scanned, and each soil type 5
                ' layer resets Et to the depth of that layer's top, so the last one found wins.
                ' For example, ELTOP 100 and a layer at 88 give 12, floored at 15% of the original
                ' Et. Otherwise, Et 20 gives EtLAG = max(7, 10) = 10.
                If o.WALL_EMBED_TYPE = 0 Then
                    Dim BORING1 As Boring
                    BORING1 = P3.Borings(ds1.BoringIndex)
                    Dim ii As Integer
                    For ii = 1 To BORING1.MyLayers.Count - 1
                        If P3.Soils(BORING1.MyLayers(ii).LayerIndx).SoilType = 5 Then
                            Et = ELTOP - BORING1.MyLayers(ii).EL
                            Et = Math.Max(Et, 0.15 * Et1)
                            EtLAG = extraEtAHeadofFirstBoringUnderStationBase
                            HasLagging = True
                        End If
                    Next
                Else
                    EtLAG = Math.Max(Et * 0.35, wall_e_top)
                End If

                ' CInt rounds to the nearest whole number: Et 20, spacing 8 and step 10 give 1.2,
                ' so 1.
                Dim WALL_EXC_NUM As Integer = CInt((Et - wall_e_dist) / wall_e_top)
                Dim i2 As Integer
                ' The first stage's depth of water below the left surface is kept. Surfaces are
                ' then moved to ELTOP and water is placed at that same depth; surface 50 and water
                ' 45 give 5, so ELTOP 102 puts water at 97. Wall length is Et + EtLAG rounded to a
                ' whole value.
                Dim WaterDifPermanentELL As Double = ds1.Staging(0).S(0).GetSurfaceELleft - ds1.Staging(0).S(0).Water.Z

                For i2 = 0 To ds1.GetNumberOfWalls
                    Call ds1.SetDpointArrayY(ds1.Staging(i2).S(0).SurfaceL, ELTOP)
                    Call ds1.SetDpointArrayY(ds1.Staging(i2).S(0).SurfaceR, ELTOP)
                    ds1.Staging(i2).S(0).Water.Z = ELTOP - WaterDifPermanentELL
                    ds1.Staging(i2).S(0).Water.Zexc = ELTOP - WaterDifPermanentELL
                    ds1.Staging(i2).MyWall.Top = ELTOP
                    ds1.Staging(i2).MyWall.L = Math.Round((Et + EtLAG), 0)
                Next i2

                ' Top supports apply when TYPE_SUPPORT is 1. The excavation width is passed only
                ' for rectangles, and circles pass support type -1.
                Dim haveTopsupports As Boolean
                If o.TYPE_SUPPORT = 1 Then haveTopsupports = True

                Dim excWidth As Double = -1.0
                If o.GENERAL_SHAPE_TYPE = 0 Then
                    excWidth = o.width
                End If
                Dim o_TYPE_SUPPORT = o.TYPE_SUPPORT
                If o.GENERAL_SHAPE_TYPE = 1 Then
                    o_TYPE_SUPPORT = -1
                End If

                Dim vCenter As New Node3D
                Dim dx As Double = 0.0
                Select Case o.GENERAL_SHAPE_TYPE
                    Case 0
                        ' The FRM_Wizard object receives the section index and the sizing values
                        ' and is not used again in this method.
                        Dim FRMa As New FRM_Wizard(DS_idx, Et, WALL_EXC_NUM, o_TYPE_SUPPORT, haveTopsupports, excWidth)



                        ' The section is placed half the station length from the fourth template
                        ' node along the station axis; length 40 at angle 0 moves it 20 in X. The
                        ' section shifts in X so its first wall sits at that X, Y is set directly,
                        ' and AngleFromY is the angle in degrees minus 90.
                        vCenter = vPRR(3).Clone()
                        vCenter.X += o.Length * 0.5 * Math.Cos(o.AngleFromX)
                        vCenter.Y += o.Length * 0.5 * Math.Sin(o.AngleFromX)

                        dx = vCenter.X - ds1.MyWall(0).X
                        Call ds1.MoveDX(dx)
                        ds1.Staging(0).MyWall.Y = vCenter.Y
                        ds1.AngleFromY = DEG(o.AngleFromX) - 90
                    Case 1
                        ' ShapeType 2 is set both before and after the wizard, and the wall Y is
                        ' placed one radius below the centre.
                        ds1.ShapeType = 2
                        Dim FRMa As New FRM_Wizard(DS_idx, Et, WALL_EXC_NUM, o_TYPE_SUPPORT, haveTopsupports, excWidth)

                        vCenter = o.PointOfRef.Clone()
                        dx = vCenter.X - ds1.MyWall(0).X

                        Call ds1.MoveDX(dx)
                        ds1.Staging(0).MyWall.Y = o.PointOfRef.Y - o.Radius

                        ds1.AngleFromY = DEG(o.AngleFromX) - 90
                        ds1.ShapeType = 2


                    Case 2

                        Dim FRMa As New FRM_Wizard(DS_idx, Et, WALL_EXC_NUM, o_TYPE_SUPPORT, haveTopsupports, excWidth)


                End Select

                ' Without lagging, Et is recomputed from the final stage excavation level the
                ' wizard produced, and every wall is relengthened. Bottom is then lowered to at
                ' least three steps below the wall toe; top 100, length 25 and step 10 give 45, so
                ' a bottom at 50 becomes 45.
                If Not HasLagging Then
                    Et = ELTOP - ds1.GetExcavationLevel(0, ds1.GetNumberOfStages)
                    EtLAG = Math.Max(Et * 0.35, wall_e_top)


                    Dim i3 As Integer
                    For i3 = 0 To ds1.GetNumberOfWalls
                        ds1.Staging(i3).MyWall.L = Math.Round((Et + EtLAG), 0)
                    Next i3
                    If ds1.ProjectInfo.Bottom >= ds1.Staging(0).MyWall.Top - ds1.Staging(0).MyWall.L - wall_e_top * 3.0 Then
                        ds1.ProjectInfo.Bottom = ds1.Staging(0).MyWall.Top - ds1.Staging(0).MyWall.L - wall_e_top * 3.0
                    End If
                    If OptAddStationStruct Then
                        WizardDEEP2D.GenerateStationSlabsWallsSubwaySettings(ds1, DS_idx, P3)
                    End If
                Else
                    ' With lagging, the wall lengths set before the wizard are kept and ds1 is
                    ' re-read from the list.
                    ds1 = P3.DesignSections(DS_idx)
                End If
            End If

            Select Case o.GENERAL_SHAPE_TYPE
                Case 0
                    GenFlag = False
                Case 1
                Case 2
            End Select

            Dim GenPerWalls As Integer = -1, PerAt As Integer = -1, RD_MIN As Double = 50

            Dim hGradeAdjust As Integer = 0


            ' The wizard receives the new perimeter index and design section, and GenPerWalls
            ' starts at -1. AddBasementWallsToPerimeter below uses whatever value the wizard
            ' leaves in GenPerWalls.
            Gen3D_ModelWizard(MyPerimeterIndex, PerAt, GenPerWalls, ds1, DS_idx, hGradeAdjust, P3.Perimeters3D, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments,
                                  P3.Surfaces3D, False, MyN0, GenFlag, True, RD_MIN, 0, False, True, 0, True, False,
                                  Nothing, Nothing, False, 0, 0, P3)
            If OptAddStationStruct Then
                AddBasementWallsToPerimeter(GenPerWalls, P3, -1.0)
            End If

        End Sub
    End Class
End Module
