' Draws two kinds of lateral-pressure diagram for a retaining wall onto a GDI+ Graphics surface:
' soil stresses (black) and surcharge pressures (red). For each layer in R.RL, the points (xp, yp)
' are mapped to pixels, and each value is laid off horizontally from the wall face in the
' direction set by xDir. The offset points are joined into a profile line, with arrows back to the
' wall at the first point, at every tenth counted point and at the last point. MyN selects which
' result column of the sxi, sxj or qx arrays is drawn. Both routines use the same mapping,
' counters and disposal pattern, but the stress routine also draws a horizontal step at each
' point.
Imports Geotools2D

Partial Module MOD_RT_WALL


    ''' <summary>
    ''' Draws the stress profile for result MyN from each layer's sxi and sxj columns, using a
    ''' stepped line because each point carries two values. Nothing is drawn unless MyG.ReverseY is
    ''' set. Any exception inside the layer loop is caught and ignored, so drawing stops at the
    ''' failing layer and what was already drawn stays on g.
    ''' </summary>
    Sub Draw_LateralStresses_RT_Wall(ByRef g As Graphics, ByVal MyN As Integer, _
                                     ByRef MyWW As WallResults, _
                                      ByRef R As RT_Wall, _
                                     MyG As GraphSetting, SCLDraw As Double, _
                                     Xo As Double, Yo As Double, ByRef Winst As WallInstance)



        ' The pen, font and brushes are created here and disposed together at the end, after the
        ' Try block.
        Dim MyPen As New Pen(Color.Black)
        MyPen.Width = 1.0
        Dim i, j As Integer, ii, jj As Integer, i1, j1 As Integer
        Dim k As Integer

        Dim MyFont As New Font("Arial", 8, FontStyle.Regular)


        Dim solidBrushGray1 As New SolidBrush(Color.Black)
        Dim solidBrushBlack As New SolidBrush(Color.Black)
        Dim arrowhead As String


        Dim sValue As String

        Dim Xsgr, Ysgr As Double
        ' Pixels per model unit along each axis; every coordinate below is Xo or Yo plus a scaled
        ' offset from MyG.Xmin or MyG.Ymax.
        Xsgr = MyG.ScaleX
        Ysgr = MyG.ScaleY

        Dim count As Integer
        ' An intermediate arrow is drawn each time count reaches this value, so long profiles get
        ' one arrow per ten points with nonzero xDir.
        Dim nrow As Integer = 10

        ' The whole diagram, including the per-layer loop, sits inside this test.
        If MyG.ReverseY = True Then
            ' Y is flipped so larger model y is drawn higher; e.g. Yo 50, Ymax 10, Top 4, ScaleY
            ' 20 gives 50 + 6*20 = 170 px.
            jj = CInt(Yo + (MyG.Ymax - Winst.Top) * Ysgr)
            ii = CInt(Xo + (MyWW.x - MyG.Xmin) * Xsgr)
            j1 = CInt(Yo + (MyG.Ymax - Winst.L) * Ysgr)


            ' The Try wraps all layers, so an out-of-range index in one layer's arrays also skips
            ' every later layer.
            Try
                'draw first line
                i = ii
                j = jj

                ' Layers with no xDir array have no drawable points and are skipped.
                For nL = 0 To R.RL.GetUpperBound(0)
                    If R.RL(nL).xDir Is Nothing Then
                        Continue For
                    End If

                    ' The sign of xDir(0) picks the order in which the two values of each point
                    ' are visited. A layer whose xDir(0) is zero matches neither branch and draws
                    ' nothing.
                    If R.RL(nL).xDir(0) > 0 Then
                        'draw first line
                        k = 0
                        j = CInt(Yo + (MyG.Ymax - R.RL(nL).yp(k)) * Ysgr)
                        ' Wall face x minus |value| * SCLDraw * xDir, so arrows point toward the
                        ' wall along xDir; e.g. wall at 250 px, value -40, SCLDraw 0.5, xDir 1
                        ' gives 250 - 20 = 230, and xDir -1 gives 270. The first point uses
                        ' sxi, the value of its label.
                        i = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr - Math.Abs(R.RL(nL).sxi(k, MyN)) * SCLDraw * R.RL(nL).xDir(k))
                        ' count restarts for each layer, so the every-tenth-point arrows are
                        ' spaced within a layer and not across layers.
                        count = 0

                        ' The first arrow points from the offset point back to the wall face at
                        ' the same depth (ii, jj) and carries the value rounded to three decimals.
                        If R.RL(nL).xDir(k) <> 0 Then
                            ii = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr)

                            jj = j

                            ' If the offset rounds to zero pixels, start and end coincide and the
                            ' arrow is skipped.
                            If Not ii = i Then
                                MODgraphs.Draw_Arrow_FromTo(g, i, j, ii, jj, Math.Round(R.RL(nL).sxi(k, MyN), 3), False, Color.Black, MyFont, solidBrushBlack)
                            End If


                            ' When the global Show_MinMax flag is set, nonzero rounded values are
                            ' also written as text at the arrow's start.
                            If MOD_DrawDeepEX2D.Show_MinMax Then

                                If Not Math.Round(R.RL(nL).sxi(k, MyN), 3) = 0 Then
                                    arrowhead = Math.Round(R.RL(nL).sxi(k, MyN), 3)
                                    g.DrawString(arrowhead, MyFont, solidBrushGray1, i, j)
                                End If
                            End If

                        End If

                        ' Points whose xDir is zero are skipped without updating i and j, so the
                        ' next drawn segment runs straight from the last drawn point across them.
                        For k = 1 To R.RL(nL).np

                            If R.RL(nL).xDir(k) <> 0 Then
                                count += 1

                                j1 = CInt(Yo + (MyG.Ymax - R.RL(nL).yp(k)) * Ysgr)
                                ' The sloped segment ends at this point's sxj value, so along
                                ' depth the line runs from the previous point's sxi to this
                                ' point's sxj.
                                i1 = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr - Math.Abs(R.RL(nL).sxj(k, MyN)) * SCLDraw * R.RL(nL).xDir(k))
                                g.DrawLine(MyPen, i, j, i1, j1)

                                Dim i2 As Integer
                                Dim j2 As Integer
                                i2 = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr - Math.Abs(R.RL(nL).sxi(k, MyN)) * SCLDraw * R.RL(nL).xDir(k))
                                ' A horizontal step at depth j1 joins the sxj and sxi values of
                                ' the same point; the next sloped segment starts from i2.
                                g.DrawLine(MyPen, i1, j1, i2, j1)


                                ' The next segment starts from the end of the horizontal step,
                                ' keeping the profile continuous.
                                i = i2
                                j = j1


                                ' With np = 25 and every xDir nonzero, arrows fall at k = 10 and k
                                ' = 20 in this loop, plus the first arrow at k = 0 and the last
                                ' one at k = 25.
                                If count = nrow Then
                                    'draw points
                                    ii = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr)
                                    jj = j

                                    ' The arrow starts at i1, the sxj end of the step, not at i2.
                                    MODgraphs.Draw_Arrow_FromTo(g, i1, j, ii, jj, Math.Round(R.RL(nL).sxj(k, MyN), 3), False, Color.Black, MyFont, solidBrushBlack)


                                    count = 0

                                End If
                            End If


                        Next

                        ' After the loop, k is set back to np explicitly so the closing arrow
                        ' always uses the layer's last point.
                        k = R.RL(nL).np

                        If R.RL(nL).xDir(k) <> 0 Then
                            ii = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr)

                            jj = j


                            ' Both the closing arrow and its label start at i1, the sxj offset of
                            ' the last point drawn in the loop, at the current depth j.
                            MODgraphs.Draw_Arrow_FromTo(g, i1, j, ii, jj, Math.Round(R.RL(nL).sxj(k, MyN), 3), False, Color.Black, MyFont, solidBrushBlack)


                            If MOD_DrawDeepEX2D.Show_MinMax Then

                                If Not Math.Round(R.RL(nL).sxj(k, MyN), 3) = 0 Then
                                    arrowhead = Math.Round(R.RL(nL).sxj(k, MyN), 3)
                                    g.DrawString(arrowhead, MyFont, solidBrushGray1, i1, j)
                                End If
                            End If

                        End If


                    ElseIf R.RL(nL).xDir(0) < 0 Then
                        'draw first line
                        k = 0
                        ' This branch mirrors the one above with sxi and sxj swapped. The first
                        ' point and the end of each step use sxj, while each sloped segment ends
                        ' at sxi.
                        j = CInt(Yo + (MyG.Ymax - R.RL(nL).yp(k)) * Ysgr)
                        ' For negative xDir the subtraction moves the point to the right of the
                        ' wall face; e.g. face at 250 px, |sxj| 40, SCLDraw 0.5 gives 250 + 20 =
                        ' 270.
                        i = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr - Math.Abs(R.RL(nL).sxj(k, MyN)) * SCLDraw * R.RL(nL).xDir(k))
                        count = 0

                        If R.RL(nL).xDir(k) <> 0 Then
                            ii = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr)

                            jj = j


                            ' Unlike the positive branch, this first arrow is drawn even when its
                            ' length is zero.
                            MODgraphs.Draw_Arrow_FromTo(g, i, j, ii, jj, Math.Round(R.RL(nL).sxj(k, MyN), 3), False, Color.Black, MyFont, solidBrushBlack)


                            If MOD_DrawDeepEX2D.Show_MinMax Then

                                If Not Math.Round(R.RL(nL).sxj(k, MyN), 3) = 0 Then
                                    arrowhead = Math.Round(R.RL(nL).sxj(k, MyN), 3)
                                    g.DrawString(arrowhead, MyFont, solidBrushGray1, i, j)
                                End If
                            End If

                        End If

                        For k = 1 To R.RL(nL).np

                            If R.RL(nL).xDir(k) <> 0 Then
                                count += 1

                                j1 = CInt(Yo + (MyG.Ymax - R.RL(nL).yp(k)) * Ysgr)
                                ' The sloped segment ends at this point's sxi value; the step
                                ' drawn next moves to its sxj value.
                                i1 = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr - Math.Abs(R.RL(nL).sxi(k, MyN)) * SCLDraw * R.RL(nL).xDir(k))
                                g.DrawLine(MyPen, i, j, i1, j1)

                                'draw next line
                                Dim i2 As Integer
                                Dim j2 As Integer
                                i2 = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr - Math.Abs(R.RL(nL).sxj(k, MyN)) * SCLDraw * R.RL(nL).xDir(k))
                                g.DrawLine(MyPen, i1, j1, i2, j1)

                                i = i2
                                j = j1

                                If count = nrow Then
                                    'draw points
                                    ii = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr)

                                    jj = j

                                    ' The intermediate arrow here is labelled with sxi, matching
                                    ' i1.
                                    MODgraphs.Draw_Arrow_FromTo(g, i1, j, ii, jj, Math.Round(R.RL(nL).sxi(k, MyN), 3), False, Color.Black, MyFont, solidBrushBlack)


                                    count = 0

                                End If
                            End If

                        Next


                        ' The closing arrow uses the last point's sxi and starts at i1, the sxi
                        ' end of the final step.
                        k = R.RL(nL).np

                        If R.RL(nL).xDir(k) <> 0 Then
                            ii = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr)

                            jj = j


                            MODgraphs.Draw_Arrow_FromTo(g, i1, j, ii, jj, Math.Round(R.RL(nL).sxi(k, MyN), 3), False, Color.Black, MyFont, solidBrushBlack)


                            If MOD_DrawDeepEX2D.Show_MinMax Then

                                If Not Math.Round(R.RL(nL).sxi(k, MyN), 3) = 0 Then
                                    arrowhead = Math.Round(R.RL(nL).sxi(k, MyN), 3)
                                    g.DrawString(arrowhead, MyFont, solidBrushGray1, i1, j)
                                End If
                            End If

                        End If


                    End If


                Next
            Catch ex As Exception

            End Try

        End If

        ' Disposal runs after the Try, so the caught exceptions above do not stop the GDI+ objects
        ' from being released.
        MyPen.Dispose()
        MyFont.Dispose()
        solidBrushGray1.Dispose()
        solidBrushBlack.Dispose()

    End Sub

    ''' <summary>
    ''' Draws the surcharge pressure profile for result MyN from each layer's qx column as one red
    ''' polyline with arrows. It uses the same mapping, layer loop and arrow spacing as the stress
    ''' routine, but there is no ReverseY test and no horizontal steps, because each point has a
    ''' single value.
    ''' </summary>
    Sub Draw_LateralSurcharge_RT_Wall(ByRef g As Graphics, ByVal MyN As Integer, _
                                    ByRef MyWW As WallResults, _
                                     ByRef R As RT_Wall, _
                                    MyG As GraphSetting, SCLDraw As Double, _
                                    Xo As Double, Yo As Double)

        ' Red sets the surcharge profile apart from the black stress profile; labels still use the
        ' black brushes.
        Dim MyPen As New Pen(Color.Red)
        MyPen.Width = 1.0
        Dim i, j As Integer, ii, jj As Integer, i1, j1 As Integer
        Dim k As Integer

        Dim MyFont As New Font("Arial", 8, FontStyle.Regular)


        Dim solidBrushGray1 As New SolidBrush(Color.Black)
        Dim solidBrushBlack As New SolidBrush(Color.Black)
        Dim arrowhead As String


        Dim sValue As String

        Dim Xsgr, Ysgr As Double
        Xsgr = MyG.ScaleX
        Ysgr = MyG.ScaleY

        Dim count As Integer
        ' Same spacing rule as for stresses: one intermediate arrow per ten points with nonzero
        ' xDir in a layer.
        Dim nrow As Integer = 10

        jj = CInt(Yo + (MyG.Ymax - MyWW.Top) * Ysgr)
        ii = CInt(Xo + (MyWW.x - MyG.Xmin) * Xsgr)
        j1 = CInt(Yo + (MyG.Ymax - MyWW.L) * Ysgr)

        ' Any exception ends drawing for the current and all remaining layers without notice.
        Try
            'draw first line
            i = ii
            j = jj

            For nL = 0 To R.RL.GetUpperBound(0)
                If R.RL(nL).xDir Is Nothing Then
                    Continue For
                End If

                ' Both sign branches use the same qx formulas. The side of the wall comes only
                ' from the xDir(k) factor in each offset, so a layer with xDir(0) equal to zero is
                ' still skipped.
                If R.RL(nL).xDir(0) > 0 Then
                    'draw first line
                    k = 0
                    j = CInt(Yo + (MyG.Ymax - R.RL(nL).yp(k)) * Ysgr)
                    ' Offset is |qx| * SCLDraw * xDir pixels from the face; e.g. qx 12, SCLDraw 2,
                    ' xDir 1 places the point 24 px left of the wall.
                    i = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr - Math.Abs(R.RL(nL).qx(k, MyN)) * SCLDraw * R.RL(nL).xDir(k))
                    count = 0


                    If R.RL(nL).xDir(k) <> 0 Then
                        ii = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr)

                        jj = j

                        ' No zero-length check here, so a zero qx still calls the arrow routine
                        ' with coincident endpoints.
                        MODgraphs.Draw_Arrow_FromTo(g, i, j, ii, jj, Math.Round(R.RL(nL).qx(k, MyN), 3), False, Color.Red, MyFont, solidBrushBlack)


                        If MOD_DrawDeepEX2D.Show_MinMax Then

                            ' The label test uses the unrounded qx, while the text shows the value
                            ' rounded to three decimals.
                            If Not R.RL(nL).qx(k, MyN) = 0 Then
                                sValue = Math.Round(R.RL(nL).qx(k, MyN), 3)
                                g.DrawString(sValue, MyFont, solidBrushGray1, i, j)
                            End If
                        End If
                    End If


                    ' Each point with nonzero xDir extends the polyline directly from the previous
                    ' drawn point; points with zero xDir are passed over without moving i and j.
                    For k = 1 To R.RL(nL).np

                        If R.RL(nL).xDir(k) <> 0 Then



                            count += 1
                            j1 = CInt(Yo + (MyG.Ymax - R.RL(nL).yp(k)) * Ysgr)
                            i1 = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr - Math.Abs(R.RL(nL).qx(k, MyN)) * SCLDraw * R.RL(nL).xDir(k))
                            g.DrawLine(MyPen, i, j, i1, j1)

                            ' Since there is no step, the end of this segment is also the start of
                            ' the next one.
                            i = i1
                            j = j1

                            If count = nrow Then
                                'draw points
                                ii = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr)

                                jj = j

                                ' Intermediate arrows start at the profile point just reached, (i,
                                ' j), and end at the wall face at the same depth.
                                MODgraphs.Draw_Arrow_FromTo(g, i, j, ii, jj, Math.Round(R.RL(nL).qx(k, MyN), 3), False, Color.Red, MyFont, solidBrushBlack)


                                count = 0

                            End If


                        End If


                    Next

                    ' The closing arrow uses the last point's value and position; i and j still
                    ' hold the last drawn point, which is this one only if its xDir is nonzero.
                    k = R.RL(nL).np

                    If R.RL(nL).xDir(k) <> 0 Then
                        ii = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr)

                        jj = j


                        MODgraphs.Draw_Arrow_FromTo(g, i, j, ii, jj, Math.Round(R.RL(nL).qx(k, MyN), 3), False, Color.Red, MyFont, solidBrushBlack)


                        If MOD_DrawDeepEX2D.Show_MinMax Then

                            If Not R.RL(nL).qx(k, MyN) = 0 Then
                                sValue = Math.Round(R.RL(nL).qx(k, MyN), 3)
                                g.DrawString(sValue, MyFont, solidBrushGray1, i, j)
                            End If
                        End If

                    End If


                ElseIf R.RL(nL).xDir(0) < 0 Then
                    'draw first line
                    k = 0
                    j = CInt(Yo + (MyG.Ymax - R.RL(nL).yp(k)) * Ysgr)
                    ' Same offset formula as the positive branch; with xDir -1, the value 12 and
                    ' SCLDraw 2 place the point 24 px right of the wall.
                    i = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr - Math.Abs(R.RL(nL).qx(k, MyN)) * SCLDraw * R.RL(nL).xDir(k))
                    count = 0
                    If R.RL(nL).xDir(k) <> 0 Then
                        ii = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr)

                        jj = j


                        MODgraphs.Draw_Arrow_FromTo(g, i, j, ii, jj, Math.Round(R.RL(nL).qx(k, MyN), 3), False, Color.Red, MyFont, solidBrushBlack)


                        If MOD_DrawDeepEX2D.Show_MinMax Then

                            If Not R.RL(nL).qx(k, MyN) = 0 Then
                                sValue = Math.Round(R.RL(nL).qx(k, MyN), 3)
                                g.DrawString(sValue, MyFont, solidBrushGray1, i, j)
                            End If
                        End If

                    End If

                    For k = 1 To R.RL(nL).np

                        If R.RL(nL).xDir(k) <> 0 Then
                            count += 1

                            j1 = CInt(Yo + (MyG.Ymax - R.RL(nL).yp(k)) * Ysgr)
                            ' Each segment ends at this point's single qx offset; there is no
                            ' second value to step to.
                            i1 = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr - Math.Abs(R.RL(nL).qx(k, MyN)) * SCLDraw * R.RL(nL).xDir(k))
                            g.DrawLine(MyPen, i, j, i1, j1)

                            i = i1
                            j = j1

                            If count = nrow Then
                                'draw points
                                ii = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr)

                                jj = j

                                MODgraphs.Draw_Arrow_FromTo(g, i, j, ii, jj, Math.Round(R.RL(nL).qx(k, MyN), 3), False, Color.Red, MyFont, solidBrushBlack)


                                count = 0

                            End If


                        End If

                    Next

                    ' As in the positive branch, k is reset to np so the final arrow refers to the
                    ' layer's last point.
                    k = R.RL(nL).np

                    If R.RL(nL).xDir(k) <> 0 Then
                        ii = CInt(Xo + (R.RL(nL).xp(k) - MyG.Xmin) * Xsgr)

                        jj = j

                        MODgraphs.Draw_Arrow_FromTo(g, i, j, ii, jj, Math.Round(R.RL(nL).qx(k, MyN), 3), False, Color.Red, MyFont, solidBrushBlack)

                        If MOD_DrawDeepEX2D.Show_MinMax Then

                            If Not R.RL(nL).qx(k, MyN) = 0 Then
                                sValue = Math.Round(R.RL(nL).qx(k, MyN), 3)
                                g.DrawString(sValue, MyFont, solidBrushGray1, i, j)
                            End If
                        End If
                    End If

                End If


            Next
        Catch ex As Exception

        End Try

        ' Released after the Try, as in the stress routine, even when a layer threw.
        MyPen.Dispose()
        MyFont.Dispose()
        solidBrushGray1.Dispose()
        solidBrushBlack.Dispose()

    End Sub


End Module
