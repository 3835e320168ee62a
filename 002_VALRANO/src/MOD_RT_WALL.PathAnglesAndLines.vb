' Builds the closed outline of a wall cross-section in the R.x and R.y vertex arrays, either from
' a stack of segmental blocks or from user points, can insert a cap profile, and then derives
' per-elevation face angles and subdivided edge lines from that outline. The path builders shift
' vertices into wall coordinates and end with a copy of vertex 0, and the block builder also
' rotates vertices for an inclined wall. The angle and line routines rely on that closed outline
' and on W.Top to find where each face starts. Set_RT_Wall_Angles picks the user or block variant
' of the angle pass, and each variant fills BL from the left face and BR from the right face at
' the elevations in EL. Set_RT_Wall_Lines splits each edge into RL point runs and sorts them with
' Sort_RT_Wall_Points. For Type 14 it then adjusts angles and direction flags, and it resizes the
' reinforcement arrays to match RL.
Imports VALRANO.Mod_VALRANO_Tools
Imports VALRANO.Mod_DX_ProbPath
Imports VALRANO.ModMain
Imports VALRANO.Mod_Math
Imports VALRANO.Mod_Graphics
Imports IS4NET.Lib
Imports VALRANO.MOD_WallTemplate

Partial Module MOD_RT_WALL


    ''' <summary>
    ''' The stack's total height sets the base elevation (W.Top minus the height), and the summed
    ''' block offsets set the horizontal start, before the block helper assembles and positions the
    ''' blocks. An empty Blocks list leaves R.x and R.y as they were.
    ''' </summary>
    Public Sub Set_RT_WallPath_Blocks(ByRef R As RT_Wall, ByRef W As WallInstance, ByRef MyI As MODprojectInfo.ProjectInformation)
        Dim Yo, XXo As Double
        Dim n As Integer = R.Blocks.Count - 1
        If R.Blocks.Count = 0 Then Exit Sub
        Dim h As Double
        Dim B As SegmentalBlock
        ' Sums the heights and horizontal offsets of every block; offsets are scaled by
        ' MyI.ConvDX.
        For iBlock As Integer = 0 To R.Blocks.Count - 1
            B = R.Blocks(iBlock)
            Yo += B.h
            XXo += B.Offset * MyI.ConvDX
        Next

        ' The first block's offset is taken back out, so only blocks 1 onward shift the start.
        ' Example: offsets 0.1, 0.1 and 0.2 with ConvDX 1 give XXo = 0.4 - 0.1 = 0.3.
        XXo += -R.Blocks(0).Offset * MyI.ConvDX
        h = Yo

        ' Yo becomes the base elevation; e.g. W.Top 10 with five blocks 0.2 high gives 9.
        Yo = W.Top - h
        Dim Xo As Double = W.X + XXo

        Dim Pts As New List(Of Dpoint)
        ' The same origin and W.Top feed both the point assembly and the block positioning, so the
        ' outline and the block objects line up.
        Pts = SegmentalBlock.AssemblePointsFromStack(R.Blocks, Xo, Yo, 0, MyI, W.Top)

        SegmentalBlock.PositionBlockList(R.Blocks, Xo, Yo, 0, MyI)

        ' Removing duplicates before the copy means no zero-length edge remains between
        ' consecutive vertices.
        PointListRemoveSequentialDuplicates(Pts)

        n = Pts.Count - 1
        ReDim R.x(n), R.y(n)
        For i = 0 To n
            R.x(i) = Pts(i).X
            R.y(i) = Pts(i).Y
        Next


        ' For an inclined wall, the outline and each block are rotated by BetaWall (degrees
        ' converted to radians) about (W.X, W.Top), so that point stays fixed.
        If W.WallIsInclined = True Then
            Rotate_CoordinatesMult(R.x, R.y, W.X, W.Top, RAD(W.BetaWall))
            For Each B In R.Blocks
                B.RotateCoordinates(W.X, W.Top, RAD(W.BetaWall))
            Next
        End If

        ' R.B is the straight distance from vertex 0 to vertex n-1, rounded to 5 decimals; this
        ' needs at least two vertices.
        Dim B2 As Double = Math.Sqrt((R.x(n - 1) - R.x(0)) ^ 2 + (R.y(n - 1) - R.y(0)) ^ 2)

        R.B = Math.Round(B2, 5)
        ' A closing copy of vertex 0 is appended only when the last vertex differs from it in x or
        ' y.
        If R.x(n) <> R.x(0) Or R.y(n) <> R.y(0) Then
            n = n + 1
            ReDim Preserve R.x(n), R.y(n)
            R.x(n) = R.x(0)
            R.y(n) = R.y(0)
        End If


    End Sub

    ''' <summary>
    ''' Replaces the top of the outline with a cap. The first vertex at the highest y (iCori) drops
    ''' to TopMax - h1_cap and later vertices at that height drop to TopMax - h2_cap. Cap vertices
    ''' placed L1_cap and L2_cap from vertex 0's x are inserted right after iCori, and no closing
    ''' vertex is added.
    ''' </summary>
    Public Sub InsertCapToPath(ByRef R As RT_Wall)

        Dim p As New List(Of Dpoint)
        Dim TopMax As Double = Array_FindMax(R.y)
        Dim TopMaxCap As Double = TopMax - R.h2_cap
        Dim TopMaxCope As Double = TopMax - R.h1_cap
        Dim XLOffset As Double = R.x(0)
        Dim n As Integer = R.x.GetUpperBound(0)
        Dim iCori As Integer = 0

        ' Exact equality works because TopMax is taken from this same array.
        For i = 0 To n
            If R.y(i) = TopMax Then
                iCori = i
                Exit For
            End If

        Next

        For i = 0 To n
            Dim p0 As Dpoint = Nothing
            p0.X = R.x(i)
            p0.Y = R.y(i)
            ' No vertex before iCori can be at TopMax, since iCori is the first one.
            If R.y(i) = TopMax And i > iCori Then
                p0.Y = TopMaxCap
            End If
            If R.y(i) = TopMax And i = iCori Then
                p0.Y = TopMaxCope
            End If
            p.Add(p0)
        Next

        Dim iCount As Integer
        Dim Pcap As New List(Of Dpoint)
        ' The cap rises from the cope level at L1_cap, crosses the top, then drops on the right
        ' side at L1_cap+L2_cap to the cap level.
        Pcap.Add(New Dpoint With {
        .X = XLOffset + R.L1_cap,
        .Y = TopMaxCope
        })

        Pcap.Add(New Dpoint With {
        .X = XLOffset + R.L1_cap,
        .Y = TopMax
        })

        If R.CopeTop Then
            ' With CopeTop the top right corner is cut by a chamfer Hcope high at AngleCope
            ' degrees, with xta = right edge - Hcope/tan(angle); e.g. Hcope 0.1 at 45 degrees
            ' starts the chamfer 0.1 left of the right edge.
            Dim xta As Double = (XLOffset + R.L1_cap + R.L2_cap) - (R.Hcope / Math.Tan(Mod_Math.RAD(R.AngleCope)))
            Pcap.Add(New Dpoint With {
            .X = xta,
            .Y = TopMax
            })
            Pcap.Add(New Dpoint With {
            .X = XLOffset + R.L1_cap + R.L2_cap,
            .Y = TopMax - R.Hcope
            })
        Else
            Pcap.Add(New Dpoint With {
            .X = XLOffset + R.L1_cap + R.L2_cap,
            .Y = TopMax
            })
        End If

        Pcap.Add(New Dpoint With {
        .X = XLOffset + R.L1_cap + R.L2_cap,
        .Y = TopMaxCap
        })

        ' Walking backward keeps RemoveAt from shifting indices still to be checked. It drops
        ' consecutive equal cap points, e.g. with h1_cap 0 the first two coincide.
        iCount = Pcap.Count - 1
        For i = iCount To 1 Step -1
            If Pcap(i).X = Pcap(i - 1).X And Pcap(i).Y = Pcap(i - 1).Y Then
                Pcap.RemoveAt(i)
            End If
        Next

        ' Inserting at iCori+1+i keeps the cap points in order after the lowered iCori vertex.
        For i = 0 To Pcap.Count - 1
            p.Insert(iCori + 1 + i, Pcap(i))
        Next

        n = p.Count - 1
        ReDim R.x(n), R.y(n)
        For i = 0 To n
            R.x(i) = p(i).X
            R.y(i) = p(i).Y
        Next
    End Sub

    ''' <summary>
    ''' Needs at least two user points. R.H becomes their vertical range, and after the closed
    ''' outline is built, the edge lines and user base lines are built from it.
    ''' </summary>
    Public Sub Set_RT_WallPath_USER(ByRef R As RT_Wall, ByRef W As WallInstance, ByRef MyI As MODprojectInfo.ProjectInformation)
        Dim n As Integer = R.UserPT.Count
        If n <= 1 Then
            Exit Sub
        End If
        Dim i As Integer
        n = n - 1
        Dim TopMax As Double = R.UserPT(0).Y
        Dim TopMin As Double = R.UserPT(0).Y
        For i = 0 To n
            TopMax = Math.Max(TopMax, R.UserPT(i).Y)
            TopMin = Math.Min(TopMin, R.UserPT(i).Y)
        Next

        R.H = TopMax - TopMin

        ReDim R.x(n), R.y(n)

        ' A user point's x is shifted by W.X and its y placed so that a user Y equal to R.H lands
        ' on W.Top; e.g. H 5 and Y 2 give W.Top - 3. Only points 0 to n-1 are mapped here.
        For i = 0 To n - 1
            R.x(i) = W.X + R.UserPT(i).X
            R.y(i) = W.Top - (R.H - R.UserPT(i).Y)
        Next
        ' When the test holds, the last user point is mapped and a copy of vertex 0 is appended.
        ' Otherwise slot n itself takes vertex 0, so the last user point is not mapped.
        If R.x(0) <> R.UserPT(n).X Or R.y(0) <> R.UserPT(n).Y Then
            i = n
            R.x(i) = W.X + R.UserPT(i).X
            R.y(i) = W.Top - (R.H - R.UserPT(i).Y)

            n = n + 1
            ReDim Preserve R.x(n), R.y(n)
            R.x(n) = R.x(0)
            R.y(n) = R.y(0)
        Else
            R.x(n) = R.x(0)
            R.y(n) = R.y(0)
        End If

        ' Set_RT_Wall_Lines reads R.H and the closed outline set above.
        Set_RT_Wall_Lines(R, W)
        Set_RT_WallBaseUserLines(R)
    End Sub

    ''' <summary>
    ''' The two variants take their WallResults and WallInstance arguments in opposite order.
    ''' </summary>
    Public Sub Set_RT_Wall_Angles(ByRef R As RT_Wall, ByRef W As WallResults, ByRef Winst As WallInstance)

        If R.useUserPTS Then
            Set_RT_Wall_Angles_USER(R, Winst, W)
        Else
            Set_RT_Wall_Angles_BASE(R, W, Winst)
        End If
    End Sub
    ''' <summary>
    ''' Walks the left face (vertices up to xTop) and the right face (xBot through jBot) and writes
    ''' each non-horizontal segment's angle to BL or BR at every EL elevation the segment spans; for
    ''' Type 14 it then refines BL.
    ''' </summary>
    Public Sub Set_RT_Wall_Angles_BASE(ByRef R As RT_Wall, ByRef W As WallResults, ByRef Winst As WallInstance)
        Dim xTop, iTop As Integer
        Dim xBot As Integer
        Dim jBot As Integer
        Dim Angulo As Double
        Dim i As Integer
        Dim jj As Integer
        Dim dY1, ddX, dY2, dX2 As Double

        iTop = 0
        ' xTop is the first vertex at W.Top to 4 decimals; when found, the inclined search is
        ' skipped, and when not found xTop stays 0.
        For i = 0 To R.x.GetUpperBound(0)
            If Math.Round(R.y(i), 4) = Math.Round(W.Top, 4) Then
                xTop = i
                GoTo FindTop
            End If
        Next

        ' After rotation no vertex may sit exactly at W.Top. For a positive BetaWall the first
        ' vertex at or above W.Top is used; otherwise it is the first vertex at or above the line
        ' through (W.X, W.Top) with slope tan(BetaWall).
        If Winst.WallIsInclined = True And Winst.BetaWall <> 0 Then
            If xTop = 0 Then
                Dim yLim As Double
                If Winst.BetaWall > 0 Then
                    For i = 0 To R.x.GetUpperBound(0)

                        If R.y(i) >= Math.Round(W.Top, 4) Then
                            xTop = i
                            Exit For
                        End If
                    Next

                Else
                    For i = 0 To R.x.GetUpperBound(0)
                        yLim = W.Top + (R.x(i) - W.X) * Math.Tan(RAD(Winst.BetaWall))
                        If R.y(i) >= Math.Round(yLim, 4) Then
                            xTop = i
                            Exit For
                        End If

                    Next
                End If
            End If

        End If

FindTop:
        ' The right face starts one vertex after the top. jBot is the first later vertex at the
        ' base elevation W.Top - W.L to 3 decimals, or the last vertex when none matches.
        xBot = xTop + 1

        For i = xBot To R.x.GetUpperBound(0)
            If Math.Round(R.y(i), 3) = Math.Round(W.Top - W.L, 3) Then
                jBot = i
                GoTo FindL
            End If
        Next
        jBot = R.x.GetUpperBound(0)
FindL:

        dY1 = R.y(xTop)
        jj = xTop
        dY2 = R.y(jj - 1)

        ' On the left face, a segment's angle is atan(dy/dx), or pi/2 (Asin(1)) when vertical.
        ' Only rising segments match (dY1 <= EL <= dY2), and a later segment overwrites an earlier
        ' one at shared elevations. Example: (0,5) to (0.5,10) gives atan(10), about 84.3 degrees,
        ' for every EL from 5 to 10.
        For jj = 0 To xTop - 1

            dY1 = R.y(jj)
            dY2 = R.y(jj + 1)

            If dY1 <> dY2 Then
                Angulo = Math.Asin(1)
                If R.x(jj + 1) <> R.x(jj) Then
                    ddX = (dY2 - dY1) / ((R.x(jj + 1) - R.x(jj)))
                    Angulo = Math.Atan(ddX)
                End If
                For i = 0 To W.Nd()

                    If W.EL(i) <= dY2 And W.EL(i) >= dY1 Then
                        W.BL(i) = Angulo
                    End If
                Next
            End If

        Next

        dY1 = R.y(xBot)
        jj = xBot
        dY2 = R.y(jj + 1)

        ' On the right face the slope sign is flipped, so a segment whose x grows as y falls gets
        ' a positive angle; e.g. (1,10) to (1.5,5) gives atan(10). Only falling segments match.
        For jj = xBot To jBot - 1

            dY1 = R.y(jj)
            dY2 = R.y(jj + 1)

            If dY1 <> dY2 Then
                Angulo = Math.Asin(1)
                If R.x(jj + 1) <> R.x(jj) Then
                    dX2 = -(dY2 - dY1) / ((R.x(jj + 1) - R.x(jj)))
                    Angulo = Math.Atan(dX2)
                End If
                For i = 0 To W.Nd()
                    If W.EL(i) <= dY1 And W.EL(i) >= dY2 Then
                        W.BR(i) = Angulo
                    End If

                Next
            End If

        Next

        ' With a key, both faces are set vertical from the index Find_iAtEL returns for elevation
        ' W.Top - R.H through Nd.
        If R.UseKey Then
            jj = Find_iAtEL(W, W.Top - R.H)

            For i = jj To W.Nd()
                W.BL(i) = Math.PI / 2
                W.BR(i) = Math.PI / 2
            Next
        End If
        ' A negative BL comes from a rising left segment whose x decreases. xLeft is the first
        ' vertex at or above EL(i). BL(i) becomes the chord angle from xLeft back to the nearest
        ' earlier vertex jj whose segment to jj+1 has a non-negative angle and a larger sine (to 4
        ' decimals) than the segment ending at xLeft. With xLeft equal to 1, the first segment's
        ' angle is used.
        If R.Type = 14 Then 'pantalla pilotes
            For i = 0 To W.BL.GetUpperBound(0)
                If W.BL(i) < 0 Then
                    Dim xLeft As Integer = -1
                    ' If no vertex qualifies, the For leaves xLeft one past its bound, which is
                    ' the upper bound of R.y.
                    For xLeft = 0 To R.y.GetUpperBound(0) - 1
                        If R.y(xLeft) >= W.EL(i) Then
                            Exit For
                        End If

                    Next
                    If xLeft > 1 Then
                        Dim Angulo2 As Double

                        Dim Angulo3 As Double = Mod_Math.FindAnglefromX(R.x(xLeft), R.y(xLeft), R.x(xLeft - 1), R.y(xLeft - 1))
                        For jj = xLeft - 1 To 0 Step -1
                            Angulo2 = Mod_Math.FindAnglefromX(R.x(jj + 1), R.y(jj + 1), R.x(jj), R.y(jj))
                            If Angulo2 < 0 Then Continue For
                            If Math.Round(Math.Sin(Angulo2), 4) > Math.Round(Math.Abs(Math.Sin(Angulo3)), 4) Then
                                Dim Angulo4 As Double = Mod_Math.FindAnglefromX(R.x(xLeft), R.y(xLeft), R.x(jj), R.y(jj))
                                W.BL(i) = Angulo4
                                Exit For
                            End If
                        Next
                    ElseIf xLeft = 1 Then
                        Dim Angulo3 As Double = Mod_Math.FindAnglefromX(R.x(xLeft), R.y(xLeft), R.x(xLeft - 1), R.y(xLeft - 1))
                        W.BL(i) = Angulo3
                    End If

                End If
            Next i

            ' For an inclined Type 14 wall, each BL equal to the wall inclination (abs of tan, to
            ' 4 decimals) becomes the largest chord angle above BetaWall from vertex iSt-1 to a
            ' vertex up to xtopW whose chord crosses none of the segments between them.
            If Winst.WallIsInclined And Winst.BetaWall <> 0 Then
                Dim xtopW As Integer = R.ReturnTopLeftWallPT(Winst)
                Dim ang2 As Double = Math.Round(Math.Abs(Math.Tan(Mod_Math.RAD(Winst.BetaWall))), 4)
                Dim aTheta As Double = Mod_Math.RAD(Winst.BetaWall)
                For jj = W.BL.GetUpperBound(0) To 0 Step -1
                    If Math.Round(Math.Abs(Math.Tan(W.BL(jj))), 4) = ang2 Then
                        'Find corresponding station R.x
                        Dim iSt As Integer = R.FindRTPointFromLeft(W.EL(jj))
                        If iSt < xtopW - 1 And iSt > 0 Then
                            Dim Ang As Double = aTheta
                            ' If the segment ending at iSt is not at the wall inclination, the
                            ' chords start one vertex later.
                            If Math.Round(Mod_Math.FindAnglefromX(R.x(iSt), R.y(iSt), R.x(iSt - 1), R.y(iSt - 1)), 4) <> Math.Round(aTheta, 4) Then

                                iSt = iSt + 1
                            End If


                            Dim AngD As Double = aTheta
                            Dim bw As Boolean
                            ' AngD only grows, so the last accepted chord is the largest clear
                            ' angle found.
                            For ix = iSt + 1 To xtopW
                                Ang = Mod_Math.FindAnglefromX(R.x(ix), R.y(ix), R.x(iSt - 1), R.y(iSt - 1))
                                If Ang <= AngD Then Continue For
                                'chequear que no intersecta
                                Dim bIntersect As Boolean = False
                                ' Each candidate chord is tested against the segments lying
                                ' between its ends, and a single intersection rejects it.
                                For ib = iSt + 1 To ix - 1
                                    bIntersect = Mod_Math.LineSegmentsIntersectLine1InMiddle(R.x(ix), R.y(ix), R.x(iSt - 1), R.y(iSt - 1), R.x(ib - 1), R.y(ib - 1), R.x(ib), R.y(ib), 5)
                                    If bIntersect Then Exit For
                                Next
                                If Not bIntersect Then
                                    AngD = Ang
                                    bw = True

                                End If
                            Next
                            If bw Then
                                W.BL(jj) = AngD
                            End If

                        End If

                    End If
                Next

                ' Removes one-sample spikes: when both neighbours agree and the middle differs,
                ' the middle takes their value and the next index is skipped; e.g. a, b, a becomes
                ' a, a, a. BL(0), BL(1) and the last two entries are never changed here.
                For jj = 2 To W.BL.GetUpperBound(0) - 2
                    If W.BL(jj - 1) = W.BL(jj + 1) And W.BL(jj) <> W.BL(jj - 1) Then
                        W.BL(jj) = W.BL(jj - 1)
                        jj = jj + 1

                    End If
                Next

                ' A value differing from both of its unequal neighbours takes the value below it,
                ' e.g. a, b, c becomes a, a, c. The jj+1 combined with Step -1 revisits the same
                ' index once, and it then no longer matches. Only indices 5 to UBound-2 change.
                For jj = W.BL.GetUpperBound(0) - 2 To 5 Step -1
                    If W.BL(jj - 1) <> W.BL(jj + 1) Then
                        If W.BL(jj) <> W.BL(jj - 1) And W.BL(jj) <> W.BL(jj + 1) Then
                            W.BL(jj) = W.BL(jj - 1)
                            jj = jj + 1

                        End If
                    End If

                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Uses W (WallInstance) for Top and L. xTop is the first vertex at or above W.Top, the right
    ''' face starts at xTop itself, and jBot falls back to the vertex before the closing copy. No
    ''' key or Type 14 handling follows.
    ''' </summary>
    Public Sub Set_RT_Wall_Angles_USER(ByRef R As RT_Wall, ByRef W As WallInstance, ByRef Wres As WallResults)
        Dim xTop, iTop As Integer
        Dim xBot As Integer
        Dim jBot As Integer
        Dim Angulo As Double
        Dim i As Integer
        Dim jj As Integer

        Dim dY1, ddX, dY2, dX2 As Double

        iTop = 0
        For i = 0 To R.x.GetUpperBound(0)
            ' W.Top is rounded to 3 decimals here, with halves going to even.
            If Math.Round(R.y(i), 3) >= Math.Round(W.Top, 3) Then
                xTop = i
                Exit For
            End If
        Next

        xBot = xTop
        For i = xBot To R.x.GetUpperBound(0)
            If Math.Round(R.y(i), 5) = Math.Round(W.Top - W.L, 5) Then
                jBot = i
                GoTo FindL
            End If
        Next
        jBot = R.x.GetUpperBound(0) - 1
FindL:

        dY1 = R.y(xTop)
        jj = xTop
        dY2 = R.y(jj - 1)

        For jj = 0 To xTop - 1

            dY1 = R.y(jj)
            dY2 = R.y(jj + 1)

            If dY1 <> dY2 Then
                Angulo = Math.Asin(1)
                If R.x(jj + 1) <> R.x(jj) Then
                    ddX = (dY2 - dY1) / ((R.x(jj + 1) - R.x(jj)))
                    Angulo = Math.Atan(ddX)
                End If
                ' The left-face loop runs over all of Wres.EL, while the right-face loop below
                ' stops at W.Nd.
                For i = 0 To Wres.EL.GetUpperBound(0)

                    If Wres.EL(i) <= dY2 And Wres.EL(i) >= dY1 Then
                        Wres.BL(i) = Angulo
                    End If
                Next
            End If

        Next

        dY1 = R.y(xBot)
        jj = xBot
        dY2 = R.y(jj + 1)

        For jj = xBot To jBot - 1

            dY1 = R.y(jj)
            dY2 = R.y(jj + 1)

            If dY1 <> dY2 Then
                Angulo = Math.Asin(1)
                If R.x(jj + 1) <> R.x(jj) Then
                    dX2 = -(dY2 - dY1) / ((R.x(jj + 1) - R.x(jj)))
                    Angulo = Math.Atan(dX2)
                End If
                For i = 0 To W.Nd
                    If Wres.EL(i) <= dY1 And Wres.EL(i) >= dY2 Then
                        Wres.BR(i) = Angulo
                    End If

                Next
            End If

        Next

    End Sub

    ''' <summary>
    ''' Sets every BL and BR entry to vertical (pi/2). For an inclined wall BetaWall is added to the
    ''' left angle and subtracted from the right, e.g. 10 degrees gives 100 left and 80 right,
    ''' stored in radians.
    ''' </summary>
    Public Sub Set_InclinedWallB(ByRef MyW As WallResults, ByRef W As WallInstance)
        Dim alphaL As Double = Math.PI / 2
        Dim alphaR As Double = Math.PI / 2
        If W.WallIsInclined = True Then
            alphaL += W.BetaWall * Math.PI / 180
            alphaR += -W.BetaWall * Math.PI / 180

        End If


        For N As Integer = 0 To MyW.BL.GetUpperBound(0)
            MyW.BL(N) = alphaL
            MyW.BR(N) = alphaR
        Next N
    End Sub

    ''' <summary>
    ''' Splits each outline edge into np+1 evenly spaced points in R.RL(i), spaced near R.H / W.Nd,
    ''' and stores per point the edge angle, direction signs and bottom/key flags. It needs a closed
    ''' outline and sets W.Nd and R.H when they are 0.
    ''' </summary>
    Public Sub Set_RT_Wall_Lines(ByRef R As RT_Wall, ByRef W As WallInstance)
        Dim i, n As Integer
        Dim j As Integer
        Dim m As Integer
        Dim np As Integer
        Dim DX, DY As Double
        Dim DYm As Double
        Dim L As Double
        Dim Dip As Double
        Dim xinc As Integer
        Dim yinc As Integer
        Dim bAbsoluteMaxElmSize As Integer = 5

        ' RL gets one entry per edge, j edges for j+1 vertices. The last edge runs back to vertex
        ' 0 rather than to the closing copy at j.
        j = R.x.GetUpperBound(0)
        ReDim R.RL(j - 1)

        ' The defaults are W.Nd 100 when it is 0, and R.H equal to W.L, or 15 if that is still 0.
        If W.Nd = 0 Then
            W.Nd = 100
        End If


        If R.H = 0 Then
            R.H = W.L
        End If

        If R.H = 0 Then R.H = 15
        DY = R.H / W.Nd
        Dim e As Boolean = False
        Dim q As Boolean
        For i = 0 To j - 1
            n = i + 1
            If i = j - 1 Then
                n = 0


            End If

            L = Math.Sqrt((R.x(n) - R.x(i)) ^ 2 + (R.y(n) - R.y(i)) ^ 2)
            ' A zero-length edge keeps its RL entry empty (Nothing arrays, np 0);
            ' Sort_RT_Wall_Points and the loops below test for Nothing.
            If L = 0 Then
                Continue For
            End If
            ' Assigning to Integer rounds the count (to even on .5), and at least 5 divisions
            ' apply. With DY 0.1, an edge of L 2.34 gives np 23 and an edge of L 0.3 gives np 5.
            np = L / DY
            np = Math.Max(bAbsoluteMaxElmSize, np)
            DX = (R.x(n) - R.x(i)) / np
            DYm = (R.y(n) - R.y(i)) / np
            R.RL(i).np = np
            ReDim R.RL(i).xp(np), R.RL(i).yp(np), R.RL(i).xDir(np), R.RL(i).yDir(np), R.RL(i).an(np)
            ReDim R.RL(i).xDir(np), R.RL(i).yDir(np), R.RL(i).IsAtBot(np), R.RL(i).IsKey(np)
            ' xinc and yinc are the signs of sin and -cos of the angle from FindAnglefromX. A
            ' vertical edge gets yinc 0 through the x check, whatever its computed cosine.
            Dip = FindAnglefromX(R.x(n), R.y(n), R.x(i), R.y(i))

            Dim Sen1 As Double = System.Math.Sin(Dip)

            If (Sen1 < 0.0) Then
                xinc = -1

            ElseIf (Sen1 = 0.0) Then
                xinc = 0

            ElseIf (Sen1 > 0.0) Then
                xinc = 1

            End If
            Dim Cos1 As Double = -System.Math.Cos(Dip)

            If (Cos1 < 0.0) Then
                yinc = -1

            ElseIf (Cos1 = 0.0) Then
                yinc = 0

            ElseIf (Cos1 > 0.0) Then
                yinc = 1

            End If
            If R.x(n) = R.x(i) Then yinc = 0
            q = False
            e = False
            ' IsAtBot requires both ends at or below vertex 0's height, and IsKey also requires a
            ' non-horizontal edge. On user outlines an edge with yinc -1 is never at the bottom.
            If R.y(i) <= R.y(0) And R.y(n) <= R.y(0) And L > 0.0 Then
                q = True
                If R.y(i) <> R.y(n) Then
                    e = True
                End If
            End If

            If R.useUserPTS Then

                If yinc < 0 Then q = False
            End If
            ' Every point on an edge gets the same angle, signs and flags, so only xp and yp
            ' depend on m; m = np lands on the end vertex.
            For m = 0 To np


                R.RL(i).xp(m) = R.x(i) + DX * m
                R.RL(i).yp(m) = R.y(i) + DYm * m
                R.RL(i).an(m) = Dip
                R.RL(i).xDir(m) = xinc
                R.RL(i).yDir(m) = yinc
                R.RL(i).IsKey(m) = e
                R.RL(i).IsAtBot(m) = q

            Next m


        Next i

        ' Sorting comes first because the Type 14 passes below compare yp(0) with yp(np).
        Call Sort_RT_Wall_Points(R)
        If R.Type = 14 Then
            Set_RT_SegmentWallInclinationAngles(R, W)
            ' For an inclined Type 14 wall, the whole last edge is flagged as bottom with no
            ' horizontal direction.
            If W.WallIsInclined Then
                j = R.RL.GetUpperBound(0)
                If R.RL(j).IsAtBot IsNot Nothing Then
                    n = R.RL(j).IsAtBot.GetUpperBound(0)
                    For i = 0 To n
                        R.RL(j).IsAtBot(i) = True
                        R.RL(j).xDir(i) = 0
                    Next

                End If
            End If


            ' m marks the first edge reaching W.Top (its end point or its start vertex, to 3
            ' decimals). Edges before it that run toward smaller x and y, with yDir 1, get xDir 0.
            For i = 0 To R.RL.GetUpperBound(0)

                n = R.RL(i).np
                If R.RL(i).yp IsNot Nothing Then
                    If Math.Round(R.RL(i).yp(n), 3) >= Math.Round(W.Top, 3) Or Math.Round(R.y(i), 3) >= Math.Round(W.Top, 3) Then
                        m = i
                        Exit For
                    End If

                    If R.RL(i).xp(0) > R.RL(i).xp(n) Then
                        If R.RL(i).yp(0) > R.RL(i).yp(n) And R.RL(i).yDir(0) = 1 Then
                            ArraySetVal(R.RL(i).xDir, 0)
                        End If
                    End If

                End If
            Next

            ' From m up to the first bottom edge, edges with decreasing x, increasing y and yDir 1
            ' get xDir 0.
            For i = m To R.RL.GetUpperBound(0) - 1

                If R.RL(i).IsAtBot IsNot Nothing Then
                    If R.RL(i).IsAtBot(0) = True Then
                        Exit For
                    End If
                    n = R.RL(i).np

                    If R.RL(i).xp(0) > R.RL(i).xp(n) Then
                        If R.RL(i).yp(0) < R.RL(i).yp(n) And R.RL(i).yDir(0) = 1 Then
                            ArraySetVal(R.RL(i).xDir, 0)
                        End If
                    End If

                End If

            Next

        End If
        ' The six reinforcement arrays are resized to RL's bound, and new entries copy the last
        ' original one; e.g. bound 2 to 4 fills entries 3 and 4 from entry 2. A smaller RL
        ' truncates them.
        If R.REB IsNot Nothing Then
            If R.REB.GetUpperBound(0) <> R.RL.GetUpperBound(0) Then
                n = R.REB.GetUpperBound(0)
                j = R.RL.GetUpperBound(0)
                ReDim Preserve R.REB_Use(j), R.REB(j), R.REB_S(j), R.REB_C(j), R.REB_N(j), R.REB_Ast(j)
                If n < j Then
                    For i = n + 1 To j
                        R.REB_Use(i) = R.REB_Use(n)
                        R.REB(i) = R.REB(n)
                        R.REB_S(i) = R.REB_S(n)
                        R.REB_C(i) = R.REB_C(n)
                        R.REB_N(i) = R.REB_N(n)
                        R.REB_Ast(i) = R.REB_Ast(n)
                    Next
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Scans the left face up to the first vertex at W.Top (4 decimals), doing nothing if there is
    ''' none. For each edge j to j+1, at the first chord from j to a later vertex before xLeft with
    ''' a smaller cosine, the an values of edges j to jj-1 with non-zero xDir become the chord
    ''' angle. It relies on RL from Set_RT_Wall_Lines.
    ''' </summary>
    Public Sub Set_RT_SegmentWallInclinationAngles(ByRef R As RT_Wall, ByRef W As WallInstance)

        Dim xLeft As Integer = -1
        For j = 0 To R.x.GetUpperBound(0) - 1
            If Math.Round(R.y(j), 4) = Math.Round(W.Top, 4) Then
                xLeft = j
                Exit For
            End If

        Next

        If xLeft < 0 Then Exit Sub

        Dim i As Integer
        For j = 0 To xLeft - 2
            ' i tracks j + 1, the end vertex of edge j.
            i = i + 1
            Dim Ang2 As Double = FindAnglefromX(R.x(i), R.y(i), R.x(j), R.y(j))
            Dim cos1 As Double = Math.Cos(Ang2)
            For jj = j + 2 To xLeft - 1

                Dim Ang3 As Double = FindAnglefromX(R.x(jj), R.y(jj), R.x(j), R.y(j))
                Dim cos3 As Double = Math.Cos(Ang3)

                If cos3 < cos1 Then
                    For [iS] = j To jj - 1
                        If R.RL([iS]).xDir(0) <> 0 Then
                            ArraySetVal(R.RL([iS]).an, Ang3)
                        End If
                    Next
                    Exit For
                End If

            Next

        Next


    End Sub

    ''' <summary>
    ''' Horizontal edges are reordered to run toward increasing x, and sloped edges to run from
    ''' higher to lower y; vertical edges stay as built. Only xp and yp are reversed, which is
    ''' enough because the other per-point arrays hold one value for the whole edge.
    ''' </summary>
    Public Sub Sort_RT_Wall_Points(ByRef R As RT_Wall)

        Dim n As Integer = R.RL.GetUpperBound(0)
        Dim i As Integer

        For j = 0 To n
            Dim np As Integer
            Dim xp1() As Double
            Dim yp1() As Double
            If R.RL(j).xp Is Nothing Then Continue For


            np = R.RL(j).xp.GetUpperBound(0)
            If R.RL(j).yp(0) = R.RL(j).yp(np) And R.RL(j).xp(0) <> R.RL(j).xp(np) Then
                If R.RL(j).xp(0) > R.RL(j).xp(np) Then
                    ' Copying first keeps values from being overwritten during the reversal.
                    ReDim xp1(np), yp1(np)
                    For i = 0 To np
                        xp1(i) = R.RL(j).xp(i)
                        yp1(i) = R.RL(j).yp(i)
                    Next
                    For i = 0 To np
                        R.RL(j).xp(i) = xp1(np - i)
                        R.RL(j).yp(i) = yp1(np - i)
                    Next


                End If

            ElseIf R.RL(j).yp(0) <> R.RL(j).yp(np) And R.RL(j).xp(0) <> R.RL(j).xp(np) Then
                If R.RL(j).yp(0) < R.RL(j).yp(np) Then
                    ReDim xp1(np), yp1(np)
                    For i = 0 To np
                        xp1(i) = R.RL(j).xp(i)
                        yp1(i) = R.RL(j).yp(i)
                    Next
                    For i = 0 To np
                        R.RL(j).xp(i) = xp1(np - i)
                        R.RL(j).yp(i) = yp1(np - i)
                    Next
                End If
            End If

        Next


    End Sub


End Module
