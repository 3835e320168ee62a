' Renders finite-element results for one design section and stage onto a GDI+ Graphics surface:
' colour-graded triangles, deformed meshes and walls, displacement arrows, the zero-pressure line,
' a colour legend and value diagrams along section lines. importData must run first. It loads the
' triangle, wall and gravity-wall lists from DS.femInteractorSYS and stores per-quantity minimum
' and maximum fields. Every later drawing call scales colours, arrows and deformations against
' those fields. DrawFEMresults is the entry point for a redraw: it calls DrawTriangle per
' triangle, then DrawWall, DrawShadeMeasur and plotSectionResults, which hands sampled values to
' Draw_Along_PointsSingle. The public display flags are shared state read by all of these methods,
' so they must be set before a redraw.
Imports VALRANO.MODgraphs
Imports System.Drawing.Drawing2D

''' <summary>
''' Holds one loaded result set at a time, keyed by section and stage, together with the display
''' switches that decide what the next redraw shows.
''' </summary>
Public Class FEM_Plotter

    ''' <summary>
    ''' Chooses which quantity DrawTriangle fills, which legend DrawFEMresults draws and which value
    ''' plotSectionResults samples; it is compared against the RES_ constants below, and RES_NONE
    ''' draws only mesh and overlays.
    ''' </summary>
    Public RESULT_VISIBLE As Integer = 0
    Public MESH_VISIBLE As Boolean
    ''' <summary>
    ''' 0 draws no displacement arrows; 1 draws the resultant of ux and uz at each triangle vertex,
    ''' 2 only the horizontal component and 3 only the vertical component.
    ''' </summary>
    Public DISP_ARR0WS_TYPE As Integer = 0
    ''' <summary>
    ''' When set, each displacement arrow is labelled with its magnitude rounded to three decimals
    ''' followed by the project displacement unit.
    ''' </summary>
    Public DISP_ARROW_SHOWVALS As Boolean
    ''' <summary>
    ''' When set, DrawFEMresults writes the c-phi factor of safety above the model, or a "not
    ''' calculated" note if the stage is not of analysis type 2.
    ''' </summary>
    Public Show_CiPhi As Boolean = False
    Public NODEIDS_VISIBLE As Boolean = False
    Public ELEIDS_VISIBLE As Boolean = False


    ''' <summary>
    ''' Codes stored in RESULT_VISIBLE. plotSectionResults reads codes 1 to 7 as the same
    ''' quantities, with code 4 sampled as interpolated pressure plus effective vertical stress.
    ''' </summary>
    Public Const RES_NONE = 0
    Public Const RES_DX = 1
    Public Const RES_DZ = 2
    Public Const RES_SIGMAXX = 3
    Public Const RES_SIGMAZZ_TOT = 4
    Public Const RES_SIGMAZZ_EFF = 5
    Public Const RES_SHEAR_T = 6
    Public Const RES_WATER_U = 7
    Public Const RES_WATER_H = 8
    Public Const RES_DEFORMATION = 9
    Public Const RES_YIELDEDELEMENTS = 10
    Public Const RES_WATER_EXCESPOREPRESSURE = 11
    Public Const RES_Qx = 12
    Public Const RES_Qy = 13
    Public Const RES_Qabs = 14
    Public Const RES_s1 = 14
    Public Const RES_s3 = 15
    Public Const RES_s1_plus_s3 = 16
    Public Const RES_s1_minus_s3 = 17

    ''' <summary>
    ''' Section and stage of the data now held; starting at -1 makes the first importData call load
    ''' regardless of the arguments.
    ''' </summary>
    Public currentNsection As Integer = -1
    Public currentStageCur As Integer = -1
    ''' <summary>
    ''' Result triangles of the loaded stage, replaced as a whole by importData and read by
    ''' DrawFEMresults, the range loop and the section sampler.
    ''' </summary>
    Public TriangleList As New List(Of ResultTriangle)
    Public WallList As New List(Of ResultWall)
    Public gravityWallList As List(Of resultGravityWall) = New List(Of resultGravityWall)

    ''' <summary>
    ''' Extrema over active triangles, written only by importData; they set colour ranges, legend
    ''' labels, arrow lengths and the deformed-shape scale factor.
    ''' </summary>
    Public SxxMin As Double, SzzMin As Double, SzztotMin As Double, SxzMin As Double, uxMin As Double, uzMin As Double
    Public SxxMax As Double, SzzMax As Double, SzztotMax As Double, SxzMax As Double, uxMax As Double, uzMax As Double

    ''' <summary>
    ''' Head, pressure and flow ranges take values only from triangles flagged activeWater, while
    ''' the excess pore pressure range takes every active triangle.
    ''' </summary>
    Public HeadMin As Double, HeadMax As Double, PressureMin As Double, PressureMax As Double, PexcesMin As Double, PexcesMax As Double
    Public qxMin As Double, qyMin As Double, qabsMin As Double, qxMax As Double, qyMax As Double, qabsMax As Double

    ''' <summary>
    ''' Loads results for a section and stage only when they differ from the cached pair or Import
    ''' is True, then recomputes every min/max field. A call that repeats the cached pair does
    ''' nothing, so the lists and ranges from the previous load stay in use.
    ''' </summary>
    Friend Sub importData(ByRef url As String, ByRef nSection As Integer, ByRef StageCur As Integer, ByRef DS As DesignSection, Optional ByVal Import As Boolean = False)


        ' The cached pair is updated before the availability test below, so after an early exit
        ' the same pair is skipped on later calls unless Import is True.
        If currentStageCur <> StageCur Or currentNsection <> nSection Or Import = True Then
            currentNsection = nSection
            currentStageCur = StageCur

            ' Exits only when the stage is neither calculated nor marked as having results; either
            ' flag alone lets the load proceed.
            If DS.Stages(StageCur).FEM_IsCalculated = False And DS.Stages(StageCur).FEM_ResultsAvailable = False Then
                Exit Sub
            End If

            ' Triangles are fetched first because PreAnalysisFail is read right after this call to
            ' decide whether walls and ranges are built at all.
            TriangleList = DS.femInteractorSYS.CreatePostProcessTriangles(url, nSection, StageCur, DS)
            ' On this exit TriangleList holds the new triangles while WallList, gravityWallList
            ' and all ranges keep the values of the previous load.
            If DS.femInteractorSYS.PreAnalysisFail = True Then Exit Sub
            WallList = DS.femInteractorSYS.CreatePostProcessWalls(url, nSection, StageCur, DS)
            gravityWallList = DS.femInteractorSYS.CreatePostProcessGravityWalls(url, nSection, StageCur, DS)

            ' Minima start at 10000 and maxima at -10000 so that the first active triangle
            ' overwrites them through Math.Min and Math.Max.
            SxxMin = 10000 : SzzMin = 10000 : SzztotMin = 10000 : SxzMin = 10000 : SxxMax = -10000 : SzzMax = -10000 : SzztotMax = -10000 : SxzMax = -10000
            uxMin = 10000 : uzMin = 10000 : uxMax = -10000 : uzMax = -10000
            HeadMin = 10000 : HeadMax = -10000 : PressureMin = 10000 : PressureMax = -10000
            PexcesMin = 10000 : PexcesMax = -10000
            qxMin = 10000 : qyMin = 10000 : qabsMin = 10000
            qxMax = -10000 : qyMax = -10000 : qabsMax = -10000


            For I As Integer = 0 To TriangleList.Count - 1
                ' Inactive triangles add nothing to the ranges, matching DrawTriangle, which draws
                ' nothing for them.
                If TriangleList(I).active = False Then Continue For
                ' Stress extrema read vertex entries 0 to 2 only, one per corner node.
                SxxMin = Math.Min(SxxMin, Math.Min(TriangleList(I).Sxx(0), Math.Min(TriangleList(I).Sxx(1), TriangleList(I).Sxx(2))))
                SzzMin = Math.Min(SzzMin, Math.Min(TriangleList(I).Szz(0), Math.Min(TriangleList(I).Szz(1), TriangleList(I).Szz(2))))
                SzztotMin = Math.Min(SzztotMin, Math.Min(TriangleList(I).Szztot(0), Math.Min(TriangleList(I).Szztot(1), TriangleList(I).Szztot(2))))
                SxzMin = Math.Min(SxzMin, Math.Min(TriangleList(I).Sxz(0), Math.Min(TriangleList(I).Sxz(1), TriangleList(I).Sxz(2))))

                SxxMax = Math.Max(SxxMax, Math.Max(TriangleList(I).Sxx(0), Math.Max(TriangleList(I).Sxx(1), TriangleList(I).Sxx(2))))
                SzzMax = Math.Max(SzzMax, Math.Max(TriangleList(I).Szz(0), Math.Max(TriangleList(I).Szz(1), TriangleList(I).Szz(2))))
                SzztotMax = Math.Max(SzztotMax, Math.Max(TriangleList(I).Szztot(0), Math.Max(TriangleList(I).Szztot(1), TriangleList(I).Szztot(2))))
                SxzMax = Math.Max(SxzMax, Math.Max(TriangleList(I).Sxz(0), Math.Max(TriangleList(I).Sxz(1), TriangleList(I).Sxz(2))))

                ' Displacement, excess pressure, head, pressure and flow extrema read four
                ' entries, 0 to 3, of each array.
                uxMin = Math.Min(uxMin, Math.Min(Math.Min(TriangleList(I).ux(3), TriangleList(I).ux(2)), Math.Min(TriangleList(I).ux(0), TriangleList(I).ux(1))))
                uzMin = Math.Min(uzMin, Math.Min(Math.Min(TriangleList(I).uz(3), TriangleList(I).uz(2)), Math.Min(TriangleList(I).uz(0), TriangleList(I).uz(1))))

                uxMax = Math.Max(uxMax, Math.Max(Math.Max(TriangleList(I).ux(3), TriangleList(I).ux(2)), Math.Max(TriangleList(I).ux(0), TriangleList(I).ux(1))))
                uzMax = Math.Max(uzMax, Math.Max(Math.Max(TriangleList(I).uz(3), TriangleList(I).uz(2)), Math.Max(TriangleList(I).uz(0), TriangleList(I).uz(1))))

                PexcesMax = Math.Max(PexcesMax, Math.Max(Math.Max(TriangleList(I).Pexces(3), TriangleList(I).Pexces(2)), Math.Max(TriangleList(I).Pexces(0), TriangleList(I).Pexces(1))))
                PexcesMin = Math.Min(PexcesMin, Math.Min(Math.Min(TriangleList(I).Pexces(3), TriangleList(I).Pexces(2)), Math.Min(TriangleList(I).Pexces(0), TriangleList(I).Pexces(1))))
                ' Water quantities count only where the triangle carries water, so dry zones do
                ' not stretch the head, pressure and flow colour ranges.
                If TriangleList(I).activeWater Then

                    HeadMax = Math.Max(HeadMax, Math.Max(Math.Max(TriangleList(I).Head(3), TriangleList(I).Head(2)), Math.Max(TriangleList(I).Head(0), TriangleList(I).Head(1))))
                    HeadMin = Math.Min(HeadMin, Math.Min(Math.Min(TriangleList(I).Head(3), TriangleList(I).Head(2)), Math.Min(TriangleList(I).Head(0), TriangleList(I).Head(1))))

                    PressureMax = Math.Max(PressureMax, Math.Max(Math.Max(TriangleList(I).Pressure(3), TriangleList(I).Pressure(2)), Math.Max(TriangleList(I).Pressure(0), TriangleList(I).Pressure(1))))
                    PressureMin = Math.Min(PressureMin, Math.Min(Math.Min(TriangleList(I).Pressure(3), TriangleList(I).Pressure(2)), Math.Min(TriangleList(I).Pressure(0), TriangleList(I).Pressure(1))))

                    qxMax = Math.Max(qxMax, Math.Max(Math.Max(TriangleList(I).qx(3), TriangleList(I).qx(2)), Math.Max(TriangleList(I).qx(0), TriangleList(I).qx(1))))
                    qxMin = Math.Min(qxMin, Math.Min(Math.Min(TriangleList(I).qx(3), TriangleList(I).qx(2)), Math.Min(TriangleList(I).qx(0), TriangleList(I).qx(1))))
                    qyMax = Math.Max(qyMax, Math.Max(Math.Max(TriangleList(I).qy(3), TriangleList(I).qy(2)), Math.Max(TriangleList(I).qy(0), TriangleList(I).qy(1))))
                    qyMin = Math.Min(qyMin, Math.Min(Math.Min(TriangleList(I).qy(3), TriangleList(I).qy(2)), Math.Min(TriangleList(I).qy(0), TriangleList(I).qy(1))))
                    qabsMax = Math.Max(qabsMax, Math.Max(Math.Max(TriangleList(I).qabs(3), TriangleList(I).qabs(2)), Math.Max(TriangleList(I).qabs(0), TriangleList(I).qabs(1))))
                    qabsMin = Math.Min(qabsMin, Math.Min(Math.Min(TriangleList(I).qabs(3), TriangleList(I).qabs(2)), Math.Min(TriangleList(I).qabs(0), TriangleList(I).qabs(1))))

                End If

                ' Widens a zero-width range by 0.001 so getColor, the legend steps and the
                ' deformation factor never divide by zero; if every displacement is 0, uxMax and
                ' uzMax become 0.001. This runs after each triangle, so later triangles can still
                ' move the bounds.
                If HeadMin = HeadMax Then HeadMax += 0.001
                If uxMin = uxMax Then uxMax += 0.001
                If uzMin = uzMax Then uzMax += 0.001

                If qxMin = qxMax Then qxMax += 0.001
                If qyMin = qyMax Then qyMax += 0.001
                If qabsMin = qabsMax Then qabsMax += 0.001
            Next I
        End If
    End Sub

    ''' <summary>
    ''' Draws one result triangle: a gradient fill for the selected quantity, optional mesh frame
    ''' and ID labels, displacement arrows and the zero-pressure line. Colour and arrow scaling read
    ''' the range fields set by importData.
    ''' </summary>
    Friend Sub DrawTriangle(ByRef T As ResultTriangle, ByRef MyPen As System.Drawing.Pen, ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Zo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, Optional ByVal ShowFrame As Boolean = True, Optional ByVal ShowElementIds As Boolean = False, Optional ByVal ShowNodeIds As Boolean = False)

        If T.active = False Then Exit Sub

        Dim pt(2) As System.Drawing.Point
        ' Screen mapping used throughout: X = Xo + (x - Xmin)·ScaleX and Y = Zo + (Ymax -
        ' y)·ScaleY, which flips the vertical axis; with Xo 50, Xmin 0, ScaleX 10 a node at x 3
        ' lands at pixel 80.
        pt(0).X = Xo + ((T.Nodei.X - MyG.Xmin) * MyG.ScaleX)
        pt(0).Y = Zo + ((MyG.Ymax - T.Nodei.Y) * MyG.ScaleY)
        pt(1).X = Xo + ((T.nodej.X - MyG.Xmin) * MyG.ScaleX)
        pt(1).Y = Zo + ((MyG.Ymax - T.nodej.Y) * MyG.ScaleY)
        pt(2).X = Xo + ((T.nodek.X - MyG.Xmin) * MyG.ScaleX)
        pt(2).Y = Zo + ((MyG.Ymax - T.nodek.Y) * MyG.ScaleY)
        Dim D2 As New System.Drawing.Drawing2D.GraphicsPath

        Dim TriangleCenter As New Drawing.Point
        ' The centroid in pixels anchors the element ID label and the yield marker; integer
        ' assignment rounds it.
        TriangleCenter.X = (pt(0).X + pt(1).X + pt(2).X) / 3
        TriangleCenter.Y = (pt(0).Y + pt(1).Y + pt(2).Y) / 3

        ' These hold the pixel height and width of the triangle's bounding box, not coordinates;
        ' the yield marker is sized from the smaller one.
        Dim ymax = Math.Max(Math.Max(pt(0).Y, pt(1).Y), pt(2).Y) - Math.Min(Math.Min(pt(0).Y, pt(1).Y), pt(2).Y)
        Dim xmax = Math.Max(Math.Max(pt(0).X, pt(1).X), pt(2).X) - Math.Min(Math.Min(pt(0).X, pt(1).X), pt(2).X)
        ' And binds tighter than Or, so this tests whether any two screen vertices coincide; such
        ' a triangle returns before fill, frame, labels, arrows or water line are drawn.
        If pt(0).X = pt(1).X And pt(0).Y = pt(1).Y Or pt(0).X = pt(2).X And pt(0).Y = pt(2).Y Or pt(2).X = pt(1).X And pt(2).Y = pt(1).Y Then

            D2.Dispose()
            Exit Sub
        End If
        D2.AddLines(pt)
        D2.CloseFigure()

        ' Each contour branch builds a PathGradientBrush on the triangle outline, gives each
        ' corner the colour of its vertex value and gives the centre the colour of the three-value
        ' mean. The Try absorbs any exception from brush creation or colour lookup, so that
        ' triangle is left unfilled.
        If RESULT_VISIBLE = RES_SIGMAXX Then
            Try
                Using pthGrBrush As New System.Drawing.Drawing2D.PathGradientBrush(D2)
                    Dim colors() As System.Drawing.Color = {getColor(T.Sxx(0), SxxMin, SxxMax, True), getColor(T.Sxx(1), SxxMin, SxxMax, True), getColor(T.Sxx(2), SxxMin, SxxMax, True)}
                    pthGrBrush.CenterColor = CType(getColor(((T.Sxx(0) + T.Sxx(1) + T.Sxx(2)) / 3), SxxMin, SxxMax, True), System.Drawing.Color)
                    pthGrBrush.SurroundColors = colors
                    g.FillPath(pthGrBrush, D2)
                End Using
            Catch ex As Exception
            End Try
        ElseIf RESULT_VISIBLE = RES_SIGMAZZ_EFF Then
            Try
                Using pthGrBrush As New System.Drawing.Drawing2D.PathGradientBrush(D2)
                    Dim colors() As System.Drawing.Color = {getColor(T.Szz(0), SzzMin, SzzMax, True), getColor(T.Szz(1), SzzMin, SzzMax, True), getColor(T.Szz(2), SzzMin, SzzMax, True)}
                    pthGrBrush.CenterColor = CType(getColor(((T.Szz(0) + T.Szz(1) + T.Szz(2)) / 3), SzzMin, SzzMax, True), System.Drawing.Color)
                    pthGrBrush.SurroundColors = colors
                    g.FillPath(pthGrBrush, D2)
                End Using
            Catch ex As Exception
            End Try
        ElseIf RESULT_VISIBLE = RES_SHEAR_T Then
            Try
                Using pthGrBrush As New System.Drawing.Drawing2D.PathGradientBrush(D2)
                    Dim colors() As System.Drawing.Color = {getColor(T.Sxz(0), SxzMin, SxzMax, True), getColor(T.Sxz(1), SxzMin, SxzMax, True), getColor(T.Sxz(2), SxzMin, SxzMax, True)}
                    pthGrBrush.CenterColor = CType(getColor(((T.Sxz(0) + T.Sxz(1) + T.Sxz(2)) / 3), SxzMin, SxzMax, True), System.Drawing.Color)
                    pthGrBrush.SurroundColors = colors
                    g.FillPath(pthGrBrush, D2)
                End Using
            Catch ex As Exception
            End Try
        ElseIf RESULT_VISIBLE = RES_DX Then
            Try
                Using pthGrBrush As New System.Drawing.Drawing2D.PathGradientBrush(D2)
                    ' Horizontal displacement uses the non-reversed colour ramp, high values
                    ' toward red; every other contour passes reverse = True. DrawShadeMeasur makes
                    ' the same choice so the legend matches.
                    Dim colors() As System.Drawing.Color = {getColor(T.ux(0), uxMin, uxMax), getColor(T.ux(1), uxMin, uxMax), getColor(T.ux(2), uxMin, uxMax)}
                    pthGrBrush.CenterColor = CType(getColor(((T.ux(0) + T.ux(1) + T.ux(2)) / 3), uxMin, uxMax), System.Drawing.Color)
                    pthGrBrush.SurroundColors = colors
                    g.FillPath(pthGrBrush, D2)
                End Using
            Catch ex As Exception
            End Try
        ElseIf RESULT_VISIBLE = RES_DZ Then
            Try
                Using pthGrBrush As New System.Drawing.Drawing2D.PathGradientBrush(D2)
                    Dim colors() As System.Drawing.Color = {getColor(T.uz(0), uzMin, uzMax, True), getColor(T.uz(1), uzMin, uzMax, True), getColor(T.uz(2), uzMin, uzMax, True)}
                    pthGrBrush.CenterColor = CType(getColor(((T.uz(0) + T.uz(1) + T.uz(2)) / 3), uzMin, uzMax, True), System.Drawing.Color)
                    pthGrBrush.SurroundColors = colors
                    g.FillPath(pthGrBrush, D2)
                End Using
            Catch ex As Exception
            End Try
        ElseIf RESULT_VISIBLE = RES_WATER_U Then
            Try
                ' Pressure and head are filled only on water-active triangles; dry triangles stay
                ' unfilled but keep their frame.
                If T.activeWater Then
                    Using pthGrBrush As New System.Drawing.Drawing2D.PathGradientBrush(D2)
                        Dim colors() As System.Drawing.Color = {getColor(T.Pressure(0), PressureMin, PressureMax, True), getColor(T.Pressure(1), PressureMin, PressureMax, True), getColor(T.Pressure(2), PressureMin, PressureMax, True)}
                        pthGrBrush.CenterColor = CType(getColor(((T.Pressure(0) + T.Pressure(1) + T.Pressure(2)) / 3), PressureMin, PressureMax, True), System.Drawing.Color)
                        pthGrBrush.SurroundColors = colors
                        g.FillPath(pthGrBrush, D2)
                    End Using
                End If
            Catch ex As Exception
            End Try
        ElseIf RESULT_VISIBLE = RES_WATER_H Then
            Try
                If T.activeWater Then
                    Using pthGrBrush As New System.Drawing.Drawing2D.PathGradientBrush(D2)
                        Dim colors() As System.Drawing.Color = {getColor(T.Head(0), HeadMin, HeadMax, True), getColor(T.Head(1), HeadMin, HeadMax, True), getColor(T.Head(2), HeadMin, HeadMax, True)}
                        pthGrBrush.CenterColor = CType(getColor(((T.Head(0) + T.Head(1) + T.Head(2)) / 3), HeadMin, HeadMax, True), System.Drawing.Color)
                        pthGrBrush.SurroundColors = colors
                        g.FillPath(pthGrBrush, D2)
                    End Using
                End If
            Catch ex As Exception
            End Try
        ElseIf RESULT_VISIBLE = RES_SIGMAZZ_TOT Then
            Try
                Using pthGrBrush As New System.Drawing.Drawing2D.PathGradientBrush(D2)
                    Dim colors() As System.Drawing.Color = {getColor(T.Szztot(0), SzztotMin, SzztotMax, True), getColor(T.Szztot(1), SzztotMin, SzztotMax, True), getColor(T.Szztot(2), SzztotMin, SzztotMax, True)}
                    pthGrBrush.CenterColor = CType(getColor(((T.Szztot(0) + T.Szztot(1) + T.Szztot(2)) / 3), SzztotMin, SzztotMax, True), System.Drawing.Color)
                    pthGrBrush.SurroundColors = colors
                    g.FillPath(pthGrBrush, D2)
                End Using
            Catch ex As Exception
            End Try
        ElseIf RESULT_VISIBLE = RES_Qx Then
            Try
                Using pthGrBrush As New System.Drawing.Drawing2D.PathGradientBrush(D2)
                    Dim colors() As System.Drawing.Color = {getColor(T.qx(0), qxMin, qxMax, True), getColor(T.qx(1), qxMin, qxMax, True), getColor(T.qx(2), qxMin, qxMax, True)}
                    pthGrBrush.CenterColor = CType(getColor(((T.qx(0) + T.qx(1) + T.qx(2)) / 3), qxMin, qxMax, True), System.Drawing.Color)
                    pthGrBrush.SurroundColors = colors
                    g.FillPath(pthGrBrush, D2)
                End Using
            Catch ex As Exception
            End Try
        ElseIf RESULT_VISIBLE = RES_Qy Then
            Try
                Using pthGrBrush As New System.Drawing.Drawing2D.PathGradientBrush(D2)
                    Dim colors() As System.Drawing.Color = {getColor(T.qy(0), qyMin, qyMax, True), getColor(T.qy(1), qyMin, qyMax, True), getColor(T.qy(2), qyMin, qyMax, True)}
                    pthGrBrush.CenterColor = CType(getColor(((T.qy(0) + T.qy(1) + T.qy(2)) / 3), qyMin, qyMax, True), System.Drawing.Color)
                    pthGrBrush.SurroundColors = colors
                    g.FillPath(pthGrBrush, D2)
                End Using
            Catch ex As Exception
            End Try
        ElseIf RESULT_VISIBLE = RES_Qabs Then
            Try
                Using pthGrBrush As New System.Drawing.Drawing2D.PathGradientBrush(D2)
                    Dim colors() As System.Drawing.Color = {getColor(T.qabs(0), qabsMin, qabsMax, True), getColor(T.qabs(1), qabsMin, qabsMax, True), getColor(T.qabs(2), qabsMin, qabsMax, True)}
                    pthGrBrush.CenterColor = CType(getColor(((T.qabs(0) + T.qabs(1) + T.qabs(2)) / 3), qabsMin, qabsMax, True), System.Drawing.Color)
                    pthGrBrush.SurroundColors = colors
                    g.FillPath(pthGrBrush, D2)
                End Using
            Catch ex As Exception
            End Try
        ElseIf RESULT_VISIBLE = RES_DEFORMATION Then
            ' The deformation factor makes the largest displacement component one model unit long:
            ' with ux in -0.05..0.02 and uz in -0.1..0.01 the divisor is 0.1, so sclD is 10 and a
            ' node with uz -0.1 moves down by 1.
            Dim sclD As Double = 1 / Math.Max(Math.Max(uxMax, Math.Abs(uxMin)), Math.Max(uzMax, Math.Abs(uzMin)))
            ' pt now holds displaced positions, so any node ID labels and arrows drawn later in
            ' this call are placed on the deformed shape, while D2 still holds the original
            ' outline.
            pt(0).X = Xo + ((T.Nodei.X + sclD * T.ux(0) - MyG.Xmin) * MyG.ScaleX)
            pt(0).Y = Zo + ((MyG.Ymax - (T.Nodei.Y + sclD * T.uz(0))) * MyG.ScaleY)
            pt(1).X = Xo + ((T.nodej.X + sclD * T.ux(1) - MyG.Xmin) * MyG.ScaleX)
            pt(1).Y = Zo + ((MyG.Ymax - (T.nodej.Y + sclD * T.uz(1))) * MyG.ScaleY)
            pt(2).X = Xo + ((T.nodek.X + sclD * T.ux(2) - MyG.Xmin) * MyG.ScaleX)
            pt(2).Y = Zo + ((MyG.Ymax - (T.nodek.Y + sclD * T.uz(2))) * MyG.ScaleY)
            Dim D3 As New System.Drawing.Drawing2D.GraphicsPath

            D3.AddLines(pt)
            D3.CloseFigure()
            ' Only the deformed outline is drawn; D3 is not disposed here.
            g.DrawPath(Drawing.Pens.LightGray, D3)
        ElseIf RESULT_VISIBLE = RES_YIELDEDELEMENTS Then
            ' Yielding triangles get a filled circle at the centroid whose colour comes from the
            ' state of the first vertex.
            If T.isYielding Then
                Dim myBrushes(2) As System.Drawing.Brush
                For I As Integer = 0 To 2
                    ' State codes 1 to 5 map to five fixed brushes; an entry whose state is not
                    ' one of these stays Nothing.
                    If T.state(I) = 4 Then myBrushes(I) = System.Drawing.Brushes.Aquamarine
                    If T.state(I) = 5 Then myBrushes(I) = System.Drawing.Brushes.DarkSlateBlue
                    If T.state(I) = 1 Then myBrushes(I) = System.Drawing.Brushes.DarkRed
                    If T.state(I) = 2 Then myBrushes(I) = System.Drawing.Brushes.Red
                    If T.state(I) = 3 Then myBrushes(I) = System.Drawing.Brushes.Orange

                Next I
                Try
                    Dim Dim_Multi As Object = 0.3
                    ' Circle diameter is 30 % of the smaller bounding-box side, e.g. a 40 × 20
                    ' pixel box gives a 6 pixel circle centred on the centroid.
                    Dim DX As Integer = Int(Dim_Multi * Math.Min(ymax, xmax))
                    Dim Xret As Integer = Int(TriangleCenter.X - (DX / 2))
                    Dim Zret As Integer = Int(TriangleCenter.Y - (DX / 2))
                    g.FillEllipse(myBrushes(0), Xret, Zret, DX, DX)
                    g.DrawEllipse(Drawing.Pens.Black, Xret, Zret, DX, DX)
                Catch ex As Exception

                End Try
            End If
        ElseIf RESULT_VISIBLE = RES_WATER_EXCESPOREPRESSURE Then
            Try
                Using pthGrBrush As New System.Drawing.Drawing2D.PathGradientBrush(D2)
                    Dim colors() As System.Drawing.Color = {getColor(T.Pexces(0), PexcesMin, PexcesMax, True), getColor(T.Pexces(1), PexcesMin, PexcesMax, True), getColor(T.Pexces(2), PexcesMin, PexcesMax, True)}
                    pthGrBrush.CenterColor = CType(getColor(((T.Pexces(0) + T.Pexces(1) + T.Pexces(2)) / 3), PexcesMin, PexcesMax, True), System.Drawing.Color)
                    pthGrBrush.SurroundColors = colors
                    g.FillPath(pthGrBrush, D2)
                End Using
            Catch ex As Exception
            End Try
        End If

        ' The frame uses the caller's pen and the undeformed path D2 even when the deformation
        ' view is active.
        If ShowFrame = True Then
            g.DrawPath(MyPen, D2)
            ' The element ID is written at the centroid, 5 pixels higher; the brush created first
            ' is disposed without being used.
            If ELEIDS_VISIBLE Then
                Dim myBrush As New System.Drawing.SolidBrush(System.Drawing.Color.SlateGray)
                Dim ft As New System.Drawing.Font("Arial", 8)
                Dim myBrush2 As New System.Drawing.SolidBrush(System.Drawing.Color.SlateGray)
                g.DrawString(T.triangleid, ft, myBrush2, TriangleCenter.X, TriangleCenter.Y - 5)
                myBrush.Dispose()
                ft.Dispose()
                myBrush2.Dispose()
            End If
            ' Corner node IDs go 5 pixels below each vertex. idl, idm and idn go below the
            ' midpoints of edges 0-1, 1-2 and 2-0.
            If NODEIDS_VISIBLE Then
                Dim myBrush As New System.Drawing.SolidBrush(System.Drawing.Color.DarkGreen)
                Dim ft As New System.Drawing.Font("Arial", 8)
                Dim myBrush2 As New System.Drawing.SolidBrush(System.Drawing.Color.DarkGreen)
                g.DrawString(T.Nodei.ID, ft, myBrush2, pt(0).X, pt(0).Y + 5)
                g.DrawString(T.nodej.ID, ft, myBrush2, pt(1).X, pt(1).Y + 5)
                g.DrawString(T.nodek.ID, ft, myBrush2, pt(2).X, pt(2).Y + 5)

                g.DrawString(T.idl, ft, myBrush2, (pt(0).X + pt(1).X) / 2, (pt(0).Y + pt(1).Y) / 2 + 5)
                g.DrawString(T.idm, ft, myBrush2, (pt(1).X + pt(2).X) / 2, (pt(1).Y + pt(2).Y) / 2 + 5)
                g.DrawString(T.idn, ft, myBrush2, (pt(0).X + pt(2).X) / 2, (pt(2).Y + pt(0).Y) / 2 + 5)
                myBrush.Dispose()
                ft.Dispose()
                myBrush2.Dispose()

            End If
        End If

        ' Arrow length is 30 pixels times the vertex displacement magnitude divided by the largest
        ' absolute range bound of ux and uz, so the largest displacement gets a 30 pixel arrow.
        If DISP_ARR0WS_TYPE = 1 Then
            Dim VAL As String = ""
            Dim ARROWLENGTH As Double, angle As Double
            Dim myARROWFONT As Drawing.Font = MyFontSmall
            ' Vertices with zero displacement get no arrow, so no zero-length leader is drawn.
            If (Math.Sqrt(T.ux(0) ^ 2 + T.uz(0) ^ 2) <> 0) Then

                If Me.DISP_ARROW_SHOWVALS Then VAL = Math.Round(Math.Sqrt(T.ux(0) ^ 2 + T.uz(0) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                ' Example: ux 0.03 and uz -0.04 give magnitude 0.05; with 0.1 as the largest
                ' absolute bound the arrow is 15 pixels long.
                ARROWLENGTH = 30 * Math.Sqrt(T.ux(0) ^ 2 + T.uz(0) ^ 2) / (Math.Max(Math.Max(Math.Abs(uzMax), Math.Abs(uzMin)), Math.Max(Math.Abs(uxMax), Math.Abs(uxMin))))
                ' uz is negated because screen Y grows downward, so a positive uz points the arrow
                ' up the screen.
                angle = Math.Atan2(-T.uz(0), T.ux(0))
                ' DrawLeader receives the point ARROWLENGTH pixels from the vertex along the
                ' angle, plus the length, angle, value label, red pen and small font.
                DrawLeader(g, pt(0).X + ARROWLENGTH * Math.Cos(angle), pt(0).Y + ARROWLENGTH * Math.Sin(angle), ARROWLENGTH, angle, 8, 0, VAL, System.Drawing.Pens.Red, myARROWFONT)
            End If
            If (Math.Sqrt(T.ux(1) ^ 2 + T.uz(1) ^ 2) <> 0) Then
                If Me.DISP_ARROW_SHOWVALS Then VAL = Math.Round(Math.Sqrt(T.ux(1) ^ 2 + T.uz(1) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                ARROWLENGTH = 30 * Math.Sqrt(T.ux(1) ^ 2 + T.uz(1) ^ 2) / Math.Max(Math.Max(Math.Abs(uzMax), Math.Abs(uzMin)), Math.Max(Math.Abs(uxMax), Math.Abs(uxMin)))
                angle = Math.Atan2(-T.uz(1), T.ux(1))
                DrawLeader(g, pt(1).X + ARROWLENGTH * Math.Cos(angle), pt(1).Y + ARROWLENGTH * Math.Sin(angle), ARROWLENGTH, angle, 8, 0, VAL, System.Drawing.Pens.Red, myARROWFONT)
            End If
            If (Math.Sqrt(T.ux(2) ^ 2 + T.uz(2) ^ 2) <> 0) Then
                If Me.DISP_ARROW_SHOWVALS Then VAL = Math.Round(Math.Sqrt(T.ux(2) ^ 2 + T.uz(2) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                ARROWLENGTH = 30 * Math.Sqrt(T.ux(2) ^ 2 + T.uz(2) ^ 2) / Math.Max(Math.Max(Math.Abs(uzMax), Math.Abs(uzMin)), Math.Max(Math.Abs(uxMax), Math.Abs(uxMin)))
                angle = Math.Atan2(-T.uz(2), T.ux(2))
                DrawLeader(g, pt(2).X + ARROWLENGTH * Math.Cos(angle), pt(2).Y + ARROWLENGTH * Math.Sin(angle), ARROWLENGTH, angle, 8, 0, VAL, System.Drawing.Pens.Red, myARROWFONT)
            End If
        ElseIf Me.DISP_ARR0WS_TYPE = 2 Then
            Dim VAL As String = ""
            Dim ARROWLENGTH As Double, angle As Double
            Dim myARROWFONT As Drawing.Font = MyFontSmall
            ' Horizontal-only arrows: Atan2(0, ux) is 0 for positive ux and π for negative, and
            ' the length is scaled against the ux range alone.
            If (T.ux(0) <> 0) Then
                If Me.DISP_ARROW_SHOWVALS Then VAL = Math.Round(Math.Sqrt(T.ux(0) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                ARROWLENGTH = 30 * Math.Sqrt(T.ux(0) ^ 2) / (Math.Max(Math.Abs(uxMax), Math.Abs(uxMin)))
                angle = Math.Atan2(0, T.ux(0))
                DrawLeader(g, pt(0).X + ARROWLENGTH * Math.Cos(angle), pt(0).Y + ARROWLENGTH * Math.Sin(angle), ARROWLENGTH, angle, 8, 0, VAL, Drawing.Pens.Red, myARROWFONT)
            End If
            If (T.ux(1) <> 0) Then
                If Me.DISP_ARROW_SHOWVALS Then VAL = Math.Round(Math.Sqrt(T.ux(1) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                ARROWLENGTH = 30 * Math.Sqrt(T.ux(1) ^ 2) / Math.Max(Math.Abs(uxMax), Math.Abs(uxMin))
                angle = Math.Atan2(0, T.ux(1))
                DrawLeader(g, pt(1).X + ARROWLENGTH * Math.Cos(angle), pt(1).Y + ARROWLENGTH * Math.Sin(angle), ARROWLENGTH, angle, 8, 0, VAL, Drawing.Pens.Red, myARROWFONT)
            End If
            If (T.ux(2) <> 0) Then
                If Me.DISP_ARROW_SHOWVALS Then VAL = Math.Round(Math.Sqrt(T.ux(2) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                ARROWLENGTH = 30 * Math.Sqrt(T.ux(2) ^ 2) / Math.Max(Math.Abs(uxMax), Math.Abs(uxMin))
                angle = Math.Atan2(0, T.ux(2))
                DrawLeader(g, pt(2).X + ARROWLENGTH * Math.Cos(angle), pt(2).Y + ARROWLENGTH * Math.Sin(angle), ARROWLENGTH, angle, 8, 0, VAL, Drawing.Pens.Red, myARROWFONT)
            End If
        ElseIf Me.DISP_ARR0WS_TYPE = 3 Then
            Dim VAL As String = ""
            Dim ARROWLENGTH As Double, angle As Double
            Dim myARROWFONT As Drawing.Font = MyFontSmall
            ' Vertical-only arrows: Atan2(-uz, 0) is ±π/2, and the length is scaled against the uz
            ' range alone.
            If (T.uz(0) <> 0) Then
                If Me.DISP_ARROW_SHOWVALS Then VAL = Math.Round(Math.Sqrt(T.uz(0) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                ARROWLENGTH = 30 * Math.Sqrt(T.uz(0) ^ 2) / (Math.Max(Math.Abs(uzMax), Math.Abs(uzMin)))
                angle = Math.Atan2(-T.uz(0), 0)
                DrawLeader(g, pt(0).X + ARROWLENGTH * Math.Cos(angle), pt(0).Y + ARROWLENGTH * Math.Sin(angle), ARROWLENGTH, angle, 8, 0, VAL, Drawing.Pens.Red, myARROWFONT)
            End If
            If (T.uz(1) <> 0) Then
                If Me.DISP_ARROW_SHOWVALS Then VAL = Math.Round(Math.Sqrt(T.uz(1) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                ARROWLENGTH = 30 * Math.Sqrt(T.uz(1) ^ 2) / Math.Max(Math.Abs(uzMax), Math.Abs(uzMin))
                angle = Math.Atan2(-T.uz(1), 0)
                DrawLeader(g, pt(1).X + ARROWLENGTH * Math.Cos(angle), pt(1).Y + ARROWLENGTH * Math.Sin(angle), ARROWLENGTH, angle, 8, 0, VAL, Drawing.Pens.Red, myARROWFONT)
            End If
            If (T.uz(2) <> 0) Then
                If Me.DISP_ARROW_SHOWVALS Then VAL = Math.Round(Math.Sqrt(T.uz(2) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                ARROWLENGTH = 30 * Math.Sqrt(T.uz(2) ^ 2) / Math.Max(Math.Abs(uzMax), Math.Abs(uzMin))
                angle = Math.Atan2(-T.uz(2), 0)
                DrawLeader(g, pt(2).X + ARROWLENGTH * Math.Cos(angle), pt(2).Y + ARROWLENGTH * Math.Sin(angle), ARROWLENGTH, angle, 8, 0, VAL, Drawing.Pens.Red, myARROWFONT)
            End If
        End If

        ' xp and yp collect the model-space points where interpolated pressure is zero; they are
        ' filled by isolineWaterTableInTriangle.
        Dim xp As New List(Of Double)
        Dim yp As New List(Of Double)
        Dim mypath1 As New Drawing2D.GraphicsPath

        If isolineWaterTableInTriangle(T, xp, yp) Then
            ' At least two crossing points are needed to draw a segment; a single touching point
            ' draws nothing.
            If xp.Count > 1 Then

                ' Crossing points are converted with the same screen mapping as the vertices.
                Dim pt2(xp.Count - 1) As Point
                For I As Integer = 0 To xp.Count - 1
                    pt2(I).X = Xo + ((xp(I) - MyG.Xmin) * MyG.ScaleX)
                    pt2(I).Y = Zo + ((MyG.Ymax - yp(I)) * MyG.ScaleY)
                Next I
                mypath1.AddLines(pt2)
                ' Closing a two-point figure draws the segment out and back, which appears as one
                ' blue line.
                mypath1.CloseFigure()
                g.DrawPath(Pens.Blue, mypath1)

            End If
        End If
        ' Only the paths created here are disposed; pens and brushes from the Drawing class are
        ' shared and left alone.
        D2.Dispose()
        mypath1.Dispose()

    End Sub

    ''' <summary>
    ''' Finds where the linearly interpolated pressure over the triangle is zero and adds the points
    ''' where that straight line meets the triangle's edge lines to xp and yp. It returns False when
    ''' no zero line can exist, and True after computing points in the handled cases.
    ''' </summary>
    Friend Function isolineWaterTableInTriangle(ByVal T As ResultTriangle, ByRef xp As List(Of Double), ByRef yp As List(Of Double))
        Dim x1 As Double = T.Nodei.X, x2 As Double = T.nodej.X, x3 As Double = T.nodek.X, y1 As Double = T.Nodei.Y, y2 As Double = T.nodej.Y, y3 As Double = T.nodek.Y
        Dim p1 As Double = T.Pressure(0), p2 As Double = T.Pressure(1), p3 As Double = T.Pressure(2)
        ' Equal pressures at all three nodes, including all zero, define no line; three values of
        ' one strict sign never reach zero inside the triangle.
        If p1 = p2 And p2 = p3 Then Return False
        If p1 > 0 And p2 > 0 And p3 > 0 Then Return False
        If p1 < 0 And p2 < 0 And p3 < 0 Then Return False

        ' caso speciale
        If p1 = p3 Then
            Dim myalpha As Double = -p3 / ((p2 - p3))

        Else
            ' With p2 = p3 the zero line is parallel to edge 2-3 and passes through the zero point
            ' on the line of nodes 3 and 1, at fraction myalpha from node 3 toward node 1; p1 -10
            ' and p3 10 give myalpha 0.5, the edge midpoint.
            If p2 = p3 Then
                ' calcola il punto sul lato 1 (punto a)
                Dim myalpha As Double = -p3 / ((p1 - p3))
                ' If edge 2-3 is vertical the zero line is x = x3 + myalpha·(x1 - x3), passed to
                ' the vertical-line overload.
                If x2 = x3 Then
                    Dim myCoeffAng As Double = (x3 - myalpha * x3 + myalpha * x1)
                    LineToLineIntersec(x1, y1, x2, y2, myCoeffAng, xp, yp)
                    LineToLineIntersec(x2, y2, x3, y3, myCoeffAng, xp, yp)
                    LineToLineIntersec(x3, y3, x1, y1, myCoeffAng, xp, yp)
                    Return True
                Else
                    ' If edge 2-3 is horizontal the zero line is y = y3 + myalpha·(y1 - y3),
                    ' passed as slope 0.
                    If y2 = y3 Then
                        Dim myIntercetta As Double = (y3 - myalpha * y3 + myalpha * y1)
                        LineToLineIntersec(x1, y1, x2, y2, 0, myIntercetta, xp, yp)
                        LineToLineIntersec(x2, y2, x3, y3, 0, myIntercetta, xp, yp)
                        LineToLineIntersec(x3, y3, x1, y1, 0, myIntercetta, xp, yp)
                        Return True
                    Else
                        ' Otherwise the line takes the slope of edge 2-3 and an intercept chosen
                        ' so it passes through the zero point between nodes 3 and 1.
                        Dim myCoeffAng As Double = (y2 - y3) / (x2 - x3)
                        Dim myIntercetta As Double = -(y2 - y3) / (x2 - x3) * (x3 - myalpha * x3 + myalpha * x1) + (y3 - myalpha * y3 + myalpha * y1)
                        LineToLineIntersec(x1, y1, x2, y2, myCoeffAng, myIntercetta, xp, yp)
                        LineToLineIntersec(x2, y2, x3, y3, myCoeffAng, myIntercetta, xp, yp)
                        LineToLineIntersec(x3, y3, x1, y1, myCoeffAng, myIntercetta, xp, yp)
                        Return True
                    End If

                End If
            Else


                ' General case: (B, D) is the zero point on the line of nodes 3 and 1 and (A, C)
                ' is the direction along which pressure stays zero. Nodes (0,0), (2,0), (0,2) with
                ' pressures -1, 1, 1 give A 2, B 0, C -2, D 1, so the line is y = -x + 1.
                Dim A As Double = (x1 - x3) * (p3 - p2) / (p1 - p3) + (x2 - x3)
                Dim B As Double = x3 - p3 * (x1 - x3) / (p1 - p3)
                Dim C As Double = (y1 - y3) * (p3 - p2) / (p1 - p3) + (y2 - y3)
                Dim D As Double = y3 - p3 * (y1 - y3) / (p1 - p3)

                ' A zero x direction means a vertical zero line at x = B, handled by the
                ' seven-argument overload.
                If A = 0 Then
                    Dim myIntercetta As Double = B
                    LineToLineIntersec(x1, y1, x2, y2, myIntercetta, xp, yp)
                    LineToLineIntersec(x2, y2, x3, y3, myIntercetta, xp, yp)
                    LineToLineIntersec(x3, y3, x1, y1, myIntercetta, xp, yp)
                    Return True
                Else
                    ' A zero y direction means a horizontal zero line y = D, passed as slope 0
                    ' with intercept D.
                    If C = 0 Then
                        Dim myIntercetta As Double = D

                        LineToLineIntersec(x1, y1, x2, y2, 0, myIntercetta, xp, yp)
                        LineToLineIntersec(x2, y2, x3, y3, 0, myIntercetta, xp, yp)
                        LineToLineIntersec(x3, y3, x1, y1, 0, myIntercetta, xp, yp)

                        Return True
                    Else

                        ' Slope C/A and the intercept through (B, D) describe the line in the y =
                        ' a·x + c form used by the eight-argument overload.
                        Dim myCoeffAng As Double = C / A
                        Dim myIntercetta As Double = D - C * B / A
                        LineToLineIntersec(x1, y1, x2, y2, myCoeffAng, myIntercetta, xp, yp)
                        LineToLineIntersec(x2, y2, x3, y3, myCoeffAng, myIntercetta, xp, yp)
                        LineToLineIntersec(x3, y3, x1, y1, myCoeffAng, myIntercetta, xp, yp)
                        Return True

                    End If
                End If


                'caso generale
            End If
        End If

    End Function

    ''' <summary>
    ''' Intersects the vertical line x = xo with the line through (x1, y1) and (x2, y2) and adds the
    ''' result through checkaddonlynewXY. All comparisons round to 8 decimals.
    ''' </summary>
    Friend Sub LineToLineIntersec(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef xo As Double, ByRef xi As List(Of Double), ByRef yi As List(Of Double))
        ' A vertical edge meets x = xo only if it lies on it, and then both endpoints are added.
        If Math.Round(x2, 8) = Math.Round(x1, 8) Then
            If Math.Round(x2, 8) = Math.Round(xo, 8) Then
                'retta verticale coincidente una delle 3 , tutti i 3 lati sono da prendere per intero
                checkaddonlynewXY(xi, yi, x1, y1)
                checkaddonlynewXY(xi, yi, x2, y2)
            End If
        Else
            ' For a horizontal edge the point (xo, y1) is added whatever xo is relative to x1 and
            ' x2.
            If Math.Round(y2, 8) = Math.Round(y1, 8) Then
                'retta orizzontale coincidente una delle 3 , tutte il primo lato è da prendere per intero
                checkaddonlynewXY(xi, yi, xo, y1)
            Else
                ' For a sloped edge the point on its full line at x = xo is added, also without
                ' comparing xo to the edge's ends.
                Dim mypendFullLine As Double = (y2 - y1) / (x2 - x1)
                Dim myintercFullLine As Double = y1 - x1 * (y2 - y1) / (x2 - x1)
                checkaddonlynewXY(xi, yi, xo, mypendFullLine * xo + myintercFullLine)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Intersects the line y = a·x + c with the edge from (x1, y1) to (x2, y2) and adds the
    ''' crossing if it lies within the edge; a line lying on the edge adds both endpoints. Equality
    ''' and range tests round to 8 decimals.
    ''' </summary>
    Friend Sub LineToLineIntersec(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef a As Double, ByRef c As Double, ByRef xi As List(Of Double), ByRef yi As List(Of Double))
        Dim myxp As Double, myyp As Double
        ' For a vertical edge the line's height at x1 is added only if it falls within the edge's
        ' y range.
        If Math.Round(x2, 8) = Math.Round(x1, 8) Then
            'retta verticale 

            myxp = x1
            myyp = a * x1 + c
            If Math.Round(myyp, 8) >= Math.Round(Math.Min(y1, y2), 8) And Math.Round(myyp, 8) <= Math.Round(Math.Max(y1, y2), 8) Then
                checkaddonlynewXY(xi, yi, myxp, myyp)
            End If
        Else

            ' A horizontal edge and a horizontal line meet only if they coincide; the expression
            ' tested below reduces to y1 for a horizontal edge.
            If Math.Round(y2, 8) = Math.Round(y1, 8) And Math.Round(a, 8) = 0 Then

                If Math.Round(y1 - x1 * (y2 - y1) / (x2 - x1), 8) = Math.Round(c, 8) Then
                    checkaddonlynewXY(xi, yi, x1, y1)
                    checkaddonlynewXY(xi, yi, x2, y2)
                End If
            Else


                ' Slope and intercept of the edge's full line; the branch above has already
                ' excluded a vertical edge, so x2 - x1 is not zero.
                Dim mypendFullLine As Double = (y2 - y1) / (x2 - x1)
                Dim myintercFullLine As Double = y1 - x1 * (y2 - y1) / (x2 - x1)

                ' Equal slopes mean parallel lines, which add both edge endpoints when the
                ' intercepts also match and add nothing otherwise.
                If Math.Round(a, 8) = Math.Round(mypendFullLine, 8) Then
                    If Math.Round(c, 8) = Math.Round(myintercFullLine, 8) Then
                        checkaddonlynewXY(xi, yi, x1, y1)
                        checkaddonlynewXY(xi, yi, x2, y2)
                    End If
                Else
                    'retta generica
                    myxp = (myintercFullLine - c) / (a - mypendFullLine)
                    ' Solves a·x + c = slope·x + intercept for the crossing. The point already
                    ' lies on the edge's line, so testing its x against the edge's x range is
                    ' enough to keep it within the edge.
                    myyp = a * (myintercFullLine - c) / (a - mypendFullLine) + c
                    If Math.Round(myxp, 8) >= Math.Round(Math.Min(x1, x2), 8) And Math.Round(myxp, 8) <= Math.Round(Math.Max(x1, x2), 8) Then

                        checkaddonlynewXY(xi, yi, myxp, myyp)

                    End If
                End If
            End If

        End If
    End Sub ' a rette infinite


    ''' <summary>
    ''' Appends (xp, yp) to the two parallel lists unless a point equal to 8 decimals in both
    ''' coordinates is already present. This stops a vertex shared by two edges from being listed
    ''' twice.
    ''' </summary>
    Public Sub checkaddonlynewXY(ByRef xi As List(Of Double), ByRef yi As List(Of Double), ByRef xp As Double, ByRef yp As Double)
        For V As Integer = 0 To xi.Count - 1
            If Math.Round(xi(V), 8) = Math.Round(xp, 8) Then
                If (Math.Round(yi(V), 8) = Math.Round(yp, 8)) Then
                    Exit Sub
                End If
            End If
        Next
        xi.Add(xp)
        yi.Add(yp)
    End Sub

    ''' <summary>
    ''' Draws a gravity-wall triangle as a black outline with optional ID labels and, in the
    ''' deformation view, its displaced outline. It does not fill the triangle or draw arrows or the
    ''' water line.
    ''' </summary>
    Friend Sub DrawTriangleStructural(ByRef T As ResultTriangle, ByRef MyPen As System.Drawing.Pen, ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Zo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, Optional ByVal ShowFrame As Boolean = True)

        If T.active = False Then Exit Sub

        Dim pt(2) As System.Drawing.Point
        pt(0).X = Xo + ((T.Nodei.X - MyG.Xmin) * MyG.ScaleX)
        pt(0).Y = Zo + ((MyG.Ymax - T.Nodei.Y) * MyG.ScaleY)
        pt(1).X = Xo + ((T.nodej.X - MyG.Xmin) * MyG.ScaleX)
        pt(1).Y = Zo + ((MyG.Ymax - T.nodej.Y) * MyG.ScaleY)
        pt(2).X = Xo + ((T.nodek.X - MyG.Xmin) * MyG.ScaleX)
        pt(2).Y = Zo + ((MyG.Ymax - T.nodek.Y) * MyG.ScaleY)
        Dim D2 As New System.Drawing.Drawing2D.GraphicsPath

        Dim TriangleCenter As New Drawing.Point
        TriangleCenter.X = (pt(0).X + pt(1).X + pt(2).X) / 3
        TriangleCenter.Y = (pt(0).Y + pt(1).Y + pt(2).Y) / 3

        Dim ymax = Math.Max(Math.Max(pt(0).Y, pt(1).Y), pt(2).Y) - Math.Min(Math.Min(pt(0).Y, pt(1).Y), pt(2).Y)
        Dim xmax = Math.Max(Math.Max(pt(0).X, pt(1).X), pt(2).X) - Math.Min(Math.Min(pt(0).X, pt(1).X), pt(2).X)


        ' Unlike DrawTriangle, coincident screen vertices are not checked here, so a degenerate
        ' triangle is still outlined.
        D2.AddLines(pt)
        D2.CloseFigure()

        If ShowFrame = True Then
            ' The outline always uses the black system pen; MyPen is not used in this method.
            g.DrawPath(Drawing.Pens.Black, D2)
            If ELEIDS_VISIBLE Then
                Dim myBrush As New System.Drawing.SolidBrush(System.Drawing.Color.SlateGray)
                Dim ft As New System.Drawing.Font("Arial", 8)
                Dim myBrush2 As New System.Drawing.SolidBrush(System.Drawing.Color.SlateGray)
                g.DrawString(T.triangleid, ft, myBrush2, TriangleCenter.X, TriangleCenter.Y - 5)
            End If
            If NODEIDS_VISIBLE Then
                Dim myBrush As New System.Drawing.SolidBrush(Drawing.Color.Black)
                Dim ft As New System.Drawing.Font("Arial", 8)
                Dim myBrush2 As New System.Drawing.SolidBrush(Drawing.Color.Black)
                g.DrawString(T.Nodei.ID, ft, myBrush2, pt(0).X, pt(0).Y + 5)
                g.DrawString(T.nodej.ID, ft, myBrush2, pt(1).X, pt(1).Y + 5)
                g.DrawString(T.nodek.ID, ft, myBrush2, pt(2).X, pt(2).Y + 5)

                g.DrawString(T.idl, ft, myBrush2, (pt(0).X + pt(1).X) / 2, (pt(0).Y + pt(1).Y) / 2 + 5)
                g.DrawString(T.idm, ft, myBrush2, (pt(1).X + pt(2).X) / 2, (pt(1).Y + pt(2).Y) / 2 + 5)
                g.DrawString(T.idn, ft, myBrush2, (pt(0).X + pt(2).X) / 2, (pt(2).Y + pt(0).Y) / 2 + 5)

            End If
        End If

        ' Uses the same deformation factor as DrawTriangle, so gravity walls and soil deform at
        ' one visual scale, drawn here in medium aquamarine.
        If RESULT_VISIBLE = RES_DEFORMATION Then
            Dim sclD As Double = 1 / Math.Max(Math.Max(uxMax, Math.Abs(uxMin)), Math.Max(uzMax, Math.Abs(uzMin)))
            pt(0).X = Xo + ((T.Nodei.X + sclD * T.ux(0) - MyG.Xmin) * MyG.ScaleX)
            pt(0).Y = Zo + ((MyG.Ymax - (T.Nodei.Y + sclD * T.uz(0))) * MyG.ScaleY)
            pt(1).X = Xo + ((T.nodej.X + sclD * T.ux(1) - MyG.Xmin) * MyG.ScaleX)
            pt(1).Y = Zo + ((MyG.Ymax - (T.nodej.Y + sclD * T.uz(1))) * MyG.ScaleY)
            pt(2).X = Xo + ((T.nodek.X + sclD * T.ux(2) - MyG.Xmin) * MyG.ScaleX)
            pt(2).Y = Zo + ((MyG.Ymax - (T.nodek.Y + sclD * T.uz(2))) * MyG.ScaleY)
            Dim D3 As New System.Drawing.Drawing2D.GraphicsPath

            D3.AddLines(pt)
            D3.CloseFigure()
            g.DrawPath(Drawing.Pens.MediumAquamarine, D3)
        End If

    End Sub

    ''' <summary>
    ''' Draws a wall as an open polyline through its nodes, each shifted by its displacement times
    ''' the mesh deformation factor, with a 4-pixel light-grey pen. DrawFEMresults calls it only in
    ''' the deformation view.
    ''' </summary>
    Friend Sub DrawWall(ByRef Wall As ResultWall, ByRef MyPen As System.Drawing.Pen, ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Zo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation)

        ' Sharing the triangle scale factor keeps the wall's deformed line aligned with the
        ' deformed mesh around it.
        Dim sclD As Double = 1 / Math.Max(Math.Max(uxMax, Math.Abs(uxMin)), Math.Max(uzMax, Math.Abs(uzMin)))
        ' The array has one point per wall node; Wall.ux and Wall.uy are indexed in step with
        ' Wall.Nodes.
        Dim pt(Wall.Nodes.Count - 1) As System.Drawing.Point
        For I As Integer = 0 To Wall.Nodes.Count - 1

            pt(I).X = Xo + ((Wall.Nodes(I).X + sclD * Wall.ux(I) - MyG.Xmin) * MyG.ScaleX)
            pt(I).Y = Zo + ((MyG.Ymax - (Wall.Nodes(I).Y + sclD * Wall.uy(I))) * MyG.ScaleY)

        Next
        Dim D3 As New System.Drawing.Drawing2D.GraphicsPath

        D3.AddLines(pt)
        Dim myPen2 As New Drawing.Pen(Drawing.Color.LightGray, 4)
        g.DrawPath(myPen2, D3)
        myPen2.Dispose()
        D3.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a vertical colour legend of nINT bands from MyY down over MyH pixels. Each band is
    ''' labelled with VAL1 + I·(VAL2 - VAL1)/nINT and VAL2 is written at the bottom, with the title
    ''' above. Exceptions are absorbed, so a failed legend draws partially or not at all.
    ''' </summary>
    Sub DrawShadeMeasur(ByRef g As System.Drawing.Graphics, ByRef MyX As Integer, ByRef MyY As Integer, ByRef MyW As Integer, ByRef MyH As Integer, ByRef VAL1 As Double, ByRef VAL2 As Double, ByRef nINT As Integer, ByRef myTitle As String, ByRef Fsize As Single, ByRef R1 As Integer, ByRef R2 As Integer, ByRef G1 As Integer, ByRef G2 As Integer, ByRef B1 As Integer, ByRef B2 As Integer, ByVal rounding As Integer)
        Dim S, X, Y As Integer
        Dim W, H As Integer
        Dim XL As Integer
        Dim myPen As New System.Drawing.Pen(System.Drawing.Color.Black)
        Dim myBrush As New System.Drawing.SolidBrush(System.Drawing.Color.Red)
        Dim ft As New System.Drawing.Font("Arial", Fsize)
        Dim myBrush2 As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        myBrush.Color = System.Drawing.Color.FromArgb(R1, G1, B1)

        Dim mystr As String
        Dim I As Integer
        ' Callers pass the maximum as VAL1 and the minimum as VAL2, so values fall from top to
        ' bottom.
        Dim dval As Double = (VAL2 - VAL1) / nINT
        Try
            S = nINT
            X = MyX : W = MyW : XL = X + MyW + 5
            Dim dr As Double = (R2 - R1) / S
            Dim dg As Double = (G2 - G1) / S
            Dim db As Double = (B2 - B1) / S
            ' Band height is rounded to whole pixels, so nINT bands can cover slightly more or
            ' less than MyH.
            H = MyH / S
            Dim labelStep As Integer = 1
            ' Thin bands label every second band. With MyH 130 and 10 bands H is 13, Min(2, 15/13)
            ' is about 1.15 and becomes 1 as an Integer, so every band is still labelled; H of 7
            ' gives 2.
            If H < 15 Then labelStep = Math.Min(2, 15 / H)
            ' Starting one below labelStep makes the first band always receive a label.
            Dim count As Integer = labelStep - 1
            For I = 0 To S - 1
                Dim r As Integer = R1 + dr * I
                Dim gv As Integer = G1 + dg * I
                Dim b As Integer = B1 + db * I
                If RESULT_VISIBLE = RES_DX Then
                    ' The band colour depends only on its position, a value running from 1 at the
                    ' top to 0 at the bottom on a fixed 0..1 range. It is non-reversed only for
                    ' horizontal displacement, matching DrawTriangle.
                    myBrush.Color = getColor(1 - I / (S - 1), 0, 1)
                Else
                    myBrush.Color = getColor(1 - I / (S - 1), 0, 1, True)
                End If
                Y = MyY + H * I
                g.FillRectangle(myBrush, X, Y, W, H)
                g.DrawRectangle(myPen, X, Y, W, H)
                ' Labels mark the top edge of each band, with a 5-pixel tick to the right.
                mystr = Math.Round(VAL1 + I * dval, rounding)
                count += 1
                If count = labelStep Then
                    g.DrawString(mystr, ft, myBrush2, XL, Y - 5)
                    g.DrawLine(myPen, X + W, Y, X + W + 5, Y)
                    count = 0
                End If
            Next I
            ' The final label marks the bottom edge of the last band and always shows VAL2.
            mystr = Math.Round(VAL2, rounding)
            g.DrawString(mystr, ft, myBrush2, XL, MyY + MyH - 5)
            g.DrawString(myTitle, ft, myBrush2, MyX - 5, MyY - 20)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Outlines every triangle of every gravity wall, passing MESH_VISIBLE as the frame switch; the
    ''' stage, legend and unit arguments are not read.
    ''' </summary>
    Friend Sub DrawFEMresultsStruct(ByRef DS As DesignSection, ByRef MyStageNo As Integer, ByRef MyPen As System.Drawing.Pen, ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Zo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef legendx As Integer, ByRef legendy As Integer)

        Dim IW As Integer


        For IW = 0 To gravityWallList.Count - 1
            For y As Integer = 0 To gravityWallList(IW).TriangleList.Count - 1
                DrawTriangleStructural(gravityWallList(IW).TriangleList(y), MyPen, g, MyG, Xo, Zo, MyI, MESH_VISIBLE)
            Next y
        Next IW


    End Sub

    ''' <summary>
    ''' Full redraw of the loaded results in order: triangles, deformed walls, the legend for the
    ''' selected quantity, section-line diagrams, then the optional c-phi label. importData must
    ''' already have loaded the matching section and stage.
    ''' </summary>
    Friend Sub DrawFEMresults(ByRef DS As DesignSection, ByRef MyStageNo As Integer, ByRef MyPen As System.Drawing.Pen, ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Zo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef legendx As Integer, ByRef legendy As Integer)

        Dim IT As Integer
        For IT = 0 To TriangleList.Count - 1
            ' MESH_VISIBLE fills the ShowFrame slot and NODEIDS_VISIBLE fills the ShowElementIds
            ' slot. The labels inside DrawTriangle are actually governed by the ELEIDS_VISIBLE and
            ' NODEIDS_VISIBLE fields.
            DrawTriangle(TriangleList(IT), MyPen, g, MyG, Xo, Zo, MyI, MESH_VISIBLE, NODEIDS_VISIBLE)

        Next IT


        Dim IW As Integer
        ' Walls are drawn only in the deformation view, where they appear over the deformed mesh.
        If RESULT_VISIBLE = RES_DEFORMATION Then
            For IW = 0 To WallList.Count - 1
                DrawWall(WallList(IW), MyPen, g, MyG, Xo, Zo, MyI)

            Next IW
        End If

        ' Every legend is 15 pixels wide, 130 pixels tall and split into 10 bands at legendx,
        ' legendy. Stresses and pressures round to 2 decimals and displacements to 5.
        If RESULT_VISIBLE = RES_SIGMAXX Then
            DrawShadeMeasur(g, legendx, legendy, 15, 130, SxxMax, SxxMin, 10, "Sxx,eff (" & MyI.UnitS & ")", 8, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_SIGMAZZ_TOT Then
            ' Vertical stress labels are sign-flipped and the top is capped at zero: SzzMin -200
            ' with SzzMax -5 labels the legend from 0 down to 200, and SzzMax 3 gives a top label
            ' of -3.
            DrawShadeMeasur(g, legendx, legendy, 15, 130, -Math.Max(0, SzztotMax), -SzztotMin, 10, "Szz,tot (" & MyI.UnitS & ")", 8, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_SIGMAZZ_EFF Then
            DrawShadeMeasur(g, legendx, legendy, 15, 130, -Math.Max(0, SzzMax), -SzzMin, 10, "Szz,eff (" & MyI.UnitS & ")", 8, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_SHEAR_T Then
            ' Shear is not negated; only its top label is raised to at least zero.
            DrawShadeMeasur(g, legendx, legendy, 15, 130, Math.Max(0, SxzMax), SxzMin, 10, "Sxz (" & MyI.UnitS & ")", 8, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_DX Then
            DrawShadeMeasur(g, legendx, legendy, 15, 130, uxMax, uxMin, 10, "disp ux (" & MyI.UnitD & ")", 8, 255, 0, 0, 0, 0, 255, 5)
        ElseIf RESULT_VISIBLE = RES_DZ Then
            DrawShadeMeasur(g, legendx, legendy, 15, 130, uzMax, uzMin, 10, "disp uz (" & MyI.UnitD & ")", 8, 255, 0, 0, 0, 0, 255, 5)
        ElseIf RESULT_VISIBLE = RES_WATER_U Then
            ' Pressure, excess pressure and the three discharge legends show negated extrema, so
            ' the sign of their labels is the opposite of the stored values.
            DrawShadeMeasur(g, legendx, legendy, 15, 130, -PressureMax, -PressureMin, 10, "Pressure (" & MyI.UnitS & ")", 8, 255, 0, 0, 0, 0, 255, 2)

        ElseIf RESULT_VISIBLE = RES_WATER_H Then
            DrawShadeMeasur(g, legendx, legendy, 15, 130, HeadMax, HeadMin, 10, "Head (" & MyI.UnitL & ")", 8, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_WATER_EXCESPOREPRESSURE Then
            DrawShadeMeasur(g, legendx, legendy, 15, 130, -PexcesMax, -PexcesMin, 10, "Excess Pore Pressure (" & MyI.UnitS & ")", 8, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_Qx Then
            DrawShadeMeasur(g, legendx, legendy, 15, 130, -qxMax, -qxMin, 10, "Specific Discharge qx (" & MyI.UnitL & "/day)", 8, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_Qy Then
            DrawShadeMeasur(g, legendx, legendy, 15, 130, -qyMax, -qyMin, 10, "Specific Discharge qy (" & MyI.UnitL & "/day)", 8, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_Qabs Then
            DrawShadeMeasur(g, legendx, legendy, 15, 130, -qabsMax, -qabsMin, 10, "Specific Discharge ||q|| (" & MyI.UnitL & "/day)", 8, 255, 0, 0, 0, 0, 255, 2)
        End If

        ' Each section line of the design section is sampled and drawn as a value diagram for the
        ' quantity now selected.
        For IT = 0 To DS.FEM_sectionLines.Count - 1
            Me.plotSectionResults(DS.FEM_sectionLines(IT).getX(), DS.FEM_sectionLines(IT).getY(), RESULT_VISIBLE, g, MyG, Xo, Zo)
        Next IT


        Dim myFinalFont As New Drawing.Font("Arial", 16)
        Dim myFinalBrush As New System.Drawing.SolidBrush(Drawing.Color.Black)
        If Show_CiPhi = True Then
            ' The factor of safety is written at the horizontal middle of the model extent at its
            ' top edge, mapped to pixels like the nodes.
            Dim X1 As Double = (DS.femInteractorSYS.left + DS.femInteractorSYS.right) / 2
            Dim Y1 As Double = DS.femInteractorSYS.top
            X1 = Xo + ((X1 - MyG.Xmin) * MyG.ScaleX)
            Y1 = Zo + ((MyG.Ymax - Y1) * MyG.ScaleY)
            ' A value is shown only for analysis type 2; other types get a fixed "not calculated"
            ' text.
            If DS.Stages(MyStageNo).AnalysisType = 2 Then
                g.DrawString("FSc-φ: " & DS.Stages(MyStageNo).FS_FEM_C_PHI, myFinalFont, myFinalBrush, X1, Y1)
            Else
                g.DrawString("FSc-φ: Not calculated.", myFinalFont, myFinalBrush, X1, Y1)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Maps value within min..max onto a blue-cyan-green-yellow-red ramp of 1020 steps; reverse
    ''' runs the ramp from max down. Parameters are untyped, so the arithmetic is late-bound on
    ''' whatever numeric types arrive.
    ''' </summary>
    Friend Function getColor(ByVal value, ByVal min, ByVal max, Optional ByVal reverse = False)
        Dim max_val As Integer = 255 * 4
        Dim coloreRitorno As System.Drawing.Color
        coloreRitorno = New System.Drawing.Color()
        Dim valutazioneMassima As Double = max - min
        ' A zero-width range is treated as width 1 so the division below is always defined.
        If valutazioneMassima = 0 Then valutazioneMassima = 1
        ' With min 0 and max 10, value 2.5 gives 255 (cyan, 0,255,255) and value 6 gives 612,
        ' which is in the third segment, colour (102,255,0).
        Dim percoriMassimo = ((value - min) * max_val) / valutazioneMassima
        ' Reversed, the position is measured down from max: value 2.5 in 0..10 gives 765, pure
        ' yellow.
        If reverse Then percoriMassimo = (valutazioneMassima - (value - min)) * max_val / valutazioneMassima
        ' Each segment moves one channel by up to 255. FromArgb accepts only 0..255, so a value
        ' outside min..max makes it throw.
        If percoriMassimo <= 255 Then
            'blu a celeste
            coloreRitorno = System.Drawing.Color.FromArgb(0, Int(percoriMassimo), 255)
        ElseIf percoriMassimo <= 510 Then
            'celeste a verde
            coloreRitorno = System.Drawing.Color.FromArgb(0, 255, 255 - Int(percoriMassimo - 255))
        ElseIf percoriMassimo <= 765 Then
            'verde a giallo
            coloreRitorno = System.Drawing.Color.FromArgb(Int(percoriMassimo - 510), 255, 0)
        Else
            'giallo a rosso
            coloreRitorno = System.Drawing.Color.FromArgb(255, 255 - Int(percoriMassimo - 765), 0)
        End If
    Return coloreRitorno
End Function

''' <summary>
''' Samples the selected quantity at each point of a section line by interpolating inside the first
''' active triangle that contains it. Points outside every active triangle are dropped, and the
''' diagram is scaled so its largest absolute value spans 40 pixels.
''' </summary>
Friend Sub plotSectionResults(X As List(Of Double), Y As List(Of Double), c As Integer, ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer)

    Dim vet As New List(Of Double)
    Dim xs As New List(Of Double), ys As New List(Of Double)
    For IX As Integer = 0 To X.Count - 1
        For IT As Integer = 0 To TriangleList.Count - 1
            If TriangleList(IT).active = False Then Continue For
            ' Only the first containing triangle is used (Exit For below), so a point on a shared
            ' edge takes values from the lower-indexed triangle.
            If TriangleList(IT).PointInTriangle(X(IX), Y(IX)) Then
                Dim SxxP As Double, SzzP As Double, pressureP As Double, SxzP As Double, uxp As Double, uzP As Double
                TriangleList(IT).GetValuesAtPoint(X(IX), Y(IX), SxxP, SzzP, pressureP, SxzP, uxp, uzP)
                If c = 0 Then
                ElseIf c = 1 Then
                    vet.Add(uxp)
                ElseIf c = 2 Then
                    vet.Add(uzP)
                ElseIf c = 3 Then
                    vet.Add(SxxP)
                ElseIf c = 5 Then
                    vet.Add(SzzP)
                ElseIf c = 6 Then
                    vet.Add(SxzP)
                ElseIf c = 7 Then
                    vet.Add(pressureP)
                ElseIf c = 4 Then
                    vet.Add(pressureP + SzzP)
                End If
                ' xs and ys gain a point only when vet gained a value, keeping the three lists
                ' aligned; codes outside 1 to 7 add nothing.
                If vet.Count > xs.Count Then
                    xs.Add(X(IX))
                    ys.Add(Y(IX))
                End If
                Exit For
            End If
        Next IT
    Next IX

    ' An empty sample list or all-zero values end the method, so no diagram is drawn and no
    ' division by zero occurs.
    Dim ValMax As Double = -1
    For I As Integer = 0 To vet.Count - 1
        ValMax = Math.Max(Math.Abs(vet(I)), ValMax)
    Next I
    If ValMax = 0 Then Exit Sub
    ' Reassigning the ByVal parameters rebinds only the local references; the caller's section
    ' lists are not replaced.
    X = xs : Y = ys


    If c = 0 Then
    ElseIf c = 1 Then
        ' Scale 40/ValMax maps the largest absolute sample to 40 pixels; ValMax 0.02 gives 2000
        ' pixels per unit. Displacements use style 10 and the displacement unit, the other
        ' quantities style 0 and the stress unit, with RoundF + 2 decimals.
        Draw_Along_PointsSingle(X, Y, vet, g, MyG, 40 / ValMax, Xo, Yo, DrawResultsSettings(10).MyFillBrush, DrawResultsSettings(10).MyPen, 0, Project3D.GeneralInfo.RoundF + 2, Project3D.GeneralInfo.UnitD, True, 50)
    ElseIf c = 2 Then
        Draw_Along_PointsSingle(X, Y, vet, g, MyG, 40 / ValMax, Xo, Yo, DrawResultsSettings(10).MyFillBrush, DrawResultsSettings(10).MyPen, 0, Project3D.GeneralInfo.RoundF + 2, Project3D.GeneralInfo.UnitD, True, 50)
    ElseIf c = 3 Then
        Draw_Along_PointsSingle(X, Y, vet, g, MyG, 40 / ValMax, Xo, Yo, DrawResultsSettings(0).MyFillBrush, DrawResultsSettings(0).MyPen, 0, Project3D.GeneralInfo.RoundF + 2, Project3D.GeneralInfo.UnitS, True, 50)
    ElseIf c = 5 Then
        Draw_Along_PointsSingle(X, Y, vet, g, MyG, 40 / ValMax, Xo, Yo, DrawResultsSettings(0).MyFillBrush, DrawResultsSettings(0).MyPen, 0, Project3D.GeneralInfo.RoundF + 2, Project3D.GeneralInfo.UnitS, True, 50)
    ElseIf c = 6 Then
        Draw_Along_PointsSingle(X, Y, vet, g, MyG, 40 / ValMax, Xo, Yo, DrawResultsSettings(0).MyFillBrush, DrawResultsSettings(0).MyPen, 0, Project3D.GeneralInfo.RoundF + 2, Project3D.GeneralInfo.UnitS, True, 50)
    ElseIf c = 7 Then
        Draw_Along_PointsSingle(X, Y, vet, g, MyG, 40 / ValMax, Xo, Yo, DrawResultsSettings(0).MyFillBrush, DrawResultsSettings(0).MyPen, 0, Project3D.GeneralInfo.RoundF + 2, Project3D.GeneralInfo.UnitS, True, 50)
    ElseIf c = 4 Then
        Draw_Along_PointsSingle(X, Y, vet, g, MyG, 40 / ValMax, Xo, Yo, DrawResultsSettings(0).MyFillBrush, DrawResultsSettings(0).MyPen, 0, Project3D.GeneralInfo.RoundF + 2, Project3D.GeneralInfo.UnitS, True, 50)
    End If

End Sub
''' <summary>
''' Draws a filled diagram along a polyline. The baseline runs through the points, shifted by
''' Offset, and the value curve lies VALI·SCLDraw pixels from it, perpendicular to the chord between
''' the first and last points. Arrows and min/max labels are optional.
''' </summary>
Friend Sub Draw_Along_PointsSingle(ByVal xi As Generic.List(Of Double), ByVal zi As Generic.List(Of Double), ByVal VALI As Generic.List(Of Double), ByRef g As System.Drawing.Graphics, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As System.Drawing.SolidBrush, ByVal MyPen As System.Drawing.Pen, ByRef Offset As Double, ByVal iR As Integer, ByVal MyUnit As String, Optional ByVal DrawArrowsB As Boolean = False, Optional ByVal DXmin As Integer = 100)


    Dim ic As Integer, xpc As Integer, ypc As Integer, xc As Integer, yc As Integer

    Dim myFont As New Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular)
    Dim myFillBrushB As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
    Dim myFillBrushText As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
    Dim SCLX As Double = MyG.ScaleX
    Dim SCLY As Double = MyG.ScaleY

    Dim myPath As New Drawing2D.GraphicsPath
    Dim angle As Double
    Try

        ' uval indexes the last point; xi, zi and VALI must have the same length, and an empty
        ' list ends in the Catch.
        Dim uval As Integer = VALI.Count - 1
        ' The angle from Mod_Math.FindAnglefromX for the chord from the last point to the first is
        ' turned a quarter turn, giving the offset direction used for every point.
        angle = Mod_Math.FindAnglefromX(xi(uval), zi(uval), xi(0), zi(0))
        angle += Math.PI / 2

        Dim ic0 As Integer = 0
        ' The path starts on the baseline at the first point; Offset is in model units and is
        ' multiplied by the axis scales, whereas values are already in pixels.
        ypc = Yo + ((MyG.Ymax - zi(ic0)) * SCLY) + (Offset * Math.Sin(angle)) * SCLY
        xpc = Xo + ((xi(ic0) - MyG.Xmin) * SCLX) - (Offset * Math.Cos(angle)) * SCLX

        For ic = 0 To uval


            ' Each point of the value curve lies VALI(ic)·SCLDraw pixels from the baseline point
            ' along the offset direction.
            yc = Yo + ((MyG.Ymax - zi(ic)) * SCLY) + ((VALI(ic) * SCLDraw) * Math.Sin(angle)) + (Offset) * Math.Sin(angle) * SCLY
            xc = Xo + ((xi(ic) - MyG.Xmin) * SCLX) - ((VALI(ic) * SCLDraw) * Math.Cos(angle)) - (Offset) * Math.Cos(angle) * SCLX

            myPath.AddLine(xpc, ypc, xc, yc)
            xpc = xc : ypc = yc
        Next ic

        ' From the last curve point the path drops to the baseline at the last point.
        ic = uval
        ypc = Yo + ((MyG.Ymax - zi(ic)) * SCLY) + (Offset) * Math.Sin(angle) * SCLY
        xpc = Xo + ((xi(ic) - MyG.Xmin) * SCLX) - (Offset) * Math.Cos(angle) * SCLX
        myPath.AddLine(xc, yc, xpc, ypc)

        ' These lines have equal start and end; GraphicsPath joins each to the previous point, so
        ' the outline runs back along the baseline before CloseFigure returns to the first point.
        For ic = 1 To uval - 1

            yc = Yo + ((MyG.Ymax - zi(uval - ic)) * SCLY) + (Offset) * Math.Sin(angle) * SCLY
            xc = Xo + ((xi(uval - ic) - MyG.Xmin) * SCLX) - (Offset) * Math.Cos(angle) * SCLX
            ypc = Yo + ((MyG.Ymax - zi(uval - ic)) * SCLY) + (Offset) * Math.Sin(angle) * SCLY
            xpc = Xo + ((xi(uval - ic) - MyG.Xmin) * SCLX) - (Offset) * Math.Cos(angle) * SCLX

            myPath.AddLine(xc, yc, xpc, ypc)

        Next ic

        myPath.CloseFigure()
        ' The fill colour is the brush colour passed through ReturnColor with a transparency level
        ' of at least 25.
        Dim transparencyLevel As Integer = Math.Max(ShowTransparentLevel, 25)
        myFillBrushB.Color = ReturnColor(ShowTransparentModel, transparencyLevel, MyFillBrush.Color)
        g.FillPath(myFillBrushB, myPath)

        g.DrawPath(MyPen, myPath)
        If DrawArrowsB Then

            ' Chord length in pixels between the first and last points, used to space the arrows.
            Dim dx As Double = Math.Sqrt((xi(uval) - xi(0)) ^ 2 * (MyG.ScaleX) ^ 2 + ((zi(uval) - zi(0)) ^ 2 * (MyG.ScaleY) ^ 2))
            ' Arrow step in point indices, aiming at DXmin pixels between arrows: 51 points over a
            ' 500-pixel chord with DXmin 50 gives 5.1, stored as 5, so every fifth point gets one;
            ' a step of 1 or less draws none.
            Dim dstannot As Integer = (uval + 1) * DXmin / dx
            If dstannot > 1 Then
                For ic = 0 To uval Step dstannot

                    yc = Yo + ((MyG.Ymax - zi(ic)) * SCLY) + ((VALI(ic) * SCLDraw) * Math.Sin(angle)) + (Offset) * Math.Sin(angle) * SCLY
                    xc = Xo + ((xi(ic) - MyG.Xmin) * SCLX) - ((VALI(ic) * SCLDraw) * Math.Cos(angle)) - (Offset) * Math.Cos(angle) * SCLX
                    ypc = Yo + ((MyG.Ymax - zi(ic)) * SCLY) + (Offset) * Math.Sin(angle) * SCLY
                    xpc = Xo + ((xi(ic) - MyG.Xmin) * SCLX) - (Offset) * Math.Cos(angle) * SCLX

                    ' Each arrow runs from the value curve to the baseline; zero values are
                    ' skipped.
                    If VALI(ic) <> 0 Then Draw_Arrow_FromToGR(g, 1, 5, xc, yc, xpc, ypc, "", False, MyPen.Color, MyFontSmall)

                Next ic

            End If
        End If
    Catch ex As Exception

    End Try

    ' The min/max labels are drawn outside the Try, so they still run if drawing the diagram
    ' fails.
    If Show_MinMax Then Call PlotValuesLocalMaxMin(xi, zi, g, MyG, SCLDraw, Xo, Yo, Offset, VALI, iR, MyUnit)

End Sub
''' <summary>
''' Labels the largest positive and most negative sample at the tip of the value curve, using the
''' same offset geometry as Draw_Along_PointsSingle.
''' </summary>
Friend Sub PlotValuesLocalMaxMin(ByVal xi As Generic.List(Of Double), ByVal zi As Generic.List(Of Double), ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef Offset As Double, ByRef VALI As List(Of Double), ByVal iR As Integer, ByRef MyUnit As String)

    Dim angle As Double, xc As Integer, yc As Integer
    Dim ic As Integer
    Dim SCLX As Double = MyG.ScaleX
    Dim SCLY As Double = MyG.ScaleY
    Dim mystr As String
    Dim index1 As Integer = -1
    Dim index2 As Integer = -1
    ' Both start at zero, so a maximum label appears only if some value is above zero and a
    ' minimum label only if some value is below zero; all-positive data shows just the maximum.
    Dim valMax As Double, valMin As Double
    Try
        Dim uval As Integer = zi.Count - 1
        angle = Mod_Math.FindAnglefromX(xi(uval), zi(uval), xi(0), zi(0))
        angle += Math.PI / 2
        For ic = 0 To uval
            ' Strict comparisons keep the first index on ties.
            If VALI(ic) > valMax Then
                valMax = VALI(ic)
                index2 = ic
            End If
            If VALI(ic) < valMin Then
                valMin = VALI(ic)
                index1 = ic
            End If
        Next
        If index1 >= 0 Then
            ic = index1
            yc = Yo + ((MyG.Ymax - zi(ic)) * SCLY) + ((VALI(ic) * SCLDraw) * Math.Sin(angle)) + (Offset) * Math.Sin(angle) * SCLY
            xc = Xo + ((xi(ic) - MyG.Xmin) * SCLX) - ((VALI(ic) * SCLDraw) * Math.Cos(angle)) - (Offset) * Math.Cos(angle) * SCLX
            ' The rounded value is followed by the unit with no space between them.
            mystr = Math.Round((VALI(ic)), iR) & MyUnit
            g.DrawString(mystr, MyFontSmall, Drawing.Brushes.Black, xc, yc)
        End If
        If index2 >= 0 Then
            ic = index2
            yc = Yo + ((MyG.Ymax - zi(ic)) * SCLY) + ((VALI(ic) * SCLDraw) * Math.Sin(angle)) + (Offset) * Math.Sin(angle) * SCLY
            xc = Xo + ((xi(ic) - MyG.Xmin) * SCLX) - ((VALI(ic) * SCLDraw) * Math.Cos(angle)) - (Offset) * Math.Cos(angle) * SCLX
            mystr = Math.Round((VALI(ic)), iR) & MyUnit
            g.DrawString(mystr, MyFontSmall, Drawing.Brushes.Black, xc, yc)
        End If
    Catch ex As Exception

    End Try
End Sub

End Class
