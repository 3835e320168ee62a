' Draws plan-view layers for a 3D project: the elevation DTM as shaded triangles with optional
' contours and points, a map-backed view around a focus point with overlays, a cost label for a
' stage, and basement wall outlines. DrawElevationDTM checks the shared SurfaceContourView setting
' and passes the project's initial surface to DrawElevationDTMBase, which hands each triangle to
' SoilStatPlanMap. GenerateGMAPimage converts the focus point between local meters and
' latitude/longitude, fits a GraphSetting scale around it, can reposition the GMap control, then
' draws project, section and site overlays with that scale. Each basement wall also keeps a copy
' of its screen outline in its MyDetect.GRP.
Imports YieldPointLink
Imports System.Drawing.Drawing2D
Imports YieldPointLink.MODtts
Imports GMap.NET.WindowsForms
Imports VALRANO.calnotoCad
Partial Module MOD_3D_ProjectDraw


    Partial Class ProjectPlanDraw


        Shared Sub DrawElevationDTM(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef P3 As Project3D_Deep)


            ' A view setting of 0 hides the whole DTM here; DrawElevationDTMBase called directly
            ' would still shade the triangles with contours and points off.
            If Project3D_Deep.SurfaceContourView = 0 Then Exit Sub
            DrawElevationDTMBase(g, MyG, MyXo, MyYo, P3.InitialSurface(), P3.TopoViewOptions)
        End Sub
        Shared Sub DrawElevationDTMBase(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef DTM As Dtm.sDtmLite, ByRef TVIEW As TopoSurfaceShadeOptions)
            
            ' A project without an initial surface draws nothing.
            If DTM Is Nothing Then Exit Sub
            Dim i As Integer
            Dim MyColorGrad As New ColorGradient
            Dim OptDrawContours As Boolean
            Dim OptDrawContourPoints As Boolean

            ' Semi-transparent (alpha 100) gradient from dark green at MinEL to yellow at MaxEL,
            ' banded every DV elevation units.
            MyColorGrad.MinColor = Color.FromArgb(100, 0, 100, 0)
            MyColorGrad.MaxColor = Color.FromArgb(100, 255, 255, 0)
            MyColorGrad.ContourColor = Color.Gray
            MyColorGrad.PerimeterColor = Color.Brown
            MyColorGrad.ValueStep = TVIEW.DV
            MyColorGrad.MinValue = TVIEW.MinEL
            MyColorGrad.MaxValue = TVIEW.MaxEL
            ' 1 gives contour points only, 2 contour lines only, 3 both; 0 or any other value
            ' leaves both flags False.
            Select Case Project3D_Deep.SurfaceContourView
                Case 0
                    ' nothing
                Case 1
                    OptDrawContourPoints = True
                Case 2
                    OptDrawContours = True
                Case 3
                    OptDrawContours = True
                    OptDrawContourPoints = True
            End Select
            Dim OptDrawAllPoints As Boolean = Project3D_Deep.SurfaceViewPoints
            ' Triangles are drawn by index in list order, so later triangles paint over earlier
            ' ones where they overlap.
            For i = 0 To DTM.triangleList.Count - 1
                Call SoilStatPlanMap.DrawTriangle(g, MyG, DTM, i, MyColorGrad, Project3D_Deep.ShowTriangulationDTM, OptDrawContours, OptDrawContourPoints, MyXo, MyYo)
            Next
            Dim xt As Double = MyXo + 50
            Dim yt As Double = MyYo + 50
            Dim DT As Double = 25
            Dim MyLevelPointSymbol As Object = 5
            If OptDrawAllPoints Then
                ' Vertex points are drawn only when SurfaceViewPoints is on and the horizontal
                ' scale exceeds 2, so they are left out at coarse zoom levels.
                If MyG.ScaleX > 2 Then Call SoilStatPlanMap.DrawPointList(g, MyFontMedium, MyXo, MyYo, MyG, "", DTM.vertexList)
            End If
        End Sub
        Shared Sub GenerateGMAPimage(ByRef P3 As Project3D_Deep, ByRef MyN As Integer, ByRef MyS As Saite, ByRef Width As Integer, ByRef Height As Integer, ByRef FocusPT As Dpoint, FocusPTisLatLong As Boolean, ViewWindowX As Double, ByRef gmp As GMapControl, ByRef g As Graphics, OptResetGMP As Boolean, ByRef MyZoom As Double, ByRef ViewFiltrs As SensorFilterOptions)
            Dim yMeters As Double
            Dim Xmeters As Double
            ' The vertical window keeps the output's aspect ratio: a 100-wide window on an 800x600
            ' image gives 75.
            Dim ViewwindowY = ViewWindowX * Height / Width
            Dim myG As New MODgraphs.GraphSetting
            Dim ALPHA As Double
            Dim LinesPerMeter As Double


            ' Local-meter focus: the offset from the reference point is turned into degrees, with
            ' latitude using the length of one degree, e.g. 222 m north at 111 km per degree gives
            ' 0.002 degrees.
            If FocusPTisLatLong = False Then
                Xmeters = FocusPT.X
                yMeters = FocusPT.Y
                Dim DLong As Double
                Dim DLat As Double
                DLong = MOD_MapReferences.MapReference.DistanceToLongitudeDifferenceDegrees(P3.MapRef.RefLatitude, FocusPT.X - P3.MapRef.RefX, P3.GeneralInfo)
                DLat = (FocusPT.Y - P3.MapRef.RefY) / MOD_MapReferences.MapReference.LatitudeToLength(1, P3.GeneralInfo)
                Dim MyZlong = P3.MapRef.RefLongitude + DLong
                Dim MyZlat = P3.MapRef.RefLatitude + DLat
                If OptResetGMP Then gmp.Position = New GMap.NET.PointLatLng(MyZlat, MyZlong)
            Else
                Dim DXmeters As Double
                Dim DYmeters As Double
                DXmeters = MOD_MapReferences.MapReference.LongitudeToLength(FocusPT.X - P3.MapRef.RefLongitude, P3.GeneralInfo, FocusPT.Y)
                DYmeters = MOD_MapReferences.MapReference.LatitudeToLength(FocusPT.Y - P3.MapRef.RefLatitude, P3.GeneralInfo)
                If OptResetGMP Then gmp.Position = New GMap.NET.PointLatLng(FocusPT.Y, FocusPT.X)
                Xmeters = P3.MapRef.RefX + DXmeters
                yMeters = P3.MapRef.RefY + DYmeters
            End If
            If OptResetGMP Then gmp.Visible = True
            ALPHA = 10
            LinesPerMeter = ALPHA
            myG.MinorGridPenY = New Pen(Color.Black)
            myG.MajorGridPenY = New Pen(Color.Black)
            myG.MinorGridPenX = New Pen(Color.Black)
            myG.MajorGridPenX = New Pen(Color.Black)
            myG.XaxisPen = New Pen(Color.Black)
            myG.YaxisPen = New Pen(Color.Black)
            myG.TickSizeX = 10
            myG.TickSizeXmin = 5
            myG.TickSizeY = 10
            myG.TickSizeYmin = 5

            myG.UseMajorTickX = True
            myG.UseMajorTickY = True

            myG.ReverseY = True
            Call MOD_Draw2DPlan.SetPlan_ZoomReasonableScaleUser(myG, ViewWindowX, ViewwindowY, Xmeters, yMeters, Width, Height, 0, 0, P3.GeneralInfo)
            ' ALPHA takes the fitted scale, and the center is recomputed from the fitted extents
            ' because the zoom helper sets Xmin/Xmax/Ymin/Ymax itself.
            ALPHA = myG.ScaleX
            Xmeters = (myG.Xmax + myG.Xmin) / 2
            yMeters = (myG.Ymax + myG.Ymin) / 2
            Dim MyZmeters As New MOD_MapReferences.MapReference
            MyZmeters.RefZm = MOD_MapReferences.MapReference.ReturnElevationMeters(ALPHA, P3.GeneralInfo)


            If OptResetGMP Then
                gmp.MapProvider = GMap.NET.MapProviders.GMapProviders.TryGetProvider(P3.MapRef.MapProvider)
                gmp.MaxZoom = 100
                gmp.MinZoom = 1

                ' A zoom of 0 means none was given, so the map defaults to level 18.
                If MyZoom <> 0 Then
                    gmp.Zoom = MyZoom
                Else
                    gmp.Zoom = 18
                End If


                ' The map is rotated opposite to the project's reference angle.
                gmp.Bearing = -P3.MapRef.RefTheta
                gmp.Dock = DockStyle.Fill
                gmp.Visible = True
                gmp.Refresh()
            End If
            ' Overlays are drawn with myG, so its pens must stay alive until the site plan is
            ' drawn and are disposed only afterwards.
            Call DrawOnGMAPcontrol(MyN, g, gmp, P3, myG, Width, Height, ALPHA, Xmeters, yMeters, False)
            Dim DBpen As New Pen(Color.Red, 3)
            Call MOD_DesignSectionClass.DesignSection.DrawSectionsOnPlan(g, myG, DBpen, 0, 0, P3.DesignSections)


            Call MOD_DrawSiteMasterPlan.DrawSiteMasterPlan.DrawOnGMAP(g, gmp, MySite, True, myG, ViewFiltrs)
            DBpen.Dispose()
            myG.MinorGridPenY.Dispose()
            myG.MajorGridPenY.Dispose()
            myG.MinorGridPenX.Dispose()
            myG.MajorGridPenX.Dispose()
            myG.XaxisPen.Dispose()
            myG.YaxisPen.Dispose()
        End Sub
        Shared Sub DrawTotalCost3D(ByRef g As Graphics, ByRef MyN As Integer, ByRef P3 As Project3D_Deep, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As MODgraphs.GraphSetting)

            If MOD_COST3D.Cost3D.MyCost Is Nothing Then Exit Sub
            ' The stage is clamped to the last stored cost: MyN 7 with entries 0..4 shows stage 4;
            ' an empty array gives an upper bound of -1 and exits below.
            Dim MyStage As Integer = Math.Min(MyN, MOD_COST3D.Cost3D.MyCost.GetUpperBound(0))
            If MyStage < 0 Then Exit Sub
            Dim CC = MOD_COST3D.Cost3D.MyCost(MyStage)
            ' The currency label is always taken from the first DEEP_COST entry.
            Dim STR As String = "Cost@Stage: " & Math.Round(CC.C_Total, 2) & " " & P3.DEEP_COST(0).CUR.DES & vbNewLine
            ' The split is shown only with a positive tunnel cost; SOE is the remainder, e.g.
            ' total 1000 with tunnels 300 shows SOE 700.
            If CC.CostTunnels > 0 Then

                STR = STR & "SOE    : " & Math.Round(CC.C_Total - CC.CostTunnels, 2) & " " & P3.DEEP_COST(0).CUR.DES & vbNewLine
                STR = STR & "Tunnels: " & Math.Round(CC.CostTunnels, 2) & " " & P3.DEEP_COST(0).CUR.DES & vbNewLine

            End If
            ' Pixel x of the plot's horizontal middle, so the label is centered over the drawing
            ' area at the top offset Yo.
            Dim xCenter As Single = Xo + ((MyG.ScaleX * (MyG.Xmax - MyG.Xmin)) / 2)
            Dim MyBrush = New SolidBrush(Color.FromArgb(235, System.Drawing.Color.LightGray))
            Call MODgraphs.DrawCenterTextAt(g, STR, MyFontLarge, System.Drawing.Brushes.Black, xCenter, Yo, MyBrush)
            MyBrush.Dispose()
        End Sub
        Shared Sub DrawBasementWallsPlan(ByRef L As List(Of BasementWall), ByRef g As Graphics, ByRef MyN As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef xo As Integer, ByRef yo As Integer, OptLookLimits As Boolean)

            If OptLookLimits Then
                For Each B In L
                    Call DrawBasementWallPlan(B, g, MyN, MyG, xo, yo)
                Next
            Else
                For Each B In L
                    Call DrawBasementWallPlan(B, g, MyN, MyG, xo, yo)
                Next
            End If

        End Sub
        Shared Sub DrawBasementWallPlan(ByRef B As BasementWall, ByRef g As Graphics, ByRef MyN As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef xo As Integer, ByRef yo As Integer)
            Dim GP As GraphicsPath
            Dim MyPEN As Pen
            Dim i As Integer
            Dim N As Integer
            Dim MyPT() As Point
            ' A wall needs at least two points to form an outline.
            If B.PT.Count <= 1 Then Exit Sub
            GP = New GraphicsPath
            N = B.PT.Count - 1
            ReDim MyPT(N)
            For i = 0 To N
                ' World to screen: x is measured from Xmin, y from Ymax so larger Y draws higher,
                ' and ScaleX is used on both axes; with xo 10, Xmin 0, ScaleX 2, X 5 maps to pixel
                ' 20.
                MyPT(i).X = xo + ((B.PT(i).X - MyG.Xmin) * MyG.ScaleX)
                MyPT(i).Y = yo + ((MyG.Ymax - B.PT(i).Y) * MyG.ScaleX)
            Next
            Call GP.AddLines(MyPT)
            ' Closing the figure joins the last point back to the first so the outline can be
            ' filled.
            Call GP.CloseAllFigures()
            ' A fresh path is stored because GP is disposed at the end; AddPath copies its
            ' figures, with connect set to True.
            B.MyDetect.GRP = New GraphicsPath
            Call B.MyDetect.GRP.AddPath(GP, True)
            MyPEN = New Pen(Brushes.DarkGray)
            MyPEN.DashStyle = Drawing2D.DashStyle.Dash
            ' Only walls active at stage MyN are filled; every wall gets the dashed gray outline,
            ' drawn after the fill so it stays visible.
            If B.IsActive(MyN) Then Call g.FillPath(Brushes.DarkSlateGray, GP)
            Call g.DrawPath(MyPEN, GP)
            MyPEN.Dispose()
            GP.Dispose()
        End Sub

    End Class
End Module
