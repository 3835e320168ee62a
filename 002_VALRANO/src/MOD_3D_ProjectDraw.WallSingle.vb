' Draws the plan symbol of one wall element centred on the screen point (x1, y1) at orientation
' THETA in degrees, with one branch per WallType. Wall sizes such as W and S are scaled to pixels
' by SCLP, while SCL is passed to the section-drawing helpers and scales section dimensions such
' as beam depth and sheet width. When OptConsiderBounds is set, each element is drawn only inside
' CuttingPath and outside InnerCuttingPath, either by testing its centre or by clipping its
' outline. The shared brushes, pen and path are created once at the top and disposed after the
' Select.
Imports System.Drawing.Drawing2D
Imports System.Math
Imports VALRANO.MOD_Walls
Partial Module MOD_3D_ProjectDraw
    Partial Public Class ProjectPlanDraw
        ''' <summary>
        ''' THETA is in degrees and each branch converts it to radians itself. CuttingPath and
        ''' InnerCuttingPath are read only when OptConsiderBounds is True, so they may be Nothing
        ''' otherwise. P3 supplies the unit settings and the materials used for detailed rebar
        ''' drawing.
        ''' </summary>
        Public Shared Sub DrawPlan_WallSingle(ByRef g As Graphics, ByRef MyW As Wall, ByRef THETA As Double, ByRef x1 As Integer, ByRef y1 As Integer, ByRef UpperSection As Boolean _
   , ByRef SCL As Double, ByRef SCLP As Double, ByRef FcolorIn As Color, ByRef OptDrawBlackWhite As Boolean, ByRef OptConsiderBounds As Boolean _
   , ByRef CuttingPath As GraphicsPath, ByRef InnerCuttingPath As GraphicsPath, ByRef P3 As Project3D_Deep)
            ' In black-and-white mode all three alternate fills become white, so only outlines and
            ' black strokes remain visible.
            Dim FColorAlternated As Color = Color.LightGray, FcolorInAlternated As Color = Color.Khaki, Fcolor3 As Color = Color.DarkGray
            If OptDrawBlackWhite Then
                FColorAlternated = Color.White
                FcolorInAlternated = Color.White
                Fcolor3 = Color.White
            End If
            Dim brCONC As New SolidBrush(FColorAlternated)
            Dim br As New SolidBrush(Color.DarkOrange)
            Dim pn1 As New Pen(Color.Black)
            ' x3, y3 and WW are Integer, so each scaled Double is rounded on assignment. Example:
            ' x1 = 200, W = 0.6, SCLP = 100 gives x3 = 200 - 30 = 170 and WW = 60, a 60-pixel
            ' circle centred on x1.
            Dim WW, x3, y3 As Integer
            Dim ii As Integer
            Dim X(), Y() As Double
            Dim XP(), YP() As Integer
            Dim THETArad As Double
            Dim myPath0 As New GraphicsPath
            ' This default factor is kept unless UnitSystem is 2 or higher, in which case the
            ' project's ConvDX replaces it. It converts beam depth D for the comparison with W and
            ' is passed to Draw_CIRCOLreinf.
            Dim CONVDX As Double = 8.333333333333333E-02
            If P3.GeneralInfo.UnitSystem >= 2 Then
                CONVDX = P3.GeneralInfo.ConvDX
            End If
            ' Cases mix enum members with literal values (1, 11, 5, 8, 10), and any WallType not
            ' listed draws nothing.
            Select Case MyW.WallType
                Case E_WallType.DiaphragmWall_Modular_with_CustomSection 'diaframma
                    ' The bounds test uses only the element's centre, so a pile is drawn whole or
                    ' skipped whole; it is never clipped.
                    Dim DraWcls As Boolean = True
                    If OptConsiderBounds Then
                        DraWcls = False
                        If CuttingPath.IsVisible(x1, y1) Then
                            If Not InnerCuttingPath.IsVisible(x1, y1) Then DraWcls = True
                        End If
                    End If
                    If DraWcls Then
                        ' A circular shaft is a plain orange disc with no section detail.
                        If MyW.WallTypeClassIndex = ConcreteSectionIndex.CircularShaft Then
                            x3 = x1 - MyW.W * 0.5 * SCLP
                            y3 = y1 - MyW.W * 0.5 * SCLP
                            WW = MyW.W * SCLP
                            g.FillEllipse(br, x3, y3, WW, WW)
                            g.DrawEllipse(pn1, x3, y3, WW, WW)
                        Else
                            If Not MyW.UseReinforcement Then
                                ' Values are rounded to two decimals before comparing, so the
                                ' concrete circle is drawn only when it is visibly wider than the
                                ' converted beam depth. Example: W = 0.6, D = 500 and a factor of
                                ' 0.001 give 0.6 > 0.5, so the circle is drawn; at W = 0.5 it is
                                ' not.
                                If Round(MyW.W, 2) > Round(MyW.Beam.D * CONVDX, 2) Then
                                    x3 = x1 - MyW.W * 0.5 * SCLP
                                    y3 = y1 - MyW.W * 0.5 * SCLP
                                    WW = MyW.W * SCLP
                                    g.FillEllipse(brCONC, x3, y3, WW, WW)
                                    g.DrawEllipse(pn1, x3, y3, WW, WW)
                                End If
                                ' Only the inner fill colour changes: khaki (or white) when the
                                ' pile is not concrete-filled, light grey when it is.
                                If Not MyW.FillWConcrete Then
                                    Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, FcolorInAlternated, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black)
                                Else
                                    Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, FColorAlternated, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black)
                                End If
                            End If
                            ' A reinforced pile always gets its concrete circle, regardless of the
                            ' W and D comparison above.
                            If MyW.UseReinforcement Then
                                x3 = x1 - MyW.W * 0.5 * SCLP
                                y3 = y1 - MyW.W * 0.5 * SCLP
                                WW = MyW.W * SCLP
                                g.FillEllipse(brCONC, x3, y3, WW, WW)
                                g.DrawEllipse(pn1, x3, y3, WW, WW)
                                ' Any exception from the section build or rebar drawing is
                                ' swallowed, so a failing section leaves only the circle on
                                ' screen.
                                Try
                                    If Not MyW.UsePlainConcrete Then
                                        ' Only the first entry of Diaphragm is used. It chooses
                                        ' between the standard circular reinforcement layout and
                                        ' the user's positioned rebars.
                                        If Not MyW.Diaphragm(0).UseUserRebars Then
                                            Draw_CIRCOLreinf(g, x1, y1, MyW.Diaphragm(0), CONVDX, SCLP, SCL)
                                        Else
                                            Dim myDSection As New ConcreteDetailedSection
                                            myDSection.SetFromConcreteSection(MyW.Diaphragm(0), 0.0, True, False, True, 0, True, 1, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)
                                            ' The rebar routine takes radians with a different
                                            ' zero and direction: beta = -THETA·π/180 + π/2 + π.
                                            ' Example: THETA = 0 gives 3π/2, and THETA = 90 gives
                                            ' π.
                                            Dim BetaCorrected As Double = (-((THETA * PI) / 180.0) + (PI / 2.0)) + PI
                                            myDSection.DrawPositionedRebarsRotated(g, myDSection.MyRB, False, x1, y1, SCLP, SCL, BetaCorrected, Color.Black, P3.GeneralInfo)
                                            ' Steel beams inside the section receive THETA in
                                            ' degrees, unlike the rebars just above.
                                            myDSection.DrawPositionedSteelBeamsRotated(g, MyW.Diaphragm(0), MyW.Diaphragm(0).SteelBMS, False, x1, y1, SCLP, SCL, THETA, P3.GeneralInfo)
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    End If
                ' Sheet piles are drawn with the caller's FcolorIn and the alternate Fcolor3, with
                ' no bounds test.
                Case 1, 11
                    Draw_SheetPileSection(g, MyW.Sheet, SCL, x1, y1, UpperSection, Fcolor3, FcolorIn, THETA)
                Case E_WallType.SecantWall_Modular_with_CustomSection 'diaframma
                    Dim dreal As Double = MyW.W
                    ' The lower section of a secant wall can use a different diameter for the
                    ' unreinforced piles; the upper section always uses W.
                    If Not UpperSection Then If MyW.Secant_EmptyPile_Different Then dreal = MyW.Secant_EmptyPile_Size
                    Dim DraWcls As Boolean = True
                    If OptConsiderBounds Then
                        DraWcls = False
                        If CuttingPath.IsVisible(x1, y1) Then
                            If Not InnerCuttingPath.IsVisible(x1, y1) Then DraWcls = True
                        End If
                    End If
                    If DraWcls Then
                        x3 = x1 - dreal * 0.5 * SCLP
                        y3 = y1 - dreal * 0.5 * SCLP
                        WW = dreal * SCLP
                        g.FillEllipse(brCONC, x3, y3, WW, WW)
                        g.DrawEllipse(pn1, x3, y3, WW, WW)
                        ' Only the upper section shows the beam or rebars; the lower section shows
                        ' just the concrete circle.
                        If UpperSection Then
                            If Not MyW.UseReinforcement Then
                                Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, FColorAlternated, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black)
                            Else
                                Try
                                    If Not MyW.UsePlainConcrete Then
                                        If Not MyW.Diaphragm(0).UseUserRebars Then
                                            Draw_CIRCOLreinf(g, x1, y1, MyW.Diaphragm(0), CONVDX, SCLP, SCL)
                                        Else
                                            Dim myDSection As New ConcreteDetailedSection
                                            myDSection.SetFromConcreteSection(MyW.Diaphragm(0), 0.0, True, False, True, 0, True, 1, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)
                                            Dim BetaCorrected As Double = (-((THETA * PI) / 180.0) + (PI / 2.0)) + PI
                                            myDSection.DrawPositionedRebarsRotated(g, myDSection.MyRB, False, x1, y1, SCLP, SCL, BetaCorrected, Color.Black, P3.GeneralInfo)
                                            myDSection.DrawPositionedSteelBeamsRotated(g, MyW.Diaphragm(0), MyW.Diaphragm(0).SteelBMS, False, x1, y1, SCLP, SCL, THETA, P3.GeneralInfo)
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    End If
                ' The circle geometry is computed before the bounds test here, but drawing still
                ' depends on DraWcls.
                Case E_WallType.ContiguousBoredPileWall_Modular_with_CustomSection 'diaframma
                    WW = MyW.W * SCLP
                    x3 = x1 - MyW.W * 0.5 * SCLP
                    y3 = y1 - MyW.W * 0.5 * SCLP
                    WW = MyW.W * SCLP
                    Dim DraWcls As Boolean = True
                    If OptConsiderBounds Then
                        DraWcls = False
                        If CuttingPath.IsVisible(x1, y1) Then
                            If Not InnerCuttingPath.IsVisible(x1, y1) Then DraWcls = True
                        End If
                    End If
                    If DraWcls Then
                        g.FillEllipse(brCONC, x3, y3, WW, WW)
                        g.DrawEllipse(pn1, x3, y3, WW, WW)
                        If Not MyW.UseReinforcement Then
                            Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, FColorAlternated, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black)
                        Else
                            Try
                                If Not MyW.UsePlainConcrete Then
                                    If Not MyW.Diaphragm(0).UseUserRebars Then
                                        Draw_CIRCOLreinf(g, x1, y1, MyW.Diaphragm(0), CONVDX, SCLP, SCL)
                                    Else
                                        Dim myDSection As New ConcreteDetailedSection
                                        myDSection.SetFromConcreteSection(MyW.Diaphragm(0), 0.0, True, False, True, 0, True, 1, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)
                                        Dim BetaCorrected As Double = (-((THETA * PI) / 180.0) + (PI / 2.0)) + PI
                                        myDSection.DrawPositionedRebarsRotated(g, myDSection.MyRB, False, x1, y1, SCLP, SCL, BetaCorrected, Color.Black, P3.GeneralInfo)
                                        myDSection.DrawPositionedSteelBeamsRotated(g, MyW.Diaphragm(0), MyW.Diaphragm(0).SteelBMS, False, x1, y1, SCLP, SCL, THETA, P3.GeneralInfo)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                ' Solid sections are drawn with -THETA, the opposite rotation sense to the pile
                ' branches. Class indices other than the three listed draw nothing.
                Case E_WallType.User_Solid_Section_Plain_or_Reinforced
                    Select Case MyW.WallTypeClassIndex
                        Case ConcreteSectionIndex.MassiceSlab_Horizontal 'diaframma
                            Draw_SlabSection(g, MyW.Diaphragm(0), -THETA, x1, y1, SCL, FColorAlternated, P3.GeneralInfo)
                        Case ConcreteSectionIndex.TSlab
                            Draw_TSlabSection(g, MyW.Diaphragm(0), -THETA, x1, y1, SCL, FColorAlternated, P3.GeneralInfo)
                        Case ConcreteSectionIndex.TSlabReversed
                            Draw_TSlabSectionReversed(g, MyW.Diaphragm(0), -THETA, x1, y1, SCL, FColorAlternated, P3.GeneralInfo)
                    End Select
                ' Builds a W-by-S rectangle in wall units and then shifts it by -S/2 so it spans Y
                ' from -S to 0, lying entirely on one side of the point. Example: W = 1, S = 0.4
                ' gives X from -0.5 to 0.5 and Y from -0.4 to 0.
                Case 5 'controparete
                    ReDim X(0 To 3), Y(0 To 3), XP(0 To 3), YP(0 To 3)
                    X(0) = -MyW.W * 0.5 : X(1) = MyW.W * 0.5 : X(2) = X(1) : X(3) = X(0)
                    Y(0) = -MyW.S * 0.5 : Y(1) = Y(0) : Y(2) = MyW.S * 0.5 : Y(3) = Y(2)
                    For ii = 0 To 3
                        Y(ii) += -MyW.S * 0.5
                    Next
                    ' Rotation is about the local origin, before scaling and translation, and it
                    ' is skipped for THETA = 0.
                    If THETA <> 0 Then
                        THETArad = (THETA * PI) / 180
                        Rotate_CoordinatesMult(X, Y, 0.0, 0.0, THETArad)
                    End If
                    ' Screen Y grows downward, so Y is subtracted; before rotation the rectangle
                    ' therefore appears below (x1, y1).
                    XP(0) = x1 + (X(0) * SCLP)
                    YP(0) = y1 - (Y(0) * SCLP)
                    ' Only three edges are added (0-1, 1-2, 2-3). FillPath fills an open figure as
                    ' if it were closed, so the fill is still a full rectangle.
                    For ii = 1 To 3
                        XP(ii) = x1 + (X(ii) * SCLP)
                        YP(ii) = y1 - (Y(ii) * SCLP)
                        myPath0.AddLine(XP(ii - 1), YP(ii - 1), XP(ii), YP(ii))
                    Next
                    ' The outline is clipped to the region between the two cutting paths, so a
                    ' partly visible counter-wall is drawn cut rather than skipped.
                    If OptConsiderBounds Then myPath0 = ReturnIntersectedGraphicsPath(myPath0, CuttingPath, InnerCuttingPath)
                    g.FillPath(brCONC, myPath0)
                    ' The beam has an empty fill, so only its outline sits over the concrete. With
                    ' bounds on, it is drawn only if its centre is inside the region.
                    If Not OptConsiderBounds Then
                        Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Color.Empty, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black)
                    Else
                        If CuttingPath.IsVisible(x1, y1) Then
                            If Not InnerCuttingPath.IsVisible(x1, y1) Then
                                Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Color.Empty, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black)
                            End If
                        End If
                    End If
                Case E_WallType.CustomSection
                    ' A custom section is drawn in light coral using SCLP, not SCL, and is not
                    ' bound-tested.
                    DrawTopViewDeepEX.Draw_CustomSection(g, MyW, THETA, x1, y1, SCLP, Color.LightCoral, P3.GeneralInfo)
                'appagavento
                Case 8
                    ' xx, yy and xx2, yy2 are the anchor points of the two sheet pieces that sit
                    ' beside the beam, rotated about (x1, y1).
                    Dim xx, yy, xx2, yy2, sheetGap As Double
                    If MyW.Beam.Type = SteelBeamTypes.HEA_HEB_IPE Then
                        If Not MyW.UseDoubleChannel Then
                            ' sheetGap is the free gap between the two sheet pieces in section units.
                            ' Example: S=0.8, b=15, bf=30, ConvDX=0.01 gives (0.8-0.6)/0.01 = 20.
                            ' It reads ConvDX directly, so the CONVDX fallback does not apply
                            ' here.
                            sheetGap = (MyW.S - (2 * MyW.Sheet.b + MyW.Beam.bf) * P3.GeneralInfo.ConvDX) / P3.GeneralInfo.ConvDX
                            sheetGap = Max(sheetGap, 0.0)
                            ' Moves the sheet anchor along the beam depth by D/2 - h/2 and
                            ' sideways by half the flange plus half the gap. The second piece is
                            ' one sheet width b further out.
                            xx = x1 - (MyW.Beam.D / 2.0 - MyW.Sheet.h / 2.0) * SCL
                            yy = y1 - ((MyW.Beam.bf * SCL) / 2.0 + (sheetGap * SCL) / 2.0)
                            yy2 = yy - MyW.Sheet.b * SCL
                            xx2 = xx
                            THETArad = -THETA * PI / 180
                            Rotate_Coordinates(xx, yy, x1, y1, THETArad)
                            Rotate_Coordinates(xx2, yy2, x1, y1, THETArad)
                        Else
                            ' With a double channel, each side counts two sheet widths and the
                            ' offset uses the full flange width rather than half. Example: S =
                            ' 0.8, b = 15, bf = 30, ConvDX = 0.01 gives (0.8 - 0.9)/0.01 = -10,
                            ' which Max turns into 0.
                            sheetGap = (MyW.S - (2 * MyW.Sheet.b * 2 + MyW.Beam.bf) * P3.GeneralInfo.ConvDX) / P3.GeneralInfo.ConvDX
                            sheetGap = Max(sheetGap, 0.0)
                            xx = x1 - (MyW.Beam.D / 2.0 - MyW.Sheet.h / 2.0) * SCL
                            yy = y1 - (MyW.Beam.bf * SCL + (sheetGap * SCL) / 2.0)
                            yy2 = yy - MyW.Sheet.b * SCL
                            xx2 = xx
                            THETArad = -THETA * PI / 180
                            Rotate_Coordinates(xx, yy, x1, y1, THETArad)
                            Rotate_Coordinates(xx2, yy2, x1, y1, THETArad)
                        End If
                        ' The two pieces get opposite UpperSection flags, so they are drawn as
                        ' facing halves.
                        Draw_SheetPileSection(g, MyW.Sheet, SCL, xx, yy, True, FColorAlternated, Color.Empty, THETA)
                        Draw_SheetPileSection(g, MyW.Sheet, SCL, xx2, yy2, False, FColorAlternated, Color.Empty, THETA)
                    ElseIf MyW.Beam.Type = SteelBeamTypes.IPN Then
                        ' IPN beams measure the gap and offset with depth D in place of flange
                        ' width bf, and the two UpperSection flags are swapped.
                        sheetGap = (MyW.S - (2 * MyW.Sheet.b + MyW.Beam.D) * P3.GeneralInfo.ConvDX) / P3.GeneralInfo.ConvDX
                        sheetGap = Max(sheetGap, 0.0)
                        xx = x1 - (MyW.Beam.D / 2.0 - MyW.Sheet.h / 2.0) * SCL
                        yy = y1 - ((MyW.Beam.D * SCL) / 2.0 + (sheetGap * SCL) / 2.0)
                        yy2 = yy - MyW.Sheet.b * SCL
                        xx2 = xx
                        THETArad = -THETA * PI / 180
                        Rotate_Coordinates(xx, yy, x1, y1, THETArad)
                        Rotate_Coordinates(xx2, yy2, x1, y1, THETArad)
                        Draw_SheetPileSection(g, MyW.Sheet, SCL, xx, yy, False, FColorAlternated, Color.Empty, THETA)
                        Draw_SheetPileSection(g, MyW.Sheet, SCL, xx2, yy2, True, FColorAlternated, Color.Empty, THETA)
                    End If
                    If MyW.Beam.Type = SteelBeamTypes.HEA_HEB_IPE Then
                        If Not MyW.UseDoubleChannel Then
                            Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Color.Empty, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black)
                        Else
                            ' For a double channel, two beam sections are placed bf/2 either side
                            ' of the centre and rotated with THETArad. THETArad was set by the
                            ' HEA/HEB/IPE sheet branch above, which always runs first for this
                            ' beam type.
                            Dim x1b As Double = x1, x2b As Double = x1, y1b As Double = y1 - (MyW.Beam.bf / 2.0 * SCL), y2b As Double = y1 + (MyW.Beam.bf / 2.0 * SCL)
                            Rotate_Coordinates(x1b, y1b, x1, y1, THETArad)
                            Rotate_Coordinates(x2b, y2b, x1, y1, THETArad)
                            Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1b, y1b, Color.Black, Color.Empty, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black)
                            Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x2b, y2b, Color.Black, Color.Empty, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black)
                        End If
                    ElseIf MyW.Beam.Type = SteelBeamTypes.IPN Then
                        ' Unlike the other beam cases, IPN is filled white rather than left empty.
                        Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Color.White, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black)
                    End If
                'case 9 per la boxsheet => PBS.draw
                Case E_WallType.boxSheet
                    ' A box sheet does all of its own drawing, with the same colours as sheet
                    ' piles.
                    MyW.MyBoxSheet.Draw(g, x1, y1, Fcolor3, FcolorIn, THETA, SCL)
                ' This is the same rectangle as case 5, but it is filled orange and outlined. It
                ' has no bounds clipping and no beam drawn.
                Case 10 'controparete
                    ReDim X(0 To 3), Y(0 To 3), XP(0 To 3), YP(0 To 3)
                    X(0) = -MyW.W * 0.5 : X(1) = MyW.W * 0.5 : X(2) = X(1) : X(3) = X(0)
                    Y(0) = -MyW.S * 0.5 : Y(1) = Y(0) : Y(2) = MyW.S * 0.5 : Y(3) = Y(2)
                    For ii = 0 To 3
                        Y(ii) += -MyW.S * 0.5
                    Next
                    If THETA <> 0 Then
                        THETArad = (THETA * PI) / 180
                        Rotate_CoordinatesMult(X, Y, 0.0, 0.0, THETArad)
                    End If
                    XP(0) = x1 + (X(0) * SCLP)
                    YP(0) = y1 - (Y(0) * SCLP)
                    For ii = 1 To 3
                        XP(ii) = x1 + (X(ii) * SCLP)
                        YP(ii) = y1 - (Y(ii) * SCLP)
                        myPath0.AddLine(XP(ii - 1), YP(ii - 1), XP(ii), YP(ii))
                    Next
                    ' This path is closed explicitly, so DrawPath also strokes the fourth edge.
                    myPath0.CloseFigure()
                    g.FillPath(br, myPath0)
                    g.DrawPath(pn1, myPath0)
            End Select
            ' The GDI+ objects are disposed here. No exceptions from the drawing calls are caught
            ' at this level, so an exception from one of the helper calls skips these disposals.
            brCONC.Dispose()
            br.Dispose()
            pn1.Dispose()
            myPath0.Dispose()
        End Sub
    End Class
End Module
