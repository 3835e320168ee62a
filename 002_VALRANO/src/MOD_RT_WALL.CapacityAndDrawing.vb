' Computes concrete shear capacity at each station of a retaining wall, derives minimum and
' provided shrinkage steel, classifies where a point lies on the wall's outline polygon, and draws
' the wall with GDI+. The capacity routine rebuilds one reusable concrete section at each
' station's elevation, converts it to the requested units, and writes one capacity value into both
' the left and right result arrays. The point routines first get the wall's horizontal span at the
' point's elevation, then its vertical span at the point's X. The drawing routines map model
' coordinates to pixels as Xo + (x - Xmin) * ScaleX and Yo + (Ymax - y) * ScaleY, so larger
' elevations appear higher on screen. They draw only when ReverseY is set.
Imports System.Drawing.Drawing2D

Partial Module MOD_RT_WALL


#Region "Vcapacity Calculation"
    ''' <summary>
    ''' For load combination MyN, works through every station 0..MyW.Nd and stores the concrete
    ''' shear capacity there. ACS is created once and refilled at each station by
    ''' RT_Wall_GetSlabAtZ.
    ''' </summary>
    Public Sub Vcapacity_RetainingWall(ByRef MyW As MOD_WallTemplate.WallResults,
                                       ByRef MyP() As Double,
                                       ByVal MyN As Integer,
                                       ByRef MyU As Integer,
                                       ByRef DS As MOD_DesignSectionClass.DesignSection,
                                       ByRef R As RT_Wall,
                                       ByRef CC As MOD_Concrete.ConcreteCode,
                                       ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim ACS As MOD_ConcreteSections.ConcreteSection
        Dim i As Integer
        Dim FactorShear As Double = 1
        Dim FactorMoment As Double = 1
        Dim FactorAxial As Double = 1
        Dim V As Double
        Dim RatioVpositive As Double
        Dim RatioVnegative As Double
        Dim Vmax As Double
        Dim Cap As Double
        Dim FC As Double
        Dim FY As Double
        Dim UC As UnitConversion
        Dim FvallowConc As Double

        'toujours prendre la plus grande valeur de II et JJ
        ACS = New MOD_ConcreteSections.ConcreteSection(0)
        ' The allowable concrete shear stress is read once and then rescaled at each station
        ' through FactorShear.
        FvallowConc = CC.Fv

        ' UC is built only when MyU >= 2, converting from UnitConvert(MyU - 1) to UnitConvert(0).
        ' For MyU of 0 or 1 the three factors stay at their initial value of 1 and no conversion
        ' is applied.
        If MyU >= 2 Then UC = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0))
        For i = 0 To MyW.Nd
            ' The section is rebuilt at this station's elevation MyW.EL(i) from the wall's
            ' concrete and rebar material entries, so ACS describes only the current station.
            Call RT_Wall_GetSlabAtZ(
                    R,
                    MyW.EL(i),
                    ACS,
                    DS.ProjectInfo.UnitSystem,
                    P3.Concrete(R.ConcMatIndex).Fc,
                    P3.RebarSteel(R.ConcSteelIndex).Fb,
                    P3.Concrete(R.ConcMatIndex).E,
                    P3.RebarSteel(R.ConcSteelIndex).E,
                    P3.GeneralInfo)
            If MyU >= 2 Then
                ' The conversion is applied right after each rebuild, so each station's section is
                ' converted exactly once. The factors get the same values on every pass.
                ACS.ModifyUnits(UC, False)
                FactorShear = 1 / UC.F
                FactorAxial = UC.F
                FactorMoment = UC.M
            End If

            V = Math.Max(Math.Abs(MyW.VI(i, MyN)), Math.Abs(MyW.VJ(i, MyN)))
            If V > 0 Then
                RatioVpositive = Math.Abs(MyW.VI(i, MyN)) / V
                RatioVnegative = Math.Abs(MyW.VJ(i, MyN)) / V
                If RatioVpositive = 1 Then
                    Vmax = MyW.VI(i, MyN)
                Else
                    Vmax = MyW.VJ(i, MyN)
                End If
            Else
                Vmax = 0
            End If


            ' FactorShear is 1 / UC.F when converting, so the stress factor is scaled by the
            ' inverse of the force factor.
            FC = FactorShear * FvallowConc


            ' Moment, shear and axial load are converted before the call, and the shear uses the
            ' same force factor as the axial load. The axial-load switch is read from staging 0
            ' for combination MyN. The returned value is scaled by FC.
            Cap = FC * Vconc_Cap_Rect(ACS, 0, 0, FactorMoment * MyW.M(i, MyN), FactorAxial * Vmax, FactorAxial * MyW.P(i, MyN), DS.Staging(0).S(MyN).UseWallAxial, False)
            ' The same capacity is written to the left and right arrays.
            MyW.VultL(i, MyN) = Cap
            MyW.VultR(i, MyN) = Cap

        Next i

    End Sub

#End Region


#Region "Find Min steel and position"
    ''' <summary>
    ''' Sets AsShrinkageMin to the larger of two areas: a ratio times the section area, and one bar
    ''' area times the bar count along the used perimeter. It then sets REB_ShrinkAS and nRshrink
    ''' from the shrinkage bars actually placed on the used sides.
    ''' </summary>
    Public Sub ShrinkageAsMin_RT_Wal(ByRef R As RT_Wall,
                                     ByRef Fc As Double,
                                     ByRef Fy As Double,
                                     ByRef MyU As Integer,
                                     ByRef Icode As Integer,
                                     ByRef MyI As ProjectInformation)

        Dim i As Integer
        Dim SForCalc As Double
        Dim Ascrit As Double
        Dim As1 As Double
        Dim L1 As Double
        Dim CoverL As Double
        Dim FY_Av As Double
        ' j is the length factor: 12 by default, or MyI.ConvLD when MyU >= 2. The area is
        ' multiplied by j squared and the perimeter by j. Example: a region area of 10 with j = 12
        ' gives L1 = 1440.
        Dim j As Double = 12
        Dim nT As Integer
        Dim nTn As Integer
        Dim nShr As Integer
        Dim Apert As Double
        If MyU >= 2 Then j = MyI.ConvLD
        With R
            L1 = Region_Area(.x, .y, True)
            L1 = L1 * j ^ 2
            ' FY_Av starts at zero here and is used next as the divisor of the perimeter, so the
            ' bar count depends on the value it holds after this call.
            Ascrit = ShrinkageReinforcementRatio(Icode, Fy, Fc, MyU, FY_Av, .UseGFRP, MOD_GFRP_Material.GFRP_Materials(.GFRPmatIndex), R.REB_Shrink, MyI)
            As1 = L1 * (Ascrit)
            CoverL = Region_Perimeter(.x, .y, True, .REB_Use)
            CoverL = CoverL * j
            ' CInt rounds to the nearest integer, with halves going to the even number. Example:
            ' CoverL = 125 and FY_Av = 10 give 12.5, so nT = 12.
            nT = CInt(CoverL / FY_Av)
            Apert = .REB_Shrink.Ast * nT
            ' The minimum is whichever is larger: the perimeter-based bar area or the ratio-based
            ' area.
            SForCalc = Math.Max(Apert, As1)
            .AsShrinkageMin = SForCalc

            ' Only sides flagged in REB_Use add their shrinkage bars. Each side contributes one
            ' more than the upper bound of its REB_ShrX(i).X array. nShr starts at zero.
            For i = 0 To .REB_Use.GetUpperBound(0)
                If .REB_Use(i) Then
                    nTn = .REB_ShrX(i).X.GetUpperBound(0) + 1
                    nShr += nTn
                End If
            Next
            .REB_ShrinkAS = .REB_Shrink.Ast * nShr
            .nRshrink = nShr
        End With
    End Sub
#End Region


#Region "Check Sections and Point"

    'Find the suspected positions of a point with respect co Coordinate System
    Public Function Detect_RT_Wall_POS(ByRef R As RT_Wall,
                                       ByVal X As Double,
                                       ByVal Y As Double) As Integer


        'the point with coordinates X,Y  can be found inside the retaining wall polygon
        Dim FlagPos As Boolean = False
        ' Returns -1 when the point lies outside the horizontal span at its elevation. Otherwise
        ' it returns a position code chosen from the equality tests below.
        Dim Flagx As Boolean = False
        Dim pos As Integer = -1
        Dim i As Integer
        Dim u As Integer
        Dim ux As Double
        Dim uy As Double
        ' The bounding box of all vertices starts from vertex 0 and widens over vertices 1 to the
        ' last.
        Dim MaxY As Double = R.y(0)
        Dim MinY As Double = R.y(0)
        Dim MinX As Double = R.x(0)
        Dim MaxX As Double = R.x(0)
        Dim xMIN As Double
        Dim xMAX As Double
        Dim yMin As Double
        Dim yMAX As Double


        For u = 1 To R.x.GetUpperBound(0)
            uy = R.y(u)
            MaxY = Math.Max(MaxY, uy)
            MinY = Math.Min(MinY, uy)
            ux = R.x(u)
            MinX = Math.Min(MinX, ux)
            MaxX = Math.Max(MaxX, ux)
        Next


        ' xMIN and xMAX receive the outline's horizontal limits at elevation Y. Both bounds are
        ' inclusive.
        Flagx = Find_RT_Xlimits_AtEL(R, Y, xMIN, xMAX)
        If Flagx Then
            If X >= xMIN And X <= xMAX Then

                Try
                    ' A positive result from the re-entrant test is returned as the code directly.
                    ' An exception here is ignored, and classification continues with the span
                    ' tests.
                    u = Inter_ClosePath_ReEntrant(R.x, R.y, X, Y)
                    If u > 0 Then
                        pos = u
                        Return pos
                    End If
                Catch ex As Exception

                End Try


                ' yMin and yMAX receive the two vertical limits at X, returned in the YT and YB
                ' positions. pos 0 stands for a point strictly inside the outline.
                FlagPos = Find_RT_Ylimits_AtX(R, X, yMin, yMAX)
                If FlagPos Then
                    pos = 0
                    'Exactly on Y tops or Bottom
                    If Y = yMin Then
                        ' On the yMin limit the default code is 1. The cases below refine it.
                        pos = 1
                        If (Y = MaxY) And (X = xMAX) Then
                            pos = 2
                            Return pos
                        End If
                        ' At the yMin limit and the bounding box's right edge, vertices are
                        ' searched from last to first for this exact point. The code is 2 if the
                        ' edge arriving at that vertex is horizontal and 3 otherwise. If no vertex
                        ' matches, the code is 2.
                        If (Y = yMin) And (X = MaxX) Then
                            u = R.x.GetUpperBound(0)
                            For i = u To 1 Step -1
                                If (X = R.x(i)) And (Y = R.y(i)) Then
                                    If (R.y(i) = R.y(i - 1)) Then
                                        pos = 2
                                    Else
                                        pos = 3
                                    End If
                                    Return pos
                                End If
                            Next
                            pos = 2
                            Return pos
                        End If

                        ' At the bounding box's left edge only vertex 1 is tested. The code is 8
                        ' if the segment from vertex 1 to vertex 2 is horizontal and 7 otherwise.
                        ' Any other point there gets 8.
                        If (Y = yMin) And (X = MinX) Then
                            If X = R.x(1) And Y = R.y(1) Then
                                If R.y(2) = R.y(1) Then
                                    pos = 8
                                Else
                                    pos = 7
                                End If
                            Else
                                pos = 8
                            End If
                            Return pos
                        End If


                        If (Y = MaxY) And (X = xMIN) Then
                            pos = 8
                            Return pos
                        End If

                        ' On the left limit, 7 is stored without returning, so the yMAX tests
                        ' below can still replace it. On the right limit, 3 is returned at once.
                        Select Case X
                            Case xMIN
                                pos = 7
                            Case xMAX
                                pos = 3
                                Return pos
                        End Select
                    End If

                    'check for Y =B
                    If (Y = yMAX) Then
                        ' On the yMAX limit the code is 5, or 4 at the right limit, or 6 at the
                        ' left limit. Both branches give the same result whether or not Y also
                        ' equals MinY.
                        pos = 5  '5
                        If (X = xMAX And Y = MinY) Then

                            pos = 4 '4

                        ElseIf (X = xMIN And Y = MinY) Then
                            pos = 6  '6
                        Else
                            If (X = xMIN) Then
                                pos = 6
                            ElseIf (X = xMAX) Then
                                pos = 4
                            End If

                        End If
                    Else
                        ' Points not on yMAX land here, including points on yMin whose code 1 or 7
                        ' was set above. A code from above survives unless one of these tests
                        ' replaces it.
                        If (X = xMIN) Then
                            pos = 7
                        ElseIf (X = xMAX) Then
                            pos = 3
                        Else
                            For u = 0 To R.x.GetUpperBound(0) - 1
                                ' Only horizontal edges lying at height Y are tested. Edge
                                ' direction decides the code. Example: edge (0,0)→(4,0) with point
                                ' (2,0) returns 1. Edge (4,5)→(0,5) with point (2,5) sets 5, and
                                ' the search continues.
                                If R.y(u) = R.y(u + 1) Then
                                    If R.y(u) = Y Then
                                        'check if X is in between X(i) and X(i+1)
                                        If R.x(u) < X And X < R.x(u + 1) Then
                                            pos = 1
                                            Return pos
                                        End If
                                        'test if X= X(i+1)
                                        If X = R.x(u + 1) And X = R.x(0) + R.Xh Then
                                            pos = 12
                                            Return pos
                                        End If

                                        If R.x(u) > X And X > R.x(u + 1) Then
                                            pos = 5
                                        End If
                                    End If
                                End If
                            Next

                        End If
                    End If
                End If
            End If
        End If

        Return pos
    End Function
    Public Function Detect_RT_Wall(ByRef R As RT_Wall,
                                   ByVal X As Double,
                                   ByVal Y As Double) As Boolean

        'the point with coordinates X,Y  can be found inside the retaining wall polygon


        Dim FlagPos As Boolean = False
        ' Tests only the horizontal span at elevation Y, with inclusive bounds. A point within
        ' that span counts as inside even if it lies outside the vertical limits.
        Dim Flagx As Boolean = False

        Dim xMIN As Double
        Dim xMAX As Double

        Flagx = Find_RT_Xlimits_AtEL(R, Y, xMIN, xMAX)
        If Flagx Then
            If X >= xMIN And X <= xMAX Then
                FlagPos = True
            End If
        End If

        Return FlagPos

    End Function
    Public Function Find_RT_Xlimits_AtEL(ByRef R As RT_Wall,
                                         ByRef EL As Double,
                                         ByRef XL As Double,
                                         ByRef XR As Double) As Boolean
        ' XL and XR are filled through ByRef. The Boolean result tells whether any limits were
        ' found at EL.
        Return Inter_ClosedPath_Y(R.x, R.y, XL, XR, EL)

    End Function


    Public Function Find_RT_Ylimits_AtX(ByRef R As RT_Wall,
                                        ByRef X As Double,
                                        ByRef YT As Double,
                                        ByRef YB As Double) As Boolean
        ' YT and YB are filled through ByRef from the intersection at X.
        Return Inter_ClosedPath_X(R.x, R.y, YT, YB, X)
    End Function
#End Region


#Region "Draw retaining wall"
    Public Sub Draw_RetainingWall(ByRef g As Graphics,
                                  ByRef MyG As GraphSetting,
                                  ByVal Xo As Double,
                                  ByVal Yo As Double,
                                  ByVal R As RT_Wall,
                                  ByRef ShowRebB As Boolean,
                                  ByVal MyU As Integer,
                                  ByRef MyI As ProjectInformation,
                                  ByRef IsActiveB As Boolean,
                                  ByRef OptionShowDim As Boolean,
                                  ByRef yMIN As Double,
                                  ByRef yMAX As Double,
                                  ByRef Soils() As Soil,
                                  ByRef HelicalAnchors() As Helical_Anchor,
                                  ByRef NonHelicalSections As List(Of Object),
                                  Optional MyN As Integer = 0,
                                  Optional DS As MOD_DesignSectionClass.DesignSection = Nothing,
                                  Optional ByVal Windex As Integer = 0)

        ' Draws only when MyG.ReverseY is True. In that case it draws the outline, the fill, the
        ' segmental blocks, the piles, the dimensions, the rebars and the infill zones, in that
        ' order.
        Dim i As Integer
        Dim ireb As Integer

        Dim MyPen As New Pen(Color.Black)
        MyPen.Width = 1
        Dim i1 As Integer ' iterator
        Dim outlinePts() As Point


        Dim N1 As Integer
        Dim X1 As Integer
        Dim X2 As Integer
        Dim y1 As Integer
        Dim Y2 As Integer

        Dim SoilInside As System.Drawing.Pen
        Dim SoilInside1 As System.Drawing.Pen

        Dim footFont As New Font("Arial", 8, FontStyle.Regular)
        Dim myRectangleFill As New SolidBrush(Color.LightGray)


        Dim N As Integer

        Dim YY As Integer
        Dim XXo As Integer

        Dim yo1 As Integer
        Dim xo1 As Integer

        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY

        Dim TA() As Double
        Dim SS1 As Integer
        Dim nx As Integer
        Dim BB() As Double
        Dim b1 As Integer
        Dim b2 As Integer
        Dim l1 As Integer
        Dim MyPath As New Drawing2D.GraphicsPath()

        MyPath.StartFigure()

        Dim H3 As Integer 'Depth Index
        Dim hh As Double
        Dim ipl1 As Integer
        Dim ipl2 As Integer

        Dim myelmin As Double
        Dim myelMax As Double

        ''''''REVERSE  FOR PLAN

        If MyG.ReverseY = True Then

            ' N is the last vertex index. The closing segment from vertex N back to vertex 0 is
            ' added after the loop.
            N = R.x.GetUpperBound(0)
            ReDim outlinePts(N)


            ' Example of the screen mapping: Ymax = 10, y = 4, ScaleY = 20 and Yo = 50 give YY =
            ' 50 + 6 * 20 = 170.
            YY = Yo + ((MyG.Ymax - R.y(0)) * ScaleY)
            XXo = Xo + (R.x(0) - MyG.Xmin) * ScaleX

            outlinePts(0).X = XXo
            outlinePts(0).Y = YY

            For i = 1 To N
                y1 = Yo + ((MyG.Ymax - R.y(i)) * ScaleY)

                X1 = Xo + (R.x(i) - MyG.Xmin) * ScaleX
                outlinePts(i).X = X1
                outlinePts(i).Y = y1

                ' Each edge is drawn at once and also added to MyPath, so the closed path can be
                ' filled and outlined later.
                g.DrawLine(MyPen, XXo, YY, X1, y1)
                MyPath.AddLine(XXo, YY, X1, y1)
                XXo = X1
                YY = y1

            Next i

            'last
            y1 = Yo + ((MyG.Ymax - R.y(0)) * ScaleY)
            X1 = Xo + (R.x(0) - MyG.Xmin) * ScaleX

            g.DrawLine(MyPen, XXo, YY, X1, y1)
            MyPath.AddLine(XXo, YY, X1, y1)

            ' The gray fill is painted after the edge lines, so it covers them. DrawPath further
            ' down redraws the outline on top.
            If IsActiveB = True Then g.FillPath(myRectangleFill, MyPath)

            ' Inactive walls get no fill. Their final outline is dashed and dark gray.
            If IsActiveB = False Then
                MyPen.DashStyle = Drawing2D.DashStyle.Dash
                MyPen.Color = Color.DarkGray
            End If

            If R.Type = 14 And IsActiveB Then
                Dim blockPen As New Pen(Color.DarkGray)
                ' This sets the dash style on MyPen, not on blockPen, so the blocks are drawn
                ' solid and the wall outline after them is dashed.
                MyPen.DashStyle = Drawing2D.DashStyle.Dash

                For Each B As SegmentalBlock In R.Blocks
                    B.Draw(g, blockPen, Xo, Yo, MyG)
                Next
            End If


            ' The outline is drawn last so it stays visible over the fill and the blocks.
            g.DrawPath(MyPen, MyPath)


            ' ipl1 starts at 0 and is passed by reference to the pile drawing.
            ipl1 = 0

            R.DrawSideViewPiles(g,
                                MyG,
                                0,
                                Xo,
                                Yo,
                                MyI,
                                NonHelicalSections,
                                HelicalAnchors,
                                False,
                                MOD_DrawDeepEX2D.ShowTransparentLevel,
                                MyFontSmall,
                                ipl1,
                                yMIN,
                                yMAX)

            If OptionShowDim Then
                RT_Wall_DrawDimensions(g, footFont, MyG, R, Xo, Yo, MyI, footFont)
            End If
            If ShowRebB = True And IsActiveB Then

                'reinforcement
                If R.RL IsNot Nothing Then
                    N1 = R.RL.GetUpperBound(0)

                    ' Side ireb runs from vertex ireb to vertex ireb + 1, wrapping to vertex 0
                    ' when ireb equals the last RL index. The cover is passed as the offset and,
                    ' negated, as both extensions, so the bar is shortened by the cover at each
                    ' end.
                    For ireb = 0 To R.REB.GetUpperBound(0)
                        If R.REB_Use(ireb) Then
                            i1 = ireb + 1
                            If ireb = N1 Then i1 = 0
                            Draw_Reinforcement(g, MyG,
                                               R.REB(ireb), R.x(ireb), R.x(i1), R.y(ireb), R.y(i1),
                                               R.REB_C(ireb), -R.REB_C(ireb), -R.REB_C(ireb),
                                               Xo, Yo, MyU, MyI)

                            ' Failures while drawing a side's shrinkage bars are ignored, so the
                            ' rest of the wall still draws.
                            Try
                                Draw_ReinforcementNormal(g, R.REB_ShrX(ireb), MyG, R.REB_Shrink, Xo, Yo, MyU)
                            Catch ex As Exception

                            End Try
                        End If

                    Next

                End If
            End If


            ' Infill zones are drawn only for GeneralType 3. They are shifted by the staged wall's
            ' X when DS is given and Windex >= 0, otherwise by 0.
            If R.GeneralType = 3 Then
                If (R.InfillZones.Count > 0) Then
                    Dim FillX As Double = 0
                    If Windex >= 0 And DS IsNot Nothing Then
                        FillX = DS.Staging(Windex).MyWall.X
                    End If
                    Draw_RetainingWallInfillZones(g,
                                                  MyG,
                                                  Xo,
                                                  Yo,
                                                  R,
                                                  OptionShowDim,
                                                  yMIN,
                                                  yMAX,
                                                  MyN,
                                                  FillX,
                                                  Soils,
                                                  DS,
                                                  Windex)

                End If
            End If

        End If
        MyPen.Dispose()
        footFont.Dispose()
        myRectangleFill.Dispose()
        MyPath.Dispose()
    End Sub

    ''' <summary>
    ''' Draws all Infill Zones for Quay wall
    ''' </summary>
    Sub Draw_RetainingWallInfillZones(ByRef g As Graphics,
                                      ByRef MyG As GraphSetting,
                                      ByVal Xo As Double,
                                      ByVal Yo As Double,
                                      ByVal R As RT_Wall,
                                      ByRef OptionShowDim As Boolean,
                                      ByRef yMIN As Double,
                                      ByRef yMAX As Double,
                                      ByRef MyN As Integer,
                                      ByRef Xwall As Double,
                                      ByRef Soils() As Soil,
                                      Optional DS As MOD_DesignSectionClass.DesignSection = Nothing,
                                      Optional ByVal Windex As Integer = 0)

        ' Draws each infill zone as white rectangles spanning from TopEL - EndToFromTop down to
        ' the zone's bottom elevation. It then adds the soil fill, an outline, and a water line
        ' where those levels fall within that range.
        Dim nP As Integer
        Dim bb As Integer
        Dim i As Integer
        Dim yo1 As Integer
        Dim xo1 As Integer
        Dim X1 As Integer
        Dim X2 As Integer
        Dim y1 As Integer
        Dim Y2 As Integer
        ' A horizontal cut at the middle of the visible elevation range sets each zone's X
        ' extents.
        Dim CenterELEVATION As Double = 0.5 * (yMIN + yMAX)
        Dim BaseEL As Double = R.y(0)
        ' TopEL is the highest wall vertex, lowered by the cap height when a cap is used.
        Dim TopEL As Double = Mod_Math.Array_FindMax(R.y)
        Dim FillXbase As Double = Xwall
        Dim ZwaterCenter As Double
        Dim XLINE() As Double
        If R.UseCap Then TopEL -= R.h1_cap

        If DS IsNot Nothing Then
            ' The default water level is the lower of Z and Zexc. With a custom surface it is
            ' recomputed for each span below. Without DS it stays at 0 and no water is drawn.
            ZwaterCenter = Math.Min(DS.Staging(Windex).S(MyN).Water.Z, DS.Staging(Windex).S(MyN).Water.Zexc)
        End If

        For Each B In R.InfillZones
            ' An error in one zone skips that zone only.
            Try
                'the retaining wall X Bottom left corner is at (0,0)
                'it is as if the retaining wall is vertical
                nP = B.pts.Count - 1
                ' The point arrays get one extra slot so the polygon can be closed by repeating
                ' point 0. Every X is shifted by FillXbase.
                Dim Px(nP + 1) As Double
                Dim PY(nP + 1) As Double
                For bb = 0 To nP
                    Px(bb) = B.pts(bb).X + FillXbase
                    PY(bb) = B.pts(bb).Y
                Next
                Px(nP + 1) = B.pts(0).X + FillXbase
                PY(nP + 1) = B.pts(0).Y
                ' The loop below reads XLINE as pairs of X values, each pair bounding one span of
                ' the zone at CenterELEVATION.
                If Inter_ClosedPath_MultiYatX(PY, Px, XLINE, CenterELEVATION, True) Then

                    ' A repeated first value is removed so the pairs stay aligned. Example: {2, 2,
                    ' 5} becomes {2, 5}.
                    If XLINE(0) = XLINE(1) Then Array_RemoveItem(XLINE, 0)

                    Dim YtopAbove As Double = B.ReturnFillTopElevation(TopEL, BaseEL)
                    Dim YbotBellow As Double = B.ReturnFillBotomElevation(BaseEL)
                    ' ElExFrom is the top of the drawn rectangle, measured down from TopEL by
                    ' EndToFromTop.
                    Dim ElExFrom As Double = TopEL - B.EndToFromTop


                    Dim soilC = New SolidBrush(Soils(B.MATindex).Color)
                    Dim Zrect As New Rectangle()
                    Dim Zrect1 As New Rectangle()

                    For i = 0 To XLINE.GetUpperBound(0) Step 2
                        X1 = Xo + ((XLINE(i)) - MyG.Xmin) * MyG.ScaleX
                        X2 = Xo + ((XLINE(i + 1)) - MyG.Xmin) * MyG.ScaleX
                        y1 = Yo + ((MyG.Ymax - ElExFrom) * MyG.ScaleY)
                        Y2 = Yo + ((MyG.Ymax - YbotBellow) * MyG.ScaleY)

                        ' The ends are ordered so the rectangle width is not negative.
                        If X1 > X2 Then
                            SwapValues(X1, X2)
                        End If

                        Zrect.X = X1
                        Zrect.Width = X2 - X1
                        Zrect.Y = y1
                        Zrect.Height = Math.Abs(Y2 - y1)
                        g.FillRectangle(Brushes.White, Zrect)

                        ' Soil is painted only when the fill top lies between the zone bottom and
                        ' ElExFrom. It runs from the fill top down to the bottom.
                        If (YtopAbove <= ElExFrom) Then
                            If YtopAbove >= YbotBellow Then
                                'Fill with soil
                                y1 = Yo + ((MyG.Ymax - YtopAbove) * MyG.ScaleY)

                                Zrect1.X = X1
                                Zrect1.Width = Zrect.Width
                                Zrect1.Y = y1
                                Zrect1.Height = Math.Abs(Y2 - y1)
                                g.FillRectangle(soilC, Zrect1)
                            End If
                        End If

                        ' The outline is drawn after both fills so it stays visible.
                        g.DrawRectangle(Pens.Black, Zrect)
                        If DS IsNot Nothing Then
                            If DS.Staging(Windex).S(MyN).Water.UseCustomSurface Then
                                ' With a custom water surface the level is taken at the span's
                                ' midpoint X. That value then carries over to the following spans
                                ' and zones.
                                ZwaterCenter = Y_water(MyN, DS.Staging(Windex).S(MyN).Water, ((XLINE(i) + XLINE(i + 1)) / 2), DS.Staging(Windex).MyWall.X)
                            End If

                            ' The water line and its mark are drawn only when the level is at or
                            ' below ElExFrom and strictly above the zone bottom.
                            If (ZwaterCenter <= ElExFrom) Then
                                If (ZwaterCenter > YbotBellow) Then
                                    y1 = Yo + ((MyG.Ymax - ZwaterCenter) * MyG.ScaleY)
                                    g.DrawLine(Pens.Blue, X1, y1, X2, y1)

                                    Dim Xmid As Integer = CInt((X1 + X2) / 2)
                                    DrawWaterMark(g, Xmid, y1, True, ShowTransparentLevel)

                                End If
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try
        Next


    End Sub

    Public Sub Draw_Reinforcement(ByRef g As Graphics,            '...Graphic Object
                                  ByRef MyG As GraphSetting,         '...Graphic setting
                                  ByRef RB As Rebar,         '...Bar
                                  ByRef X1 As Double,        '...Fracture line
                                  ByRef X2 As Double,        '...Fracture line
                                  ByRef Y1 As Double,        '...Fracture line
                                  ByRef Y2 As Double,        '...Fracture line
                                  ByVal Coff As Double,      '...Cover of bar
                                  ByVal Ext1 As Double,      '...First extension
                                  ByVal Ext2 As Double,     '...Second extension
                                  ByVal Xo As Integer,        '...Generic orign of the graphic
                                  ByVal Yo As Integer,        '...Generic orign of the graphic
                                  ByRef MyU As Integer,
                                  ByRef MyI As ProjectInformation)

        ' Draws one straight bar parallel to the side (X1,Y1)→(X2,Y2), offset by Coff and extended
        ' by Ext1 at the start and Ext2 at the end.
        Dim MyPen As New Pen(Color.Black)
        Dim i As Integer
        Dim NN As Integer
        Dim ua As Integer
        Dim ub As Integer
        Dim uc As Integer
        Dim ud As Integer
        Dim ue As Integer
        Dim uf As Integer
        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY

        Dim Factor As Double
        Dim DB As Double = RB.D
        Dim L1 As Double
        Dim X() As Double
        Dim Y() As Double
        Dim TA As Double
        Dim b1() As Integer
        Dim b2() As Integer

        'Converted Coff and Ext
        Select Case MyU
            ' Factor is 12 for MyU = 1 and MyI.ConvLD for MyU >= 2. It turns cover, extensions and
            ' bar diameter into drawing length units.
            Case 1 : Factor = 12
            Case Is >= 2 : Factor = MyI.ConvLD
        End Select

        Coff = Coff * (1 / Factor)
        Ext1 = Ext1 * (1 / Factor)
        Ext2 = Ext2 * (1 / Factor)

        'Draw Bar

        DB *= ScaleY / Factor
        If DB < 0.5 Then Exit Sub
        MyPen.Width = Math.Max(1, DB)


        ' The bar is first laid along +X from X1 with length L1 and offset down by Coff. It is
        ' then rotated about (X1,Y1) by the side's angle, so one layout works for sides at any
        ' slope.
        L1 = Math.Sqrt((Y2 - Y1) ^ 2 + (X2 - X1) ^ 2)
        ReDim X(1), Y(1)

        'Build coordinates for the bar extensions
        X(0) = X1 - Ext1
        Y(0) = Y1 - Coff

        X(1) = X1 + L1 + Ext2
        Y(1) = Y1 - Coff
        TA = FindAnglefromX(X2, Y2, X1, Y1)
        If TA <> 0 Then Rotate_CoordinatesMult(X, Y, X1, Y1, TA)


        NN = X.GetUpperBound(0)

        ReDim b1(NN), b2(NN)

        ' The rotated end points are mapped to pixels with the same transform as the outline.
        For i = 0 To X.GetUpperBound(0)
            b1(i) = Xo + ScaleX * ((X(i)) - MyG.Xmin)
            b2(i) = Yo + ScaleY * ((MyG.Ymax - Y(i)))
        Next

        For i = 1 To X.GetUpperBound(0)
            g.DrawLine(MyPen, b1(i - 1), b2(i - 1), b1(i), b2(i))
        Next i

    End Sub

    ''' <summary>
    ''' Used to draw the normal shrinkage in reinforcement section is given segments
    ''' </summary>
    Public Sub Draw_ReinforcementNormal(ByRef g As Graphics,            '...Graphic Object
                                        ByRef R1 As RT_ShrinkageRline,
                                        ByRef MyG As GraphSetting,         '...Graphic setting
                                        ByRef R As Rebar,
                                        ByRef Xo As Integer,        '...Generic orign of the graphic
                                        ByRef Yo As Integer,        '...Generic orign of the graphic
                                        ByRef MyU As Integer)

        ' Draws a bar section at each point of one shrinkage line.
        Dim MyPen As New Pen(Color.Black)
        Dim i As Integer
        Dim i1 As Integer ' iterator
        Dim i2 As Integer ' iterator
        Dim XX As Integer
        Dim YY As Integer

        Dim ua As Integer
        Dim ub As Integer
        Dim uc As Integer
        Dim ud As Integer
        Dim ue As Integer
        Dim uf As Integer
        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY
        Dim DB As Integer = CInt(R.D)
        Dim Factor As Double
        ' Factor is 12 for MyU = 1 and 100 for MyU = 2. s6 is the scale handed to Draw_Rebar.
        Select Case MyU
            Case 1 : Factor = 12
            Case 2 : Factor = 100
        End Select

        Dim s6 As Double = ScaleX / Factor
        Try
            ' Each point of R1 is mapped to pixels and drawn as a bar section. An error stops the
            ' remaining points of this line without raising.
            For i1 = 0 To R1.X.GetUpperBound(0)
                XX = Xo + (R1.X(i1) - MyG.Xmin) * ScaleX
                YY = Yo + (MyG.Ymax - R1.Y(i1)) * ScaleY
                Draw_Rebar(g, R, XX, YY, s6, Color.Black)
            Next

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Draws the retaining wall points and corner labels
    ''' </summary>
    Public Sub Draw_RT_WallPoints(ByRef g As Graphics,
                                  ByRef R As RT_Wall,
                                  ByRef MyG As GraphSetting,
                                  ByVal Xo As Double,
                                  ByVal Yo As Double,
                                  ByVal ShowType As Integer)
        'ShowType = 0 shows both wall points and lines
        'ShowType = 1 shows wall points only
        'ShowType = 2 shows wall line only

        Dim j As Integer
        ' Draws only when ReverseY is True. It marks every point of every RL entry, and labels the
        ' outline vertices with letters.
        Dim r1 As Integer
        Dim m1 As Integer
        Dim ib As Integer
        Dim MyPen As New Pen(Color.Black)
        MyPen.Width = 1
        Dim i As Integer
        Dim ich As Integer
        Dim labelX As Integer
        Dim labelY As Integer

        Dim footFont As New Font("Arial", 8, FontStyle.Regular)
        Dim MyBrush As New SolidBrush(Color.Black)
        Dim MyBrush1 As New SolidBrush(Color.Black)
        Dim myRectangle As Rectangle
        Dim mybounds As Rectangle
        Dim ch As String

        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY

        '''''''For REVERSE
        Dim XX As Integer
        Dim YY As Integer
        Dim Yo1 As Integer
        Dim NN As Integer

        If MyG.ReverseY = True Then

            Dim ww As Integer


            m1 = R.RL.GetUpperBound(0)
            ' Each RL entry marks the points xp(0..np) and yp(0..np).
            For ww = 0 To m1

                NN = R.RL(ww).np
                If ShowType = 0 Or ShowType = 1 Then
                    For j = 0 To NN
                        XX = CInt(Xo + ((R.RL(ww).xp(j) - MyG.Xmin) * ScaleX))
                        YY = CInt(Yo + ((MyG.Ymax - R.RL(ww).yp(j)) * ScaleY))
                        DrawSimpleMark(g, XX, YY, 1, False, 5)
                    Next

                End If


            Next ww

            'draw indexes
            If ShowType = 0 Or ShowType = 2 Then
                r1 = R.x.GetUpperBound(0)
                m1 = R.RL.GetUpperBound(0)
                MyBrush.Color = Color.Red
                ' The label text is Chr(i + 65), so vertex 0 gets "A".
                For i = 0 To r1 - 1
                    XX = CInt(Xo + ((R.x(i) - MyG.Xmin) * ScaleX))
                    YY = CInt(Yo + ((MyG.Ymax - R.y(i)) * ScaleY))
                    ' Labels run A, B, C and so on from vertex 0. The last vertex repeats vertex 0
                    ' and has no RL side of its own, so it gets no label.
                    ch = Chr(i + 65)
                    j = i - 1
                    If i = 0 Then j = m1
                    ' The previous side for vertex 0 is the last RL entry. For vertex r1 - 1 the
                    ' side used is r1 - 2.
                    If i = r1 - 1 And i > 0 Then j = r1 - 2
                    ' The label is offset from the vertex along the mean of the two sides' first
                    ' angles: 5 pixels across and 10 pixels up. The sine term is subtracted
                    ' because screen Y grows downward. Example: both angles 0 put the label at (XX
                    ' + 5, YY).
                    labelX = CInt(XX + 5 * Math.Cos((R.RL(i).an(0) + R.RL(j).an(0)) / 2))
                    labelY = CInt(YY - 10 * Math.Sin((R.RL(i).an(0) + R.RL(j).an(0)) / 2))
                    g.DrawString(ch, footFont, MyBrush, labelX, labelY)
                Next i
            End If
        End If
    End Sub


#End Region

End Module
