' Draws a steel connection in plan view and hit-tests it. Stiffener and weld outlines are mapped
' from model to screen coordinates, then filled and outlined. Outlines that respond to clicks are
' added to the connection's DetectPath.GRP, which DetectSteelConnections3D later tests against a
' mouse point to set the selection flags. When a calculated result exists for the requested stage,
' fill colors come from its stress ratios; otherwise fixed colors are used. WeldNotation builds a
' leader from a weld's vertex average to an offset point and draws a shelf, an optional field
' flag, fillet triangles and the size text.
Imports System.Drawing.Drawing2D
Imports System.IO

Partial Module MOD_SteelConnectionInstance
    Partial Public Class SteelConnectionDraw

        ''' <summary>
        ''' Builds notations only for strut welds whose SideIndex is 0, 1, 7 or 10; every other side
        ''' leaves V at zero and is skipped. Each leader is offset horizontally by OVS, and
        ''' vertically by a fraction of the plot height that depends on the side. For example, with
        ''' Ymax = 3, OVS = 2 and OVS_Diag is about 0.857, so a side-7 weld gets a leader 2 right
        ''' and about 0.857 down. A weld is marked double-sided when the paired side checked in its
        ''' case (11, 9 or 4) also has a weld.
        ''' </summary>
        Public Shared Function GenerateWeldNotes(ByRef c As SteelConnectionInstance, ByRef g As Graphics, ByRef MyG As GraphSetting,
                                           ByRef MyI As ProjectInformation, optLimitY As Boolean) As List(Of WeldNotation)
            Dim LST As New List(Of WeldNotation)
            Dim OVS As Double = MyG.Ymax / 1.5
            Dim OVS_Arm As Double = MyG.Ymax / 2.5
            Dim OVS_Diag As Double = MyG.Ymax / 3.5
            ' These are the clamp bounds for the leader end when optLimitY is set: 80% of the
            ' plot's Y range limits. For example, Ymax = 3 gives an upper limit of 2.4.
            Dim LimitY As Double = 0.8 * MyG.Ymax
            Dim LimitY_Min As Double = 0.8 * MyG.Ymin
            ' The side-10 leader points downward unless AngHOR is negative, in which case it flips
            ' upward.
            Dim DirectionSign As Double = -1.0
            If (c.AngHOR < 0) Then DirectionSign = 1
            For Each MyW In c.StrutWelds
                Dim V As Double = 0
                Dim VH As Double = OVS
                Dim IsDoubleSide As Boolean = False
                Select Case MyW.SideIndex
                    Case 0
                        V = OVS
                    Case 1
                        V = OVS_Diag
                        If c.IncludesWeldOnSide((11)) Then IsDoubleSide = True
                    Case 2, 3, 4, 5, 6
                    Case 7
                        V = -OVS_Diag
                        If c.IncludesWeldOnSide((9)) Then IsDoubleSide = True
                    Case 8, 9
                    Case 10
                        V = OVS_Diag * DirectionSign
                        If c.IncludesWeldOnSide((4)) Then IsDoubleSide = True
                    Case 11, 12
                End Select
                ' A zero vertical offset marks the sides that get no notation.
                If V = 0 Then Continue For
                LST.Add(WeldNotation.SetFromWeldAndPath(VH, V, MyW, MyI, optLimitY, LimitY, LimitY_Min, IsDoubleSide))
            Next
            Return LST
        End Function

        Public Shared Sub DrawConnectionPlan(ByRef C As SteelConnectionInstance, ByRef IsActive As Boolean,
                                             ByRef g As Graphics,
                                             ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer,
                                             ByRef MyN As Integer,
                                             ByRef ShowStressChecks As Boolean,
                                             ByRef Frame3DisCalculated As Boolean)
            ' A result is looked up only when the frame is calculated and checks are requested. If
            ' no result exists for stage MyN, checks are turned off so that later code never reads
            ' MyRES while it is Nothing.
            Dim MyRES As SteelConnectionDeepResults = Nothing
            Dim optStressChecks As Boolean = ShowStressChecks
            If Frame3DisCalculated And ShowStressChecks Then
                MyRES = SteelConnectionDeepResults.ReturnBasedOnStageNumber(C.RES, MyN)
            End If
            If MyRES Is Nothing Then optStressChecks = False

            ' A connection with no beam type gets a fresh path on every call. Otherwise an
            ' existing path of at most 12 points is kept and this call's outlines are appended to
            ' it. A path with more points is replaced, so repeated redraws do not keep stacking
            ' outlines.
            If C.ConnectionBeamType = SteelConnectionInstance.ConnectionBeamType_None Then
                C.DetectPath.GRP = New GraphicsPath
            Else
                If C.DetectPath.GRP Is Nothing Then
                    C.DetectPath.GRP = New GraphicsPath
                ElseIf C.DetectPath.GRP.PointCount > 12 Then
                    C.DetectPath.GRP = New GraphicsPath

                End If

            End If
            ' Stiffeners are yellow unless a stage result exists, in which case the stiffener
            ' stress check picks the color.
            Dim FillColor As Color = Color.Yellow
            If optStressChecks Then
                FillColor = interpolatedColor(MyRES.RES.StiffStageSummary.StressCheck)
            End If

            ' LocationType 1 stiffeners are drawn first, so they sit underneath. They are always
            ' drawn in the inactive gray dashed style and are not added to the detection path, so
            ' they cannot be clicked.
            For Each Mys In C.Stiffeners
                If Mys.LocationType = 1 Then
                    Dim MyP = New GraphicsPath
                    Dim IsEight As Boolean = False
                    DrawStiffenerPlan(Mys, IsEight, g, MyG, Xo, Yo, MyP, FillColor)
                End If
            Next
            ' LocationType 0 stiffeners follow IsActive, and their outlines become part of the
            ' clickable region.
            For Each Mys In C.Stiffeners
                If Mys.LocationType = 0 Then
                    Dim MyP = New GraphicsPath
                    DrawStiffenerPlan(Mys, IsActive, g, MyG, Xo, Yo, MyP, FillColor)
                    C.DetectPath.GRP.AddPath(MyP, False)
                End If
            Next

            '_____________________________________________
            ' Draw the Welds
            DrawConnectionWelds(C, IsActive, g, MyG, Xo, Yo, C.DetectPath.GRP, optStressChecks, MyRES)


        End Sub

        ''' <summary>
        ''' Maps each model point to pixels as Xo + (x - Xmin)·ScaleX and Yo + (Ymax - y)·ScaleY.
        ''' The Y axis is flipped because screen Y grows downward. For example, with Xo = 10, Xmin =
        ''' 0, ScaleX = 20 and x = 1.5, the pixel X is 40. The closed figure is appended to the
        ''' caller's GRP. When active, the outline is filled and drawn in black; when inactive, it
        ''' is drawn as an unfilled gray dashed outline.
        ''' </summary>
        Public Shared Sub DrawStiffenerPlan(ByRef C As SteelStiffener, ByRef IsActive As Boolean, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef GRP As GraphicsPath, ByRef FillColor As Color)
            Dim MyPen = New Pen(Color.Black)
            Dim MyBrush = New SolidBrush(FillColor)
            Dim N As Integer = C.Path.Count - 1
            ' A path with two or fewer points cannot enclose an area, so nothing is drawn or added
            ' to GRP.
            If C.Path.Count <= 2 Then Exit Sub
            Dim SegmentsPoints(N) As Point
            For i = 0 To N
                SegmentsPoints(i).X = CInt(Xo + (C.Path(i).X - MyG.Xmin) * MyG.ScaleX)
                SegmentsPoints(i).Y = CInt(Yo + (MyG.Ymax - C.Path(i).Y) * MyG.ScaleY)
            Next
            GRP.AddLines(SegmentsPoints)
            GRP.CloseFigure()
            If IsActive Then
                g.FillPath(MyBrush, GRP)
            Else
                MyPen.Color = Color.Gray
                MyPen.DashStyle = Drawing2D.DashStyle.Dash
            End If
            g.DrawPath(MyPen, GRP)
        End Sub

        ''' <summary>
        ''' Returns the indices of connections whose detection path contains (MyX, MyY) and sets
        ''' their IsSelected flags, clearing all the others. ChangeHasOccured is only ever set True
        ''' here, never reset, so the caller must initialize it.
        ''' </summary>
        Public Shared Function DetectSteelConnections3D(ByRef STR As List(Of SteelConnectionInstance), ByRef MyX As Integer, ByRef MyY As Integer,
                                                        ByRef ChangeHasOccured As Boolean,
                                                        ByRef OptShowAll As Boolean, ByRef MyN As Integer, ByRef MyCurrentLevel As Integer,
                                                        ByRef P3 As Project3D_Deep) As List(Of Integer)
            Dim LST As New List(Of Integer)
            If STR Is Nothing Then Return LST
            If STR.Count = 0 Then Return LST
            Dim Nstr As Integer = STR.Count - 1
            Dim OldShowChecks(Nstr) As Boolean
            Dim ZLevel As Double = -1

            For i = 0 To Nstr
                ' A missing DetectPath is created so that the selection loops below can read and
                ' write IsSelected on every connection.
                If STR(i).DetectPath Is Nothing Then STR(i).DetectPath = New DetectionPath(0, 0, 0, 0)
                OldShowChecks(i) = STR(i).DetectPath.IsSelected
                STR(i).DetectPath.IsSelected = False
            Next
            ' With OptShowAll set, every connection is tested. Otherwise only connections on an
            ' active wale segment and at the lowest shown level are tested.
            If OptShowAll Then
                For i = 0 To Nstr
                    ' Any exception for one connection leaves it unselected and the loop moves on
                    ' to the next.
                    Try
                        If STR(i).DetectPath.IsDetected(MyX, MyY) Then
                            LST.Add(i)
                            STR(i).DetectPath.IsSelected = True
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Else
                ZLevel = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
                For i = 0 To Nstr
                    Try
                        Dim W As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, STR(i).WALER_TAG)
                        ' The stage index is clamped to the last entry of IsActive. For example,
                        ' MyN = 7 with an upper bound of 4 reads entry 4.
                        Dim IND As Integer = Math.Min(MyN, W.IsActive.GetUpperBound(0))
                        If W.IsActive(IND) = False Then Continue For
                        ' Connections whose Z is not within tolerance 0.5 of ZLevel are skipped.
                        If Not VAL_IsWithinTolerance(STR(i).Z, ZLevel, 0.5) Then Continue For
                        If STR(i).DetectPath.IsDetected(MyX, MyY) Then
                            LST.Add(i)
                            STR(i).DetectPath.IsSelected = True
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End If
            ' Compares against the flags saved before the reset and stops at the first connection
            ' whose selection differs.
            For i = 0 To Nstr
                If Not OldShowChecks(i) = STR(i).DetectPath.IsSelected Then
                    ChangeHasOccured = True
                    Exit For
                End If
            Next

            Return LST
        End Function

        ''' <summary>
        ''' Strut welds take their color from WeldsStressRatio and connector welds from
        ''' Stub_WeldResistanceStressCheck; both are violet without checks. RES must not be Nothing
        ''' when ShowStressChecks is True, which DrawConnectionPlan ensures. Each weld is drawn into
        ''' its own path, which is then appended to GRP.
        ''' </summary>
        Public Shared Sub DrawConnectionWelds(ByRef C As SteelConnectionInstance, ByRef IsActive As Boolean,
                                              ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer,
                                              ByRef GRP As GraphicsPath,
                                              ByRef ShowStressChecks As Boolean, ByRef RES As SteelConnectionDeepResults)
            Dim W_Color = Color.Violet
            Dim ST_Color = Color.Violet
            If ShowStressChecks Then
                W_Color = interpolatedColor(RES.RES.WeldsStressRatio)
            End If
            For Each MyW In C.StrutWelds
                Dim MyP = New GraphicsPath
                ' Skipping here keeps welds with two or fewer points from adding an empty path to
                ' GRP.
                If MyW.Path.Count <= 2 Then Continue For
                DrawWeld(MyW, IsActive, g, MyG, Xo, Yo, MyP, W_Color)
                GRP.AddPath(MyP, False)

            Next


            For Each MyW In C.ConnectorWelds
                Dim MyP = New GraphicsPath
                If ShowStressChecks Then
                    ST_Color = interpolatedColor(RES.RES.Stub_WeldResistanceStressCheck)
                End If
                If MyW.Path.Count <= 2 Then Continue For
                DrawWeld(MyW, IsActive, g, MyG, Xo, Yo, MyP, ST_Color)
                GRP.AddPath(MyP, False)
            Next


        End Sub

        ''' <summary>
        ''' Applies the same stage-result lookup and fallback as DrawConnectionPlan, then delegates
        ''' the drawing.
        ''' </summary>
        Public Shared Sub DrawBasePlateWelds(ByRef C As SteelConnectionInstance, ByRef IsActive As Boolean,
                                             ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer,
                                              ByRef GRP As GraphicsPath,
                                              ByRef ShowStressChecks As Boolean,
                                              ByRef MyN As Integer, ByRef Frame3DisCalculated As Boolean)

            Dim MyRES As SteelConnectionDeepResults = Nothing
            Dim optStressChecks As Boolean = ShowStressChecks

            If Frame3DisCalculated And ShowStressChecks Then
                MyRES = SteelConnectionDeepResults.ReturnBasedOnStageNumber(C.RES, MyN)
            End If
            If MyRES Is Nothing Then optStressChecks = False


            DrawBasePlateWeldsRes(C, IsActive, g, MyG, Xo, Yo, GRP, optStressChecks, MyRES)


        End Sub
        ''' <summary>
        ''' Draws only the base plate welds, all in one color, and appends each outline to GRP. RES
        ''' must be set whenever ShowStressChecks is True.
        ''' </summary>
        Public Shared Sub DrawBasePlateWeldsRes(ByRef C As SteelConnectionInstance, ByRef IsActive As Boolean,
                                             ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer,
                                              ByRef GRP As GraphicsPath,
                                              ByRef ShowStressChecks As Boolean, ByRef RES As SteelConnectionDeepResults)

            Dim W_Color = Color.Violet
            Dim ST_Color = Color.Violet
            If ShowStressChecks Then
                W_Color = interpolatedColor(RES.RES.WeldsStressRatio)
            End If
            For Each MyW In C.BasePlateWelds
                Dim MyP = New GraphicsPath
                If MyW.Path.Count <= 2 Then Continue For
                DrawWeld(MyW, IsActive, g, MyG, Xo, Yo, MyP, W_Color)
                GRP.AddPath(MyP, False)
            Next
        End Sub

        ''' <summary>
        ''' Uses the same model-to-pixel mapping, closing, filling and inactive styling as
        ''' DrawStiffenerPlan. A path with two or fewer points draws nothing and leaves GRP
        ''' unchanged.
        ''' </summary>
        Public Shared Sub DrawWeld(ByRef C As Weld, ByRef IsActive As Boolean, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef GRP As GraphicsPath, ByVal FillColor As Color)

            Dim MyPen = New Pen(Color.Black)
            Dim MyBrush = New SolidBrush(FillColor)

            Dim N As Integer = C.Path.Count - 1
            If C.Path.Count <= 2 Then Exit Sub
            Dim SegmentsPoints(N) As Point
            For i = 0 To N
                SegmentsPoints(i).X = CInt(Xo + (C.Path(i).X - MyG.Xmin) * MyG.ScaleX)
                SegmentsPoints(i).Y = CInt(Yo + (MyG.Ymax - C.Path(i).Y) * MyG.ScaleY)
            Next
            GRP.AddLines(SegmentsPoints)
            GRP.CloseFigure()
            If IsActive Then
                g.FillPath(MyBrush, GRP)
            Else
                MyPen.Color = Color.Gray
                MyPen.DashStyle = Drawing2D.DashStyle.Dash
            End If
            g.DrawPath(MyPen, GRP)
        End Sub

    End Class

    ''' <summary>
    ''' A weld symbol made of a leader through the points in NL (model units), a horizontal shelf at
    ''' its end, an optional field flag, and fillet triangles above the shelf, below it, or both,
    ''' with the SIZE text next to them.
    ''' </summary>
    Public Class WeldNotation
        Public NL As New List(Of NODE)
        Public TYPE As Integer
        Public Const TYPE_FILLET As Integer = 0
        Public Const TYPE_FILLET_BOTHSIDES As Integer = 1

        Public SIZE As String
        Public IsField As Boolean = True
        ''' <summary>
        ''' A value of 1 runs the shelf and symbols to the right; -1, set by SetFromWeldAndPath for
        ''' a negative horizontal offset, runs them to the left.
        ''' </summary>
        Public HOR_ALIGNMENT As Integer = 1
        ''' <summary>
        ''' The shelf length in model units. For example, 2 units at ScaleX 20 gives a 40-pixel
        ''' shelf.
        ''' </summary>
        Public HOR_LINE As Double = 2
        ''' <summary>
        ''' The base symbol size in model units. The flag height, triangle sizes and text size all
        ''' scale from it.
        ''' </summary>
        Public HSIZE As Double = 0.5


        Public Sub Draw(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPen As Pen)
            Dim N As Integer = NL.Count - 1
            ' Holds one slot more than NL, so the leader and the shelf are drawn as a single
            ' polyline.
            Dim Points(N + 1) As PointF
            For i = 0 To N
                Points(i).X = CSng(Xo + (NL(i).X - MyG.Xmin) * MyG.ScaleX)
                Points(i).Y = CSng(Yo + (MyG.Ymax - NL(i).Y) * MyG.ScaleY)

            Next

            Points(N + 1).X = CSng(Points(N).X + HOR_ALIGNMENT * HOR_LINE * MyG.ScaleX)
            Points(N + 1).Y = Points(N).Y

            Dim GrP = New GraphicsPath
            GrP.AddLines(Points)
            g.DrawLines(MyPen, Points)

            Dim vH As Double = 0.25
            ' The flag staff rises HSIZE from the leader end. A pennant hangs from its top,
            ' reaching vH·HSIZE toward the shelf side and spanning 2·vH·HSIZE down the staff. For
            ' example, with HSIZE 0.5 and ScaleY 20, the staff is 10 px and the pennant spans 5 px
            ' and reaches 2.5 px out.
            If IsField Then
                Dim Pts(3) As PointF
                Pts(0).X = Points(N).X
                Pts(0).Y = Points(N).Y
                Pts(1).X = Points(N).X
                Pts(1).Y = CSng(Points(N).Y - HSIZE * MyG.ScaleY)
                Pts(2).X = CSng(Pts(1).X + HOR_ALIGNMENT * vH * HSIZE * MyG.ScaleX)
                Pts(2).Y = CSng(Pts(1).Y + vH * HSIZE * MyG.ScaleY)
                Pts(3).X = Pts(0).X
                Pts(3).Y = CSng(Pts(1).Y + 2 * vH * HSIZE * MyG.ScaleY)

                GrP = New GraphicsPath
                GrP.AddLines(Pts)
                GrP.CloseFigure()
                g.FillPath(Brushes.Black, GrP)
                g.DrawLines(MyPen, Pts)
            End If
            Dim vHW As Double = 1.0
            Dim IsUpSide As Boolean
            Dim IsDownSide As Boolean
            ' Any TYPE other than the two constants draws no triangle and no text.
            Select Case TYPE
                Case TYPE_FILLET
                    IsUpSide = True
                Case TYPE_FILLET_BOTHSIDES
                    IsUpSide = True
                    IsDownSide = True

            End Select
            ' Sets the font em-size in points from the triangle height. For example,
            ' 0.25·0.5·20·0.8 gives 2.
            Dim StringSize As Single = CSng(vH * HSIZE * MyG.ScaleY * 0.8)
            Dim SMYfont As New Font("Calibri", StringSize)
            ' The triangle starts vHW·HSIZE along the shelf and is vH·HSIZE wide, with its
            ' vertical leg at the far end rising above the shelf. For left alignment, the text
            ' anchor is moved left by the measured string width so that the text runs toward the
            ' leader.
            If IsUpSide Then
                Dim PtsUpside(2) As PointF
                PtsUpside(0).X = CSng(Points(N).X + HOR_ALIGNMENT * vHW * HSIZE * MyG.ScaleX)
                PtsUpside(0).Y = Points(N).Y
                PtsUpside(1).X = CSng(Points(N).X + HOR_ALIGNMENT * (vHW + vH) * HSIZE * MyG.ScaleX)
                PtsUpside(1).Y = Points(N).Y
                PtsUpside(2).X = PtsUpside(1).X
                PtsUpside(2).Y = CSng(Points(N).Y - vH * HSIZE * MyG.ScaleY)
                GrP = New GraphicsPath
                GrP.AddLines(PtsUpside)
                GrP.CloseFigure()
                g.DrawPath(MyPen, GrP)
                If HOR_ALIGNMENT > 0 Then
                    PtsUpside(0).X = CSng(PtsUpside(1).X + vH * HSIZE * MyG.ScaleX)
                Else
                    PtsUpside(0).X = CSng(PtsUpside(1).X + vH * HSIZE * MyG.ScaleX)
                    Dim BW As Integer = CInt(g.MeasureString(SIZE, SMYfont).Width)
                    PtsUpside(0).X -= BW
                End If
                ' The top-left of the text sits 0.1·HSIZE above the triangle's apex.
                PtsUpside(0).Y = CSng(PtsUpside(2).Y - 0.1 * HSIZE * MyG.ScaleY)
                g.DrawString(SIZE, SMYfont, Brushes.Black, PtsUpside(0))


            End If
            ' The triangle is mirrored below the shelf. Text is drawn here only when there is no
            ' upper triangle, so a double-sided weld shows its size once.
            If IsDownSide Then
                Dim PtsDownside(2) As PointF
                PtsDownside(0).X = CSng(Points(N).X + HOR_ALIGNMENT * 1 * HSIZE * MyG.ScaleX)
                PtsDownside(0).Y = Points(N).Y
                PtsDownside(1).X = CSng(Points(N).X + HOR_ALIGNMENT * (1 + vH) * HSIZE * MyG.ScaleX)
                PtsDownside(1).Y = Points(N).Y
                PtsDownside(2).X = PtsDownside(1).X
                PtsDownside(2).Y = CSng(Points(N).Y + vH * HSIZE * MyG.ScaleY)
                GrP = New GraphicsPath
                GrP.AddLines(PtsDownside)
                GrP.CloseFigure()
                g.DrawPath(MyPen, GrP)
                If HOR_ALIGNMENT > 0 Then
                    PtsDownside(0).X = CSng(PtsDownside(1).X + vH * HSIZE * MyG.ScaleX)
                Else
                    PtsDownside(0).X = CSng(PtsDownside(1).X + vH * HSIZE * MyG.ScaleX)
                    Dim BW As Integer = CInt(g.MeasureString(SIZE, SMYfont).Width)
                    PtsDownside(0).X -= BW
                End If
                PtsDownside(0).Y = CSng(PtsDownside(1).Y + 0.1 * HSIZE * MyG.ScaleY)
                If Not IsUpSide Then
                    g.DrawString(SIZE, SMYfont, Brushes.Black, PtsDownside(0))
                End If
            End If

        End Sub

        ''' <summary>
        ''' The leader start is the plain average of the weld's path vertices. For example, (0,0),
        ''' (2,0), (2,1) and (0,1) give (1, 0.5); with offsets 2 and 0.857, the end is (3, 1.357).
        ''' Reading Item(0) requires the path to have at least one point.
        ''' </summary>
        Public Shared Function SetFromWeldAndPath(ByRef OffSetH As Double, ByRef OffsetV As Double, ByRef w As Weld, ByRef MyI As ProjectInformation,
                                                  ByVal optLimitY As Boolean, ByVal LimitYmax As Double, ByVal LimitYmin As Double,
                                                  ByVal IsDoubleSide As Boolean) As WeldNotation
            Dim e As New WeldNotation
            ' Otherwise TYPE keeps its default of TYPE_FILLET, a single upper triangle.
            If IsDoubleSide Then e.TYPE = TYPE_FILLET_BOTHSIDES
            Dim P0, P1 As NODE
            P0.X = w.Path.Item(0).X
            P0.Y = w.Path.Item(0).Y
            For i = 1 To w.Path.Count - 1
                P0.X += w.Path.Item(i).X
                P0.Y += w.Path.Item(i).Y
            Next
            P0.X = P0.X / w.Path.Count
            P0.Y = P0.Y / w.Path.Count

            e.NL.Add(P0)
            P1.X = P0.X + OffSetH
            P1.Y = P0.Y + OffsetV
            ' The clamp caps only the leader end. For example, with LimitYmax 2.4, an end Y of 3
            ' becomes 2.4.
            If optLimitY Then
                P1.Y = Math.Min(P1.Y, LimitYmax)
                P1.Y = Math.Max(P1.Y, LimitYmin)
            End If
            e.NL.Add(P1)
            If OffSetH < 0 Then e.HOR_ALIGNMENT = -1

            ' With the US unit system, t is expressed in sixteenths, rounded to one decimal; for
            ' example, t = 0.25 gives "4/16". Otherwise t·10 is rounded to two decimals; for
            ' example, t = 0.6 gives "6".
            If MyI.UnitSystem = eUNIT_SYSTEM.US Then
                Dim X1 = Math.Round(w.t / 0.0625, 1)
                e.SIZE = CStr(X1) & "/16"
            Else
                e.SIZE = CStr(Math.Round(w.t * 10, 2))
            End If


            Return e
        End Function

    End Class

End Module
