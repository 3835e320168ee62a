' Draws diagrams of wall layer values for one result column MyN on a GDI+ surface: vertical
' stresses, water pressures and wave pressures along each RT_Line of an RT_Wall, plus labels for
' their extremes. Each routine maps world points to pixels as Xo + (x - Xmin)*ScaleX and Yo +
' (Ymax - y)*ScaleY. It then pushes each node off the wall by value times SCLDraw along the layer
' angle from B_RT_Wall, joins the pushed points with a polyline, and draws arrows back to the wall
' at the first node, every tenth node and the last node. The water and wave routines pass each
' layer to Draw_MinMaxVals_RT_wall for min, max, start and end labels, and nothing is drawn unless
' MyG.ReverseY is set. Option Strict Off lets pixel coordinates and label text be assigned
' straight from Double expressions.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports DeepEx2
Imports VALRANO.MODprojectInfo


Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Draws the vertical stress diagram of every layer for column MyN. Layers with IsAtBot(0) set
    ''' use st, offset along the layer angle. The others use sy, offset straight up or down on
    ''' screen by Abs(sy)*SCLDraw times yDir, skipping nodes whose yDir is 0. MyWW and Winst only
    ''' seed the start point, which each layer then overwrites.
    ''' </summary>
    Public Sub Draw_VerticalStresses_RT_Wall(ByRef g As Graphics, MyN As Integer, ByRef MyWW As MOD_WallTemplate.WallResults, ByRef R As RT_Wall,
                              ByRef MyG As GraphSetting, SCLDraw As Double, Xo As Double, Yo As Double, ByRef Winst As MOD_WallTemplate.WallInstance)

        Dim j As Integer
        Dim iL As Integer
        Dim p As Pen = New Pen(Color.Black)
        p.Width = 1

        Dim jj As Integer
        Dim xc As Integer, yc As Integer
        Dim i As Integer
        Dim xTn As Integer, yTn As Integer, xTn2 As Integer, yTn2 As Integer
        Dim yS As Integer
        Dim MyF As Font = New Font("Arial", 8, FontStyle.Regular)
        Dim strDraw As String
        Dim myBrush As New SolidBrush(Color.Black)
        Dim myBrush2 As New SolidBrush(Color.Black)
        Dim ScaleX As Double
        Dim ScaleY As Double
        Dim np As Double
        Dim npS As Integer
        Dim Sang As Double

        ' npS is the arrow spacing: jj counts nodes since the previous arrow. A layer with np = 25
        ' gets arrows at nodes 0, 10, 20 and 25.
        npS = 10

        ScaleX = MyG.ScaleX
        ScaleY = MyG.ScaleY

        ' SFI holds one angle per layer from B_RT_Wall, indexed like R.RL and used in radians by
        ' Sin and Cos below.
        Dim NL As Integer = R.RL.GetUpperBound(0)
        Dim SFI(NL) As Double
        For j = 0 To NL
            SFI(j) = B_RT_Wall(R, j)
        Next


        ' Nothing is drawn unless ReverseY is set; the pen, font and brushes are still disposed at
        ' the end.
        If ((MyG.ReverseY)) Then
            yc = CInt(Yo + (MyG.Ymax - Winst.Top) * ScaleY)
            xc = CInt(Xo + (MyWW.x - MyG.Xmin) * ScaleX)
            yS = CInt(Yo + (MyG.Ymax - Winst.L) * ScaleY)

            Dim HF As Double

            ' Any exception inside the loop stops drawing of the remaining layers with no message;
            ' whatever was already drawn stays on g.
            Try
                xTn2 = xc
                yTn2 = yc

                For iL = 0 To R.RL.GetUpperBound(0)

                    ' Layers without nodes, IsKey or IsAtBot arrays are skipped; IsKey is only
                    ' tested for Nothing here.
                    If (R.RL(iL).xp Is Nothing) Then Continue For
                    If (R.RL(iL).IsKey Is Nothing) Then Continue For
                    If (R.RL(iL).IsAtBot Is Nothing) Then Continue For

                    If (R.RL(iL).IsAtBot(0)) Then

                        'DRAW STRESSES ATTACHED TO BOTTOM OF LAYER

                        j = 0
                        Sang = SFI(iL)
                        ' HF is the diagram height in pixels. Example: st = 20 and SCLDraw = 2
                        ' give HF = 40. With Sang = 0 the offset point lands 40 px left of the
                        ' node; with Sang = pi/2 it lands 40 px above it, since screen y falls as
                        ' world y rises.
                        HF = (R.RL(iL).st(j, MyN)) * SCLDraw

                        ' Assigning the Double result to the Integer xTn2 and yTn2 rounds it to
                        ' the nearest pixel.
                        yTn2 = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY - HF * Sin(Sang)
                        xTn2 = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX - HF * Cos(Sang)

                        xc = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX

                        ' The start value is labelled only when it is nonzero after rounding to
                        ' three decimals and Show_MinMax is on; the non-short-circuit And
                        ' evaluates both sides.
                        If (Math.Round(R.RL(iL).st(j, MyN), 3) <> 0) And Show_MinMax Then
                            strDraw = Math.Round(R.RL(iL).st(j, MyN), 3)
                            yS = yTn2
                            ' For yDir = -1 the label is lifted 10 px above the offset point.
                            If (R.RL(iL).yDir(j) = -1) Then yS = yS - 10
                            g.DrawString(strDraw, MyF, myBrush, xc, yS)
                        End If

                        jj = 0

                        yc = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY

                        ' Arrow from the offset point back to wall node 0, passing the value
                        ' rounded to three decimals.
                        Call Draw_Arrow_FromTo(g, xTn2, yTn2, xc, yc, Math.Round(R.RL(iL).st(j, MyN), 3), False, Color.Black, MyF, myBrush2)

                        ' Walks nodes 1 to np, joining each offset point to the previous one. xTn2
                        ' and yTn2 carry the last drawn point, so the next segment and any arrow
                        ' start there.
                        For j = 1 To R.RL(iL).np

                            HF = (R.RL(iL).st(j, MyN)) * SCLDraw
                            jj = jj + 1

                            yTn = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY - HF * Sin(Sang)
                            xTn = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX - HF * Cos(Sang)

                            g.DrawLine(p, xTn2, yTn2, xTn, yTn)

                            xTn2 = xTn
                            yTn2 = yTn

                            ' An arrow is drawn when jj reaches npS, and jj then resets to 0.
                            If (jj = npS) Then

                                xc = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX
                                yc = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY

                                Call Draw_Arrow_FromTo(g, xTn2, yTn2, xc, yc, Math.Round(R.RL(iL).st(j, MyN), 3), False, Color.Black, MyF, myBrush2)

                                jj = 0
                            End If

                        Next j

                        'At the last node of the layer
                        j = R.RL(iL).np
                        ' Closing arrow at node np, drawn whatever the value of jj.
                        xc = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX
                        yc = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY

                        Call Draw_Arrow_FromTo(g, xTn2, yTn2, xc, yc, Math.Round(R.RL(iL).st(j, MyN), 3), False, Color.Black, MyF, myBrush2)

                        ' The end label uses yTn2, which after the loop is the offset point of
                        ' node np.
                        If (Math.Round(R.RL(iL).st(j, MyN), 3) <> 0) And Show_MinMax Then
                            strDraw = Math.Round(R.RL(iL).st(j, MyN), 3)
                            yS = yTn2
                            If (R.RL(iL).yDir(j) = -1) Then yS = yS - 10
                            g.DrawString(strDraw, MyF, myBrush, xc, yS)
                        End If

                    Else

                        'BELOW HERE IS THE STANDARD WAY TO DRAW THE VERT STRESSES

                        'DRAW STRESSES ON TOP OF LAYER
                        j = 0

                        ' The offset here is purely vertical. yDir of +1 or -1 moves the point
                        ' down or up by Abs(sy)*SCLDraw pixels, so the sign of sy does not pick
                        ' the side, and x stays at the node. Example: sy = -5, SCLDraw = 3 and
                        ' yDir = -1 put the point 15 px above the node.
                        yTn2 = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY + Abs(R.RL(iL).sy(j, MyN)) * SCLDraw * R.RL(iL).yDir(j)
                        xTn2 = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX

                        jj = 0
                        ' When yDir(0) is 0, no start arrow or label is drawn, but xTn2 and yTn2
                        ' still hold node 0's position, and the first segment in the loop starts
                        ' from there.
                        If (R.RL(iL).yDir(j) <> 0) Then

                            xc = xTn2
                            yc = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY

                            Call Draw_Arrow_FromTo(g, xTn2, yTn2, xc, yc, Math.Round(R.RL(iL).sy(j, MyN), 3), False, Color.Black, MyF, myBrush2)

                            If (Math.Round(R.RL(iL).sy(j, MyN), 3) <> 0) And Show_MinMax Then
                                strDraw = Math.Round(R.RL(iL).sy(j, MyN), 3)
                                yS = yTn2
                                If (R.RL(iL).yDir(j) = -1) Then yS = yS - 10
                                g.DrawString(strDraw, MyF, myBrush, xc, yS)
                            End If
                        End If

                        For j = 1 To R.RL(iL).np
                            ' Nodes with yDir 0 are neither joined nor counted toward the arrow
                            ' spacing, so the polyline runs straight across them.
                            If (R.RL(iL).yDir(j) <> 0) Then
                                jj = jj + 1

                                yTn = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY + Abs(R.RL(iL).sy(j, MyN)) * SCLDraw * R.RL(iL).yDir(j)
                                xTn = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX
                                g.DrawLine(p, xTn2, yTn2, xTn, yTn)
                                xTn2 = xTn
                                yTn2 = yTn

                                If (jj = npS) Then

                                    xc = xTn
                                    yc = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY
                                    Call Draw_Arrow_FromTo(g, xTn2, yTn2, xc, yc, Math.Round(R.RL(iL).sy(j, MyN), 3), False, Color.Black, MyF, myBrush2)

                                    jj = 0

                                End If
                            End If
                        Next

                        'DRAW STRESSES ON BOTTOM OF LAYER
                        j = R.RL(iL).np
                        If ((R.RL(iL).yDir(j) <> 0)) Then

                            ' Here yDir(np) <> 0, so node np was the last drawn and xTn2
                            ' is its x.
                            xc = xTn2       ' return this point to xc 
                            yc = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY
                            Call Draw_Arrow_FromTo(g, xTn2, yTn2, xc, yc, Math.Round(R.RL(iL).sy(j, MyN), 3), False, Color.Black, MyF, myBrush2)

                            If (Math.Round(R.RL(iL).sy(j, MyN), 3) <> 0) And Show_MinMax Then
                                strDraw = Math.Round(R.RL(iL).sy(j, MyN), 3)
                                yS = yTn2
                                If (R.RL(iL).yDir(j) = -1) Then yS = yS - 10
                                g.DrawString(strDraw, MyF, myBrush, xc, yS)
                            End If
                        End If

                    End If

                Next iL

            Catch ex As Exception
            End Try

        End If

        ' Disposal runs whether or not ReverseY was set or an exception was caught, because both
        ' blocks end above.
        p.Dispose()
        MyF.Dispose()
        myBrush.Dispose()
        myBrush2.Dispose()

    End Sub

    ''' <summary>
    ''' Draws the up values of every layer for column MyN the same way as the IsAtBot branch of the
    ''' vertical stress routine. Each node is offset by up*SCLDraw along the layer angle, a polyline
    ''' runs through the offset points, and blue arrows mark node 0, every tenth node and node np.
    ''' Only a missing xp skips a layer, and with Show_MinMax the labels come from
    ''' Draw_MinMaxVals_RT_wall.
    ''' </summary>
    Public Sub Draw_WaterStresses_RT_Wall(ByRef g As Graphics, MyN As Integer, ByRef MyWW As MOD_WallTemplate.WallResults, ByRef R As RT_Wall,
                              ByRef MyG As GraphSetting, SCLDraw As Double, Xo As Double, Yo As Double, ByRef Winst As MOD_WallTemplate.WallInstance, ByRef MyI As ProjectInformation)

        Dim j As Integer, i As Integer
        Dim iL As Integer
        Dim p As Pen = New Pen(Color.Black)
        p.Width = 1

        Dim jj As Integer
        Dim xc As Integer, yc As Integer
        Dim xTn As Integer, yTn As Integer, xTn2 As Integer, yTn2 As Integer
        Dim MyF As Font = New Font("Arial", 8, FontStyle.Regular)
        Dim myBrush As New SolidBrush(Color.Blue)
        Dim myBrush2 As New SolidBrush(Color.Black)
        Dim ScaleX As Double
        Dim ScaleY As Double
        Dim np As Double
        Dim npS As Integer
        Dim Sang As Double

        npS = 10

        ScaleX = MyG.ScaleX
        ScaleY = MyG.ScaleY

        ' One angle per layer, so SFI(iL) lines up with R.RL(iL).
        Dim NL As Integer = R.RL.GetUpperBound(0)
        Dim SFI(NL) As Double

        For j = 0 To NL
            SFI(j) = B_RT_Wall(R, j)
        Next


        If ((MyG.ReverseY)) Then
            yc = CInt(Yo + (MyG.Ymax - Winst.Top) * ScaleY)
            xc = CInt(Xo + (MyWW.x - MyG.Xmin) * ScaleX)

            Dim HW As Double

            Try

                xTn2 = xc
                yTn2 = yc

                For iL = 0 To R.RL.GetUpperBound(0)

                    If (R.RL(iL).xp Is Nothing) Then Continue For

                    j = 0

                    Sang = SFI(iL)
                    ' HW is the offset length in pixels; a negative up value puts the point on the
                    ' opposite side of the node.
                    HW = (R.RL(iL).up(j, MyN)) * SCLDraw

                    yTn2 = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY - HW * Sin(Sang)
                    xTn2 = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX - HW * Cos(Sang)

                    jj = 0

                    xc = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX
                    yc = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY

                    ' Arrows are drawn in blue, and the text brush passed is the black myBrush2.
                    Call Draw_Arrow_FromTo(g, xTn2, yTn2, xc, yc, Math.Round(R.RL(iL).up(j, MyN), 3), False, Color.Blue, MyF, myBrush2)

                    For j = 1 To R.RL(iL).np

                        HW = (R.RL(iL).up(j, MyN)) * SCLDraw
                        jj = jj + 1

                        yTn = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY - HW * Sin(Sang)
                        xTn = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX - HW * Cos(Sang)

                        g.DrawLine(p, xTn2, yTn2, xTn, yTn)

                        xTn2 = xTn
                        yTn2 = yTn

                        If (jj = npS) Then

                            xc = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX
                            yc = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY

                            Call Draw_Arrow_FromTo(g, xTn2, yTn2, xc, yc, Math.Round(R.RL(iL).up(j, MyN), 3), False, Color.Blue, MyF, myBrush2)

                            jj = 0
                        End If
                    Next j

                    're-establish YC below the last node
                    j = R.RL(iL).np
                    xc = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX
                    yc = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY

                    ' Closing arrow at node np, so each layer's diagram ends tied back to the
                    ' wall.
                    Call Draw_Arrow_FromTo(g, xTn2, yTn2, xc, yc, Math.Round(R.RL(iL).up(j, MyN), 3), False, Color.Blue, MyF, myBrush2)

                Next iL

            Catch ex As Exception
            End Try

            ' Labels run in their own Try, so a failure in the diagram loop above does not prevent
            ' them. Every layer is passed, and Draw_MinMaxVals_RT_wall returns at once for a layer
            ' with no xp.
            If Show_MinMax Then

                Try
                    For j = 0 To R.RL.GetUpperBound(0)
                        Call Draw_MinMaxVals_RT_wall(g, MyN, R, R.RL(j), R.RL(j).up, MyG, SCLDraw, Xo, Yo, True, j, MyI)
                    Next
                Catch ex As Exception
                End Try

            End If

        End If

        p.Dispose()
        MyF.Dispose()
        myBrush.Dispose()
        myBrush2.Dispose()

    End Sub


    ''' <summary>
    ''' Draws the uWave values of every layer for column MyN, using the same offset polyline and
    ''' arrow pattern as the water routine, then labels them through Draw_MinMaxVals_RT_wall.
    ''' </summary>
    Public Sub Draw_WavePressures_RT_Wall(ByRef g As Graphics, MyN As Integer, ByRef MyWW As MOD_WallTemplate.WallResults, ByRef R As RT_Wall,
                              ByRef MyG As GraphSetting, SCLDraw As Double, Xo As Double, Yo As Double, ByRef Winst As MOD_WallTemplate.WallInstance, ByRef MyI As ProjectInformation)


        Dim j As Integer, i As Integer
        Dim iL As Integer
        Dim p As Pen = New Pen(Color.Black)
        p.Width = 1

        Dim jj As Integer
        Dim xc As Integer, yc As Integer
        Dim xTn As Integer, yTn As Integer, xTn2 As Integer, yTn2 As Integer
        Dim MyF As Font = New Font("Arial", 8, FontStyle.Regular)
        Dim myBrush As New SolidBrush(Color.Blue)
        Dim myBrush2 As New SolidBrush(Color.Black)
        Dim ScaleX As Double
        Dim ScaleY As Double
        Dim np As Double
        Dim npS As Integer
        Dim Sang As Double

        npS = 10

        ScaleX = MyG.ScaleX
        ScaleY = MyG.ScaleY

        Dim NL As Integer = R.RL.GetUpperBound(0)
        Dim SFI(NL) As Double

        For j = 0 To NL
            SFI(j) = B_RT_Wall(R, j)
        Next


        If ((MyG.ReverseY)) Then
            yc = CInt(Yo + (MyG.Ymax - Winst.Top) * ScaleY)
            xc = CInt(Xo + (MyWW.x - MyG.Xmin) * ScaleX)

            Dim HW As Double

            Try

                xTn2 = xc
                yTn2 = yc

                For iL = 0 To R.RL.GetUpperBound(0)

                    If (R.RL(iL).xp Is Nothing) Then Continue For

                    j = 0

                    Sang = SFI(iL)

                    ' Offset length in pixels for node 0. Example: uWave = 4, SCLDraw = 5 and Sang
                    ' = 0 put the point 20 px left of the node.
                    HW = (R.RL(iL).uWave(j, MyN)) * SCLDraw

                    yTn2 = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY - HW * Sin(Sang)
                    xTn2 = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX - HW * Cos(Sang)

                    jj = 0

                    xc = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX
                    yc = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY

                    Call Draw_Arrow_FromTo(g, xTn2, yTn2, xc, yc, Math.Round(R.RL(iL).uWave(j, MyN), 3), False, Color.Blue, MyF, myBrush2)

                    For j = 1 To R.RL(iL).np

                        HW = (R.RL(iL).uWave(j, MyN)) * SCLDraw
                        jj = jj + 1

                        yTn = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY - HW * Sin(Sang)
                        xTn = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX - HW * Cos(Sang)

                        g.DrawLine(p, xTn2, yTn2, xTn, yTn)

                        xTn2 = xTn
                        yTn2 = yTn

                        If (jj = npS) Then

                            xc = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX
                            yc = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY

                            Call Draw_Arrow_FromTo(g, xTn2, yTn2, xc, yc, Math.Round(R.RL(iL).uWave(j, MyN), 3), False, Color.Blue, MyF, myBrush2)

                            jj = 0
                        End If
                    Next j

                    're-establish YC below the last node
                    j = R.RL(iL).np
                    xc = Xo + (R.RL(iL).xp(j) - MyG.Xmin) * ScaleX
                    yc = Yo + (MyG.Ymax - R.RL(iL).yp(j)) * ScaleY

                    Call Draw_Arrow_FromTo(g, xTn2, yTn2, xc, yc, Math.Round(R.RL(iL).uWave(j, MyN), 3), False, Color.Blue, MyF, myBrush2)

                Next iL

            Catch ex As Exception
            End Try

        End If

        ' Unlike the water routine, this sits outside the ReverseY block, so it checks
        ' ReverseY itself.
        If Show_MinMax And MyG.ReverseY Then

            Try
                For j = 0 To R.RL.GetUpperBound(0)
                    ' Passing uWave as val lets the same label routine serve both the water and
                    ' wave diagrams.
                    Call Draw_MinMaxVals_RT_wall(g, MyN, R, R.RL(j), R.RL(j).uWave, MyG, SCLDraw, Xo, Yo, True, j, MyI)
                Next
            Catch ex As Exception
            End Try

        End If

        p.Dispose()
        MyF.Dispose()
        myBrush.Dispose()
        myBrush2.Dispose()

    End Sub


    ''' <summary>
    ''' Labels the extreme values in column MyN of val for one layer. Each label is placed at the
    ''' same offset point the diagram routines use, rotated to the layer angle SFI and rounded to
    ''' MyI.RoundF digits. Any exception is swallowed, so the layer then gets no further labels.
    ''' </summary>
    Public Sub Draw_MinMaxVals_RT_wall(ByRef g As Graphics, ByRef MyN As Integer, ByRef R As RT_Wall, ByRef RL As RT_Line, ByRef val(,) As Double, ByRef MyG As GraphSetting, ByRef SCLdraw As Double,
                                  Xo As Double, Yo As Double, showStartEnd As Boolean, ByRef iRL As Integer, ByRef MyI As ProjectInformation)
        Dim iv As Integer
        Dim KeyN As Integer
        Dim iMin As Integer, iMax As Integer

        ' VMin and VMax start at 0, so iMin is found only for a negative value and iMax only for a
        ' positive one. All-zero or all-positive columns leave iMin at -1.
        Dim VMin As Double, VMax As Double
        Dim SFI As Double
        Dim hf As Double
        Dim x As Integer, y As Integer
        Dim i As Integer

        Try

            If (RL.xp Is Nothing) Then
                Return
            End If

            ' KeyN comes from the upper bound of xp, not from np, so val must have at least KeyN +
            ' 1 rows.
            KeyN = RL.xp.GetUpperBound(0)

            iMin = -1
            iMax = -1

            ' Strict comparisons keep the first node that reaches an extreme. Example: values 0,
            ' -3, 5, 2 give iMin = 1 with VMin = -3, and iMax = 2 with VMax = 5.
            For iv = 0 To KeyN
                If val(iv, MyN) < VMin Then
                    VMin = val(iv, MyN)
                    iMin = iv
                End If
                If val(iv, MyN) > VMax Then
                    iMax = iv
                    VMax = val(iv, MyN)
                End If
            Next

            ' The angle is recomputed here from the layer index iRL, because only the index is
            ' passed in.
            SFI = B_RT_Wall(R, iRL)

            If (iMin >= 0) Then

                i = iMin
                ' Same offset as the diagrams, the value times SCLdraw back along the angle, so
                ' the label sits at the tip of the curve.
                y = Yo + (MyG.Ymax - (RL.yp(i))) * MyG.ScaleY - VMin * SCLdraw * Sin(SFI)
                x = Xo + ((RL.xp(i)) - MyG.Xmin) * MyG.ScaleX - VMin * SCLdraw * Cos(SFI)
                RotateString(g, Math.Round(VMin, MyI.RoundF), SFI, x, y, MyFontSmall)

            End If

            If (iMax >= 0) Then
                i = iMax
                y = Yo + (MyG.Ymax - (RL.yp(i))) * MyG.ScaleY - VMax * SCLdraw * Sin(SFI)
                x = Xo + ((RL.xp(i)) - MyG.Xmin) * MyG.ScaleX - VMax * SCLdraw * Cos(SFI)
                RotateString(g, Math.Round(VMax, MyI.RoundF), SFI, x, y, MyFontSmall)
            End If


            If showStartEnd Then

                ' The start label needs a nonzero value and at least one extreme found past node
                ' 0. In the example, val(0) = 0, so node 0 gets no label.
                If (val(0, MyN) <> 0) Then
                    If (iMin > 0 Or iMax > 0) Then
                        i = 0
                        y = Yo + (MyG.Ymax - (RL.yp(i))) * MyG.ScaleY - val(0, MyN) * SCLdraw * Sin(SFI)
                        x = Xo + ((RL.xp(i)) - MyG.Xmin) * MyG.ScaleX - val(0, MyN) * SCLdraw * Cos(SFI)

                        RotateString(g, Math.Round(val(0, MyN), MyI.RoundF), SFI, x, y, MyFontSmall)
                    End If
                End If

                If (val(KeyN, MyN) <> 0) Then
                    ' The end label is skipped when node KeyN already carries the min or max
                    ' label. In the example, KeyN = 3 holds 2, which is not an extreme, so it is
                    ' labelled.
                    If (iMin <> KeyN) And (iMax <> KeyN) Then
                        i = KeyN
                        y = Yo + (MyG.Ymax - (RL.yp(i))) * MyG.ScaleY - val(i, MyN) * SCLdraw * Sin(SFI)
                        x = Xo + ((RL.xp(i)) - MyG.Xmin) * MyG.ScaleX - val(i, MyN) * SCLdraw * Cos(SFI)

                        RotateString(g, Math.Round(val(i, MyN), MyI.RoundF), SFI, x, y, MyFontSmall)
                    End If
                End If

            End If

        Catch ex As Exception
        End Try

    End Sub

End Module
