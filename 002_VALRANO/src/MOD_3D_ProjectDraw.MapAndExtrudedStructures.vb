' Draws the plan view of a deep excavation project over a GMap.NET map control, and draws support
' results in plan. DrawOnGMAPcontrol turns the map's zoom and position into a pixels-per-meter
' scale and project coordinate limits in the shared GraphSetting. It then draws the project
' region, the project plan at the stage, the extruded structures and optional cost text, all with
' that setting. Extruded structures are filtered by stage against their Deactivate value. The
' remaining routines draw base plate welds and strut and anchor reactions, using only supports
' active at the stage and, unless all levels are shown, near the lowest level.
Imports System.Drawing.Drawing2D
Imports GMap.NET
Imports GMap.NET.WindowsForms

Partial Module MOD_3D_ProjectDraw

    Partial Public Class ProjectPlanDraw


#Region "PLAN_VIEW"
        ''' <summary>
        ''' The ByRef outputs MyWidth, MyHeight, SCLP, MyXc and MyYc are written back to the caller.
        ''' MyG must get its scale and limits before any drawing call, because every routine below
        ''' maps project coordinates to pixels through it. Any exception is swallowed, so a failure
        ''' partway keeps whatever was already drawn and the outputs already assigned.
        ''' </summary>
        Shared Sub DrawOnGMAPcontrol(ByRef iSTAGE As Integer, ByRef g As Graphics, ByRef GMP As GMapControl, ByRef P3 As Project3D_Deep, ByRef MyG As GraphSetting,
                                          ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef SCLP As Double, ByRef MyXc As Double, ByRef MyYc As Double, ByRef ShowLetters As Boolean)
            Try
                MyWidth = GMP.Width
                MyHeight = GMP.Height
                Dim MyXo As Integer = 0 ' to draw on top-left corner
                Dim MyYo As Integer = 0 ' to draw on top-left corner

                Dim MS As Double 'meter per pixel
                ' The meters-per-pixel value depends on the map latitude and zoom; its inverse is
                ' the pixel scale. For example, 0.5 m per pixel gives SCLP = 2 pixels per meter,
                ' and X and Y share this scale so shapes are not distorted.
                MS = MapReference.PixelScaleGMAP(GMP.Position.Lat, GMP.Zoom, P3.GeneralInfo)
                SCLP = 1 / MS 'pixels per meter
                ' Pixel position on the control of the project reference point; the limits below
                ' are measured outward from it.
                Dim MyOrigin As GPoint = GMP.FromLatLngToLocal(New PointLatLng(P3.MapRef.RefLatitude, P3.MapRef.RefLongitude))
                Dim Center As GPoint = GMP.FromLatLngToLocal(GMP.Position)
                MyG.ScaleX = SCLP
                MyG.ScaleY = MyG.ScaleX
                'calculate new limits corresponding the zoom factor
                Dim DX As Double = MyOrigin.X / SCLP
                ' The left edge sits the reference point's pixel offset, in meters, to the left of
                ' RefX. For example, origin X = 400 px with SCLP = 2 gives DX = 200 m, and RefX =
                ' 1000 gives Xmin = 800.
                MyG.Xmin = P3.MapRef.RefX - DX
                ' Screen Y grows downward while project Y grows upward, hence the sign flip.
                ' Origin Y = 300 px with SCLP = 2 gives DY = -150, so Ymax = RefY + 150.
                Dim DY As Double = (-1 * MyOrigin.Y) / SCLP
                MyG.Ymax = P3.MapRef.RefY - DY

                ' The other edges follow from the control size. An 800 px wide control at 2 px/m
                ' gives Xmax = Xmin + 400 m.
                MyG.Xmax = MyG.Xmin + (GMP.Width / SCLP)
                MyG.Ymin = MyG.Ymax - (GMP.Height / SCLP)
                ' The map centre in project coordinates is the pixel offset from the reference
                ' point, scaled to meters and added to RefX. If the centre and origin share pixel
                ' X, XC equals RefX.
                Dim XC As Double = ((Center.X - MyOrigin.X) / SCLP) + P3.MapRef.RefX 'current center of DEX2014 map reference
                ' Y is subtracted for the same downward screen axis used in the limits above.
                Dim YC As Double = P3.MapRef.RefY - ((Center.Y - MyOrigin.Y) / SCLP)

                MyXc = XC
                MyYc = YC

                'draw project region

                DrawProjectRegion(g, MyXo, MyYo, GMP, P3.ProjectRegion, MyG)


                'draw project plan at stage (iSTAGE) (or current stage of COLUMNS)
                'show wall letters as well
                'show hybrid sections if specified
                'show supports in sections
                'show basement, retaining walls if any
                'show section letters if requested
                Draw_ProjectPlan(g, iSTAGE, P3.WallPerimeters, P3.DesignSections, P3.Footings, P3.Buildings, P3.GeneralInfo, MyG, MyHeight, MyWidth, MyXo, MyYo,
                                 MyXc, MyYc, SCLP, ShowLetters, ShowLetters, P3.D3_CurrentLevel, False, DrawMyResults,
                                 D3_ShowBlackWhite, Show_Assumptions, Project3D_Deep.Show_3D_StructuralSections, SoilStatPlanView, P3, MyWidth, MyHeight)


                ' The plain or alert-coloured drawing is chosen by a shared flag. Cost contours
                ' are painted afterwards so they lie over those meshes, and only when a contour
                ' result is selected.
                If P3.HideExtrudedStructures = False Then
                    'draw extruded structures at stage (NStage)
                    If ExtrudedStructure.ShowAlertStatusColor = False Then
                        DrawExtrudedStructures(g, MyXo, MyYo, MyG, iSTAGE, P3.ExtrudedStructures, P3)

                    Else
                        DrawExtrudedStructuresWithAlertStatus(g, MyXo, MyYo, MyG, iSTAGE, P3.ExtrudedStructures, P3)
                    End If

                    'Draw cost contour maps
                    If BuildingDamageCostAnalysisSettings.ContourResults > 0 Then
                        DrawExtrudedStructuresWithCostContours(g, MyXo, MyYo, MyG, iSTAGE, P3.ExtrudedStructures, P3)
                    End If

                End If

                'Draw Project Cost Info

                Dim RowHeight As Double = 0

                ' RowHeight tracks how far the cost text block has grown. When the total cost is
                ' drawn 40 px down, 60 px are added so the average cost lines that follow start
                ' below it.
                If P3.ShowCost3D Then
                    DrawTotalCost3D(g, iSTAGE, P3, MyXo, MyYo + 40, MyG)
                    RowHeight += 60
                End If

                If BuildingDamageCostAnalysisSettings.ShowAverageCosts Then
                    ' Receives RowHeight, which is 0 or 60, so its text does not overlap the total
                    ' cost block.
                    ExtrudedStructure.DrawCostAtStageAllBuildings(g, P3.ExtrudedStructures, P3, MyG, iSTAGE, Brushes.Yellow, MyFontMedium, MyXo, MyYo, RowHeight)
                End If

            Catch ex As Exception

            End Try
        End Sub


        ''' <summary>
        ''' Returns at once when there is no project area. The red dashed pen is disposed by Using
        ''' after the area has drawn itself. The map control is passed through to the area's
        ''' DrawPlan, and exceptions are swallowed.
        ''' </summary>
        Shared Sub DrawProjectRegion(ByRef g As Graphics, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef GMP As GMapControl, ByRef a As ProjectArea, ByRef MyG As GraphSetting)
            If a Is Nothing Then Exit Sub
            Try
                Using MyPen As New Pen(Color.Red)
                    MyPen.DashStyle = Drawing2D.DashStyle.Dash
                    a.DrawPlan(GMP, MyPen, g, MyG, MyXo, MyYo, Nothing)
                End Using
            Catch ex As Exception

            End Try
        End Sub


        ''' <summary>
        ''' Stage rule for each structure. A negative Deactivate means it is never removed, so its
        ''' loads and walls are drawn. Otherwise both are drawn while MyN is below Deactivate. From
        ''' that stage on, only the walls are drawn, and only if KeepExternalWalls is set. For
        ''' example, with Deactivate = 3, stages 0 to 2 draw everything and stage 3 and later draw
        ''' walls only when kept.
        ''' </summary>
        Shared Sub DrawExtrudedStructures(ByRef g As Graphics, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyG As GraphSetting, ByRef MyN As Integer, ByRef EXTLIST As List(Of ExtrudedStructure), ByRef P3 As Project3D_Deep)
            Dim OptN As Integer = -1
            Dim MyC As New Pen(Color.Orange)
            MyC.DashStyle = Drawing2D.DashStyle.Dot
            MyC.Dispose()

            For Each ES In EXTLIST
                If ES.Deactivate < 0 Then
                    'draw all extruded structures with no deactivate stage
                    ES.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo)
                    ES.DrawExtrudedWallPlan(g, MyG, MyXo, MyYo, P3)
                Else
                    If MyN < ES.Deactivate Then
                        ES.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo)
                        ES.DrawExtrudedWallPlan(g, MyG, MyXo, MyYo, P3)
                    Else
                        If ES.KeepExternalWalls Then
                            ES.DrawExtrudedWallPlan(g, MyG, MyXo, MyYo, P3)
                        End If
                    End If
                End If
            Next


        End Sub


        ''' <summary>
        ''' Uses the same stage rule as DrawExtrudedStructures. When CATmax is above 0, the load
        ''' mesh is tinted with the structure's alert colour at alpha 150 so the plan stays visible
        ''' underneath; otherwise it uses the default mesh colour.
        ''' </summary>
        Shared Sub DrawExtrudedStructuresWithAlertStatus(ByRef g As Graphics, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyG As GraphSetting, ByRef MyN As Integer, ByRef EXTLIST As List(Of ExtrudedStructure), ByRef P3 As Project3D_Deep)
            Dim OptN As Integer = -1
            Dim MyC As New Pen(Color.Orange)
            MyC.DashStyle = Drawing2D.DashStyle.Dot

            For Each ES In EXTLIST
                If ES.Deactivate < 0 Then


                    If ES.AlertStatus.CATmax > 0 Then
                        ES.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo, Color.FromArgb(150, ES.AlertStatus.MyColor))
                    Else
                        ES.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo)
                    End If
                    ES.DrawExtrudedWallPlan(g, MyG, MyXo, MyYo, P3)
                Else
                    If MyN < ES.Deactivate Then
                        If ES.AlertStatus.CATmax > 0 Then
                            ES.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo, Color.FromArgb(150, ES.AlertStatus.MyColor))
                        Else
                            ES.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo)
                        End If
                        ES.DrawExtrudedWallPlan(g, MyG, MyXo, MyYo, P3)
                    Else
                        If ES.KeepExternalWalls Then
                            ES.DrawExtrudedWallPlan(g, MyG, MyXo, MyYo, P3)
                        End If
                    End If
                End If
            Next


        End Sub


        ''' <summary>
        ''' Colours the load mesh of each active structure by the result selected in ContourResults.
        ''' Each case uses the same stage rule, except that deactivated structures are not drawn at
        ''' all here, not even kept walls. The value is divided by the project-wide maximum for that
        ''' result, and interpolatedColor maps the ratio to a colour at alpha 150.
        ''' </summary>
        Shared Sub DrawExtrudedStructuresWithCostContours(ByRef g As Graphics, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyG As GraphSetting, ByRef MyN As Integer, ByRef EXTLIST As List(Of ExtrudedStructure), ByRef P3 As Project3D_Deep)
            Dim OptN As Integer = -1
            Dim MyC As New Pen(Color.Orange)
            MyC.DashStyle = Drawing2D.DashStyle.Dot
            Dim OptALPHA = 150

            Dim ES_COST As Double
            Dim ES_STG As BuildingDamageCost
            ' The four cost cases only colour structures with a positive UnitAreaCostAverage, even
            ' when the chosen result is a total or 95 percent cost. Structures without cost
            ' results are left as drawn earlier.
            Select Case BuildingDamageCostAnalysisSettings.ContourResults

                Case Is = BuildingDamageCostAnalysisSettings.ContourResults_Cost_Average
                    For Each ES In EXTLIST

                        Dim ES_Within_Bounds As Boolean = False

                        If ES.Deactivate < 0 Then
                            'draw all extruded structures with no deactivate stage
                            ES_Within_Bounds = True
                        Else
                            'draw all extruded structures IF IT IS NOT deactivated at this stage
                            If MyN < ES.Deactivate Then ES_Within_Bounds = True
                        End If

                        If ES_Within_Bounds = True Then
                            'Get cost average of extruded structure
                            If ES.WallDamageSummary.UnitAreaCostAverage > 0 Then

                                'get cost TOTAL average
                                ES_STG = ES.ReturnWallDamageCostAtStage(MyN)
                                ES_COST = ES.WallDamageSummary.UnitAreaCostAverage
                                ' A per-stage cost record, when one exists for MyN, overrides the
                                ' summary value. So the contour follows the stage and only falls
                                ' back to the summary when the stage has no record.
                                If ES_STG Is Nothing = False Then ES_COST = ES_STG.COST_AVERAGE

                                ' For example, a stage average of 30 against a view maximum of 120
                                ' gives 0.25 for interpolatedColor.
                                ES.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo, Color.FromArgb(OptALPHA, interpolatedColor(ES_COST / P3.BuildingDamageMaxForView.COST_AVERAGE)))
                            End If

                        End If

                    Next

                Case Is = BuildingDamageCostAnalysisSettings.ContourResults_Cost_95
                    For Each ES In EXTLIST

                        Dim ES_Within_Bounds As Boolean = False

                        If ES.Deactivate < 0 Then
                            'draw all extruded structures with no deactivate stage
                            ES_Within_Bounds = True
                        Else
                            'draw all extruded structures IF IT IS NOT deactivated at this stage
                            If MyN < ES.Deactivate Then ES_Within_Bounds = True
                        End If

                        If ES_Within_Bounds = True Then
                            'Get cost average of extruded structure
                            If ES.WallDamageSummary.UnitAreaCostAverage > 0 Then

                                'get cost TOTAL 95 percent of extruded structure
                                ES_STG = ES.ReturnWallDamageCostAtStage(MyN)
                                ' Summary fallback for the 95 percent unit-area cost; the stage
                                ' record's COST_95_PERCENT replaces it when present.
                                ES_COST = ES.WallDamageSummary.UnitAreaCost95percent
                                If ES_STG Is Nothing = False Then ES_COST = ES_STG.COST_95_PERCENT

                                ES.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo, Color.FromArgb(OptALPHA, interpolatedColor(ES_COST / P3.BuildingDamageMaxForView.COST_95_PERCENT)))
                            End If

                        End If

                    Next


                Case Is = BuildingDamageCostAnalysisSettings.ContourResults_Total_Cost
                    For Each ES In EXTLIST

                        Dim ES_Within_Bounds As Boolean = False

                        If ES.Deactivate < 0 Then
                            'draw all extruded structures with no deactivate stage
                            ES_Within_Bounds = True
                        Else
                            'draw all extruded structures IF IT IS NOT deactivated at this stage
                            If MyN < ES.Deactivate Then ES_Within_Bounds = True
                        End If

                        If ES_Within_Bounds = True Then
                            'Get cost average of extruded structure
                            If ES.WallDamageSummary.UnitAreaCostAverage > 0 Then

                                'get cost TOTAL average of extruded structure
                                ES_STG = ES.ReturnWallDamageCostAtStage(MyN)
                                ' Total cost uses the summary's maximum total average as fallback,
                                ' normalised by the project's maximum total average.
                                ES_COST = ES.WallDamageSummary.TotalCostAverageMax
                                If ES_STG Is Nothing = False Then ES_COST = ES_STG.TOTAL_AVERAGE_COST

                                ES.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo, Color.FromArgb(OptALPHA, interpolatedColor(ES_COST / P3.BuildingDamageMaxForView.TOTAL_AVERAGE_COST)))
                            End If

                        End If

                    Next


                Case Is = BuildingDamageCostAnalysisSettings.ContourResults_Total_Cost_95
                    For Each ES In EXTLIST

                        Dim ES_Within_Bounds As Boolean = False

                        If ES.Deactivate < 0 Then
                            'draw all extruded structures with no deactivate stage
                            ES_Within_Bounds = True
                        Else
                            'draw all extruded structures IF IT IS NOT deactivated at this stage
                            If MyN < ES.Deactivate Then ES_Within_Bounds = True
                        End If

                        If ES_Within_Bounds = True Then
                            'Get cost average of extruded structure
                            If ES.WallDamageSummary.UnitAreaCostAverage > 0 Then

                                'get cost TOTAL 95 percent of extruded structure
                                ES_STG = ES.ReturnWallDamageCostAtStage(MyN)
                                ' Same fallback pattern with the 95 percent total cost fields.
                                ES_COST = ES.WallDamageSummary.TotalCost95percentMax
                                If ES_STG Is Nothing = False Then ES_COST = ES_STG.TOTAL_95_COST

                                ES.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo, Color.FromArgb(OptALPHA, interpolatedColor(ES_COST / P3.BuildingDamageMaxForView.TOTAL_95_COST)))
                            End If

                        End If

                    Next

                Case Is = BuildingDamageCostAnalysisSettings.ContourResults_DamageCategory
                    For Each ES In EXTLIST

                        Dim ES_Within_Bounds As Boolean = False

                        If ES.Deactivate < 0 Then
                            'draw all extruded structures with no deactivate stage
                            ES_Within_Bounds = True
                        Else
                            'draw all extruded structures IF IT IS NOT deactivated at this stage
                            If MyN < ES.Deactivate Then ES_Within_Bounds = True
                        End If

                        If ES_Within_Bounds = True Then
                            'Get damage index of extruded structure
                            If ES.WallDamageSummary.DamageIndexMax >= 0 Then
                                ' The damage index is divided by 5, so index 2 gives 0.4 and index
                                ' 5 gives 1. An index of 0 is still drawn, because the test is >=
                                ' 0. This case has no per-stage record.
                                ES_COST = ES.WallDamageSummary.DamageIndexMax
                                ES.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo, Color.FromArgb(OptALPHA, interpolatedColor(ES_COST / 5)))
                            End If

                        End If

                    Next

            End Select


        End Sub

        ''' <summary>
        ''' Draws welds only for connections of type Waler_to_Strut, and only when both the waler
        ''' and the strut can be found by tag and are active at MyN. With OptShowAll, connections
        ''' without base plate welds are skipped. Otherwise only walers whose Z is within 0.5 of
        ''' Zlowest qualify. The routine returns early for an empty list or a scale under 3 pixels
        ''' per meter, and swallows exceptions.
        ''' </summary>
        Shared Sub DrawPlan_ConnectionsBasePlateWelds(ByRef g As Graphics, ByRef MyN As Integer, ByRef CL As List(Of SteelConnectionInstance), ByRef WS As List(Of WaleSegment),
                                             ByRef MyG As GraphSetting,
                               ByRef Xo As Double, ByRef Yo As Double, ByRef OptShowAll As Boolean, ByRef Zlowest As Double, ByRef OptDrawBlackWhite As Boolean, ByRef P3 As Project3D_Deep)
            If CL.Count = 0 Then Exit Sub
            ' The shared DrawMyResults entry at index 25 is passed on as the plastic-painting
            ' option.
            Dim OptPaintPlastic As Boolean = DrawMyResults(25)
            If MyG.ScaleX < 3 Then Exit Sub
            Try


                If OptShowAll Then
                    For Each CU In CL
                        If CU.BasePlateWelds.Count > 0 Then

                            If CU.STRUT_TAG_TYPE = SteelConnectionInstance.MyConnectionTypes.Waler_to_Strut Then
                                Dim WS_Waler = WaleSegment.ReturnFromTag(WS, CU.WALER_TAG)
                                Dim STR_Strut = Strut3DD.ReturnFromTag(P3.Struts3D, CU.STRUT_TAG)

                                If WS_Waler Is Nothing Or STR_Strut Is Nothing Then
                                    Continue For
                                End If

                                If WS_Waler.ReturnIsActive(MyN) And STR_Strut.IsActive(MyN) Then
                                    Dim OptPaintFlag As Boolean = True
                                    ' Xo and Yo are Double but the drawing call takes Integer
                                    ' offsets, so they are converted here. The values are copied
                                    ' back after the call, so any offset change made while drawing
                                    ' reaches the caller.
                                    Dim xoINT As Integer = Xo
                                    Dim yoINT As Integer = Yo

                                    SteelConnectionDraw.DrawBasePlateWelds(CU, OptPaintFlag, g, MyG, xoINT, yoINT, CU.DetectPath.GRP, OptPaintPlastic, MyN, P3.Frame3DisCalculated)

                                    Yo = yoINT
                                    Xo = xoINT
                                End If
                            End If
                        End If
                    Next
                Else
                    For Each CU In CL
                        If CU.STRUT_TAG_TYPE = SteelConnectionInstance.MyConnectionTypes.Waler_to_Strut Then
                            Dim WS_Waler = WaleSegment.ReturnFromTag(WS, CU.WALER_TAG)
                            Dim STR_Strut = Strut3DD.ReturnFromTag(P3.Struts3D, CU.STRUT_TAG)

                            If WS_Waler Is Nothing Or STR_Strut Is Nothing Then
                                Continue For
                            End If


                            If WS_Waler.ReturnIsActive(MyN) And STR_Strut.IsActive(MyN) Then
                                ' Only connections at the lowest level are shown when not showing
                                ' all; 0.5 is the tolerance in the Z units of the wale.
                                If VAL_IsWithinTolerance(WS_Waler.Z, Zlowest, 0.5) Then
                                    Dim OptPaintFlag As Boolean = True
                                    Dim xoINT As Integer = Xo
                                    Dim yoINT As Integer = Yo
                                    SteelConnectionDraw.DrawBasePlateWelds(CU, OptPaintFlag, g, MyG, xoINT, yoINT, CU.DetectPath.GRP, OptPaintPlastic, MyN, P3.Frame3DisCalculated)

                                    Yo = yoINT
                                    Xo = xoINT
                                End If
                            End If
                        End If

                    Next

                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Draws strut reactions first and then anchor reactions with the same stage, scale,
        ''' offsets and level filter. The anchor routine also receives the project's strut list.
        ''' </summary>
        Shared Sub DrawPlan_Support_Reactions(ByRef MyN As Integer, ByRef g As Graphics, ByRef S3 As List(Of Strut3DD), ByRef A3 As List(Of Anchor3D),
                                            ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef WLS As List(Of WaleSegment),
                               ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef OptShowAll As Boolean, ByRef MyCurrentLevel As Integer, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)


            DrawPlan_Strut_Reactions(MyN, g, S3, MyG, MyI, WLS, MyXo, MyYo, OptShowAll, MyCurrentLevel, P3)
            DrawPlan_Anchor_Reactions(MyN, g, A3, MyG, MyI, WLS, MyXo, MyYo, OptShowAll, MyCurrentLevel, WP, P3.Struts3D, P3)

        End Sub

        Shared Sub DrawPlan_Strut_Reactions(ByRef MyN As Integer, ByRef g As Graphics, ByRef S3 As List(Of Strut3DD),
                                             ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef WLS As List(Of WaleSegment),
                               ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef OptShowAll As Boolean, ByRef MyCurrentLevel As Integer, ByRef P3 As Project3D_Deep)
            ' FACT is 3 by default and 10 when UnitSystem is 1. Reactions are skipped when FACT
            ' times the scale is under 15 px. For example, FACT 3 at 4 px/m gives 12 and nothing
            ' is drawn, while FACT 10 at 1.5 px/m gives 15 and drawing goes ahead.
            Dim FACT As Double = 3
            If MyI.UnitSystem = 1 Then FACT = 10

            If FACT * MyG.ScaleX < 15 Then Exit Sub

            Dim MyS As Double
            Dim MyF As Double = P3.FmaxSupports

            ' MyS scales forces to pixels so that the largest support force FmaxSupports spans
            ' half of FACT times the scale. With FACT 3, scale 10 and Fmax 600, MyS = 0.025, so a
            ' 600 reaction is 15 px long. When Fmax is 0, MyS stays 0.
            If MyF = 0 Then Else MyS = 0.5 * FACT * MyG.ScaleX / Math.Abs(MyF)

            Dim MyI_MyN As Integer
            If OptShowAll Then
                If S3 Is Nothing = False Then
                    For I = 0 To S3.Count - 1
                        ' The stage is clamped to the last index of the strut's IsActive array. A
                        ' stage past the array, for example MyN = 8 with upper bound 5, reads the
                        ' last stored state instead of failing.
                        MyI_MyN = Math.Min(MyN, S3(I).IsActive.GetUpperBound(0))
                        If S3(I).IsActive(MyI_MyN) Then
                            S3(I).DrawPlan_Reactions(MyI_MyN, g, MyG, P3.NODES, WLS, MyS, MyXo, MyYo, P3.WallPerimeters, P3)
                        End If
                    Next
                End If
            Else
                'if one level only draw those at first level
                Dim OPT_ONLY_WALE_LEVEL As Double = 1.5
                ' Level tolerance is 1.5 by default and 5 when UnitSystem is 1, matching the
                ' larger FACT used for that system above.
                If P3.GeneralInfo.UnitSystem = 1 Then OPT_ONLY_WALE_LEVEL = 5

                ' An exception here ends the loop, so struts after the failing one get no
                ' reactions drawn.
                Try
                    ' Reference level that wale elevations are compared against in this branch.
                    Dim MyC_DESIGN_LEVEL As Double = Project3D_Deep.Return_3D_LowestLevel(MyN, WLS, MyCurrentLevel, P3)

                    For I = 0 To S3.Count - 1
                        MyI_MyN = Math.Min(MyN, S3(I).IsActive.GetUpperBound(0))
                        If S3(I).IsActive(MyI_MyN) Then
                            Dim OPT_WALES_ARE_AT_RIGHT_LEVEL As Boolean = False

                            ' A strut qualifies when either wale it uses lies within the tolerance
                            ' of that level. A strut using neither wale is never drawn in this
                            ' branch.
                            If S3(I).UseWaleN1 Then
                                If VAL_IsWithinTolerance(WLS(S3(I).WL1_Index).Z, MyC_DESIGN_LEVEL, OPT_ONLY_WALE_LEVEL) Then OPT_WALES_ARE_AT_RIGHT_LEVEL = True
                            End If

                            If S3(I).UseWaleN2 Then
                                If VAL_IsWithinTolerance(WLS(S3(I).WL2_Index).Z, MyC_DESIGN_LEVEL, OPT_ONLY_WALE_LEVEL) Then OPT_WALES_ARE_AT_RIGHT_LEVEL = True
                            End If

                            If OPT_WALES_ARE_AT_RIGHT_LEVEL Then
                                S3(I).DrawPlan_Reactions(MyI_MyN, g, MyG, P3.NODES, WLS, MyS, MyXo, MyYo, P3.WallPerimeters, P3)
                            End If


                        End If
                    Next
                Catch ex As Exception

                End Try


            End If
        End Sub


#End Region

    End Class
End Module
