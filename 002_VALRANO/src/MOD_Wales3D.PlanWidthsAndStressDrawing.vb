' Draws a wale segment's plan-view graphics and works out its plan width and orientation. Every
' drawing routine maps world coordinates to the screen the same way: Xo + (x - Xmin) * ScaleX and
' Yo + (Ymax - y) * ScaleY, with the values taken from the GraphSetting. Widths pass from
' Return_MyPlanWidth down through the overloaded Return_MyPlanWidthBase routines, chosen by
' WalerSectionType. Stress drawing runs DrawStressCheck, then DrawStressGradient, then
' ReturnStressColor and ReturnStressCheck, which read MyWaler.RES(MyN). The routines share the
' fields WL_Index, SP_Index, WP_Index, WS_Index, IsCapBeam and UseCustomAngle, and ResetResults
' sizes MyWaler's arrays from nNodes.
Option Strict Off
Option Explicit On
Imports System.Drawing.Drawing2D

Partial Module MOD_Wales3D

    Partial Public Class WaleSegment

        '2 stands for timber section on both sides

        'draw magic cuts
        Sub DrawMomentJoints(ByRef g As Graphics, ByRef NN1 As NODE, ByRef NN2 As NODE, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef Xo As Double, ByRef Yo As Double, ByRef Offset1 As Double, ByRef OptDrawBlackWhite As Boolean, ByRef MyWidth As Double)
            ' With no distances in MC_L there is nothing to draw, so the pen is never created.
            If MC_L.Count = 0 Then Exit Sub

            Dim BETA As Double
            BETA = FindAnglefromX(NN1, NN2)
            Dim BETAPerp As Double
            ' The perpendicular to the axis sets the direction in which each cut line is drawn
            ' across the wale.
            BETAPerp = BETA + PI / 2
            Dim Px1 As Double, PX2 As Double
            Dim Py1 As Double, PY2 As Double
            Dim PLXs As Double, PLYs As Double, PLXe As Double, PLYe As Double
            ' A dashed black pen marks the cuts. It is disposed after the loop.
            Dim MyPen As New System.Drawing.Pen(Brushes.Black)
            MyPen.DashStyle = Drawing2D.DashStyle.Dash

            ' Each MC_L entry is a distance from NN1 along the axis. For example, with NN1 at
            ' (0,0), BETA = 0, MC_L(i) = 2 and Offset1 * MyWidth = 0.5, the world line runs from
            ' (2,0) to (2,0.5).
            For i = 0 To MC_L.Count - 1
                Px1 = NN1.X + MC_L(i) * Math.Cos(BETA)
                PX2 = NN1.X + MC_L(i) * Math.Cos(BETA) + Offset1 * MyWidth * Math.Cos(BETAPerp)
                Py1 = NN1.Y + MC_L(i) * Math.Sin(BETA)
                PY2 = NN1.Y + MC_L(i) * Math.Sin(BETA) + Offset1 * MyWidth * Math.Sin(BETAPerp)

                ' The screen Y uses Ymax minus the world Y, so the plan is flipped vertically.
                ' CInt rounds each end to the nearest whole drawing unit.
                PLXs = Xo + (Px1 - MyG.Xmin) * MyG.ScaleX
                PLXe = Xo + (PX2 - MyG.Xmin) * MyG.ScaleX
                PLYs = Yo + (MyG.Ymax - Py1) * MyG.ScaleY
                PLYe = Yo + (MyG.Ymax - PY2) * MyG.ScaleY

                g.DrawLine(MyPen, CInt(PLXs), CInt(PLYs), CInt(PLXe), CInt(PLYe))
            Next i
            MyPen.Dispose()

        End Sub

        'updated on July 2016.... Could be wrong...
        Function WaleSegment_PlanWidth(ByRef WS() As WaleSection, ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef HydraulicWalers As List(Of HydraulicWale), ByRef TimberWalerSections As List(Of TimberSection), ByRef P3 As Project3D_Deep)
            ' Returns the plan width of the segment's waler section, chosen by WalerSectionType.
            ' Under Option Strict Off the untyped result is boxed as Object.
            Dim MyDS As Integer, MySP As Integer
            Dim MyWL As Integer
            ' AzBase defaults to 90 and changes only when the support is Type 0 and the section
            ' has Auto_Angle set. In that case it becomes 90 minus the support angle.
            Dim AzBase As Double = 90
            Dim Located As Boolean
            MyWL = WL_Index
            Try
                'Angle and width of Wale
                MyDS = WP(WP_Index).DS_Index
                MySP = SP_Index
                ' An index error anywhere in this lookup is swallowed by the empty Catch below.
                If DS(MyDS).Supports(MySP).Type = 0 Then
                    If WS(MyWL).Auto_Angle = True Then
                        AzBase = DS(MyDS).Supports(MySP).Angle
                        AzBase = 90 - AzBase
                        Located = True
                    End If
                End If
            Catch ex As Exception
            End Try
            ' If the lookup above threw, AzBase stays 90 and Located stays False; the width is still
            ' that of the waler's own section.
            Dim Wl1 As Double
            Select Case WalerSectionType
                Case 0 'Standard Member
                    ' For a standard member, the width comes from WaleSection_PlanWidth at the
                    ' resolved angle.
                    Wl1 = WaleSection_PlanWidth(WS(MyWL), AzBase, Located) 'BaseAz is used by way of information only
                    'for caps... need to fix the coordinate so it goes "outside" ie... it's a rectangular shape and 
                    'not a square...
                    If IsCapBeam = True And WS(MyWL).Type = 1 Then 'can't be 0...most likely is an angle...
                        Dim W As Double
                        Dim IndxWP As Integer

                        ' The wall thickness for the cap adjustment is looked up through this
                        ' segment's wall index in its perimeter segment.
                        IndxWP = WP(WP_Index).SEGS(WS_Index).WallIndex

                        W = P3.DesignSections(MyDS).MyWall(IndxWP).W / P3.GeneralInfo.ConvDX
                        ' The waler width is shifted by half the wall thickness. For example, with
                        ' W = 0.6 and Wl1 = 0.9, the result is -0.3 + 0.45 = 0.15.
                        Wl1 = -W / 2 + Wl1 / 2
                    End If
                ' Hydraulic walers (type 1) use the depth of the main section, and timber walers
                ' (type 2) use the timber depth. Neither case depends on the angle.
                Case 1
                    Wl1 = HydraulicWalers(MyWL).MainSection.D
                Case 2
                    Wl1 = TimberWalerSections(MyWL).D
            End Select
            Return Wl1
        End Function

        ''' <summary>
        ''' Gives the waler's azimuth as 90 minus an angle, in degrees. For example, a section Beta
        ''' of 30 gives 60.
        ''' </summary>
        Function WaleSegment_AzAngle(ByRef WS() As WaleSection, ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter)) As Double
            Dim MyDS As Integer, MySP As Integer
            Dim MyWL As Integer
            Dim AzBase As Double = 90
            Dim Located As Boolean
            Try
                'Angle and width of Wale
                MyDS = WP(WP_Index).DS_Index
                MySP = SP_Index
                MyWL = WL_Index
                ' The angle is taken only for Type 0 supports. Auto_Angle uses the support's
                ' angle, and otherwise the section's Beta is used. Any other support type leaves
                ' 90.
                If DS(MyDS).Supports(MySP).Type = 0 Then
                    If WS(MyWL).Auto_Angle = True Then
                        AzBase = DS(MyDS).Supports(MySP).Angle
                        AzBase = 90 - AzBase
                        Located = True
                    Else
                        AzBase = 90 - WS(MyWL).Beta
                    End If
                End If
            Catch ex As Exception
            End Try
            ' The custom angle holds even when a lookup above throws.
            If UseCustomAngle = True Then
                AzBase = 90 - CustomAngle
            End If
            Return AzBase
        End Function

        ''' <summary>
        ''' Returns a header offset derived from the section width and writes the header azimuth
        ''' into AzHeader. AzHeader starts at 90 and keeps that value unless a located support sets
        ''' it.
        ''' </summary>
        Function WaleSegment_HeaderOffsetAndAngle(ByRef WS() As WaleSection, ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef AzHeader As Double) As Double
            Dim MyDS As Integer, MySP As Integer
            Dim MyWL As Integer
            Dim AzBase As Double = 90
            Dim Located As Boolean

            AzHeader = 90
            MyWL = WL_Index
            Try
                'Angle and width of Wale
                MyDS = WP(WP_Index).DS_Index
                MySP = SP_Index
                If DS(MyDS).Supports(MySP).Type = 0 Then
                    If WS(MyWL).Auto_Angle = True Then
                        AzBase = DS(MyDS).Supports(MySP).Angle
                        AzBase = 90 - AzBase
                        Located = True
                    End If
                End If
            Catch ex As Exception
            End Try
            Dim Wl1 As Double
            ' The full plan width is computed first, and the branches below scale it.
            Wl1 = WaleSection_PlanWidth(WS(MyWL), AzBase, Located) 'BaseAz is used by way of information only
            If Located = True Then
                Try
                    ' Single Type 0 beam: a quarter of the width, at the support azimuth. Single
                    ' Type 1: the full width at 90. Multiple beams: the full width at the support
                    ' azimuth for either type. For example, a width of 0.4 becomes 0.1 in the
                    ' quarter case.
                    If WS(MyWL).UseMultipleBeams = False Then
                        If WS(MyWL).Type = 0 Then
                            Wl1 = Wl1 * 0.25
                            AzHeader = AzBase
                        End If
                        If WS(MyWL).Type = 1 Then
                            'Use the Angle 90 deg
                        End If
                    Else
                        If WS(MyWL).Type = 0 Then
                            AzHeader = AzBase
                        End If
                        If WS(MyWL).Type = 1 Then
                            AzHeader = AzBase
                        End If
                    End If
                Catch ex As Exception
                End Try
            Else
                Wl1 = Wl1 * 0.25
                AzBase = 90
            End If
            Return Wl1
        End Function

        ''' <summary>
        ''' Measures plan distance from (Xcur, Ycur) to the start or end node of the waler axis,
        ''' picked by UseStartPT. With OptUseProjectionPoint set, the point is first projected onto
        ''' the axis.
        ''' </summary>
        Function DistanceFromPoint(ByRef Xcur As Double, ByRef Ycur As Double, ByRef UseStartPT As Boolean, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef OptUseProjectionPoint As Boolean) As Double
            Dim D As Double
            Dim Xs As Double
            Dim Ys As Double

            ' Any runtime error jumps to the label and returns D as it stands, which is 0 if D was
            ' not yet assigned.
            On Error GoTo FineLinea

            Dim NODaxis As List(Of NODE)
            ' Element 0 is used as the axis start and element 1 as the axis end, here and in the
            ' other callers of GetStartEndNodes.
            NODaxis = GetStartEndNodes(NN, NV, WP)
            If UseStartPT Then
                Xs = NODaxis(0).X
                Ys = NODaxis(0).Y
            Else
                Xs = NODaxis(1).X
                Ys = NODaxis(1).Y
            End If
            If OptUseProjectionPoint = False Then
                D = Math.Sqrt((Xcur - Xs) ^ 2 + (Ycur - Ys) ^ 2)
            Else
                Dim BETA
                BETA = FindAnglefromX(NODaxis(0), NODaxis(1))
                Dim Xp As Double, Yp As Double
                ' If the projection routine returns False, D is left at 0.
                If FindProjectionPointToLine(NODaxis(0).Y, NODaxis(0).X, BETA, Xcur, Ycur, Xp, Yp) = True Then
                    D = Math.Sqrt((Xp - Xs) ^ 2 + (Yp - Ys) ^ 2)
                End If
            End If

FineLinea:
            Return D
        End Function

        ''' <summary>
        ''' Draws chained dimensions along the segment axis between its start and end nodes.
        ''' </summary>
        Sub DrawMyDimensions(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer,
                           ByRef MyN As Integer, ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep)
            Dim NODaxis As List(Of NODE)
            NODaxis = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)

            Dim L1 As Double
            L1 = Node_DistancePlan(NODaxis(0), NODaxis(1))

            ' When the whole axis spans fewer than 30 drawing units on screen, dimensions are
            ' skipped so that labels do not crowd.
            If L1 * MyG.ScaleX < 30 Then Exit Sub
            DrawMyDimensions(g, MyG, Xo, Yo, MyN, MyIndex, NODaxis(0), NODaxis(1), P3)
        End Sub

        Sub DrawMyDimensions(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer,
                           ByRef MyN As Integer, ByRef MyIndex As Integer, ByRef NNN1 As NODE, ByRef NNN2 As NODE, ByRef P3 As Project3D_Deep)

            ' The four arrays start with one element each: position 0 of type 2. They are passed
            ' to the positioning routines, which fill them from struts and anchors for staging
            ' MyN.
            Dim t(0) As Double 'position from point 1
            Dim TT(0) As Integer 'type... array of one... always
            Dim S(0) As Integer 'struts, used somewhere else
            Dim ss(0) As Integer 'brace parts
            TT(0) = 2

            Dim dimStartX As Double = NNN1.X
            Dim dimEndX As Double = NNN2.X
            Dim dimStartY As Double = NNN1.Y
            Dim dimEndY As Double = NNN2.Y
            ' L1 is the straight plan length between the two nodes. Positions in t are distances
            ' from NNN1 along that line.
            Dim L1 As Double = Math.Sqrt((dimEndX - dimStartX) ^ 2 + (dimEndY - dimStartY) ^ 2)

            PositionStrutArrays(P3.Struts3D, MyN, t, TT, S, MyIndex, ss, P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
            PositionAnchorArrays(P3.Anchors3D, MyN, t, TT, S, MyIndex, ss, L1, P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
            'WaleStart point... add the outer wale
            Dim ik As Integer = t.GetUpperBound(0) + 1
            ReDim Preserve t(ik)
            ReDim Preserve TT(ik)
            ReDim Preserve S(ik)
            ReDim Preserve ss(ik)
            t(ik) = L1
            TT(ik) = 2
            ' After sorting and removing duplicates, each neighbouring pair is one dimension. For
            ' example, t = {0, 3, 3, 7.5} becomes {0, 3, 7.5} and gives the labels 3 and 4.5
            ' followed by UnitL.
            Call Array_Sort(t)
            Call Array_removeDuplicate(t)

            ik = t.GetUpperBound(0)
            Dim px1 As Double, py1 As Double, PX2 As Double, PY2 As Double
            Dim Lx1 As Double, LY1 As Double, Lx2 As Double, LY2 As Double
            Dim LDIM As String, FONTDIM As Double

            px1 = dimStartX
            py1 = dimStartY
            Lx1 = Xo + (px1 - MyG.Xmin) * MyG.ScaleX
            LY1 = Yo + (MyG.Ymax - py1) * MyG.ScaleY
            ' The text size is 5, or 1.5 when UnitSystem is above 1, multiplied by -ScaleX.
            FONTDIM = 5
            If (P3.GeneralInfo.UnitSystem) > 1 Then FONTDIM = 1.5
            FONTDIM *= -MyG.ScaleX
            For jk As Integer = 1 To ik
                ' Each position t(jk) is turned back into a world point by linear interpolation
                ' along the axis. This divides by L1, so a zero-length axis has no defined point.
                PX2 = dimStartX + t(jk) * (dimEndX - dimStartX) / L1
                PY2 = dimStartY + t(jk) * (dimEndY - dimStartY) / L1

                Lx2 = Xo + (PX2 - MyG.Xmin) * MyG.ScaleX
                LY2 = Yo + (MyG.Ymax - PY2) * MyG.ScaleY
                LDIM = CStr(Math.Round(t(jk) - t(jk - 1), 3)) & P3.GeneralInfo.UnitL
                DrawDimension(g, Lx1, LY1, Lx2, LY2, 10, CInt(FONTDIM), LDIM, System.Drawing.Color.Red, MyFontMedium)
                ' The end of this dimension becomes the start of the next, which chains the spans.
                Lx1 = Lx2
                LY1 = LY2
            Next

        End Sub

        ''' <summary>
        ''' Returns the same sorted, duplicate-free positions that DrawMyDimensions labels: 0, each
        ''' strut and anchor position for staging MyN, and the axis length. Nothing is drawn.
        ''' </summary>
        Function ReturnBracingLengthsAlongWaler(ByRef MyN As Integer, ByRef P3 As Project3D_Deep) As Double()
            Dim NODaxis As List(Of NODE)
            NODaxis = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)

            Dim t(0) As Double 'position from point 1
            Dim TT(0) As Integer 'type... array of one... always
            Dim S(0) As Integer 'struts, used somewhere else
            Dim ss(0) As Integer 'brace parts
            TT(0) = 2

            Dim dimStartX As Double = NODaxis(0).X
            Dim dimEndX As Double = NODaxis(1).X
            Dim dimStartY As Double = NODaxis(0).Y
            Dim dimEndY As Double = NODaxis(1).Y
            Dim L1 As Double = Math.Sqrt((dimEndX - dimStartX) ^ 2 + (dimEndY - dimStartY) ^ 2)

            ' The segment index is found from this segment's Tag in P3.WaleSegments rather than
            ' passed in by the caller.
            Dim MyWLS As Integer = ReturnIndexFromTag(P3.WaleSegments, Tag)
            PositionStrutArrays(P3.Struts3D, MyN, t, TT, S, MyWLS, ss, P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
            PositionAnchorArrays(P3.Anchors3D, MyN, t, TT, S, MyWLS, ss, L1, P3.NODES, P3.NODES_VAR, P3.WallPerimeters)

            'WaleStart point... add the outer wale
            Dim ik As Integer = t.GetUpperBound(0) + 1
            ReDim Preserve t(ik)
            ReDim Preserve TT(ik)
            ReDim Preserve S(ik)
            ReDim Preserve ss(ik)
            t(ik) = L1
            TT(ik) = 2
            Call Array_Sort(t)
            Call Array_removeDuplicate(t)
            ik = t.GetUpperBound(0)
            Return t
        End Function

        'some braces might be stuff outs... not considered here, though...
        'MyN is the staging index
        Sub DrawStressCheck(ByRef g As Graphics, ByRef MyN As Integer, ByRef WSEC() As WaleSection,
                            ByRef WP As List(Of WallPerimeter), ByRef NN() As NODE, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation,
                            ByRef Xo As Double, ByRef Yo As Double, ByRef NV() As NODE_VAR, ByRef HWSEC As List(Of HydraulicWale),
                            ByRef P3 As Project3D_Deep)
            ' When more than one display flag is set, the later test wins. Shear overrides moment,
            ' and moment overrides combined. With no flag set, Type stays 0.
            Dim Type As Integer
            If Show_Ratio_Combined = True Then Type = 0
            If Show_Ratio_Moment = True Then Type = 1
            If Show_Ratio_Shear = True Then Type = 2
            DrawStressCheck(g, MyN, WSEC, WP, NN, MyG, MyI, Xo, Yo, NV, Type, HWSEC, P3)
        End Sub

        ''' <summary>
        ''' Resolves the two nodes that define the segment's edge, then draws the stress gradient
        ''' for staging MyN with MyWaler's results.
        ''' </summary>
        Sub DrawStressCheck(ByRef g As Graphics, ByRef MyN As Integer, ByRef WSEC() As WaleSection,
                            ByRef WP As List(Of WallPerimeter), ByRef NN() As NODE, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation,
                            ByRef Xo As Double, ByRef Yo As Double, ByRef NV() As NODE_VAR, ByRef TYP As Integer, ByRef HWSEC As List(Of HydraulicWale),
                            ByRef P3 As Project3D_Deep)

            Dim mybrush As New SolidBrush(Color.Red)
            Dim AzBase As Double = 90 'used for the custom

            Dim WLidx As Integer
            WLidx = WL_Index
            Dim SPidx As Integer
            SPidx = SP_Index
            Dim MyDS As Integer, MySP As Integer
            Dim DS11 As NODE, DS22 As NODE
            ' The nodes are resolved only when UseWallSegment is False. With a valid WP_Index they
            ' come from the perimeter segment WS_Index. Otherwise they come from this segment's
            ' own N1 and N2.
            If UseWallSegment = False Then
                Try
                    If CBool(WP_Index >= 0) Then
                        MyDS = WP_Index
                        MySP = WS_Index
                        DS11 = NN(WP(MyDS).SEGS(MySP).N1)
                        DS22 = NN(WP(MyDS).SEGS(MySP).N2)
                    Else
                        DS11 = NN(Me.N1)
                        DS22 = NN(Me.N2)
                    End If
                Catch ex As Exception
                    'these stressed elements do not have the proper walesegment assigned to them.... They can't go into this wale...(for now) 
                End Try
            End If

            ' The section index passed on is WL_Index, so the band's width matches the waler
            ' section.
            DrawStressGradient(g, MyN, MyWaler, WSEC, Xo, Yo, DS11, DS22, MyG, TYP, HWSEC, WLidx, P3)
            mybrush.Dispose()
        End Sub

        'MyN is the index of the staging sequence
        'MyWaler contains the stress check information for the current staging
        'TYP is '0 - combined, 1 - momoemnt, 2 - Shears... When drawin 2 results....
        Sub DrawStressGradient(ByRef g As Graphics, ByRef MyN As Integer, ByRef tempWL As WalerBeamResults, ByRef WSEC() As WaleSection, ByRef Xo As Integer, ByRef Yo As Integer,
                               ByRef NN1 As NODE, ByRef NN2 As NODE, ByRef MyG As GraphSetting, ByRef TYP As Integer, ByRef HWSEC As List(Of HydraulicWale),
                               ByVal indxSEC As Integer,
                               ByRef P3 As Project3D_Deep)
            ' Fills one band per result interval, each the width of the section, and colours it by
            ' the check ratio at the interval's end point.
            Dim IDX As Integer
            Dim mybrush As New SolidBrush(Color.Red)
            'calculate the plan width
            'but must be "independent" from the type of wales... use always the Wales to calculate the Thickness.... for now
            Dim PlanThickness As Double
            ' The band thickness uses the same width rules as Return_MyPlanWidth, including the
            ' cap beam shift. A negative index gives a thickness of 0.
            PlanThickness = Return_MyPlanWidth(WSEC, HWSEC, indxSEC, P3)
            Dim Alpha1 As Double
            ' A quarter turn is added to the node-to-node angle, so the band is offset from the
            ' result line across the member.
            Alpha1 = FindAnglefromX(NN2.X, NN2.Y, NN1.X, NN1.Y)
            Alpha1 += PI / 2

            Dim deltaX As Double = -PlanThickness * Math.Cos(Alpha1)
            ' deltaY is added inside Ymax - y, so in world terms the offset is (deltaX, -deltaY).
            Dim deltaY As Double = PlanThickness * Math.Sin(Alpha1)
            Dim Xm1 As Integer, Ym1 As Integer, Xm11 As Integer, YM11 As Integer
            Dim xM2 As Integer, YM2 As Integer, Xm22 As Integer, YM22 As Integer

            Dim myPth As New Drawing2D.GraphicsPath

            ' The result points x and y are taken in order. Index 0 only seeds the first edge, so
            ' n + 1 points give n filled quadrilaterals.
            IDX = 0
            Xm1 = CInt(Xo + (tempWL.x(IDX) - MyG.Xmin) * MyG.ScaleX)
            Ym1 = CInt(Yo + (MyG.Ymax - tempWL.y(IDX)) * MyG.ScaleY)
            Xm11 = CInt(Xo + (tempWL.x(IDX) + deltaX - MyG.Xmin) * MyG.ScaleX)
            YM11 = CInt(Yo + (MyG.Ymax + deltaY - tempWL.y(IDX)) * MyG.ScaleY)
            For IDX = 1 To tempWL.x.GetUpperBound(0)
                xM2 = CInt(Xo + (tempWL.x(IDX) - MyG.Xmin) * MyG.ScaleX)
                YM2 = CInt(Yo + (MyG.Ymax - tempWL.y(IDX)) * MyG.ScaleY)
                Xm22 = CInt(Xo + (tempWL.x(IDX) + deltaX - MyG.Xmin) * MyG.ScaleX)
                YM22 = CInt(Yo + (MyG.Ymax + deltaY - tempWL.y(IDX)) * MyG.ScaleY)

                ' The colour uses the ratio at IDX, which is the far end of the interval being
                ' filled.
                mybrush.Color = ReturnStressColor(TYP, IDX, MyN)
                ' The path is reused for each interval. Reset clears the previous quadrilateral
                ' before the new one is added.
                myPth.Reset()
                myPth.AddLine(Xm1, Ym1, Xm11, YM11)
                myPth.AddLine(Xm11, YM11, Xm22, YM22)
                myPth.AddLine(Xm22, YM22, xM2, YM2)
                myPth.CloseFigure()

                g.FillPath(mybrush, myPth)

                ' The far edge of this quadrilateral becomes the near edge of the next one, so
                ' neighbouring bands share edges.
                Xm1 = xM2
                Ym1 = YM2
                Xm11 = Xm22
                YM11 = YM22
            Next
            myPth.Dispose()
            mybrush.Dispose()

            'find the max ARtio
            If Show_MinMax Then

                ' MyMax starts at 0, so only positive ratios can be labelled. If no ratio is above
                ' 0, myINDX stays -1 and no text is drawn.
                Dim MyMax As Double
                Dim myINDX As Integer = -1
                Dim ratio As Double
                For IDX = 1 To tempWL.x.GetUpperBound(0)

                    ' Missing or NaN results come back as 100, so they usually win the maximum.
                    ratio = ReturnStressCheck(TYP, IDX, MyN)
                    If ratio > MyMax Then
                        myINDX = IDX
                        MyMax = ratio
                    End If
                Next

                If myINDX >= 0 Then
                    IDX = myINDX
                    ' The label is placed at the offset edge of the band, at the point with the
                    ' largest ratio.
                    Xm22 = CInt(Xo + (tempWL.x(IDX) + deltaX - MyG.Xmin) * MyG.ScaleX)
                    YM22 = CInt(Yo + (MyG.Ymax + deltaY - tempWL.y(IDX)) * MyG.ScaleY)

                    Dim myText As String
                    Select Case TYP
                        Case 0
                            myText = "RAT= "
                        Case 1
                            myText = "RATM="
                        Case 2
                            myText = "RATV="
                    End Select
                    myText &= CStr(Math.Round(MyMax, 3))
                    g.DrawString(myText, MyFontMedium, Brushes.Black, Xm22, YM22)
                End If

            End If

        End Sub

        Function ReturnStressColor(ByRef TYP As Integer, ByRef i As Integer, ByRef MyN As Integer) As Color
            Dim ColorX As Color = Color.Red
            Try
                ' Any failure, here or in interpolatedColor, falls back to red.
                Dim ratio As Double = ReturnStressCheck(TYP, i, MyN)
                ColorX = interpolatedColor(ratio)

            Catch ex As Exception
                ColorX = Color.Red
            End Try
            Return ColorX
        End Function

        ''' <summary>
        ''' Reads the combined, moment or shear ratio at point i for staging MyN from MyWaler. A TYP
        ''' outside 0 to 2 returns 0.
        ''' </summary>
        Function ReturnStressCheck(ByRef TYP As Integer, ByRef i As Integer, ByRef MyN As Integer) As Double
            Dim ratio As Double
            Try
                Select Case TYP
                    Case 0
                        ratio = MyWaler.RES(MyN).StressCheck(i)
                    Case 1
                        ratio = MyWaler.RES(MyN).StressCheckM(i)
                    Case 2
                        ratio = MyWaler.RES(MyN).StressCheckV(i)
                End Select
                ' NaN results, and lookup errors such as a missing staging or point, are reported
                ' as a ratio of 100.
                If Double.IsNaN(ratio) = True Then ratio = 100
            Catch ex As Exception
                ratio = 100
            End Try
            Return ratio
        End Function

        ''' <summary>
        ''' Plan width of the section IndxSec, with a shift for cap beams. A negative index returns
        ''' 0, and an unknown WalerSectionType returns 0.
        ''' </summary>
        Function Return_MyPlanWidth(ByRef WLS() As WaleSection, ByRef HWLS As List(Of HydraulicWale), ByRef IndxSec As Integer, ByRef P3 As Project3D_Deep) As Double
            Dim PlanW As Double
            If IndxSec < 0 Then
                Return 0
            Else
                Select Case WalerSectionType
                    Case 1
                        PlanW = Return_MyPlanWidthBase(HWLS(IndxSec), P3.GeneralInfo)
                    Case 0
                        PlanW = Return_MyPlanWidthBase(WLS(IndxSec), P3.GeneralInfo)
                        ' For a Type 1 cap beam, the width is halved and then reduced by half the
                        ' wall thickness. For example, a width of 0.8 and a wall of 0.6 give -0.3
                        ' + 0.4 = 0.1. If the wall lookup fails, the halved width remains.
                        If WLS(IndxSec).Type = 1 Then
                            If IsCapBeam Then
                                PlanW *= 0.5
                                Try
                                    Dim DSidx As Integer = P3.WallPerimeters(WP_Index).SEGS(WS_Index).DSindex
                                    Dim WallIdx As Integer = P3.WallPerimeters(WP_Index).SEGS(WS_Index).WallIndex
                                    PlanW = -0.5 * P3.DesignSections(DSidx).Staging(WallIdx).MyWall.W + PlanW
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    Case 2
                        ' Timber widths are the section depth D converted by ConvDX.
                        PlanW = P3.TimberWalerSections(IndxSec).D * P3.GeneralInfo.ConvDX
                End Select
                Return PlanW
            End If
        End Function

        ''' <summary>
        ''' Same as Return_MyPlanWidth, but without the cap beam shift. It gives the plain section
        ''' width.
        ''' </summary>
        Function Return_MyPlanWidthNoCapEffect(ByRef WLS() As WaleSection, ByRef HWLS As List(Of HydraulicWale), ByRef IndxSec As Integer, ByRef P3 As Project3D_Deep) As Double
            Dim PlanW As Double
            If IndxSec < 0 Then
                Return 0
            Else
                Select Case WalerSectionType
                    Case 1
                        PlanW = Return_MyPlanWidthBase(HWLS(IndxSec), P3.GeneralInfo)
                    Case 0
                        PlanW = Return_MyPlanWidthBase(WLS(IndxSec), P3.GeneralInfo)
                    Case 2
                        PlanW = P3.TimberWalerSections(IndxSec).D * P3.GeneralInfo.ConvDX
                End Select
                Return PlanW
            End If
        End Function

        Function Return_MyPlanWidthBase(ByRef W As WaleSection, ByRef MyI As ProjectInformation) As Double
            Dim PlanW As Double
            ' The section's Beta is turned into the bending angle as 90 - Beta. Type 0 sections
            ' use the steel beam at that angle, and any other type uses the concrete section.
            Dim BETA As Double = 90 - W.Beta
            If W.Type = 0 Then
                PlanW = Return_MyPlanWidthBase(W.BM, BETA, MyI)
            Else
                PlanW = Return_MyPlanWidthBase(W.SL, MyI)
            End If
            Return PlanW
        End Function

        Function Return_MyPlanWidthBase(ByRef W As HydraulicWale, ByRef MyI As ProjectInformation) As Double
            Dim PlanW As Double
            ' Hydraulic walers are always measured at 90 degrees, which gives the main section's
            ' depth for beam types 0, 2 and 3.
            Dim BETA As Double = 90
            PlanW = Return_MyPlanWidthBase(W.MainSection, BETA, MyI)
            Return PlanW
        End Function

        ''' <summary>
        ''' Width across the plan for a steel beam seen at BETA degrees, converted by ConvDX. Beam
        ''' types other than 0 to 3 give 0.
        ''' </summary>
        Function Return_MyPlanWidthBase(ByRef MyBM As SteelBeam, ByRef BETA As Double, ByRef MyI As ProjectInformation) As Double
            Dim BETArad As Double = BETA * Math.PI / 180
            Dim PlanW As Double, InnerW As Double
            If MyBM.Type = 0 Or MyBM.Type = 3 Then
                ' Exact 90 and 0 take the depth D and the flange width bf. BETA is compared as a
                ' Double, so only exact values hit these branches.
                If BETA = 90 Then
                    PlanW = MyBM.D
                    InnerW = MyBM.D - 2 * MyBM.tf
                ElseIf BETA = 0 Then
                    PlanW = MyBM.bf
                    InnerW = MyBM.tw
                Else
                    ' Between these cases, the projected width is used. For example, at 45° with D
                    ' = 0.3 and bf = 0.15, the width is (0.3 + 0.15) * 0.7071 ≈ 0.318 before
                    ' conversion.
                    PlanW = MyBM.D * Math.Abs(Math.Sin(BETArad)) + MyBM.bf * Math.Abs(Math.Cos(BETArad))
                    InnerW = PlanW - 2 * MyBM.tw
                End If
            ElseIf MyBM.Type = 1 Then
                PlanW = MyBM.D
                InnerW = PlanW - 2 * MyBM.tP
            ElseIf MyBM.Type = 2 Then
                ' Type 2 uses D only at exactly 90. Every other angle uses bf, with no projection.
                If BETA = 90 Then
                    PlanW = MyBM.D
                    InnerW = MyBM.D - 2 * MyBM.tf
                Else
                    PlanW = MyBM.bf
                    InnerW = MyBM.tw
                End If
            End If
            PlanW *= MyI.ConvDX
            Return PlanW
        End Function

        Function Return_MyPlanWidthBase(ByRef MySL As ConcreteSection, ByRef MyI As ProjectInformation) As Double
            ' A concrete section's plan width is its height H converted by ConvDX.
            Dim PlanW As Double = MySL.H
            PlanW *= MyI.ConvDX
            Return PlanW
        End Function

        ''' <summary>
        ''' Azimuth of the waler section in degrees. It follows the same rules as
        ''' WaleSegment_AzAngle, but applies only to standard Type 0 steel sections. Every other
        ''' case gives 90.
        ''' </summary>
        Function Return_WalerSectionAngle(ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter), ByRef WSEC() As WaleSection) As Double
            Dim AzBase As Double = 90
            Dim MyWP As Integer
            ' The custom angle is returned straight away, so no other lookup is done.
            If UseCustomAngle Then
                AzBase = 90 - CustomAngle
                Return AzBase
            Else
                Dim MyWS As Integer
                Dim WLidx As Integer = WL_Index
                Dim SPidx As Integer = SP_Index
                If UseWallSegment = False Then
                    ' If WP_Index is negative, MyWP stays 0 and the first perimeter is used for
                    ' the support lookup.
                    If WP_Index >= 0 Then
                        MyWP = WP_Index
                        MyWS = WS_Index
                    End If
                    If WalerSectionType = 0 Then
                        If WSEC(WLidx).Type = 0 Then
                            If WSEC(WLidx).Auto_Angle Then
                                Try
                                    ' A failed index lookup leaves AzBase at 90. Supports that are
                                    ' not Type 0 do the same.
                                    If DS(WP(MyWP).DS_Index).Supports(SPidx).Type = 0 Then AzBase = 90 - DS(WP(MyWP).DS_Index).Supports(SPidx).Angle
                                Catch ex As Exception
                                End Try
                            Else
                                AzBase = 90 - WSEC(WLidx).Beta
                            End If
                        End If
                    End If
                Else
                    ' This branch uses WP_Index as given, without the check for a negative value.
                    MyWP = WP_Index
                    If WalerSectionType = 0 Then
                        If WSEC(WLidx).Type = 0 Then
                            If WSEC(WLidx).Auto_Angle Then
                                Try
                                    If DS(WP(MyWP).DS_Index).Supports(SPidx).Type = 0 Then AzBase = 90 - DS(WP(MyWP).DS_Index).Supports(SPidx).Angle
                                Catch ex As Exception
                                End Try
                            Else
                                AzBase = 90 - WSEC(WLidx).Beta
                            End If
                        End If
                    End If
                End If
                Return AzBase
            End If
        End Function

        ''' <summary>
        ''' WalerSectionType 0 returns the section's BM whatever the section type. Type 1 returns
        ''' the hydraulic main section. Timber and other types return Nothing.
        ''' </summary>
        Function Return_SteelBeam(ByRef WLS() As WaleSection, ByRef HWLS As List(Of HydraulicWale), ByRef IndxSec As Integer) As SteelBeam
            Select Case WalerSectionType
                Case 0
                    Return WLS(IndxSec).BM
                Case 1
                    Return HWLS(IndxSec).MainSection
            End Select
            Return Nothing
        End Function

        Sub ResetResults()
            ' Clears MyWaler's point arrays and maxima, sized from nNodes.
            resetBasicWalerResults(MyWaler, nNodes)
        End Sub

        Private Sub resetBasicWalerResults(ByRef W1 As WalerBeamResults, ByRef nNodes1 As Integer)
            ' ReDim without Preserve discards the old values. Each array gets nNodes1 + 1 zeroed
            ' elements, with indices 0 to nNodes1.
            ReDim W1.x(nNodes1)
            ReDim W1.y(nNodes1)
            ReDim W1.l(nNodes1)
            W1.MMax = 0
            W1.Vmax = 0
            W1.Pmax = 0
            W1.Wmax = 0
            W1.QLmax = 0
        End Sub

    End Class


End Module
