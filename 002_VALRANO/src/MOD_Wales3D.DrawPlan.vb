' Draws one wale segment in plan onto a Graphics surface, picking the drawing path from the
' segment's section type: hydraulic, default (steel or concrete), or timber. Every outline drawn
' is added to DetectPath.GRP. For steel and concrete beams, the segment's ends are first moved to
' meet the walers it connects to at its start and end, using parallel, centre or orthogonal rules,
' before the beam is drawn. A rotated name label may follow, shown only at large enough zoom.
' Panel-type steel connections tagged to this wale are drawn last. The drawing and connection
' stages each sit in their own Try, so a failure in one stage does not stop the other.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports VALRANO.MODgraphs
Imports Newtonsoft.Json

Partial Module MOD_Wales3D

  Partial Class WaleSegment

    ''' <summary>
    ''' Draws a plan view of the Wale Segment object.
    ''' </summary>
    Public Sub DrawPlan(OptDrawSteelConnection As Boolean, ByRef MyN As Integer, ByRef g As Graphics, ByRef WSG() As WaleSection, ByRef NN1 As NODE, ByRef NN2 As NODE, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef Xo As Double,
                         ByRef Yo As Double, ByRef SCLP As Double, ByRef SCL As Double, ByRef BETA As Double, ByRef C_Off As Double, ByRef AutoC_off As Boolean, ByRef OptDrawBlackWhite As Boolean,
                         ByRef OptShowName As Boolean, ByRef HWSG As List(Of HydraulicWale), ByRef P3 As Project3D_Deep, Optional optShowSection As Boolean = False)

      ' Any exception in the drawing below is swallowed and ends this stage at once, so partly
      ' drawn output is possible; the connection stage after End Try still runs.
      Try
        ' DetectPath is created on first use so that GRP exists before any outline is added to it.
        If DetectPath Is Nothing Then
          DetectPath = New DetectionPath(0, 0, 0, 0)
        End If

        ' WL_Index picks this segment's entry in WSG, HWSG and P3.HydraulicWalers for every branch
        ' below.
        Dim MyWALE_INDEX = WL_Index
        Dim WaleColor As Color
        WaleColor = Color.Crimson
        ' In black-and-white mode the wale is filled white instead of crimson.
        If OptDrawBlackWhite = True Then WaleColor = Color.White
        Dim WaleBrush As New SolidBrush(WaleColor)

        Dim L As Double

        Select Case WalerSectionType

          Case WaleSectionType.Hydraulic
            ' Hydraulic sub-segments are built from the project once and kept in HYDsegs, so later
            ' calls reuse them until the list is emptied.
            If (HYDsegs.Count = 0) Then HYDsegs = generateHydWaleSegList(P3)
            ' Clears outlines left from an earlier draw, so GRP only holds this call's hydraulic
            ' pieces and joints.
            DetectPath.GRP.Reset()
            For Each hydSeg In HYDsegs
              ' Each sub-segment is drawn into its own path, which is then appended to GRP and
              ' disposed.
              Dim pth As New GraphicsPath
              Select Case hydSeg.Type
                Case HYDwalesegmentTypes.MAIN
                  ' Main pieces use the hydraulic waler's own colour with its main section; OUT,
                  ' IN and Trans pieces use fixed red, yellow and orange with their own sections;
                  ' any other type falls back to gray with the main section.
                  Dim HydWaleBrush = New SolidBrush(P3.HydraulicWalers(MyWALE_INDEX).MyColor)

                  DrawPlan_Beam(g, HWSG(MyWALE_INDEX).MainSection,
              CInt(Xo), CInt(Yo), MyG, SCLP, SCL,
              hydSeg.NN1, hydSeg.NN2, BETA, C_Off, AutoC_off, 0, 0, pth, HydWaleBrush, True)
                  HydWaleBrush.Dispose()

                Case HYDwalesegmentTypes.OUT
                  Dim HydWaleBrush = New SolidBrush(Color.Red)

                  DrawPlan_Beam(g, HWSG(MyWALE_INDEX).HYDout, CInt(Xo), CInt(Yo), MyG, SCLP, SCL, hydSeg.NN1, hydSeg.NN2, BETA, C_Off, AutoC_off, 0, 0, pth, HydWaleBrush, True)
                  HydWaleBrush.Dispose()

                Case HYDwalesegmentTypes.IN
                  Dim HydWaleBrush = New SolidBrush(Color.Yellow)

                  DrawPlan_Beam(g, HWSG(MyWALE_INDEX).HYDinn, CInt(Xo), CInt(Yo), MyG, SCLP, SCL, hydSeg.NN1, hydSeg.NN2, BETA, C_Off, AutoC_off, 0, 0, pth, HydWaleBrush, True)
                  HydWaleBrush.Dispose()

                Case HYDwalesegmentTypes.Trans
                  Dim HydWaleBrush = New SolidBrush(Color.Orange)

                  DrawPlan_Beam(g, HWSG(MyWALE_INDEX).TRANS, CInt(Xo), CInt(Yo), MyG, SCLP, SCL, hydSeg.NN1, hydSeg.NN2, BETA, C_Off, AutoC_off, 0, 0, pth, HydWaleBrush, True)
                  HydWaleBrush.Dispose()

                Case Else
                  Dim HydWaleBrush = New SolidBrush(System.Drawing.Color.Gray)

                  DrawPlan_Beam(g, HWSG(MyWALE_INDEX).MainSection, CInt(Xo), CInt(Yo), MyG, SCLP, SCL, hydSeg.NN1, hydSeg.NN2, BETA, C_Off, AutoC_off, 0, 0, pth, HydWaleBrush, True)
                  HydWaleBrush.Dispose()
              End Select

              ' The second argument True connects this outline to the figure already in GRP.
              DetectPath.GRP.AddPath(pth, True)
              pth.Dispose()

            Next

            ' drawJoints returns the joint outlines it drew; each one is added to GRP and disposed
            ' here, because the caller owns them.
            Dim Jpaths = drawJoints(g, HWSG(MyWALE_INDEX), Xo, Yo, MyG, NN1, NN2, HWSG, P3.GeneralInfo)
            For Each Jpath In Jpaths

              DetectPath.GRP.AddPath(Jpath, True)
              Jpath.Dispose()

            Next

          ' Default sections branch on the wale type stored in WSG for this index.
          Case WaleSectionType.Default
            Select Case WSG(MyWALE_INDEX).Type
              Case WaleTypes.Steel_Beam

                Dim ANGLE1 As Double = 0
                Dim ANGLE2 As Double = 0

                ' MyN1 and MyN2 start as the plain segment ends. They are changed only when a
                ' connection to a start or end waler applies, and the beam is drawn between them.
                Dim MyN1 = NN1
                Dim MyN2 = NN2

                ' The start end is adjusted only when a start waler index is set and its
                ' connection type is non-zero; otherwise ANGLE1 stays 0.
                If StartWalerIndex >= 0 Then
                  If ConnectionTypeToStartWaler > 0 Then

                    Dim StartConnectionWale = P3.WaleSegments(Me.StartWalerIndex)
                    Dim StConnWaleNodes As New List(Of NODE)
                    ' Items 0 and 1 of the returned list are used as the first and last node of
                    ' the connected waler.
                    StConnWaleNodes = StartConnectionWale.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)

                    Dim AnglePlan As Double

                    AnglePlan = FindAnglefromX(NN1, NN2)

                    Dim AnglePlan2 = FindAnglefromX(StConnWaleNodes(0), StConnWaleNodes(1))
                    ' WaleWidth is the connected waler's plan width and drives the Parallel
                    ' offset. WaleWidth2 comes from this segment's width function, called with the
                    ' connected waler's index, and drives the Centre and Orthogonal shifts.
                    Dim WaleWidth = StartConnectionWale.Return_MyPlanWidth(WSG, P3.HydraulicWalers, StartConnectionWale.WL_Index, P3)

                    Dim WaleWidth2 As Double = Return_MyPlanWidth(WSG, P3.HydraulicWalers, StartConnectionWale.WL_Index, P3)

                    ' True when this segment's NN2 matches, to three decimals, the connected
                    ' waler's first node. For example, 10.0004 and 10.0001 both round to 10.000.
                    ' This decides which end of that waler is offset.
                    Dim ConnectionOnStartOfWaler = If(Math.Round(NN2.X, 3) = Math.Round(StConnWaleNodes(0).X, 3) And Math.Round(NN2.Y, 3) = Math.Round(StConnWaleNodes(0).Y, 3), True, False)

                    Select Case ConnectionTypeToStartWaler
                      Case ConnectionTypesOption.Parallel
                        If ConnectionOnStartOfWaler = True Then
                          Dim infiniteParallel = False
                          ' Moves the chosen end of the connected waler sideways by its width, at
                          ' right angles to its direction (AnglePlan2 - pi/2), giving a point on
                          ' that waler's far face.
                          Dim newN = OffSetNodeObj(StConnWaleNodes(0), WaleWidth, AnglePlan2 - pi / 2, 0)

                          ' A connected waler whose two nodes share the same X is vertical in
                          ' plan, so the tangent of its angle is not a finite slope; the flag
                          ' marks that case.
                          If StConnWaleNodes(0).X = StConnWaleNodes(1).X Then infiniteParallel = True
                          ' Intersects the line through the offset point (slope tan AnglePlan2)
                          ' with this segment's line through NN1 (slope tan AnglePlan), with
                          ' MyN1's X and Y as the last two arguments.
                          LinesInfiniteIntersect(newN.X, newN.Y, Math.Tan(AnglePlan2), infiniteParallel,
                                                 NN1.X, NN1.Y, Math.Tan(AnglePlan),
                                                 MyN1.X, MyN1.Y)
                        Else
                          Dim infiniteParallel = False
                          Dim newN = OffSetNodeObj(StConnWaleNodes(1), WaleWidth, AnglePlan2 - pi / 2, 0)
                          If StConnWaleNodes(0).X = StConnWaleNodes(1).X Then infiniteParallel = True
                          LinesInfiniteIntersect(newN.X, newN.Y, Math.Tan(AnglePlan2), infiniteParallel,
                NN1.X, NN1.Y, Math.Tan(AnglePlan),
                MyN1.X, MyN1.Y)

                        End If
                      Case ConnectionTypesOption.Center
                        ' The two lines reduce to ANGLE1 = (AnglePlan - AnglePlan2) / 2, half the
                        ' angle between the two walers. For example, AnglePlan = 0 and AnglePlan2
                        ' = pi/2 give -pi/4.
                        ANGLE1 = 0.5 * (AnglePlan + AnglePlan2) + 3 * pi / 2
                        ANGLE1 = AnglePlan + 3 * pi / 2 - ANGLE1
                        ' With ANGLE1 = -pi/4, D1 = -0.5 * W * tan(-pi/4) = 0.5 * W, so the start
                        ' node slides half the width along this segment's direction.
                        Dim D1 = -0.5 * WaleWidth2 * Math.Tan(ANGLE1)
                        MyN1 = OffSetNodeObj(NN1, D1, AnglePlan, 0)
                      Case ConnectionTypesOption.Orthogonal
                        ' For example, AnglePlan = AnglePlan2 = 0 gives ANGLE1 = -pi/2 and sin =
                        ' -1, so D1 = -W/2. Walers at right angles (AnglePlan2 = pi/2) give
                        ' sin(-pi) = 0, so there is no shift.
                        ANGLE1 = AnglePlan - pi / 2 - AnglePlan2
                        Dim D1 = 1 / 2 * WaleWidth2 * Math.Sin(ANGLE1)
                        MyN1 = OffSetNodeObj(NN1, D1, AnglePlan, 0)

                    End Select

                    ' Converts radians to degrees and flips the sign before passing the angle to
                    ' DrawPlan_Beam; -pi/4 becomes 45. A Parallel connection leaves ANGLE1 at 0.
                    ANGLE1 *= -180 / pi

                  End If

                End If

                ' The end side mirrors the start side, but its Parallel intersection writes into
                ' MyN2 and its Centre and Orthogonal shifts are applied to NN2 with the opposite
                ' sign.
                If Me.EndWalerIndex >= 0 Then
                  If ConnectionTypeToEndWaler > 0 Then

                    Dim EndConnectionWale = P3.WaleSegments(Me.EndWalerIndex)
                    Dim EndConnWaleNodes As New List(Of NODE)
                    EndConnWaleNodes = EndConnectionWale.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)

                    Dim AnglePlan As Double
                    AnglePlan = FindAnglefromX(NN1, NN2)

                    Dim AnglePlan2 = FindAnglefromX(EndConnWaleNodes(0), EndConnWaleNodes(1))
                    Dim WaleWidth = EndConnectionWale.Return_MyPlanWidth(WSG, P3.HydraulicWalers, EndConnectionWale.WL_Index, P3)

                    Dim WaleWidth2 As Double = Return_MyPlanWidth(WSG, P3.HydraulicWalers, EndConnectionWale.WL_Index, P3)

                    ' As on the start side, this compares NN2 with the connected waler's first
                    ' node to pick which end of that waler is offset.
                    Dim ConnectionOnStartOfWaler = If(Math.Round(NN2.X, 3) = Math.Round(EndConnWaleNodes(0).X, 3) And Math.Round(NN2.Y, 3) = Math.Round(EndConnWaleNodes(0).Y, 3), True, False)

                    Select Case ConnectionTypeToEndWaler
                      Case ConnectionTypesOption.Parallel
                        If ConnectionOnStartOfWaler = True Then
                          Dim infiniteParallel = False
                          Dim newN = OffSetNodeObj(EndConnWaleNodes(0), WaleWidth, AnglePlan2 - pi / 2, 0)
                          If EndConnWaleNodes(0).X = EndConnWaleNodes(1).X Then infiniteParallel = True
                          LinesInfiniteIntersect(newN.X, newN.Y, Math.Tan(AnglePlan2), infiniteParallel,
                                                 NN1.X, NN1.Y, Math.Tan(AnglePlan),
                                                 MyN2.X, MyN2.Y)
                        Else
                          Dim infiniteParallel = False
                          Dim newN = OffSetNodeObj(EndConnWaleNodes(1), WaleWidth, AnglePlan2 - pi / 2, 0)
                          If EndConnWaleNodes(0).X = EndConnWaleNodes(1).X Then infiniteParallel = True
                          LinesInfiniteIntersect(newN.X, newN.Y, Math.Tan(AnglePlan2), infiniteParallel,
                                                 NN1.X, NN1.Y, Math.Tan(AnglePlan),
                                                 MyN2.X, MyN2.Y)

                        End If

                      Case ConnectionTypesOption.Center
                        ' This also reduces to (AnglePlan - AnglePlan2) / 2; the offset is then
                        ' subtracted from NN2.
                        ANGLE2 = (AnglePlan + pi + AnglePlan2) * 0.5
                        ANGLE2 = (AnglePlan + pi / 2 - ANGLE2)
                        Dim D2 = 1 / 2 * WaleWidth2 * Math.Tan(ANGLE2)
                        MyN2 = OffSetNodeObj(NN2, -D2, AnglePlan, 0)
                      Case ConnectionTypesOption.Orthogonal

                        ANGLE2 = AnglePlan - pi / 2 - AnglePlan2
                        Dim D2 = 1 / 2 * WaleWidth2 * Math.Sin(ANGLE2)
                        MyN2 = OffSetNodeObj(NN2, -D2, AnglePlan, 0)

                    End Select
                    ANGLE2 *= -180 / pi

                  End If


                End If

                ' Draws the steel beam between the adjusted nodes, with the end cut angles in
                ' degrees, straight into GRP.
                DrawPlan_Beam(g, WSG(MyWALE_INDEX).BM,
                         CInt(Xo), CInt(Yo), MyG, SCLP, SCL, MyN1, MyN2,
                         BETA, C_Off, AutoC_off, ANGLE1, ANGLE2, DetectPath.GRP, WaleBrush, True)

                'draw moment joints
                If MC_L.Count > 0 Then
                  ' Moment joints are placed on the original NN1 and NN2, not on the adjusted
                  ' nodes, and are sized by this wale's plan width.
                  Dim WWidth = Return_MyPlanWidth(WSG, HWSG, MyWALE_INDEX, P3)
                  DrawMomentJoints(g, NN1, NN2, MyG, MyI, Xo, Yo, C_Off, OptDrawBlackWhite, WWidth)

                End If


              Case WaleTypes.Concrete_Beam

                Dim myCapOffset As Double = C_Off
                Dim myCapAutoOff As Boolean = AutoC_off

                Dim myCapBrush = New SolidBrush(Color.LightGray)

                Dim myCapLength = 0.0
                Dim myCapWidth As Double
                ' For a cap beam, the offset and length come from the thickness W of the wall
                ' under this segment: offset W/2 and length W. If that lookup throws, both stay 0.
                If IsCapBeam Then


                  myCapOffset = 0.0
                  Try
                    Dim dsi = P3.WallPerimeters(WP_Index).SEGS(WS_Index).DSindex
                    Dim wi = P3.WallPerimeters(WP_Index).SEGS(WS_Index).WallIndex

                    myCapOffset = P3.DesignSections(dsi).Staging(wi).MyWall.W / 2
                    myCapLength = P3.DesignSections(dsi).Staging(wi).MyWall.W

                  Catch ex As Exception

                  End Try
                  ' Automatic offset is turned off so that the wall-derived offset is the one
                  ' used.
                  myCapAutoOff = False
                  ' Alpha 125 out of 255 makes the cap roughly half transparent.
                  Dim capBrushColor = Color.FromArgb(125, Color.LightGray)
                  myCapBrush.Dispose()
                  myCapBrush = New SolidBrush(capBrushColor)

                End If


                Dim ANGLE1 As Double = 0
                Dim ANGLE2 As Double = 0

                Dim MyN1 = NN1
                Dim MyN2 = NN2

                If StartWalerIndex >= 0 Then
                  If ConnectionTypeToStartWaler > 0 Then

                    Dim StartConnectionWale = P3.WaleSegments(Me.StartWalerIndex)
                    Dim StConnWaleNodes As New List(Of NODE)
                    StConnWaleNodes = StartConnectionWale.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)

                    Dim AnglePlan As Double
                    AnglePlan = FindAnglefromX(NN1, NN2)

                    Dim AnglePlan2 = FindAnglefromX(StConnWaleNodes(0), StConnWaleNodes(1))
                    ' Concrete connections use the width without the cap effect, then apply the
                    ' cap correction by hand below.
                    Dim WaleWidth = StartConnectionWale.Return_MyPlanWidthNoCapEffect(WSG, P3.HydraulicWalers, StartConnectionWale.WL_Index, P3)

                    Dim WaleWidth2 As Double = Return_MyPlanWidthNoCapEffect(WSG, P3.HydraulicWalers, StartConnectionWale.WL_Index, P3)

                    Dim ConnectionOnStartOfWaler = If(Math.Round(NN2.X, 3) = Math.Round(StConnWaleNodes(0).X, 3) And Math.Round(NN2.Y, 3) = Math.Round(StConnWaleNodes(0).Y, 3), True, False)

                    ' If the lookup throws, myCapWidth keeps its earlier value: 0 on the start
                    ' side, or the value already set for the start waler when this lookup runs on
                    ' the end side.
                    Try


                      Dim dsi = P3.WallPerimeters(StartConnectionWale.WP_Index).SEGS(StartConnectionWale.WS_Index).DSindex
                      Dim wi = P3.WallPerimeters(StartConnectionWale.WP_Index).SEGS(StartConnectionWale.WS_Index).WallIndex

                      myCapWidth = P3.DesignSections(dsi).Staging(wi).MyWall.W

                    Catch ex As Exception

                    End Try

                    Select Case Me.ConnectionTypeToStartWaler
                      Case ConnectionTypesOption.Parallel

                        If StartConnectionWale.IsCapBeam Then
                          ' For a cap-beam neighbour, the offset is half the width beyond the cap.
                          ' For example, width 1.2 and cap 0.8 give -(1.2 - 0.8) / 2 = -0.2.
                          ' Otherwise the full width is negated.
                          WaleWidth = -(WaleWidth - myCapWidth) / 2
                        Else
                          WaleWidth = -WaleWidth
                        End If


                        If ConnectionOnStartOfWaler = True Then
                          Dim infiniteParallel = False
                          Dim newN = OffSetNodeObj(StConnWaleNodes(0), WaleWidth, AnglePlan2 - pi / 2, 0)
                          If StConnWaleNodes(0).X = StConnWaleNodes(1).X Then infiniteParallel = True
                          LinesInfiniteIntersect(newN.X, newN.Y, Math.Tan(AnglePlan2), infiniteParallel,
                                                 NN1.X, NN1.Y, Math.Tan(AnglePlan),
                                                 MyN1.X, MyN1.Y)
                        Else
                          Dim infiniteParallel = False
                          ' When the match is at the other end of the connected waler, the offset
                          ' sign is flipped.
                          Dim newN = OffSetNodeObj(StConnWaleNodes(1), -WaleWidth, AnglePlan2 - pi / 2, 0)
                          If StConnWaleNodes(0).X = StConnWaleNodes(1).X Then infiniteParallel = True
                          LinesInfiniteIntersect(newN.X, newN.Y, Math.Tan(AnglePlan2), infiniteParallel,
                                                 NN1.X, NN1.Y, Math.Tan(AnglePlan),
                                                 MyN1.X, MyN1.Y)

                        End If

                      Case ConnectionTypesOption.Center
                        ANGLE1 = 0.5 * (AnglePlan + AnglePlan2) + 3 * pi / 2
                        ANGLE1 = AnglePlan + 3 * pi / 2 - ANGLE1

                        If StartConnectionWale.IsCapBeam Then
                          ' For a cap-beam neighbour, half the cap width is subtracted; 1.0 with
                          ' cap 0.8 becomes 0.6. Otherwise the width is negated, which reverses
                          ' the shift direction.
                          WaleWidth2 += -myCapWidth / 2
                        Else
                          WaleWidth2 = -WaleWidth2
                        End If


                        Dim D1 = 0.5 * WaleWidth2 * Math.Tan(ANGLE1)
                        MyN1 = OffSetNodeObj(NN1, D1, AnglePlan, 0)
                      Case ConnectionTypesOption.Orthogonal
                        ' This simplifies to (WaleWidth + myCapLength) / 2, using this segment's
                        ' own cap length. For example, 1.2 and 0.8 give 1.0; a non-cap segment
                        ' gets WaleWidth / 2.
                        WaleWidth += -(WaleWidth - myCapLength) / 2

                        If ConnectionOnStartOfWaler = True Then
                          Dim infiniteParallel = False
                          Dim newN = OffSetNodeObj(StConnWaleNodes(0), WaleWidth, AnglePlan2 - pi / 2, 0)
                          If StConnWaleNodes(0).X = StConnWaleNodes(1).X Then infiniteParallel = True
                          LinesInfiniteIntersect(newN.X, newN.Y, Math.Tan(AnglePlan2), infiniteParallel,
                                                 NN1.X, NN1.Y, Math.Tan(AnglePlan),
                                                 MyN1.X, MyN1.Y)
                        Else
                          Dim infiniteParallel = False
                          Dim newN = OffSetNodeObj(StConnWaleNodes(1), -WaleWidth, AnglePlan2 - pi / 2, 0)
                          If StConnWaleNodes(0).X = StConnWaleNodes(1).X Then infiniteParallel = True
                          LinesInfiniteIntersect(newN.X, newN.Y, Math.Tan(AnglePlan2), infiniteParallel,
                          NN1.X, NN1.Y, Math.Tan(AnglePlan),
                          MyN1.X, MyN1.Y)


                        End If

                    End Select

                    ANGLE1 *= -180 / pi
                  End If

                End If

                If EndWalerIndex >= 0 Then
                  If ConnectionTypeToEndWaler > 0 Then


                    Dim EndConnectionWale = P3.WaleSegments(Me.EndWalerIndex)
                    Dim EndConnWaleNodes As New List(Of NODE)

                    EndConnWaleNodes = EndConnectionWale.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)

                    Dim AnglePlan As Double

                    AnglePlan = FindAnglefromX(NN1, NN2)

                    Dim AnglePlan2 = FindAnglefromX(EndConnWaleNodes(0), EndConnWaleNodes(1))
                    Dim WaleWidth = EndConnectionWale.Return_MyPlanWidthNoCapEffect(WSG, P3.HydraulicWalers, EndConnectionWale.WL_Index, P3)

                    Dim WaleWidth2 As Double = Return_MyPlanWidthNoCapEffect(WSG, P3.HydraulicWalers, EndConnectionWale.WL_Index, P3)

                    Try
                      Dim dsi = P3.WallPerimeters(EndConnectionWale.WP_Index).SEGS(EndConnectionWale.WS_Index).DSindex
                      Dim wi = P3.WallPerimeters(EndConnectionWale.WP_Index).SEGS(EndConnectionWale.WS_Index).WallIndex

                      myCapWidth = P3.DesignSections(dsi).Staging(wi).MyWall.W

                    Catch ex As Exception

                    End Try


                    Dim ConnectionOnStartOfWaler = If(Math.Round(NN2.X, 3) = Math.Round(EndConnWaleNodes(0).X, 3) And Math.Round(NN2.Y, 3) = Math.Round(EndConnWaleNodes(0).Y, 3), True, False)

                    Select Case ConnectionTypeToEndWaler
                      Case ConnectionTypesOption.Parallel

                        If ConnectionOnStartOfWaler = True Then
                          Dim infiniteParallel = False
                          ' On the end side, the cap or negation adjustment applies only when the
                          ' match is at the connected waler's first node; the other branch offsets
                          ' by the width as returned.
                          If EndConnectionWale.IsCapBeam Then
                            WaleWidth = -(WaleWidth - myCapWidth) / 2
                          Else
                            WaleWidth = -WaleWidth
                          End If

                          Dim newN = OffSetNodeObj(EndConnWaleNodes(0), -WaleWidth, AnglePlan2 - pi / 2, 0)
                          If EndConnWaleNodes(0).X = EndConnWaleNodes(1).X Then infiniteParallel = True

                          LinesInfiniteIntersect(newN.X, newN.Y, Math.Tan(AnglePlan2), infiniteParallel,
                                                 NN1.X, NN1.Y, Math.Tan(AnglePlan),
                                                 MyN2.X, MyN2.Y)
                        Else
                          Dim infiniteParallel = False
                          Dim newN = OffSetNodeObj(EndConnWaleNodes(1), WaleWidth, AnglePlan2 - pi / 2, 0)
                          If EndConnWaleNodes(0).X = EndConnWaleNodes(1).X Then infiniteParallel = True
                          LinesInfiniteIntersect(newN.X, newN.Y, Math.Tan(AnglePlan2), infiniteParallel,
                                                 NN1.X, NN1.Y, Math.Tan(AnglePlan),
                                                 MyN2.X, MyN2.Y)

                        End If
                      Case ConnectionTypesOption.Center
                        ANGLE2 = (AnglePlan + pi + AnglePlan2) * 0.5
                        ANGLE2 = (AnglePlan + pi / 2 - ANGLE2)

                        ' Same cap rule as the start side. Here D2 is added to NN2, not subtracted
                        ' as in the steel branch.
                        If EndConnectionWale.IsCapBeam Then
                          WaleWidth2 += -myCapWidth / 2
                        Else
                          WaleWidth2 = -WaleWidth2
                        End If

                        Dim D2 = 1 / 2 * WaleWidth2 * Math.Tan(ANGLE2)

                        MyN2 = OffSetNodeObj(NN2, D2, AnglePlan, 0)
                      Case ConnectionTypesOption.Orthogonal
                        ' Same averaging of the neighbour's width with this segment's cap length
                        ' as on the start side.
                        WaleWidth += -(WaleWidth - myCapLength) / 2


                        If ConnectionOnStartOfWaler = True Then
                          Dim infiniteParallel = False
                          Dim newN = OffSetNodeObj(EndConnWaleNodes(0), -WaleWidth, AnglePlan2 - pi / 2, 0)
                          If EndConnWaleNodes(0).X = EndConnWaleNodes(1).X Then infiniteParallel = True
                          LinesInfiniteIntersect(newN.X, newN.Y, Math.Tan(AnglePlan2), infiniteParallel,
                                                 NN1.X, NN1.Y, Math.Tan(AnglePlan),
                                                 MyN2.X, MyN2.Y)
                        Else
                          Dim infiniteParallel = False
                          Dim newN = OffSetNodeObj(EndConnWaleNodes(1), WaleWidth, AnglePlan2 - pi / 2, 0)
                          If EndConnWaleNodes(0).X = EndConnWaleNodes(1).X Then infiniteParallel = True
                          LinesInfiniteIntersect(newN.X, newN.Y, Math.Tan(AnglePlan2), infiniteParallel,
                          NN1.X, NN1.Y, Math.Tan(AnglePlan),
                          MyN2.X, MyN2.Y)

                        End If

                    End Select

                    ANGLE2 *= -180 / pi
                  End If

                End If

                ' Draws the concrete section with the cap offset and brush, so a cap beam is shown
                ' centred on the wall and semi-transparent.
                DrawPlan_ConcreteBeam(g, WSG(MyWALE_INDEX).SL, CInt(Xo), CInt(Yo), MyG,
                     SCLP, SCL, MyN1, MyN2, BETA, myCapOffset, myCapAutoOff, ANGLE1,
                     ANGLE2, DetectPath.GRP, myCapBrush)
                ' The brush is disposed here because it may have been replaced by the transparent
                ' cap brush above.
                myCapBrush.Dispose()


            End Select
          Case WaleSectionType.Timber

            ' A steel-beam object is filled with the timber depth and width so the timber waler
            ' can reuse the beam drawing routine.
            Dim Section As New SteelBeam
            Section.D = P3.TimberWalerSections(WL_Index).D
            Section.bf = P3.TimberWalerSections(WL_Index).b
            Section.Section = 2

            ' BETA is passed ByRef, so forcing it to 90 here also changes the caller's variable.
            BETA = 90
            WaleBrush.Dispose()
            WaleBrush = New SolidBrush(Color.BurlyWood)
            DrawPlan_Beam(g, Section, CInt(Xo), CInt(Yo), MyG, SCLP, SCL, NN1, NN2,
                          BETA, C_Off, AutoC_off, 0, 0,
                          DetectPath.GRP, WaleBrush, True)

            'draw moment joints
            If MC_L.Count > 0 Then
              Dim WWidth = Return_MyPlanWidth(WSG, HWSG, MyWALE_INDEX, P3)
              DrawMomentJoints(g, NN1, NN2, MyG, MyI, Xo, Yo, C_Off, OptDrawBlackWhite, WWidth)

            End If

        End Select
        ' Disposes whichever brush is current, including the BurlyWood replacement from the timber
        ' branch.
        WaleBrush.Dispose()


        ' A zoom measure in pixels per plan unit. For unit systems above 1 it is divided by 3.5,
        ' so a scale of 4 becomes about 1.14, which is below the 1.5 label threshold.
        L = MyG.ScaleX
        If P3.GeneralInfo.UnitSystem > 1 Then L *= 1 / 3.5
        If L > 1.5 Then
          If OptShowName Then

            Dim myAng As Double = FindAnglefromX(NN1, NN2)
            Dim x0 As Double = (NN1.X + NN2.X) / 2
            Dim y0 As Double = (NN1.Y + NN2.Y) / 2

            ' DNN is the segment's on-screen length in pixels.
            Dim DNN As Double = Node_DistancePlan(NN1, NN2) * MyG.ScaleX
            ' Plan-to-screen mapping. Y is measured down from Ymax because screen Y grows
            ' downward.
            x0 = CInt(Xo + (x0 - MyG.Xmin) * MyG.ScaleX)
            y0 = CInt(Yo + (MyG.Ymax - y0) * MyG.ScaleX)
            Dim TetaL = myAng - pi
            Dim WaleLabel As String
            WaleLabel = Me.Name
            ' The label is pushed off the wale centreline by the wale's plan width in pixels plus
            ' 0.65 of the label's text height.
            Dim myL As Double = Return_MyPlanWidth(WSG, HWSG, MyWALE_INDEX, P3) * MyG.ScaleX + 0.65 * g.MeasureString(WaleLabel, MyFontLarge, 100).ToSize.Height
            ' Moves the midpoint sideways from the segment, using the sine and cosine of its plan
            ' angle.
            x0 = CInt(x0 + myL * Math.Sin(myAng))
            y0 = CInt(y0 + myL * Math.Cos(myAng))
            ' The text angle is the segment angle less pi, converted to degrees and negated to
            ' match screen rotation.
            TetaL *= -1 * 180 / pi
            If optShowSection Then
              WaleLabel &= ": " & GetSectionDescription(WSG, HWSG, P3.TimberWalerSections, P3.GeneralInfo)
            End If
            ' The label is drawn only if the segment is longer than 50 pixels and the text is
            ' narrower than 1.5 times the segment. For example, DNN = 80 allows text up to 120
            ' pixels wide.
            If g.MeasureString(WaleLabel, MyFontLarge).Width < 1.5 * DNN And DNN > 50 Then
              RotateStringCentered(g, WaleLabel, CInt(TetaL), CInt(x0), CInt(y0), MyFontLarge, True)
            End If

          End If
        End If

      Catch ex As Exception

      End Try

      ' This flag is read outside both Try blocks and is passed to each connection drawing.
      Dim drawConnections As Boolean = DrawMyResults(25)

      Try

        ' Steel connections are picked from the project list by this wale's Tag.
        Dim connectionsToDraw = MOD_SteelConnectionInstance.SteelConnectionInstance.ReturnListForWaleTag(P3.SteelConnections, Tag)

        If connectionsToDraw.Count > 0 Then
          For Each connection In connectionsToDraw
            ' Only Panel-type connections are drawn in this plan view; other types are skipped.
            If connection.STRUT_TAG_TYPE = MOD_SteelConnectionInstance.SteelConnectionInstance.MyConnectionTypes.Panel Then
              ' Each panel connection is drawn with the waler extension option turned on.
              Dim extendWaler As Boolean = True

              MOD_SteelConnectionInstance.SteelConnectionDraw.DrawConnectionPlan(connection, extendWaler, g, MyG, Xo, Yo, MyN, drawConnections, P3.Frame3DisCalculated)

            End If
          Next
        End If
      Catch ex As Exception
      End Try


    End Sub

  End Class

End Module
