' Draws result diagrams for an RT wall onto a GDI+ Graphics surface, and supplies a scale factor
' and an angle helper. Set_RT_Wall_ResultScale scans the stress arrays of the wall's layers for a
' peak value. It turns the free space around the wall into a pixels-per-unit factor of the kind
' the drawing routines take as SCLDraw. Each drawing routine offsets a point's screen position by
' |value| × SCLDraw along its direction array, joins the offset points into an outline, and drops
' labelled arrows back to the base line. Both routines draw only when ReverseY is set and swallow
' exceptions, so bad arrays leave a partial drawing.
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_GridClass
Imports VALRANO.MOD_MainClass
Imports VALRANO.MOD_SheetPileClass
Imports VALRANO.MOD_StructSectionClass
Imports System.Windows.Forms

Partial Module MOD_RT_WALL


    ''' <summary>
    ''' Draws the vertical qy load diagram for every RL layer at stage index MyN. Each point is
    ''' shifted vertically by |qy| × SCLDraw pixels times yDir, so the side comes from yDir, not
    ''' from the sign of qy. Example: Yo=50, Ymax=10, yp=4 and ScaleY=20 put the base point at 170;
    ''' qy=-2.5, SCLDraw=8 and yDir=1 add 20, so the outline point sits at 190.
    ''' </summary>
    Public Sub Draw_VerticalQy_RT_Wall(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByRef MyWW As WallResults, ByRef R As RT_Wall,
                                       ByVal MyG As GraphSetting, ByVal SCLDraw As Double, _
                                    ByVal Xo As Double, ByVal Yo As Double, ByRef Winst As WallInstance)

        Dim pn As New System.Drawing.Pen(Color.Red)
        pn.Width = 1.0F

        Dim N1 As Integer
        Dim N2 As Integer

        ' Screen coordinates are Integers, so each Double expression assigned to them is rounded
        ' to a whole pixel before drawing.
        Dim x0, x1, x2, y0, y1, y2, Uplift As Integer

        Dim Fwall As New Font("Arial", 8, FontStyle.Regular)

        Dim MyBrush As New SolidBrush(System.Drawing.Color.Red)
        Dim LabelBrush As New SolidBrush(System.Drawing.Color.Red)

        Dim ScaleX As Double
        Dim ScaleY As Double
        Dim OptMaxLoading As Boolean

        ScaleX = MyG.ScaleX
        ScaleY = MyG.ScaleY
        Dim i As Integer
        Dim j As Integer
        ' An arrow is drawn at every tenth drawn point along a layer, in addition to the arrows at
        ' its first and last points.
        Dim ArrowEach As Integer = 10

        ' With ReverseY False nothing is drawn, but the pen, font and brushes are still disposed
        ' below.
        If MyG.ReverseY = True Then
            Uplift = Yo + (MyG.Ymax - Winst.Top) * ScaleY
            y0 = Uplift
            x0 = Xo + (MyWW.x - MyG.Xmin) * ScaleX
            y1 = Yo + (MyG.Ymax - Winst.L) * ScaleY

            ' Any exception, such as an index past the bounds of qy or yDir, ends the drawing
            ' silently and keeps the layers already drawn.
            Try
                x1 = x0
                y1 = y0
                For j = 0 To R.RL.GetUpperBound(0)

                    i = 0
                    ' The outline for layer j starts at point 0, shifted off the base line by the
                    ' scaled load.
                    y1 = Yo + (MyG.Ymax - R.RL(j).yp(i)) * ScaleY + Math.Abs(R.RL(j).qy(i, MyN)) * SCLDraw * R.RL(j).yDir(i)

                    x1 = Xo + (R.RL(j).xp(i) - MyG.Xmin) * ScaleX

                    N1 = 0


                    ' Draws an arrow from the shifted point straight back to point 0 on the base
                    ' line, labelled with qy rounded to three decimals.
                    If R.RL(j).yDir(i) <> 0 Then
                        x0 = x1
                        y0 = Yo + (MyG.Ymax - R.RL(j).yp(i)) * ScaleY
                        Draw_Arrow_FromTo(g, x1, y1, x0, y0, Math.Round(R.RL(j).qy(i, MyN), 3), False, Color.Red, Fwall, LabelBrush)

                    End If

                    ' Points run from 1 to np inclusive, so xp, yp, yDir and qy must each hold at
                    ' least np+1 entries.
                    For i = 1 To R.RL(j).np
                        If R.RL(j).yDir(i) <> 0 Then

                            ' N1 counts only the points that are drawn, so the arrow spacing
                            ' passes over points whose yDir is 0.
                            N1 = N1 + 1

                            y2 = Yo + (MyG.Ymax - R.RL(j).yp(i)) * ScaleY + Math.Abs(R.RL(j).qy(i, MyN)) * SCLDraw * R.RL(j).yDir(i)

                            x2 = Xo + (R.RL(j).xp(i) - MyG.Xmin) * ScaleX

                            ' Each segment starts from the last drawn point, so a run of
                            ' zero-direction points is bridged by one straight line.
                            g.DrawLine(pn, x1, y1, x2, y2)

                            x1 = x2
                            y1 = y2

                            If N1 = ArrowEach Then
                                x0 = x2
                                y0 = Yo + (MyG.Ymax - R.RL(j).yp(i)) * ScaleY                      ' CALCULATE COORDINATES ABOUT ZERO
                                Draw_Arrow_FromTo(g, x1, y1, x0, y0, Math.Round(R.RL(j).qy(i, MyN), 3), False, Color.Red, Fwall, LabelBrush)

                                N1 = 0

                            End If

                        End If
                    Next i
                    ' The closing arrow at the last point is drawn here whatever the counter
                    ' holds.
                    i = R.RL(j).np
                    If R.RL(j).yDir(i) <> 0 Then
                        x0 = x2
                        y0 = Yo + (MyG.Ymax - R.RL(j).yp(i)) * ScaleY                      ' CALCULATE COORDINATES ABOUT ZERO
                        Draw_Arrow_FromTo(g, x1, y1, x0, y0, Math.Round(R.RL(j).qy(i, MyN), 3), False, Color.Red, Fwall, LabelBrush)

                    End If
                Next

            Catch ex As Exception

            End Try
        End If

        ' The exception is caught inside the Try, so these GDI+ objects are disposed even when
        ' drawing failed.
        pn.Dispose()
        Fwall.Dispose()
        MyBrush.Dispose()
        LabelBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Returns a pixels-per-unit factor that fits the largest result into half the free space
    ''' beside, above or below the wall, and writes the larger of the two peaks back into ValMax.
    ''' Only the first and last point of each layer are inspected. Any exception returns 1.0 and
    ''' leaves ValMax unchanged.
    ''' </summary>
    Public Function Set_RT_Wall_ResultScale(ByRef MyN As Integer, ByRef R As RT_Wall, _
                                      ByRef ST As Stage, ByRef MyGS As GraphSetting, _
                                      ByRef MyI As ProjectInformation, ByRef ValMax As Double, OptConsiderU As Boolean, _
                                            OptConsiderSV As Boolean, OptConsiderWave As Boolean) As Double

        Dim i As Integer
        Dim N1 As Integer
        Dim j As Integer

        Dim VMax As Double
        Dim qMax As Double

        Dim ScaleXini As Double
        Dim ScaleYini As Double
        Dim ScaleY As Double
        Dim ScaleX As Double

        Dim MyDy As Double
        Dim MyDX As Double
        Dim xi As Double
        Dim xf As Double
        Dim yi As Double
        Dim yf As Double

        ' Only half of the free margin is used, so a diagram at full value reaches halfway to the
        ' nearest boundary.
        Dim RatioMax As Double = 1 / 2

        Try


            N1 = R.RL.GetUpperBound(0)

            ' The wall rectangle in model units spans xi..xf horizontally, from x(0) and width B,
            ' and yi..yf vertically, from y(0) and height H.
            xi = R.x(0)
            xf = R.x(0) + R.B
            yi = R.y(0)
            yf = yi + R.H

            ScaleY = MyGS.ScaleY
            ScaleX = MyGS.ScaleX

            'Find qMax .....  ******************************      

            For i = 0 To N1
                ' Layers that lack xp, IsAtBot or IsKey are skipped here and in every scan below.
                If R.RL(i).xp Is Nothing Then Continue For

                If R.RL(i).IsAtBot Is Nothing Then Continue For
                If R.RL(i).IsKey Is Nothing Then Continue For

                j = R.RL(i).xp.GetUpperBound(0)

                ' sxi, sxj, sy and up are compared by signed value, so a layer whose values are
                ' all negative leaves the peak at its starting 0. Only uWave is compared by
                ' magnitude.
                qMax = Math.Max(R.RL(i).sxi(0, MyN), qMax)
                qMax = Math.Max(qMax, R.RL(i).sxi(j, MyN))
                qMax = Math.Max(R.RL(i).sxj(0, MyN), qMax)
                qMax = Math.Max(qMax, R.RL(i).sxj(j, MyN))

            Next

            ' When OptConsiderSV is False, VMax stays 0 and becomes 1 below. The vertical factor
            ' is then the raw vertical margin in pixels.
            If OptConsiderSV = True Then
                For i = 0 To N1
                    If R.RL(i).xp Is Nothing Then Continue For
                    If R.RL(i).IsAtBot Is Nothing Then Continue For
                    If R.RL(i).IsKey Is Nothing Then Continue For

                    j = R.RL(i).xp.GetUpperBound(0)

                    VMax = Math.Max(R.RL(i).sy(0, MyN), VMax)
                    VMax = Math.Max(VMax, R.RL(i).sy(j, MyN))

                Next

            End If
            If OptConsiderU = True Then
                For i = 0 To N1
                    If R.RL(i).xp Is Nothing Then Continue For
                    If R.RL(i).IsAtBot Is Nothing Then Continue For
                    If R.RL(i).IsKey Is Nothing Then Continue For

                    j = R.RL(i).xp.GetUpperBound(0)

                    qMax = Math.Max(R.RL(i).up(0, MyN), qMax)
                    qMax = Math.Max(qMax, R.RL(i).up(j, MyN))

                Next
            End If

            If OptConsiderWave = True Then
                For i = 0 To N1
                    If R.RL(i).xp Is Nothing Then Continue For
                    If R.RL(i).IsAtBot Is Nothing Then Continue For
                    If R.RL(i).IsKey Is Nothing Then Continue For

                    j = R.RL(i).xp.GetUpperBound(0)

                    qMax = Math.Max(Math.Abs(R.RL(i).uWave(0, MyN)), qMax)
                    qMax = Math.Max(qMax, Math.Abs(R.RL(i).uWave(j, MyN)))

                Next

            End If

            ' Horizontal room is the smaller of two gaps. On the left it runs from the wall edge
            ' to whichever is further right: the start of the left surface or the project's left
            ' bound. On the right it runs from the wall edge to whichever is further left: the end
            ' of the right surface or the right bound. Example: xi=5 with SurfaceL(0).X=0 and
            ' Left=-2 gives 5. xf=15 with a surface end at 20 and Right=25 also gives 5. With
            ' ScaleX=10 that is 5 × 10 × 0.5 = 25 pixels.
            MyDX = xi - Math.Max(ST.SurfaceL(0).X, MyI.Left)
            MyDX = Math.Min(MyDX, Math.Min(ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).X, MyI.Right) - xf)
            MyDX = MyDX * ScaleX * RatioMax

            ' Vertical room is the smaller of the gap above the wall top and the gap below its
            ' base, converted to pixels the same way.
            MyDy = Math.Min(MyI.Top - yf, yi - MyI.Bottom)
            MyDy = MyDy * ScaleY * RatioMax

            ' compute value = Dx/(xi-xo)


            If qMax = 0 Then qMax = 1
            ' Together with the qMax line above, this turns a zero peak into 1, so the divisions
            ' below never divide by zero.
            If VMax = 0 Then VMax = 1

            ' Dividing by the peak turns pixels into pixels per unit. In the example, 25 pixels
            ' over qMax=50 gives 0.5, so a value of 50 is drawn 25 pixels long.
            MyDX = MyDX / qMax
            MyDy = MyDy / VMax

            ' A wall touching the top or bottom bound leaves no vertical room; in that case the
            ' horizontal factor is used alone rather than returning 0.
            If MyDy = 0 Then MyDy = MyDX

            ValMax = Math.Max(VMax, qMax)

            ' The smaller factor wins, so the diagram fits in both directions at once.
            Set_RT_Wall_ResultScale = Math.Min(MyDX, MyDy)

        Catch ex As Exception
            Set_RT_Wall_ResultScale = 1.0
        End Try

    End Function
    ''' <summary>
    ''' Returns an angle in radians for layer nL's segment between its first and last points. The
    ''' branch depends on where the segment's midpoint falls relative to the limits found at its x
    ''' and y. Returns 0 when the layer has no points or no branch assigns a value.
    ''' </summary>
    Public Function B_RT_Wall(ByRef R As RT_Wall, ByVal nL As Integer) As Double
        Dim MyX1, Mxy1, MyX2, MyY2 As Double
        Dim MyX, Mxy As Double
        Dim Xo1, yO1, YU1, Xo, Yo, yU As Double
        Dim Xc, yc As Double
        Dim N1 As Integer

        If R.RL(nL).xp Is Nothing Then Exit Function

        N1 = R.RL(nL).xp.GetUpperBound(0)

        '     below checks if center of gravity of the rigid body lies within the taperd part (wedge)
        '     in which case it will consider that any point inside the taperd part will experience passive failure.

        MyX1 = R.RL(nL).xp(0)
        MyX2 = R.RL(nL).xp(N1)
        MyY2 = R.RL(nL).yp(N1)
        Mxy1 = R.RL(nL).yp(0)
        ' The midpoint is compared with exact equality against the limits below, so only a
        ' midpoint lying exactly on a limit takes those branches.
        Xc = (R.RL(nL).xp(0) + R.RL(nL).xp(N1)) / 2
        yc = (R.RL(nL).yp(0) + R.RL(nL).yp(N1)) / 2

        ' The checks below depend on the values this call and the next one leave in Xo1, YU1, Xo
        ' and yU.
        Find_RT_Ylimits_AtX(R, Xc, Xo1, YU1)

        Find_RT_Xlimits_AtEL(R, yc, Xo, yU)

        ' A horizontal segment whose midpoint equals the first limit from the x lookup returns π/2
        ' at once.
        If yc = Xo1 And Mxy1 = MyY2 Then
            B_RT_Wall = Math.PI / 2
            Exit Function
        ElseIf yc = YU1 And Mxy1 = MyY2 Then
            ' Unlike the π/2 branch, this one does not exit, so a later branch may replace 3π/2.
            B_RT_Wall = Math.PI * 3 / 2
        End If

        If MyX1 = MyX2 Then ' only here we can check en B=0 or B=pi if sinB or sinA=0
            ' A vertical segment lying exactly on the first limit from the y lookup gives 0; one
            ' lying on the second gives π.
            If Xc = Xo Then
                B_RT_Wall = 0
                Exit Function
            ElseIf Xc = yU Then
                B_RT_Wall = Math.PI
                Exit Function
            End If
        End If


        ' Orders the endpoints so that point 2 is the higher one, which keeps the arctangent
        ' denominators below non-negative.
        If MyY2 < Mxy1 Then
            MyX = MyX2
            Mxy = MyY2
            MyX2 = MyX1
            MyY2 = Mxy1
            MyX1 = MyX
            Mxy1 = Mxy
        End If
        If Xc = Xo Then
            ' Example: endpoints (0,0) and (-1,2) give Atan(-0.5) ≈ -0.464; x falls, so 2π is
            ' added for ≈ 5.820. A horizontal segment divides by zero in Double, giving ±Infinity
            ' and an arctangent of ±π/2 rather than an exception.
            B_RT_Wall = Math.Atan((MyX2 - MyX1) / (MyY2 - Mxy1))
            If MyX2 < MyX1 Then
                B_RT_Wall = B_RT_Wall + Math.PI * 2
                Exit Function
            End If
        End If
        If Xc = yU Then
            ' Example: endpoints (1,0) and (0,2) give Atan(0.5) ≈ 0.464; x falls, so the result is
            ' π - 0.464 ≈ 2.678.
            B_RT_Wall = Math.Atan((MyX1 - MyX2) / (MyY2 - Mxy1))
            If MyX2 < MyX1 Then
                B_RT_Wall = Math.PI - B_RT_Wall
                Exit Function
            End If
        End If

        ' Without IsAtBot the result is whatever an earlier branch set, or 0.
        If R.RL(nL).IsAtBot Is Nothing Then Exit Function

        ' Only the flags of the first point, IsAtBot(0) and IsKey(0), choose the formula.
        If R.RL(nL).IsAtBot(0) = True And R.RL(nL).IsKey(0) = False Then
            'AtTop
            If MyX2 < MyX1 Then
                SwapValues(MyX2, MyX1)
                SwapValues(MyY2, Mxy1)
            End If
            B_RT_Wall = Math.PI * 3 / 2 + Math.Atan((MyY2 - Mxy1) / (MyX1 - MyX2))          ' taperd case .... lambda>0
        Else
            '  unsure that a wall represent straight surface unless at toe
            MyX1 = R.x(nL) : MyX2 = R.x(nL + 1) : Mxy1 = R.y(nL) : MyY2 = R.y(nL + 1)
            B_RT_Wall = Math.PI / 2 - FindAnglefromX(MyX2, MyY2, MyX1, Mxy1)    '.... taperd case .... lambda<0 verified
        End If

    End Function

    ''' <summary>
    ''' Draws the horizontal surcharge stress diagram on the wall back from BackRT(MyN), reading
    ''' only column 0 of qx. Each point is shifted by |qx| × SCLDraw pixels times xDir, subtracted
    ''' from x, so a positive xDir draws to the left of the back line. Nothing is drawn unless
    ''' ReverseY is set, and exceptions end the drawing silently.
    ''' </summary>
    Public Sub Draw_SurchargeStresses_RT_Wall_Back(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByRef MyWW As WallResults, ByRef R As RT_Wall, _
                                    ByRef MyG As GraphSetting, ByVal SCLDraw As Double, _
                                    ByVal Xo As Double, ByVal Yo As Double, ByRef Winst As WallInstance)

        Dim pn As New System.Drawing.Pen(Color.Red)
        pn.Width = 1.0F

        Dim N1 As Integer
        Dim N2 As Integer

        Dim x0, x1, x2, y0, y1, y2, Uplift As Integer, X12 As Integer

        Dim Fwall As New Font("Arial", 8, FontStyle.Regular)

        Dim MyBrush As New SolidBrush(System.Drawing.Color.Black)
        Dim LabelBrush As New SolidBrush(System.Drawing.Color.Black)

        Dim ScaleX As Double
        Dim ScaleY As Double
        Dim OptMaxLoading As Boolean

        Dim Mystr As String
        ScaleX = MyG.ScaleX
        ScaleY = MyG.ScaleY
        Dim i As Integer
        Dim j As Integer
        Dim ArrowEach As Integer = 10


        If MyG.ReverseY = True Then
            Uplift = Yo + (MyG.Ymax - Winst.Top) * ScaleY
            y0 = Uplift
            x0 = Xo + (MyWW.x - MyG.Xmin) * ScaleX
            y1 = Yo + (MyG.Ymax - Winst.L) * ScaleY

            Try
                i = 0
                ' The first and last points fix a dashed light gray chord that marks the back line
                ' the diagram is measured from.
                y1 = Yo + (MyG.Ymax - R.MyResults.BackRT(MyN).yp(i)) * ScaleY

                x1 = Xo + (R.MyResults.BackRT(MyN).xp(i) - MyG.Xmin) * ScaleX

                i = R.MyResults.BackRT(MyN).np
                y2 = Yo + (MyG.Ymax - R.MyResults.BackRT(MyN).yp(i)) * ScaleY

                x2 = Xo + (R.MyResults.BackRT(MyN).xp(i) - MyG.Xmin) * ScaleX

                Using ChordPen As New System.Drawing.Pen(Color.LightGray, 1) With {
                           .DashStyle = Drawing.Drawing2D.DashStyle.Dash}
                    g.DrawLine(ChordPen, x1, y1, x2, y2)
                End Using
                x1 = x2
                y1 = y2

                ' The sign of xDir at the first point picks a branch. Both branches run the same
                ' steps, and when xDir(0) is 0 only the chord is drawn.
                If R.MyResults.BackRT(MyN).xDir(0) > 0 Then

                    'AT Left BACKWALL
                    i = 0
                    y1 = Yo + (MyG.Ymax - R.MyResults.BackRT(MyN).yp(i)) * ScaleY
                    ' Example: Xo=40, xp=3, Xmin=0 and ScaleX=20 place the back line at x=100;
                    ' qx=1.5, SCLDraw=10 and xDir=1 move the outline point to 85.
                    x1 = Xo + (R.MyResults.BackRT(MyN).xp(i) - MyG.Xmin) * ScaleX - Math.Abs(R.MyResults.BackRT(MyN).qx(i, 0)) * SCLDraw * R.MyResults.BackRT(MyN).xDir(i)

                    N1 = 0

                    If R.MyResults.BackRT(MyN).xDir(i) <> 0 Then
                        x2 = Xo + (R.MyResults.BackRT(MyN).xp(i) - MyG.Xmin) * ScaleX                      ' CALCULATE COORDINATES ABOUT ZERO
                        y2 = y1
                        Draw_Arrow_FromTo(g, x1, y1, x2, y2, Math.Round(R.MyResults.BackRT(MyN).qx(i, 0), 3), False, Color.Red, Fwall, LabelBrush)

                        ' Show_MinMax is not declared here; when it is True, the rounded value is
                        ' also printed in black at the shifted point.
                        If Show_MinMax = True Then
                            ' This label takes its value from qx, as the arrow value does.
                            Mystr = Math.Round(R.MyResults.BackRT(MyN).qx(i, 0), 3)
                            g.DrawString(Mystr, Fwall, MyBrush, x1, y1)
                        End If
                    End If

                    For i = 1 To R.MyResults.BackRT(MyN).np

                        If R.MyResults.BackRT(MyN).xDir(i) <> 0 Then

                            N1 = N1 + 1
                            ' Each drawn point extends the outline from the previous drawn point,
                            ' so points with xDir 0 are skipped and bridged.
                            y2 = Yo + (MyG.Ymax - R.MyResults.BackRT(MyN).yp(i)) * ScaleY
                            x2 = Xo + (R.MyResults.BackRT(MyN).xp(i) - MyG.Xmin) * ScaleX - Math.Abs(R.MyResults.BackRT(MyN).qx(i, 0)) * SCLDraw * R.MyResults.BackRT(MyN).xDir(i)

                            g.DrawLine(pn, x1, y1, x2, y2)

                            X12 = Xo + (R.MyResults.BackRT(MyN).xp(i) - MyG.Xmin) * ScaleX - Math.Abs(R.MyResults.BackRT(MyN).qx(i, 0)) * SCLDraw * R.MyResults.BackRT(MyN).xDir(i)


                            g.DrawLine(pn, x2, y2, X12, y2)

                            x1 = x2
                            y1 = y2


                            ' Every tenth drawn point gets a horizontal arrow back to the back
                            ' line at the same height.
                            If N1 = ArrowEach Then
                                x2 = Xo + (R.MyResults.BackRT(MyN).xp(i) - MyG.Xmin) * ScaleX                      ' CALCULATE COORDINATES ABOUT ZERO
                                y2 = y1
                                Draw_Arrow_FromTo(g, x1, y1, x2, y2, Math.Round(R.MyResults.BackRT(MyN).qx(i, 0), 3), False, Color.Red, Fwall, LabelBrush)

                                N1 = 0

                            End If

                        End If
                    Next i
                    ' The last point gets a closing arrow, plus a label when Show_MinMax is set,
                    ' whatever the counter holds.
                    i = R.MyResults.BackRT(MyN).np

                    If R.MyResults.BackRT(MyN).xDir(i) <> 0 Then
                        x2 = Xo + (R.MyResults.BackRT(MyN).xp(i) - MyG.Xmin) * ScaleX                      ' CALCULATE COORDINATES ABOUT ZERO
                        y2 = y1
                        Draw_Arrow_FromTo(g, x1, y1, x2, y2, Math.Round(R.MyResults.BackRT(MyN).qx(i, 0), 3), False, Color.Red, Fwall, LabelBrush)

                        If Show_MinMax = True Then
                            Mystr = Math.Round(R.MyResults.BackRT(MyN).qx(i, 0), 3)
                            g.DrawString(Mystr, Fwall, MyBrush, x1, y1)
                        End If
                    End If

                ElseIf R.MyResults.BackRT(MyN).xDir(0) < 0 Then

                    ' Runs the same steps as the branch above. The offset formula already carries
                    ' the sign of xDir, so here the outline falls to the right of the back line.
                    i = 0
                    y1 = Yo + (MyG.Ymax - R.MyResults.BackRT(MyN).yp(i)) * ScaleY
                    x1 = Xo + (R.MyResults.BackRT(MyN).xp(i) - MyG.Xmin) * ScaleX - Math.Abs(R.MyResults.BackRT(MyN).qx(i, 0)) * SCLDraw * R.MyResults.BackRT(MyN).xDir(i)

                    N1 = 0

                    If R.MyResults.BackRT(MyN).xDir(i) <> 0 Then
                        x2 = Xo + (R.MyResults.BackRT(MyN).xp(i) - MyG.Xmin) * ScaleX                      ' CALCULATE COORDINATES ABOUT ZERO
                        y2 = y1
                        Draw_Arrow_FromTo(g, x1, y1, x2, y2, Math.Round(R.MyResults.BackRT(MyN).qx(i, 0), 3), False, Color.Red, Fwall, LabelBrush)

                        If Show_MinMax = True Then
                            Mystr = Math.Round(R.MyResults.BackRT(MyN).qx(i, 0), 3)
                            g.DrawString(Mystr, Fwall, MyBrush, x1, y1)
                        End If
                    End If

                    For i = 1 To R.MyResults.BackRT(MyN).np

                        If R.MyResults.BackRT(MyN).xDir(i) <> 0 Then

                            N1 = N1 + 1
                            y2 = Yo + (MyG.Ymax - R.MyResults.BackRT(MyN).yp(i)) * ScaleY
                            x2 = Xo + (R.MyResults.BackRT(MyN).xp(i) - MyG.Xmin) * ScaleX - Math.Abs(R.MyResults.BackRT(MyN).qx(i, 0)) * SCLDraw * R.MyResults.BackRT(MyN).xDir(i)

                            g.DrawLine(pn, x1, y1, x2, y2)
                            X12 = Xo + (R.MyResults.BackRT(MyN).xp(i) - MyG.Xmin) * ScaleX - Math.Abs(R.MyResults.BackRT(MyN).qx(i, 0)) * SCLDraw * R.MyResults.BackRT(MyN).xDir(i)

                            g.DrawLine(pn, x2, y2, X12, y2)
                            x1 = x2
                            y1 = y2

                            If N1 = ArrowEach Then
                                x2 = Xo + (R.MyResults.BackRT(MyN).xp(i) - MyG.Xmin) * ScaleX                      ' CALCULATE COORDINATES ABOUT ZERO
                                y2 = y1
                                Draw_Arrow_FromTo(g, x1, y1, x2, y2, Math.Round(R.MyResults.BackRT(MyN).qx(i, 0), 3), False, Color.Red, Fwall, LabelBrush)

                                N1 = 0

                            End If

                        End If
                    Next i
                    i = R.MyResults.BackRT(MyN).np
                    If R.MyResults.BackRT(MyN).xDir(i) <> 0 Then
                        x2 = Xo + (R.MyResults.BackRT(MyN).xp(i) - MyG.Xmin) * ScaleX                      ' CALCULATE COORDINATES ABOUT ZERO
                        y2 = y1
                        Draw_Arrow_FromTo(g, x1, y1, x2, y2, Math.Round(R.MyResults.BackRT(MyN).qx(i, 0), 3), False, Color.Red, Fwall, LabelBrush)

                        If Show_MinMax = True Then
                            Mystr = Math.Round(R.MyResults.BackRT(MyN).qx(i, 0), 3)
                            g.DrawString(Mystr, Fwall, MyBrush, x1, y1)
                        End If
                    End If
                End If


            Catch ex As Exception

            End Try
        End If

        ' These are disposed after the Try, so a drawing error does not skip releasing the pen,
        ' font and brushes.
        pn.Dispose()
        Fwall.Dispose()
        MyBrush.Dispose()
        LabelBrush.Dispose()

    End Sub


End Module
