' Positions, draws and tabulates the wall's piles, and fills and scales wave pressures on the
' wall's boundary lines (RL) for one stage. Pile positions come from each pile's local offsets,
' optionally rotated about the reference point and then shifted onto it; DrawPlan repeats that
' transform to place labels. Pile tables and checks read MyResults.PileRES by the same index as
' Piles, so both must stay aligned. Wave work runs in order: SetWavePressures writes column MyN of
' every line's uWave from the WallResults profiles, then AdjustWavePressuresForNonVerticalSides
' scales those values in place with factors from the stage's wave settings.
Imports VALRANO.MOD_CBF
Imports VALRANO.MOD_Concrete
Imports VALRANO.MOD_Footings
Imports VALRANO.MOD_interpolateB1
Imports VALRANO.MOD_QuayWallOptions
Imports VALRANO.PapierPointers_MODULE
Imports VALRANO.MOD_MATH

Partial Module MOD_RT_WALL

    Partial Public Class RT_Wall




        ''' <summary>
        ''' Each pile's local (x, y) offset is rotated by THETA degrees about (0, 0) and then
        ''' shifted by MyX and MyY, so the group turns about the reference point; every pile gets
        ''' the same top Z. Example with THETA = 0: localX = 2, localY = -1, MyX = 10, MyY = 5 gives
        ''' the pile at (12, 4).
        ''' </summary>
        Public Sub ResetPileXYZ(ByRef MyX As Double, ByRef MyY As Double, ByRef MyZ As Double,
                                ByRef p3 As MOD_3D_Project.Project3D_Deep, Optional ByVal THETA As Double = 0)

            If Piles.Count = 0 Then Exit Sub

            For i As Integer = 0 To Piles.Count - 1
                Dim alpha As Double = RAD(THETA)
                Dim x As Double = Piles(i).localX
                Dim y As Double = Piles(i).localY
                ' Rotation is skipped at zero angle, so the offsets are used unchanged.
                If THETA <> 0 Then Rotate_Coordinates(x, y, 0, 0, alpha)
                Piles(i).Pile.X = MyX + x
                Piles(i).Pile.Y = MyY + y
                Piles(i).Pile.Z = MyZ
                ' A failure in ResetDetailedSection is swallowed, so the coordinates just set stay
                ' in place and the loop goes on to the next pile.
                Try
                    Piles(i).ResetDetailedSection(p3)
                Catch ex As Exception

                End Try


            Next

        End Sub

        ''' <summary>
        ''' Unlike ResetPileXYZ there is no exception handling here, so one failing pile stops the
        ''' piles after it.
        ''' </summary>
        Public Sub ResetPileDetailedSection(ByRef P3 As MOD_3D_Project.Project3D_Deep)

            For i As Integer = 0 To Piles.Count - 1
                Piles(i).ResetDetailedSection(P3)
            Next

        End Sub

        ''' <summary>
        ''' Only piles whose plan Y lies within yMIN to yMax, ends included, are drawn, which gives
        ''' a side view of one slice of the group.
        ''' </summary>
        Public Sub DrawSideViewPiles(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByVal MyN As Integer,
                             ByVal Xo As Double, ByVal Yo As Double, ByRef MyI As MODprojectInfo.ProjectInformation,
                             ByRef NHsections As List(Of Object), ByRef HA() As MOD_Helical.Helical_Anchor, ByVal ShowTransparentB As Boolean,
                             ByRef TranLevel As Integer, ByRef MyFont As Font, ByRef ResultOpt As Integer, ByRef yMIN As Double, ByRef yMax As Double)


            For i As Integer = 0 To Piles.Count - 1
                If Piles(i).Pile.Y >= yMIN And Piles(i).Pile.Y <= yMax Then Piles(i).DrawSide(g, MyG, MyN, Xo, Yo, MyI, NHsections, HA, ShowTransparentB, TranLevel, MyFont, ResultOpt, True, 0)
            Next
        End Sub

        ''' <summary>
        ''' Largest StressCheckMax over all pile results; the running value starts at 0, so the
        ''' result is never below 0 and is 0 when PileRES has no entries.
        ''' </summary>
        Public Function ReturnMaxPileCheck() As Double
            Dim Mymax As Double = 0

            For i As Integer = 0 To MyResults.PileRES.GetUpperBound(0)
                Mymax = Math.Max(Mymax, MyResults.PileRES(i).StressCheckMax)
            Next

            Return Mymax

        End Function

        ''' <summary>
        ''' Same scan as ReturnMaxPileCheck over the GEO ratio, with the same floor of 0.
        ''' </summary>
        Public Function ReturnMaxPileCheckGEO() As Double
            Dim Mymax As Double = 0

            For i As Integer = 0 To MyResults.PileRES.GetUpperBound(0)
                Mymax = Math.Max(Mymax, MyResults.PileRES(i).StressCheckMaxGEO)
            Next

            Return Mymax

        End Function

        ''' <summary>
        ''' Same scan over the STR ratio, again floored at 0.
        ''' </summary>
        Public Function ReturnMaxPileCheckSTR() As Double
            Dim Mymax As Double = 0

            For i As Integer = 0 To MyResults.PileRES.GetUpperBound(0)
                Mymax = Math.Max(Mymax, MyResults.PileRES(i).StressCheckMaxSTR)
            Next

            Return Mymax

        End Function


        ''' <summary>
        ''' Draws the base outline, then the infill zones, then the piles and their name labels, in
        ''' that order so later items paint over earlier ones.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyN As Integer,
                            ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyX As Double, ByRef MyY As Double,
                            ByRef THETArad As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim xP(3), yP(3) As Double
            ' The base rectangle runs from MyX - Xs for the base width in x and spans
            ' AbutmentWidth centred on MyY; for MyX = 0, Xs = 2, base 6 and AbutmentWidth 10 it
            ' covers x -2 to 4 and y -5 to 5, before rotation about (MyX, MyY).
            xP(0) = MyX - Xs
            xP(1) = xP(0) + ReturnWallBase(0)
            xP(2) = xP(1)
            xP(3) = xP(0)
            yP(0) = MyY - AbutmentWidth / 2
            yP(1) = yP(0)
            yP(2) = MyY + AbutmentWidth / 2
            yP(3) = yP(2)
            If THETArad <> 0 Then Rotate_CoordinatesMult(xP, yP, MyX, MyY, THETArad)
            DrawFillPath(g, xP, yP, MyG, Xo, Yo, Brushes.LightGray, Pens.Black)

            DrawInfillZonePlan(g, MyG, MyN, Xo, Yo, MyX, MyY, THETArad, MyI, P3.Soils)


            ' The base and infill zones are already drawn, so a wall with no piles still shows
            ' them.
            If Piles.Count = 0 Then Exit Sub
            Dim n As Integer = Piles.Count - 1
            Dim xP1(n), yP1(n) As Double
            ' Label positions are built here apart from Piles(i).Draw, which is handed THETArad
            ' and applies its own placement.
            For i As Integer = 0 To n
                xP1(i) = Piles(i).localX + MyX
                yP1(i) = Piles(i).localY + MyY
            Next
            If THETArad <> 0 Then Rotate_CoordinatesMult(xP1, yP1, MyX, MyY, THETArad)
            For i As Integer = 0 To n
                Piles(i).Draw(g, MyG, MyN, Xo, Yo, MyI, P3, THETArad)
            Next
            For i = 0 To n
                ' World to pixel: x is offset from Xmin and scaled; y is flipped by measuring down
                ' from Ymax. Both are moved 10 pixels up and left so the name sits beside the pile
                ' mark.
                Dim x As Integer = Xo + ((xP1(i) - MyG.Xmin) * MyG.ScaleX) - 10
                Dim y As Integer = Yo + ((MyG.Ymax - yP1(i)) * MyG.ScaleY) - 10
                g.DrawString(Piles(i).Pile.Name, MyFontMedium, Brushes.Black, x, y)
            Next


        End Sub

        ''' <summary>
        ''' Each infill zone's points are shifted onto the reference point, rotated with the wall,
        ''' and filled in the colour of the soil picked by the zone's MATindex; zones with fewer
        ''' than two points are skipped.
        ''' </summary>
        Public Sub DrawInfillZonePlan(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyN As Integer,
                                      ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyX As Double, ByRef MyY As Double,
                                      ByRef THETArad As Double, ByRef MyI As MODprojectInfo.ProjectInformation,
                                      ByRef Soils() As MODsoils.Soil)

            For Each MyZone In InfillZones

                If MyZone.pts.Count > 1 Then

                    Dim n As Integer = MyZone.pts.Count - 1
                    Dim xS(n) As Double
                    Dim yS(n) As Double

                    For i = 0 To n
                        xS(i) = MyZone.pts(i).X + MyX
                        yS(i) = MyZone.pts(i).Y + MyY
                    Next

                    Dim BR As SolidBrush
                    Dim myColor As Color


                    If THETArad <> 0 Then Rotate_CoordinatesMult(xS, yS, MyX, MyY, THETArad)

                    ' MATindex must be a valid index into Soils.
                    myColor = Soils(MyZone.MATindex).Color
                    BR = New System.Drawing.SolidBrush(myColor)
                    DrawFillPath(g, xS, yS, MyG, Xo, Yo, BR, Pens.Black)
                    ' A brush is created and disposed for each zone, so none outlives the fill.
                    BR.Dispose()

                End If
            Next

        End Sub
        ''' <summary>
        ''' Finds the stage with the highest StressCheck ratio over all piles and builds the summary
        ''' table for that stage; the chosen stage is also written back to iStage.
        ''' </summary>
        Public Function GeneratePileSummaryTableAllStages(ByRef iStage As Integer, ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor, ByRef NonHelicalSections As List(Of Object), ByRef MyI As MODprojectInfo.ProjectInformation) As String(,)
            Dim iPile As Integer = -1
            Dim MaxRat As Double


            For i As Integer = 0 To MyResults.PileRES.GetUpperBound(0)
                For j As Integer = 0 To MyResults.PileRES(i).Fx.GetUpperBound(0)
                    ' iPile holds the stage index j, not a pile index. MaxRat starts at 0 and only
                    ' a strictly larger ratio replaces it, so ties keep the earlier stage and, if
                    ' no ratio is above 0, the function returns Nothing and leaves iStage
                    ' unchanged.
                    If MyResults.PileRES(i).StressCheck(j) > MaxRat Then
                        MaxRat = MyResults.PileRES(i).StressCheck(j)
                        iPile = j
                    End If

                Next

            Next

            If iPile < 0 Then
                Return Nothing
            Else
                iStage = iPile
                Return GeneratePileSummaryTable(iPile, HelicalAnchors, NonHelicalSections, MyI)
            End If


        End Function


        ''' <summary>
        ''' Builds T(column, row) for stage MyN: 14 columns, row 0 holds titles, row 1 units, and
        ''' rows 2 onward one pile each; numbers are rounded and stored as strings.
        ''' </summary>
        Public Function GeneratePileSummaryTable(ByRef MyN As Integer, ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor, ByRef NonHelicalSections As List(Of Object), ByRef MyI As MODprojectInfo.ProjectInformation) As String(,)

            Dim n As Integer = Piles.Count - 1
            Dim T(13, n + 2) As String
            T(0, 0) = "Pile"
            T(0, 1) = "Name"
            T(1, 0) = "x"
            T(1, 1) = MyI.UnitL
            T(2, 0) = "y"
            T(2, 1) = MyI.UnitL
            T(3, 0) = "Top El."
            T(3, 1) = MyI.UnitL
            T(4, 0) = "Rotation"
            T(4, 1) = "(deg.)"
            T(5, 0) = "Length"
            T(5, 1) = MyI.UnitL
            T(6, 0) = "Section"
            T(6, 1) = "Name"

            T(7, 0) = "Axial"
            T(7, 1) = MyI.UnitF
            T(8, 0) = "STR Cap."
            T(8, 1) = MyI.UnitF
            T(9, 0) = "GEO Cap."
            T(9, 1) = MyI.UnitF
            T(10, 0) = "Mmax"
            T(10, 1) = MyI.UnitM
            T(11, 0) = "Vmax"
            T(11, 1) = MyI.UnitF

            T(12, 0) = "RAT.STR"
            T(12, 1) = " "
            T(13, 0) = "RAT.GEO"
            T(13, 1) = " "


            ' jRow = i + 2 places each pile below the two header rows.
            Dim jRow As Integer = 2
            For i As Integer = 0 To n
                jRow = i + 2
                T(0, jRow) = Piles(i).Pile.Name
                T(1, jRow) = Math.Round(Piles(i).Pile.X, 3)
                T(2, jRow) = Math.Round(Piles(i).Pile.Y, 3)
                T(3, jRow) = Math.Round(Piles(i).Pile.Z, 3)
                T(4, jRow) = Math.Round(Piles(i).Pile.Angle, 3)
                T(5, jRow) = Math.Round(Piles(i).Pile.GetLength, 3)
                T(6, jRow) = Piles(i).GetPileName(HelicalAnchors, NonHelicalSections)
                ' PileRES(i) is read by the same index as Piles(i), so results must be in pile
                ' order.
                T(8, jRow) = Math.Round(MyResults.PileRES(i).PallSTR(MyN), MyI.RoundF)
                ' Whichever of compression Fx and FxTension is larger in magnitude is reported,
                ' with its matching GEO capacity. Example: Fx = -120 and FxTension = 150 gives 150
                ' with PallGEOtension; equal magnitudes also take the tension branch.
                If Math.Abs(MyResults.PileRES(i).Fx(MyN)) > Math.Abs(MyResults.PileRES(i).FxTension(MyN)) Then
                    T(7, jRow) = Math.Round(MyResults.PileRES(i).Fx(MyN), MyI.RoundF)
                    T(9, jRow) = Math.Round(MyResults.PileRES(i).PallGEO(MyN), MyI.RoundF)
                Else
                    T(7, jRow) = Math.Round(MyResults.PileRES(i).FxTension(MyN), MyI.RoundF)
                    T(9, jRow) = Math.Round(MyResults.PileRES(i).PallGEOtension(MyN), MyI.RoundF)
                End If
                T(10, jRow) = Math.Round(MyResults.PileRES(i).GetMaxAbsMoment(MyN), MyI.RoundM)
                T(11, jRow) = Math.Round(MyResults.PileRES(i).GetMaxAbsShear(MyN), MyI.RoundF)
                T(12, jRow) = Math.Round(MyResults.PileRES(i).StressCheckSTR(MyN), 3)
                T(13, jRow) = Math.Round(MyResults.PileRES(i).StressCheckGEO(MyN), 3)

            Next

            Return T

        End Function

        ''' <summary>
        ''' Input-only version of the pile table: 8 columns of geometry, including free length
        ''' Lfree, and section name, with the same two header rows; no results are read.
        ''' </summary>
        Public Function GeneratePileInput(ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor, ByRef NonHelicalSections As List(Of Object), ByRef MyI As MODprojectInfo.ProjectInformation) As String(,)

            Dim n As Integer = Piles.Count - 1
            Dim T(7, n + 2) As String
            T(0, 0) = "Pile"
            T(0, 1) = "Name"
            T(1, 0) = "x"
            T(1, 1) = MyI.UnitL
            T(2, 0) = "y"
            T(2, 1) = MyI.UnitL
            T(3, 0) = "Top El."
            T(3, 1) = MyI.UnitL
            T(4, 0) = "Rotation"
            T(4, 1) = "(deg.)"
            T(5, 0) = "Length"
            T(5, 1) = MyI.UnitL
            T(6, 0) = "Free"
            T(6, 1) = "Length"
            T(7, 0) = "Section"
            T(7, 1) = "Name"

            Dim jRow As Integer = 2
            For i As Integer = 0 To n
                jRow = i + 2
                T(0, jRow) = Piles(i).Pile.Name
                T(1, jRow) = Math.Round(Piles(i).Pile.X, 3)
                T(2, jRow) = Math.Round(Piles(i).Pile.Y, 3)
                T(3, jRow) = Math.Round(Piles(i).Pile.Z, 3)
                T(4, jRow) = Math.Round(Piles(i).Pile.Angle, 3)
                T(5, jRow) = Math.Round(Piles(i).Pile.GetLength, 3)
                T(6, jRow) = Math.Round(Piles(i).Pile.Lfree, 3)
                T(7, jRow) = Piles(i).GetPileName(HelicalAnchors, NonHelicalSections)
            Next
            Return T

        End Function


        ''' <summary>
        ''' Picks the reference point (Xc, Yc) for moments. On the passive side (DR_Side &gt; 0) it
        ''' is the first wall point; on the active side it comes from the outline or the boundary
        ''' lines, as below. If no candidate matches, Xc and Yc keep their incoming values.
        ''' </summary>
        Public Sub SetXcYc(ByRef DR_Side As Integer, ByRef Xc As Double, ByRef Yc As Double)

            Dim np As Integer = x.GetUpperBound(0)

            If DR_Side <= 0 Then ' ACTIVE SIDE
                np = RL.GetUpperBound(0)
                ' For Type 14, the last wall point, counting back, whose x differs from x(0) is
                ' used.
                If Type = 14 Then
                    For i = x.GetUpperBound(0) To 0 Step -1
                        If x(i) <> x(0) Then
                            Yc = y(i)
                            Xc = x(i)
                            Exit For
                        End If
                    Next
                Else
                    ' Otherwise lines are scanned from last to first, skipping lines without
                    ' points or IsAtBot data; the first that is neither at the bottom nor a key
                    ' supplies the point.
                    For i = np To 0 Step -1
                        If RL(i).xp Is Nothing Then Continue For
                        If RL(i).IsAtBot Is Nothing Then Continue For
                        If RL(i).IsAtBot(0) = False And RL(i).IsKey(0) = False Then
                            Dim j As Integer = RL(i).xp.GetUpperBound(0)
                            ' The lower end of that line is taken; for yp(0) = 5 and yp(j) = 2 the
                            ' end at j is used, and equal heights also pick the end at j.
                            If RL(i).yp(0) >= RL(i).yp(j) Then
                                Yc = RL(i).yp(j)
                                Xc = RL(i).xp(j)
                            Else
                                Yc = RL(i).yp(0)
                                Xc = RL(i).xp(0)
                            End If

                            Exit For
                        End If
                    Next
                End If
            Else ' PASSIVE SIDE
                Xc = x(0)
                Yc = y(0)
            End If


        End Sub

        ''' <summary>
        ''' The base limits start at x(0) and widen to both end x values of every line flagged at
        ''' the bottom, or whose last point is a key. Any exception is swallowed, leaving the limits
        ''' reached so far.
        ''' </summary>
        Public Sub SetBaseXlimits(ByRef Xmin As Double, ByRef Xmax As Double)

            Try
                Dim n As Integer

                Xmin = x(0)
                Xmax = x(0)

                For i As Integer = 0 To RL.GetUpperBound(0)
                    If RL(i).xp Is Nothing Or RL(i).IsAtBot Is Nothing Then Continue For
                    n = RL(i).xp.GetUpperBound(0)
                    If RL(i).IsAtBot(0) = True Or RL(i).IsKey(n) Then
                        Xmax = Math.Max(Xmax, RL(i).xp(0))
                        Xmax = Math.Max(Xmax, RL(i).xp(n))
                        Xmin = Math.Min(Xmin, RL(i).xp(0))
                        Xmin = Math.Min(Xmin, RL(i).xp(n))
                    End If
                Next

            Catch ex As Exception

            End Try
        End Sub


        ''' <summary>
        ''' Moves a net moment to the middle of the base: xb = xc - Mnet1 / NrBase1 is where the
        ''' normal force acts, and Mbot = (xb - Xbase) * NrBase1 is its moment about the base
        ''' midpoint.
        ''' </summary>
        Public Function MomentAboutBaseCenter(ByRef DR_Side As Integer, ByRef Mnet1 As Double, ByRef NrBase1 As Double) As Double


            Dim Mbot As Double

            Dim xc As Double, yc As Double
            SetXcYc(DR_Side, xc, yc)

            Dim Xmin As Double, Xmax As Double
            SetBaseXlimits(Xmin, Xmax)

            Dim Xbase As Double = 0.5 * (Xmin + Xmax)
            Dim xb As Double

            ' Example: xc = 4, Mnet1 = 20, NrBase1 = 10 gives xb = 2; with base limits 0 and 6,
            ' Xbase = 3 and Mbot = (2 - 3) * 10 = -10. Expanded, Mbot = (xc - Xbase) * NrBase1 -
            ' Mnet1, so the zero-force branch giving -Mnet1 matches the same formula.
            If NrBase1 <> 0 Then
                xb = xc - (Mnet1 / NrBase1)
                Mbot = (xb - Xbase) * NrBase1
            Else
                xb = xc
                Mbot = -Mnet1
            End If

            Return Mbot


        End Function

        ''' <summary>
        ''' Lists rebar rows whose REB_Use flag is set, taking indices 0 through one less than REB's
        ''' upper bound; returns Nothing when REB is Nothing or no row is used.
        ''' </summary>
        Public Function GenerateReinforcementTable(ByRef MyI As MODprojectInfo.ProjectInformation) As String(,)

            If REB Is Nothing Then Return Nothing


            Dim MyN As Integer = REB.GetUpperBound(0) - 1
            Dim n As Integer = -1

            For i As Integer = 0 To MyN
                If REB_Use(i) Then n += 1
            Next


            If n < 0 Then Return Nothing


            ' Rows 0 and 1 hold titles and units; used rows follow from row 2 with no gaps, though
            ' each keeps its own number and point letters.
            Dim T(7, n + 2) As String
            Dim c1 As Integer, j As Integer
            c1 = Asc("A")

            T(0, 0) = "Row"
            T(1, 0) = "Start"
            T(2, 0) = "End"
            T(3, 0) = "Rebar"
            T(4, 0) = "Space" & " (" & MyI.UnitD & ")"
            T(5, 0) = "Number"
            T(6, 0) = "Clear"
            T(7, 0) = "Ast"
            T(0, 1) = "Number"
            T(1, 1) = "Point"
            T(2, 1) = "Point"
            T(3, 1) = "Size"
            T(4, 1) = "(" & MyI.UnitD & ")"
            T(5, 1) = "Bars"
            T(6, 1) = "(" & MyI.UnitD & ")"
            T(7, 1) = "(" & MyI.UnitD & "2)"

            j = 1
            For i As Integer = 0 To MyN
                If REB_Use(i) Then
                    j = j + 1
                    T(0, j) = i + 1
                    ' Start point is letter A + i and end point the next letter; the last index
                    ' wraps back to A, closing the loop. With indices 0 to 3 the rows run A-B,
                    ' B-C, C-D and D-A.
                    T(1, j) = Chr(c1 + i)
                    If i < MyN Then
                        T(2, j) = Chr(c1 + i + 1)
                    Else
                        T(2, j) = Chr(c1)
                    End If
                    T(3, j) = REB(i).Name
                    T(4, j) = REB_S(i)
                    T(5, j) = REB_N(i)
                    T(6, j) = REB_C(i)
                    T(7, j) = REB_Ast(i)
                End If
            Next

            Return T

        End Function
        ''' <summary>
        ''' Range of DZ from the first PYpileRES entry at each active stress point of every pile.
        ''' Both limits start at 0, so the range always contains 0. IsActive's index is used to
        ''' index StressPoints, and PileRES(i) must match Piles(i).
        ''' </summary>
        Public Sub ReturnMinMaxPileSettlement(ByRef DZmin As Double, ByRef DZmax As Double)

            DZmin = 0
            DZmax = 0
            For i = 0 To Piles.Count - 1
                For j = 0 To Piles(i).Pile.IsActive.GetUpperBound(0)
                    If Piles(i).Pile.IsActive(j) Then
                        DZmin = Math.Min(MyResults.PileRES(i).StressPoints(j).PYpileRES(0).DZ, DZmin)
                        DZmax = Math.Max(MyResults.PileRES(i).StressPoints(j).PYpileRES(0).DZ, DZmax)
                    End If
                Next
            Next


        End Sub

        ''' <summary>
        ''' Fills uWave column MyN on every boundary line from the WallResults pressure profiles,
        ''' then scales them for non-vertical faces. The base edge pressures are set before the
        ''' loop, since bottom lines interpolate between them.
        ''' </summary>
        Public Sub SetWavePressures(ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer,
                                    ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSectionClass.DesignSection)

            Dim uBotL As Double, uBotR As Double

            Dim i As Integer = MyW.GetNd

            For j = i To 0 Step -1
                If MyW.uWaveL(j, MyN) <> 0 Then
                    uBotL = MyW.uWaveL(j, MyN)
                    Exit For
                End If
            Next

            For j = i To 0 Step -1
                If MyW.uWaveR(j, MyN) <> 0 Then
                    uBotR = MyW.uWaveR(j, MyN)
                    Exit For
                End If
            Next

            ' Base wave pressures at the left edge x(0) and right edge x(0) + B come from the
            ' per-stage base arrays.
            uBotL = MyW.pu_wave_baseL(MyN)
            uBotR = MyW.pu_wave_baseR(MyN)

            ' Xtop, the middle of width B, decides whether a horizontal line takes the left or
            ' right profile.
            Dim Xtop As Double = x(0) + B / 2

            For Each MyL In RL
                If IsNothing(MyL.xp) Then Continue For
                Dim j1 As Integer = MyL.uWave.GetUpperBound(0)
                Dim xm As Double = 0.5 * (MyL.xp(0) + MyL.xp(j1))
                ' A horizontal line gets one value at its elevation; a line exactly at EL(0),
                ' compared to 3 decimals, gets 0.
                If MyL.yp(0) = MyL.yp(j1) Then

                    Dim u As Double
                    If xm < Xtop Then
                        u = MyW.FindValAtEL(MyN, MyW.uWaveL, MyL.yp(0))
                    Else
                        u = MyW.FindValAtEL(MyN, MyW.uWaveR, MyL.yp(0))

                    End If

                    If Math.Round(MyL.yp(0), 3) = Math.Round(MyW.EL(0), 3) Then u = 0

                    For k = 0 To j1
                        MyL.uWave(k, MyN) = u
                    Next

                    ' A horizontal line at or below the first wall point's elevation is treated as
                    ' base and instead gets, point by point, a value interpolated on x between
                    ' uBotL at x(0) and uBotR at x(0) + B.
                    If Math.Round(MyL.yp(0), 3) <= Math.Round(y(0), 3) Then
                        Dim X1 As Double = x(0)
                        Dim X2 As Double = X1 + B
                        For k = 0 To j1
                            MyL.uWave(k, MyN) = Find_VALinBetweenX(MyL.xp(k), X1, uBotL, X2, uBotR)
                        Next


                    End If

                Else
                    ' Sloped or vertical lines: bottom lines use the same base interpolation;
                    ' other lines read each point's elevation from the left profile when xDir(0) >
                    ' 0, otherwise from the right.
                    If MyL.IsAtBot(0) Then
                        Dim X1 As Double = x(0)
                        Dim X2 As Double = X1 + B
                        For k = 0 To j1
                            MyL.uWave(k, MyN) = Find_VALinBetweenX(MyL.xp(k), X1, uBotL, X2, uBotR)
                        Next
                    Else
                        If MyL.xDir(0) > 0 Then
                            For k = 0 To j1
                                MyL.uWave(k, MyN) =
                                MyW.FindValAtEL(MyN, MyW.uWaveL, MyL.yp(k))
                            Next
                        Else
                            For k = 0 To j1
                                MyL.uWave(k, MyN) =
                                MyW.FindValAtEL(MyN, MyW.uWaveR, MyL.yp(k))
                            Next
                        End If
                    End If
                End If
            Next

            ' Runs after every line is filled, so the factors scale the values just written.
            AdjustWavePressuresForNonVerticalSides(MyW, MyN, ST, DS)

        End Sub

        ''' <summary>
        ''' The largest absolute pressure on each side is found first; only when BrokenTopOption is
        ''' 1 is a side with a non-zero maximum adjusted. Any other option leaves the pressures as
        ''' set.
        ''' </summary>
        Public Sub AdjustWavePressuresForNonVerticalSides(ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer, ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSectionClass.DesignSection)

            Dim uL As Double, uR As Double

            Dim Amax As Double
            uL = FindMaxAbsWavePressure(MyW, MyN, Amax, MyW.uWaveL)
            Dim Amax2 As Double
            uR = FindMaxAbsWavePressure(MyW, MyN, Amax2, MyW.uWaveR)

            ' Check Closed or Open Breakwater
            Select Case ST.WaveSettings.BrokenTopOption
                Case Is = 1 ' Only for Broken Piled Breakwaters. The piled breakwaters have broke top with open space underneath.
                    If uR = 0 Then
                    Else
                        AdjustWavePressuresForNonVerticalWallRightSide(MyW, DS, MyN, ST)
                    End If
                    If uL = 0 Then
                    Else
                        AdjustWavePressuresForNonVerticalWallLeftSide(MyW, DS, MyN, ST)
                    End If


            End Select


        End Sub
        ''' <summary>
        ''' Scales right-side pressures. The last point of the line found by FindBearingFacePTright
        ''' sets depth H below the water level; Lamda_Lv_GODA(H, Hinc, LW) gives factor mm. An index
        ''' of 0 or less, or negative H, skips the scaling.
        ''' </summary>
        Public Sub AdjustWavePressuresForNonVerticalWallRightSide(ByRef MyW As MOD_WallTemplate.WallResults, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyN As Integer, ByRef ST As MOD_StageClass.Stage)
            Dim mm As Double
            Dim iBearing As Integer = FindBearingFacePTright(MyN)

            If iBearing <= 0 Then Exit Sub

            Dim x As Double
            Dim y As Double
            Dim j As Integer = RL(iBearing).xp.GetUpperBound(0)
            x = RL(iBearing).xp(j)
            y = RL(iBearing).yp(j)

            Dim wEL As Double = Water_EL(MyN, x, DS, 0)
            Dim H As Double = wEL - y

            Dim XX As Double
            Dim Xc = Me.x(0) + B / 2

            If H < 0 Then Exit Sub

            Dim Hinc As Double = ST.WaveSettings.Return_Hinc
            Dim LW As Double = ST.WaveSettings.ReturnWaveLength(ST.WaveSettings.WaveLengthMethod, DS.ProjectInfo)
            mm = ST.WaveSettings.Lamda_Lv_GODA(H, Hinc, LW)

            For Each MyL In RL
                Dim j1 As Integer = MyL.uWave.GetUpperBound(0)
                ' Lines whose first and last values are both zero are left untouched.
                If MyL.uWave(0, MyN) = 0 And MyL.uWave(j1, MyN) = 0 Then Continue For

                XX = 0.5 * (MyL.xp(0) + MyL.xp(j1))
                If MyL.yp(0) = MyL.yp(j1) Then

                    ' Horizontal lines at or right of the base middle Xc are scaled by mm;
                    ' vertical lines (equal end x to 4 decimals) facing xDir < 0 are scaled the
                    ' same way.
                    If XX >= Xc Then MultiplyWavePressures(MyL, MyN, mm)

                Else
                    If Math.Round(MyL.xp(0), 4) = Math.Round(MyL.xp(j1), 4) Then
                        If MyL.xDir(0) < 0 Then MultiplyWavePressures(MyL, MyN, mm)
                    Else
                        If MyL.xDir(0) < 0 Then
                            ' Aslope works out to 2π - an(0); for an(0) = 1.75π it is 0.25π, so m
                            ' = mm1 * 0.707.
                            Dim Aslope As Double = Math.PI / 2 - (MyL.an(0) - 1.5 * Math.PI)
                            Dim mm1 As Double = ST.WaveSettings.Lamda_SL_GODA(Aslope, Hinc, LW)
                            Dim m As Double = mm1 * Math.Abs(Math.Sin(Aslope))
                            MultiplyWavePressures(MyL, MyN, m)
                        End If

                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Mirror of the right-side routine: horizontal lines left of Xc and faces with xDir(0)
        ''' &gt; 0 are scaled, and the slope angle is an(0) itself.
        ''' </summary>
        Public Sub AdjustWavePressuresForNonVerticalWallLeftSide(ByRef MyW As MOD_WallTemplate.WallResults, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyN As Integer, ByRef ST As MOD_StageClass.Stage)

            Dim mm As Double
            Dim iBearing As Integer = FindBearingFacePTLeft(MyN)

            If iBearing <= 0 Then Exit Sub

            Dim x As Double
            Dim y As Double
            Dim j As Integer = RL(iBearing).xp.GetUpperBound(0)
            x = RL(iBearing).xp(j)
            y = RL(iBearing).yp(j)

            Dim wEL As Double = Water_EL(MyN, x, DS, 0)
            Dim H As Double = wEL - y

            Dim XX As Double
            Dim Xc = Me.x(0) + B / 2

            If H < 0 Then Exit Sub

            Dim Hinc As Double = ST.WaveSettings.Return_Hinc
            Dim LW As Double = ST.WaveSettings.ReturnWaveLength(ST.WaveSettings.WaveLengthMethod, DS.ProjectInfo)

            mm = ST.WaveSettings.Lamda_Lv_GODA(H, Hinc, LW)

            For Each MyL In RL
                Dim j1 As Integer = MyL.uWave.GetUpperBound(0)
                If MyL.uWave(0, MyN) = 0 And MyL.uWave(j1, MyN) = 0 Then Continue For

                XX = 0.5 * (MyL.xp(0) + MyL.xp(j1))
                If MyL.yp(0) = MyL.yp(j1) Then

                    If XX < Xc Then MultiplyWavePressures(MyL, MyN, mm)

                Else
                    If Math.Round(MyL.xp(0), 4) = Math.Round(MyL.xp(j1), 4) Then
                        If MyL.xDir(0) > 0 Then MultiplyWavePressures(MyL, MyN, mm)
                    Else
                        If MyL.xDir(0) > 0 Then
                            Dim Aslope As Double = MyL.an(0)
                            Dim mm1 As Double = ST.WaveSettings.Lamda_SL_GODA(Aslope, Hinc, LW)
                            ' Example: an(0) = π/6 gives sin 0.5, so m = mm1 * 0.5.
                            Dim m As Double = mm1 * Math.Abs(Math.Sin(Aslope))
                            MultiplyWavePressures(MyL, MyN, m)
                        End If

                    End If
                End If
            Next



        End Sub

        ''' <summary>
        ''' Scales every point of column MyN in place; calling it twice on one line compounds the
        ''' factor.
        ''' </summary>
        Public Sub MultiplyWavePressures(ByRef r As RT_Line, ByRef MyN As Integer, ByRef mm As Double)
            For j As Integer = 0 To r.uWave.GetUpperBound(0)
                r.uWave(j, MyN) *= mm
            Next
        End Sub

        ''' <summary>
        ''' Scans lines from last to first and returns the first whose angle is neither horizontal
        ''' nor vertical; it returns -1 if it first meets a line starting more than 0.5 above y(0)
        ''' with xDir(0) &gt; 0, or if none matches.
        ''' </summary>
        Public Function FindBearingFacePTright(ByRef MyN As Integer) As Integer

            Dim EL As Double = y(0)

            For i As Integer = RL.GetUpperBound(0) To 0 Step -1
                ' Rounding to 3 decimals makes, for example, cos(π/2) count as 0, so exactly
                ' vertical lines are not picked.
                If Math.Round(Math.Abs(Math.Cos(RL(i).an(0))), 3) <> 0 And Math.Round(Math.Abs(Math.Sin(RL(i).an(0))), 3) <> 0 Then Return i
                If RL(i).yp(0) > EL + 0.5 And RL(i).xDir(0) > 0 Then Return -1


            Next

            Return -1


        End Function

        ''' <summary>
        ''' Same tests as FindBearingFacePTright, scanning from the first line forward.
        ''' </summary>
        Public Function FindBearingFacePTLeft(ByRef MyN As Integer) As Integer


            Dim EL As Double = y(0)

            For i As Integer = 0 To RL.GetUpperBound(0)
                If Math.Round(Math.Abs(Math.Cos(RL(i).an(0))), 3) <> 0 And Math.Round(Math.Abs(Math.Sin(RL(i).an(0))), 3) <> 0 Then Return i
                If RL(i).yp(0) > EL + 0.5 And RL(i).xDir(0) > 0 Then Return -1

            Next

            Return -1

        End Function



    End Class


End Module
