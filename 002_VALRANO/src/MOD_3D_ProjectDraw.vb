' Draws the plan view of a deep-excavation project for stage MyN onto a GDI+ Graphics surface. It
' paints in a fixed order, so later layers cover earlier ones: the background map and images, then
' terrain, surfaces and slabs, linear utilities, walls, struts, wales, connections, anchors,
' loads, the soil-statistics map, settlement results, nodes, borings, geology sections,
' dimensions, strut results and axes. Most layers sit in their own Try block with an empty Catch,
' so a failing layer is skipped silently and the others still draw. Shared flags such as
' ShowDebugStrutGen, Show_Assumptions, ShowAxes and the settlement display options decide which
' optional layers appear.
Imports System.Drawing.Drawing2D
Imports GMap.NET.MapProviders

Partial Module MOD_3D_ProjectDraw

    ''' <summary>
    ''' Module-wide display flags for showing all levels and black-and-white output, both off by
    ''' default.
    ''' </summary>
    Public D3_ShowAllLevels As Boolean = False
    Public D3_ShowBlackWhite As Boolean = False

    Partial Public Class ProjectPlanDraw


        ''' <summary>
        ''' Shared switch: when True, Draw_ProjectPlan adds the waler-generation debug overlay right
        ''' after the wales.
        ''' </summary>
        Public Shared ShowDebugStrutGen As Boolean

        ''' <summary>
        ''' MyN is the stage index passed to every layer, MyXo/MyYo is the pixel origin and MyG
        ''' holds the graph settings. OptDrawBlackWhite suppresses the colored surface fill, and the
        ''' form size is used only by the georeferenced map.
        ''' </summary>
        Public Shared Sub Draw_ProjectPlan(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByRef WP As List(Of WallPerimeter), ByRef DS() As DesignSection, ByRef F As List(Of Footing), ByRef B As List(Of Building), ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting, ByRef MyHeight As Integer, ByRef MyWidth As Integer, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Xc As Double, ByRef Yc As Double, ByRef SCLP As Double, ByVal ShowLoads As Boolean, ByVal ShowName As Boolean, ByRef MyCurrentLevel As Integer, ByRef OptShowAll As Boolean, ByRef MyDrawResults() As Boolean, ByRef OptDrawBlackWhite As Boolean, ByRef OptShowStrutNames As Boolean, ByRef OptShowSections As Boolean, ByRef SESTPLAN As SoilStatPlanMap, ByRef P3 As Project3D_Deep, ByRef MyFormWidth As Integer, ByRef MyFormHeight As Integer)

            ' The georeferenced background map is drawn only when MapSourceType is 2, and first,
            ' so every later layer paints over it.
            If P3.MapRef.MapSourceType = 2 Then
                P3.MapRef.DrawImageWithGeoref(g, MyXo, MyYo, MyG, MyFormWidth, MyFormHeight, P3.GeneralInfo)
            End If

            ' Plan images are drawn next, still beneath all model content.
            ProjectPlanImage.DrawImages(PlanImages, g, MyG, 150, MyXo, MyYo)

            Dim PBluePrint = New Pen(Color.Red)
            Dim i As Integer, j As Integer, k As Integer, FCX As Double, FCY As Double, hX As Integer, ConvD As Double, BasementLevel As Double
            ' fntpnt2 is the font used below for the PT point label, the sensor result notes and
            ' the axes.
            Dim fntpnt1 As New Font("Verdana", 7)
            Dim fntpnt2 As New Font("Verdana", 9)
            Dim fntpnt3 As New Font("Verdana", 11)
            Dim IsActive As Boolean = True


            ' The lowest level for this stage and current level, passed on to the strut, wale,
            ' connection and anchor layers.
            BasementLevel = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)

            'EXACT DRAWING PROCEDURE
            Plan_Scales(MyG, Xc, Yc, SCLP, MyWidth, MyHeight)
            ' Unit conversion factor scaled to the plan: ConvDX 1 with SCLP 0.5 gives 0.5. Walls,
            ' struts and wales receive it.
            ConvD = MyI.ConvDX * SCLP


            'draw DTM
            Try
                ' Terrain goes first among the model layers, so surfaces and slabs cover it.
                DrawElevationDTM(g, MyG, MyXo, MyYo, P3)
            Catch ex As Exception

            End Try


            'FILL PLAN surfaces
            Try
                ' In black-and-white mode the colored 3D surfaces are skipped, while slabs are
                ' still drawn.
                If Not OptDrawBlackWhite Then
                    DrawPlan_3Dsurfaces(MyN, g, P3.NODES, P3.NODES_VAR, P3.Perimeters3D, P3.Surfaces3D, MyXo, MyYo, MyG, MyI, SCLP)
                End If
            Catch ex As Exception

            End Try

            'FILL PLAN SLABS
            Try
                DrawPlan_3DSlabs(g, MyN, P3.Slabs3D, P3.NODES, P3.NODES_VAR, P3.Perimeters3D, P3.Surfaces3D, MyXo, MyYo, MyG, MyI, SCLP, P3)
            Catch ex As Exception

            End Try

            ' The lines (tunnels semi-transparent) over the ground surfaces, which would hide them.
            Try
                ' Embankment lines and utility networks share one routine, each call in its own
                ' Try, so a failure in one leaves the other intact.
                DrawUtilityLinesPlan.DrawUtilityPlans(g, P3.EmbankmentLines, MyG, MyXo, MyYo, MyN)
            Catch ex As Exception

            End Try

            Try
                DrawUtilityLinesPlan.DrawUtilityPlans(g, P3.UtilityNetworks, MyG, MyXo, MyYo, MyN)
            Catch ex As Exception

            End Try

            Try
                ' All subway lines share one solid blue pen 3 pixels wide.
                If P3.SubwayLines.Count > 0 Then
                    Dim SubwayPen = New Pen(Color.Blue, 3)
                    SubwayPen.DashStyle = DashStyle.Solid

                    For i = 0 To P3.SubwayLines.Count - 1
                        P3.SubwayLines(i).Draw(g, MyG, SubwayPen, -1, MyXo, MyYo)
                    Next
                End If
            Catch ex As Exception

            End Try

            Try
                If P3.UtilityLines.Count > 0 Then
                    For i = 0 To P3.UtilityLines.Count - 1
                        ' Each utility line gets its own 3-pixel pen in that line's color.
                        Dim UtilityPen = New Pen(P3.UtilityLines(i).MyColor, 3)
                        UtilityPen.DashStyle = DashStyle.Solid
                        P3.UtilityLines(i).Draw(g, MyG, UtilityPen, -1, MyXo, MyYo)
                    Next
                End If
            Catch ex As Exception

            End Try

            'DRAW BASEMENT WALL ARROW
            Try
                DrawBasementWallsPlan(P3.BasementWalls, g, MyN, MyG, MyXo, MyYo, True)
            Catch ex As Exception

            End Try

            'FILL PLAN DESIGN SECTIONS
            Try
                For j = 0 To WP.Count - 1
                    ' hX starts as the wall's own index and is later capped by its design section.
                    hX = WP(j).W_Index

                    IsActive = True
                    ' Walls without UserActive are always drawn. Otherwise the per-stage flag is
                    ' read with the stage clamped to the array's upper bound: MyN 7 with upper
                    ' bound 4 reads IsActive(4).
                    If WP(j).UserActive Then
                        IsActive = WP(j).IsActive(Math.Min(MyN, WP(j).IsActive.GetUpperBound(0)))
                    End If

                    If IsActive = True Then
                        ' Caps the wall index at GetNumberOfWalls of the linked design section, so
                        ' a wall index of 5 in a section with 3 walls uses 3.
                        hX = Math.Min(hX, DS(WP(j).DS_Index).GetNumberOfWalls())
                        ' A single Try wraps the whole loop, so an exception in one wall ends
                        ' drawing of every wall after it.
                        WP(j).Draw(g, DS(WP(j).DS_Index).GetWallSection(hX, P3), P3.NODES, P3.NODES_VAR, MyG, MyI, MyHeight, MyWidth, MyXo, MyYo, Xc, Yc, SCLP, ConvD, OptDrawBlackWhite, P3)
                    End If
                Next

            Catch ex As Exception
            End Try

            'DRAW 3D STRUT
            Try
                ' Struts receive the wales, wall perimeters and 3D perimeters along with the
                ' results flags and the label and section options.
                DrawPlan_3DStruts(g, MyN, P3.Struts3D, P3.NODES, MyG, MyI, MyHeight, MyWidth, MyXo, MyYo, SCLP, ConvD, P3.WaleSegments, P3.WallPerimeters, P3.Perimeters3D, P3.NODES_VAR, OptShowAll, BasementLevel, MyDrawResults, OptDrawBlackWhite, OptShowStrutNames, OptShowSections, P3)

            Catch ex As Exception

            End Try

            Dim ShowAssumptions As Boolean = False
            Try
                ' ShowAssumptions mirrors the shared Show_Assumptions flag and is handed to the
                ' wale drawing.
                If Show_Assumptions Then ShowAssumptions = True

                DrawPlan_Wales(g, MyN, P3.WaleSegments, P3.WaleSections, WP, DS, P3.NODES, MyG, MyI, MyHeight, MyWidth, MyXo, MyYo, SCLP, ConvD, P3.NODES_VAR, OptShowAll, BasementLevel, OptDrawBlackWhite, ShowAssumptions, OptShowSections, P3)


            Catch ex As Exception

            End Try

            'DEBUG WALER GENERATION
            If ShowDebugStrutGen Then
                Try
                    ' The debug overlay draws after the wales and before the connections.
                    DrawPlan_WalerGenWiz(g, P3, MyG, MyXo, MyYo)
                Catch ex As Exception
                End Try
            End If

            'draw ConnectionPoint
            Try
                ' Waler-to-waler connections receive Frame3DisCalculated along with the stage and
                ' level filters.
                DrawPlan_ConnectionsWalerToWaler(g, MyN, P3.SteelConnections, P3.WaleSegments, MyG, MyXo, MyYo, OptShowAll, BasementLevel, OptDrawBlackWhite, P3.Frame3DisCalculated)
            Catch ex As Exception

            End Try

            Try
                'draw Base Plate connection points
                DrawPlan_ConnectionsBasePlateWelds(g, MyN, P3.SteelConnections, P3.WaleSegments, MyG, MyXo, MyYo, OptShowAll, BasementLevel, OptDrawBlackWhite, P3)
            Catch ex As Exception

            End Try

            'ANCHOR ELEMENTS
            Try
                ' MyN is passed twice, once as the stage and once in a second position of the
                ' anchor routine.
                DrawPlan_3DAnchors(g, MyN, P3.Anchors3D, P3.Tiebacks, DS, WP, P3.WaleSegments, P3.NODES, MyN, MyXo, MyYo, MyG, MyI, P3.NODES_VAR, MyDrawResults, OptShowAll, BasementLevel, P3)
            Catch ex As Exception

            End Try

            'UNIFORM SURCHARGES ----------------------
            Try
                ' The surcharge array may be Nothing; in that case no surcharge is drawn.
                If P3.UniformAreaSurcharges Is Nothing = False Then

                    For i = 0 To P3.UniformAreaSurcharges.GetUpperBound(0)
                        UniformSurcharge_DrawPlan(g, P3.UniformAreaSurcharges(i), MyN, MyG, MyXo, MyYo, Xc, Yc, 0, MyI)
                    Next
                End If
            Catch ex As Exception
            End Try

            'DRAW FOOTINGS
            Try
                For j = 0 To F.Count - 1
                    FCX = F(j).x
                    FCY = F(j).y


                    'center of load is inside The MAP VIEW limits
                    If FCX >= MyG.Xmin And FCX <= MyG.Xmax Then
                        If FCY <= MyG.Ymax And FCY >= MyG.Ymin Then
                            F(j).DrawPlan(g, Color.LightGray, MyN, MyG, MyXo, MyYo, SCLP, ShowLoads, ShowName, MyI, P3)
                        End If
                    End If

                Next
            Catch ex As Exception

            End Try

            'DRAW BUILDINGS
            Try
                For j = 0 To B.Count - 1
                    ' Each building has its own Try, so one failing building does not stop the
                    ' rest; the point loads after this loop have no Try at all.
                    Try
                        B(j).DrawPlan(g, MyN, MyG, MyXo, MyYo, SCLP, MyI, ShowName, Xc, Yc, P3)
                    Catch ex As Exception

                    End Try
                Next j
            Catch ex As Exception

            End Try

            'DRAW POINTLOADS -----------------------------------------------
            Pointloads_DrawPlan(MyN, P3.PointLoads, g, MyG, MyXo, MyYo, Xc, Yc, 0, MyI)

            'DRAW VEHICLE LOADS ------------------------------
            Try
                DrawPlan_Vehicles(g, P3.Vehicles, MyN, MyG, MyXo, MyYo, Xc, Yc, MyI)
            Catch ex As Exception

            End Try


            Try
                ' Surcharge grids appear only once stage MyN of the first staging of design
                ' section 0 is calculated. A missing section or stage raises, is caught, and the
                ' grid is skipped.
                If P3.DesignSections(0).Staging(0).S(MyN).IsCalculated Then
                    Draw_SurchargeGrids(g, 0, P3.SurchargeGrids, MyN, MyG, MyI, MyXo, MyYo)
                End If
            Catch ex As Exception

            End Try


            '------------------------------------------------------------------------------------
            If SESTPLAN Is Nothing = False Then
                If SESTPLAN.IsVisible Then

                    Dim DTM As CalnotoCadMark2.Dtm.sDtmLite
                    Dim x As ColorGradient
                    Dim R As Double
                    Dim XP, YP As Double
                    Dim qq As Object

                    ' GetDtm(False) may return Nothing, in which case only the PT point is drawn.
                    DTM = SESTPLAN.GetDtm(False)

                    If DTM Is Nothing = False Then
                        x = New ColorGradient
                        ' Both gradient end colors use alpha 100 out of 255, so the
                        ' soil-statistics shading lets the layers below show through.
                        x.MinColor = Color.FromArgb(100, 0, 100, 255)
                        x.MaxColor = Color.FromArgb(100, 255, 255, 0)
                        x.ContourColor = Color.Brown
                        x.PerimeterColor = Color.Gray
                        ' The gradient's step and range come from the SoilStatPlanMap, so colors
                        ' follow its DIV, MinVal and MaxVal.
                        x.ValueStep = SESTPLAN.DIV
                        x.MinValue = SESTPLAN.MinVal
                        x.MaxValue = SESTPLAN.MaxVal

                        For i = 0 To DTM.triangleList.Count - 1
                            ' Every triangle of the terrain model is colored through the same
                            ' gradient.
                            SoilStatPlanMap.DrawTriangle(g, MyG, DTM, i, x, False, True, True, MyXo, MyYo)
                        Next

                        ' The gradient bar is placed 50 pixels right of and below the plot origin;
                        ' R and qq are handed to DrawGradientBarPixel as set here.
                        XP = MyXo + 50
                        YP = MyYo + 50
                        R = 25
                        qq = 5
                        SESTPLAN.DrawGradientBarPixel(g, 150, x, R, qq, XP, YP)
                    End If

                    'draw PT point
                    SESTPLAN.DrawPTpoint(g, fntpnt2, MyXo, MyYo, MyG)

                End If
            End If

            '------------------------------------------------------------------------------------

            'settlements 
            If DrawMyResults(24) Then GlobalSettlements3D.DrawSettlementPointPlan_DV(g, MyG, MyXo, MyYo, MyN, False)
            ' Displacement arrows depend on a separate flag from the DrawMyResults(24) settlement
            ' points above.
            If GlobalSettlementMaxMin.ShowDXYarrows Then GlobalSettlements3D.DrawSettlementPointPlan_DXY_Arrows(g, MyG, MyXo, MyYo, MyN, False)

            'SHADING OF SETTLEMENTS
            Select Case (LineResults3d.ShowContour)
                Case 1
                    ' Settlement shading is drawn only when ShowContour is 1; any other value
                    ' draws nothing.
                    UtilityDamageDrawing.DrawSettlements_Coloring(P3.LineDisplacementResults, MyN, g, MyG, MyXo, MyYo, True)
            End Select

            If LineResults3d.ShowDXY = True Then
                UtilityDamageDrawing.DrawSettlementPointsDXY_Arrow(P3.LineDisplacementResults, MyN, g, MyG, MyXo, MyYo, True)
            End If


            'Draw nodes
            If MyG.ScaleX > 1.5 Then
                ' Nodes are drawn only when ScaleX exceeds 1.5.
                DrawNodes3D(P3.NODES, g, MyG, MyXo, MyYo)
            End If

            ' Borings, like point loads and the settlement calls, have no Try here, so an
            ' exception from them reaches the caller and the remaining layers are not drawn.
            Boring.DrawPlanBorings(P3.Borings, g, MyG, MyXo, MyYo, False, ShowTransparentLevel, P3.GeneralInfo)

            'DRAW geology sections
            For Each GG As CrossSectionPlan In P3.GeoSections
                ' Each geology section gets a new dashed orange pen, and its own Try keeps one
                ' faulty section from stopping the others.
                Dim Pen As New Pen(Color.Orange)
                Pen.DashStyle = Drawing2D.DashStyle.Dash
                Try
                    GG.DrawPlan(Pen, g, MyG, MyXo, MyYo)
                Catch ex As Exception

                End Try
            Next


            'DIMENSIONS
            If MOD_DrawDeepEX2D.Show_Dimensions Then DrawPlan_WalerDimensions(MyN, g, MyG, P3.WaleSegments, MyXo, MyYo, OptShowAll, MyCurrentLevel, MyDrawResults, P3)

            'DRAW STRUTS RESULTS
            If P3.Frame3DisCalculated Then

                Try
                    ' Strut and wale results appear only after the 3D frame has been calculated.
                    DrawPlan_Results(MyN, g, P3.WaleSegments, MyG, MyI, MyXo, MyYo, MyDrawResults, OptShowAll, MyCurrentLevel, P3)
                Catch ex As Exception

                End Try

            End If

            'SHOW SENSOR SUPPORT RESULTS
            If SensorSupportResultsDraw.ResultsVisible() Then
                SensorSupportResultsDraw.DrawSensorSupportResultNOTES(g, MyXo, MyYo, fntpnt2, P3.SensorSupportResults, Brushes.Red, MyG)
            End If

            'SHOW AXES
            Try
                ' Axes are drawn last, so they lie over every other layer.
                If ShowAxes Then DrawGraphAxesGR(g, MyWidth, MyHeight, MyXo, MyYo, MyG, fntpnt2, fntpnt2)
            Catch ex As Exception
            End Try

        End Sub

    End Class

End Module
