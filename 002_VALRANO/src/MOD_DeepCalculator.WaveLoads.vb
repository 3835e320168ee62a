' Turns per-stage wave pressure profiles into strip surcharges attached to a wall. Each generator
' scans one stage column of a wave array for its first and last non-zero rows, and for the row of
' largest magnitude between them. It then emits either one linear surcharge from first to last, or
' two that meet at the peak, so the peak always sits at a surcharge end. The vertical-wall path
' places the load at a fixed X and reads heights from an elevation array, while the line-based
' variants take X and Z from the line's points and split the magnitude into X and Z components.
' GenerateVerticalWallWaveSurcharges runs the vertical-wall generator once per wall side and joins
' the results, and the three index helpers at the end supply the rows every generator uses.
Imports VALRANO.MOD_DeepCalculator
Imports System.Windows.Forms.VisualStyles

Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculator
        '	-------------------------------------------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Generates a collection of vertical wall wave surcharges based on wave analysis results and wall properties.
        ''' </summary>
        ''' <remarks>Generates a separate surcharge for the first non-zero wave until MAX and another for MAX until the last non-zero wave.</remarks>
        ''' <param name="MyW">Wall result object containing wave data.</param>
        ''' <param name="MyN">Stage number index.</param>
        ''' <param name="Winst">Wall instance object.</param>
        ''' <param name="nST">Number of stages.</param>
        ''' <param name="ST">Stage object.</param>
        ''' <param name="Windex">Wall index.</param>
        ''' <returns>List of surcharge objects representing wave loads.</returns>
        Public Shared Function GenerateVerticalWallWaveSurcharges(ByRef MyW As MOD_WallTemplate.WallResults, _
                                                                  ByRef MyN As Integer, _
                                                                  ByRef Winst As MOD_WallTemplate.WallInstance, _
                                                                  ByRef nST As Integer, _
                                                                  ByRef ST As MOD_StageClass.Stage, _
                                                                  ByRef Windex As Integer) As List(Of MOD_StripSurcharges.Surcharge)
            ' Collects the surcharges of both sides; it stays empty when neither side has a
            ' non-zero wave value in stage column MyN.
            Dim Wavesurcharges As New List(Of MOD_StripSurcharges.Surcharge)
            Dim Wavesurcharges1 As New List(Of MOD_StripSurcharges.Surcharge)


            ' Left side: profile uWaveL placed at the wall's own X. DIRLOAD is passed as 1, so the
            ' stored loads keep the sign they have in uWaveL.
            Wavesurcharges1 = GenerateWaveLoadsOnWallSide(MyW.uWaveL, MyW.EL, MyN, nST, Winst.X, 0, 1, Windex)
            If Wavesurcharges1.Count > 0 Then Wavesurcharges.AddRange(Wavesurcharges1)

            Dim Wavesurcharges2 As New List(Of MOD_StripSurcharges.Surcharge)
            ' Right side: profile uWaveR placed at the X of the first point of the stage's right
            ' surface, so ST.SurfaceR must hold at least one point. Right-side surcharges follow
            ' the left-side ones in the returned list.
            Wavesurcharges2 = GenerateWaveLoadsOnWallSide(MyW.uWaveR, MyW.EL, MyN, nST, ST.SurfaceR(0).X, 0, 1, Windex)
            If Wavesurcharges2.Count > 0 Then Wavesurcharges.AddRange(Wavesurcharges2)
            ' Set the wall index for each surcharge in Wavesurcharges
            For Each surcharge As MOD_StripSurcharges.Surcharge In Wavesurcharges
                ' Every surcharge is bound to this wall and flagged as on-wall, whichever side
                ' produced it.
                surcharge.WallIndex = Windex
                surcharge.IsOnWall = True ' Set IsOnWall to True            
            Next
            Return Wavesurcharges
        End Function

        '	-------------------------------------------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Generates wave load surcharges on a wall side based on wave intensity and specified conditions.
        ''' </summary>
        ''' <remarks>Generates a separate surcharge for the first non-zero wave until MAX and another for MAX until the last non-zero wave.</remarks>
        ''' <param name="uWave">Wave intensity array.</param>
        ''' <param name="EL">Elevation array.</param>
        ''' <param name="MyN">Stage number index.</param>
        ''' <param name="nST">Number of stages.</param>
        ''' <param name="xWall">X-coordinate of the wall position.</param>
        ''' <param name="BETAwall">Beta angle at the wall position.</param>
        ''' <param name="DIRLOAD">Direction of the load.</param>
        ''' <param name="Windex">Wall index.</param>
        ''' <returns>List of surcharge objects representing wave loads.</returns>
        Public Shared Function GenerateWaveLoadsOnWallSide(ByRef uWave(,) As Double, _
                                                           ByRef EL() As Double, _
                                                           ByRef MyN As Integer, _
                                                           ByRef nST As Integer, _
                                                           ByRef xWall As Double, _
                                                           ByRef BETAwall As Double, _
                                                           ByRef DIRLOAD As Double, _
                                                           ByRef Windex As Integer) As List(Of MOD_StripSurcharges.Surcharge)

            ' Ends up holding zero, one or two surcharges. It holds zero when uWave is Nothing or
            ' its column MyN is all zeros.
            Dim mySurcharges As New List(Of MOD_StripSurcharges.Surcharge)
            Dim iFirst As Integer, iMax As Integer, iLast As Integer
            ' Rows of uWave are matched to EL by index, so EL needs an entry for every row found
            ' here. Column MyN selects the stage.
            iFirst = ArrayDoubleFind1stNonZero(uWave, MyN)
            iLast = ArrayDoubleFind1stNonZeroFromEnd(uWave, MyN)
            ' The two searches either both return -1 (no array, or an all-zero column) or both
            ' return a valid row with iFirst <= iLast. This test therefore only filters out the
            ' no-load case.
            If iFirst >= 0 And iLast >= 0 Then
                ' The peak is chosen by absolute value, so a negative pressure can be the peak,
                ' and ties keep the earliest row. Example: column [0, 2, 5, 3, 0] gives iFirst=1,
                ' iLast=3, iMax=2.
                iMax = ArrayDoubleFindMaxAbsBetweenIndexes(uWave, MyN, iFirst, iLast)
                ' When the peak is at an end of the range, one straight profile between the ends
                ' already reaches it, so a single surcharge suffices. Example: [0, 4, 2, 0] gives
                ' iMax=iFirst=1 and one surcharge going from 4 at row 1 to 2 at row 2. A single
                ' non-zero row makes all three indexes equal, which gives a surcharge whose two Z
                ' values coincide.
                If iMax = iFirst Or iMax = iLast Then
                    Dim mySurch As MOD_StripSurcharges.Surcharge = New MOD_StripSurcharges.Surcharge
                    Dim Z1 As Double, Z2 As Double
                    ' Sizes the per-stage arrays. The loop below writes stages 0 through nST, so
                    ' RedimStages must allow index nST.
                    mySurch.RedimStages(nST)
                    mySurch.X(0) = xWall
                    mySurch.X(1) = xWall
                    ' Z1 takes the higher and Z2 the lower of the two end elevations, regardless
                    ' of the order EL is stored in.
                    Z1 = Math.Max(EL(iFirst), EL(iLast))
                    Z2 = Math.Min(EL(iFirst), EL(iLast))
                    ' The same heights and loads are copied into every stage slot, but only stage
                    ' MyN is switched on below, so the surcharge acts in that stage alone.
                    For j As Integer = 0 To nST
                        mySurch.Z(0, j) = Z1
                        mySurch.Z(1, j) = Z2
                        mySurch.qX(0, j) = uWave(iFirst, MyN) * DIRLOAD
                        mySurch.qX(1, j) = uWave(iLast, MyN) * DIRLOAD
                    Next j
                    mySurch.IsActive(MyN) = True
                    ' The name shows both end elevations rounded to three decimals plus the stage
                    ' number, e.g. "Wave load From 2.5 to -1.25 stage 3".
                    mySurch.Name = "Wave load From " & Math.Round(Z1, 3) & " to " & Math.Round(Z2, 3) & " stage " & MyN
                    mySurcharges.Add(mySurch)
                Else
                    ' The peak is strictly inside the range, so two surcharges share row iMax as
                    ' their common end and the combined profile keeps its apex at EL(iMax). With
                    ' [0, 2, 5, 3, 0] this gives 2→5 over rows 1–2, then 5→3 over rows 2–3.
                    Dim mySurch1 As MOD_StripSurcharges.Surcharge = New MOD_StripSurcharges.Surcharge
                    Dim Z1 As Double, Z2 As Double
                    mySurch1.RedimStages(nST)
                    mySurch1.X(0) = xWall
                    mySurch1.X(1) = xWall
                    ' In this branch the heights follow row order and are not sorted as in the
                    ' single-surcharge case.
                    Z1 = EL(iFirst)
                    Z2 = EL(iMax)
                    For j As Integer = 0 To nST
                        mySurch1.Z(0, j) = Z1
                        mySurch1.Z(1, j) = Z2
                        mySurch1.qX(0, j) = uWave(iFirst, MyN) * DIRLOAD
                        mySurch1.qX(1, j) = uWave(iMax, MyN) * DIRLOAD
                    Next j
                    mySurch1.IsActive(MyN) = True
                    mySurch1.Name = "Wave load From " & Math.Round(Z1, 3) & " to " & Math.Round(Z2, 3) & " stage " & MyN
                    mySurcharges.Add(mySurch1)

                    ' The second part starts exactly at the peak row, so the two parts neither
                    ' overlap nor leave a gap.
                    Dim mySurch2 As MOD_StripSurcharges.Surcharge = New MOD_StripSurcharges.Surcharge
                    mySurch2.RedimStages(nST)
                    mySurch2.X(0) = xWall
                    mySurch2.X(1) = xWall
                    Z1 = EL(iMax)
                    Z2 = EL(iLast)
                    For j As Integer = 0 To nST
                        mySurch2.Z(0, j) = Z1
                        mySurch2.Z(1, j) = Z2
                        mySurch2.qX(0, j) = uWave(iMax, MyN) * DIRLOAD
                        mySurch2.qX(1, j) = uWave(iLast, MyN) * DIRLOAD
                    Next j
                    mySurch2.IsActive(MyN) = True
                    mySurch2.Name = "Wave load From " & Math.Round(Z1, 3) & " to " & Math.Round(Z2, 3) & " stage " & MyN
                    mySurcharges.Add(mySurch2)
                End If
            End If
            ' Set the wall index for each surcharge in Wavesurcharges
            For Each surcharge As MOD_StripSurcharges.Surcharge In mySurcharges
                ' Tags are set here, so callers of this overload get surcharges already bound to
                ' wall Windex.
                surcharge.WallIndex = Windex
                surcharge.IsOnWall = True ' Set IsOnWall to True
            Next
            Return mySurcharges
        End Function
        ''' <summary>
        ''' Line-based variant: rows of r.uWave are matched by index to the points r.xp/r.yp, and
        ''' each surcharge runs between two of those points instead of lying on one X. The
        ''' first-to-last and peak rules match the vertical-wall generator, and the results are
        ''' tagged with Windex and marked on-wall.
        ''' </summary>
        Public Shared Function GenerateWaveLoadsOnWallSideRT(ByRef r As MOD_RT_WALL.RT_Line, _
                                       ByRef MyN As Integer, _
                                       ByRef nST As Integer, _
                                       ByRef DIRLOAD As Double, _
                                       ByRef Windex As Integer) As List(Of MOD_StripSurcharges.Surcharge)

            Dim mySurcharges As New List(Of MOD_StripSurcharges.Surcharge)
            Dim iFirst As Integer, iMax As Integer, iLast As Integer
            iFirst = ArrayDoubleFind1stNonZero(r.uWave, MyN)
            iLast = ArrayDoubleFind1stNonZeroFromEnd(r.uWave, MyN)

            If iFirst >= 0 And iLast >= 0 Then
                iMax = ArrayDoubleFindMaxAbsBetweenIndexes(r.uWave, MyN, iFirst, iLast)
                ' The upper bound of xp is the index of the line's last point, so the angle below
                ' spans from the last point to the first.
                Dim myseg As Integer = r.xp.GetUpperBound(0)
                ' The direction is taken once, from the first point to the last, so the whole line
                ' is loaded as one straight segment and intermediate points do not bend the load.
                ' Subtracting PI/2 turns the line direction into its normal.
                Dim TetaD As Double = Mod_Math.FindAnglefromX(r.xp(myseg), r.yp(myseg), r.xp(0), r.yp(0)) - Math.PI / 2
                ' X and Z both come from the line points, so an inclined line gives inclined
                ' surcharges. Unlike the vertical-wall case, Z is not sorted here.
                If iMax = iFirst Or iMax = iLast Then
                    Dim mySurch As MOD_StripSurcharges.Surcharge = New MOD_StripSurcharges.Surcharge
                    mySurch.RedimStages(nST)
                    mySurch.X(0) = r.xp(iFirst)
                    mySurch.X(1) = r.xp(iLast)
                    Dim Z1 As Double, Z2 As Double
                    Z1 = r.yp(iFirst)
                    Z2 = r.yp(iLast)
                    For j As Integer = 0 To nST

                        mySurch.Z(0, j) = Z1
                        mySurch.Z(1, j) = Z2
                        ' Each magnitude is split along TetaD into qX = u·DIRLOAD·cos and qZ =
                        ' u·DIRLOAD·sin. Example: a line direction angle of PI/2 gives TetaD = 0,
                        ' so qX = u·DIRLOAD and qZ = 0. A direction angle of PI gives TetaD = PI/2
                        ' and a load that is purely qZ.
                        mySurch.qX(0, j) = r.uWave(iFirst, MyN) * DIRLOAD * Math.Cos(TetaD)
                        mySurch.qX(1, j) = r.uWave(iLast, MyN) * DIRLOAD * Math.Cos(TetaD)
                        mySurch.qZ(0, j) = r.uWave(iFirst, MyN) * DIRLOAD * Math.Sin(TetaD)
                        mySurch.qZ(1, j) = r.uWave(iLast, MyN) * DIRLOAD * Math.Sin(TetaD)
                    Next j
                    mySurch.IsActive(MyN) = True
                    mySurch.Name = "Wave load From " & Math.Round(Z1, 3) & " to " & Math.Round(Z2, 3) & " stage " & MyN
                    mySurcharges.Add(mySurch)
                Else
                    ' Both parts use the same TetaD, so splitting at the peak point changes where
                    ' the load breaks but not its direction.
                    Dim mySurch1 As MOD_StripSurcharges.Surcharge = New MOD_StripSurcharges.Surcharge
                    Dim Z1 As Double, Z2 As Double
                    mySurch1.RedimStages(nST)
                    mySurch1.X(0) = r.xp(iFirst)
                    mySurch1.X(1) = r.xp(iMax)
                    Z1 = r.yp(iFirst)
                    Z2 = r.yp(iMax)
                    For j As Integer = 0 To nST
                        mySurch1.Z(0, j) = Z1
                        mySurch1.Z(1, j) = Z2
                        mySurch1.qX(0, j) = r.uWave(iFirst, MyN) * DIRLOAD * Math.Cos(TetaD)
                        mySurch1.qX(1, j) = r.uWave(iMax, MyN) * DIRLOAD * Math.Cos(TetaD)
                        mySurch1.qZ(0, j) = r.uWave(iFirst, MyN) * DIRLOAD * Math.Sin(TetaD)
                        mySurch1.qZ(1, j) = r.uWave(iMax, MyN) * DIRLOAD * Math.Sin(TetaD)
                    Next j
                    mySurch1.IsActive(MyN) = True
                    mySurch1.Name = "Wave load From " & Math.Round(Z1, 3) & " to " & Math.Round(Z2, 3) & " stage " & MyN
                    mySurcharges.Add(mySurch1)

                    Dim mySurch2 As MOD_StripSurcharges.Surcharge = New MOD_StripSurcharges.Surcharge
                    mySurch2.RedimStages(nST)
                    mySurch2.X(0) = r.xp(iMax)
                    mySurch2.X(1) = r.xp(iLast)
                    Z1 = r.yp(iMax)
                    Z2 = r.yp(iLast)
                    For j As Integer = 0 To nST
                        mySurch2.Z(0, j) = Z1
                        mySurch2.Z(1, j) = Z2
                        mySurch2.qX(0, j) = r.uWave(iMax, MyN) * DIRLOAD * Math.Cos(TetaD)
                        mySurch2.qX(1, j) = r.uWave(iLast, MyN) * DIRLOAD * Math.Cos(TetaD)
                        mySurch2.qZ(0, j) = r.uWave(iMax, MyN) * DIRLOAD * Math.Sin(TetaD)
                        mySurch2.qZ(1, j) = r.uWave(iLast, MyN) * DIRLOAD * Math.Sin(TetaD)
                    Next j
                    mySurch2.IsActive(MyN) = True
                    mySurch2.Name = "Wave load From " & Math.Round(Z1, 3) & " to " & Math.Round(Z2, 3) & " stage " & MyN
                    mySurcharges.Add(mySurch2)
                End If
            End If
            ' Set the wall index for each surcharge in Wavesurcharges
            For Each surcharge As MOD_StripSurcharges.Surcharge In mySurcharges
                ' Applied after both branches, so every returned surcharge carries the wall tag.
                surcharge.WallIndex = Windex
                surcharge.IsOnWall = True ' Set IsOnWall to True
            Next
            Return mySurcharges
        End Function

        ''' <summary>
        ''' Same as the RT variant, except that the angle comes from r.an(0) instead of the end
        ''' points. It also sets no WallIndex or IsOnWall, so the caller must assign those.
        ''' </summary>
        Public Shared Function GenerateWaveLoadsOnWallSide(ByRef r As MOD_RT_WALL.RT_Line, _
                                       ByRef MyN As Integer, _
                                       ByRef nST As Integer, _
                                       ByRef DIRLOAD As Double) As List(Of MOD_StripSurcharges.Surcharge)

            Dim mySurcharges As New List(Of MOD_StripSurcharges.Surcharge)
            Dim iFirst As Integer, iMax As Integer, iLast As Integer
            iFirst = ArrayDoubleFind1stNonZero(r.uWave, MyN)
            iLast = ArrayDoubleFind1stNonZeroFromEnd(r.uWave, MyN)
            If iFirst >= 0 And iLast >= 0 Then
                ' Read only when a load exists; r.an must then hold at least one entry. One angle
                ' is used for the whole line, so later entries of r.an have no effect.
                Dim TetaD As Double = r.an(0) - Math.PI / 2
                iMax = ArrayDoubleFindMaxAbsBetweenIndexes(r.uWave, MyN, iFirst, iLast)
                ' Same one-or-two split as above, with X and Z taken from the points at iFirst,
                ' iMax and iLast.
                If iMax = iFirst Or iMax = iLast Then
                    Dim mySurch As MOD_StripSurcharges.Surcharge = New MOD_StripSurcharges.Surcharge
                    mySurch.RedimStages(nST)
                    mySurch.X(0) = r.xp(iFirst)
                    mySurch.X(1) = r.xp(iLast)
                    Dim Z1 As Double, Z2 As Double
                    Z1 = r.yp(iFirst)
                    Z2 = r.yp(iLast)
                    For j As Integer = 0 To nST
                        mySurch.Z(0, j) = Z1
                        mySurch.Z(1, j) = Z2
                        mySurch.qX(0, j) = r.uWave(iFirst, MyN) * DIRLOAD * Math.Cos(TetaD)
                        mySurch.qX(1, j) = r.uWave(iLast, MyN) * DIRLOAD * Math.Cos(TetaD)
                        mySurch.qZ(0, j) = r.uWave(iFirst, MyN) * DIRLOAD * Math.Sin(TetaD)
                        mySurch.qZ(1, j) = r.uWave(iLast, MyN) * DIRLOAD * Math.Sin(TetaD)
                    Next j
                    mySurch.IsActive(MyN) = True
                    mySurch.Name = "Wave load From " & Math.Round(Z1, 3) & " to " & Math.Round(Z2, 3) & " stage " & MyN
                    mySurcharges.Add(mySurch)
                Else
                    Dim mySurch1 As MOD_StripSurcharges.Surcharge = New MOD_StripSurcharges.Surcharge
                    mySurch1.RedimStages(nST)
                    mySurch1.X(0) = r.xp(iFirst)
                    mySurch1.X(1) = r.xp(iMax)
                    Dim Z1 As Double, Z2 As Double
                    Z1 = r.yp(iFirst)
                    Z2 = r.yp(iMax)
                    For j As Integer = 0 To nST
                        mySurch1.Z(0, j) = Z1
                        mySurch1.Z(1, j) = Z2
                        mySurch1.qX(0, j) = r.uWave(iFirst, MyN) * DIRLOAD * Math.Cos(TetaD)
                        mySurch1.qX(1, j) = r.uWave(iMax, MyN) * DIRLOAD * Math.Cos(TetaD)
                        mySurch1.qZ(0, j) = r.uWave(iFirst, MyN) * DIRLOAD * Math.Sin(TetaD)
                        mySurch1.qZ(1, j) = r.uWave(iMax, MyN) * DIRLOAD * Math.Sin(TetaD)
                    Next j
                    mySurch1.IsActive(MyN) = True
                    mySurch1.Name = "Wave load From " & Math.Round(Z1, 3) & " to " & Math.Round(Z2, 3) & " stage " & MyN
                    mySurcharges.Add(mySurch1)

                    Dim mySurch2 As MOD_StripSurcharges.Surcharge = New MOD_StripSurcharges.Surcharge
                    mySurch2.RedimStages(nST)
                    mySurch2.X(0) = r.xp(iMax)
                    mySurch2.X(1) = r.xp(iLast)
                    Z1 = r.yp(iMax)
                    Z2 = r.yp(iLast)
                    For j As Integer = 0 To nST
                        mySurch2.Z(0, j) = Z1
                        mySurch2.Z(1, j) = Z2
                        mySurch2.qX(0, j) = r.uWave(iMax, MyN) * DIRLOAD * Math.Cos(TetaD)
                        mySurch2.qX(1, j) = r.uWave(iLast, MyN) * DIRLOAD * Math.Cos(TetaD)
                        mySurch2.qZ(0, j) = r.uWave(iMax, MyN) * DIRLOAD * Math.Sin(TetaD)
                        mySurch2.qZ(1, j) = r.uWave(iLast, MyN) * DIRLOAD * Math.Sin(TetaD)
                    Next j
                    mySurch2.IsActive(MyN) = True
                    mySurch2.Name = "Wave load From " & Math.Round(Z1, 3) & " to " & Math.Round(Z2, 3) & " stage " & MyN
                    mySurcharges.Add(mySurch2)
                End If
            End If
            ' The surcharges returned here carry no wall tag or on-wall flag.
            Return mySurcharges
        End Function

        '	-------------------------------------------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Finds the index of the first non-zero element in a column of a two-dimensional array.
        ''' </summary>
        ''' <param name="v">Two-dimensional array.</param>
        ''' <returns>Index of the first non-zero element, or -1 if not found.</returns>
        Public Shared Function ArrayDoubleFind1stNonZero(ByRef v(,) As Double, ByRef MyN As Integer) As Integer
            ' A missing array behaves like an all-zero column, and -1 tells callers there is no
            ' load.
            If v Is Nothing Then Return -1
            Dim i1 As Integer = v.GetUpperBound(0)
            ' Scans column MyN from row 0. The test compares exactly with zero, so any tiny
            ' non-zero value counts. MyN must lie within the second dimension.
            For i As Integer = 0 To i1
                If v(i, MyN) <> 0 Then Return i
            Next i
            Return -1
        End Function

        '	-------------------------------------------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Finds the index of the first non-zero element in a column of a two-dimensional array, starting from the end.
        ''' </summary>
        ''' <param name="v">Two-dimensional array.</param>
        ''' <returns>Index of the first non-zero element from the end, or -1 if not found.</returns>
        Public Shared Function ArrayDoubleFind1stNonZeroFromEnd(ByRef v(,) As Double, ByRef MyN As Integer) As Integer
            If v Is Nothing Then Return -1
            Dim i1 As Integer = v.GetUpperBound(0)
            ' Mirror of the forward scan. For a column with any non-zero value, its result is
            ' never below the forward result.
            For i As Integer = i1 To 0 Step -1
                If v(i, MyN) <> 0 Then Return i
            Next i
            Return -1
        End Function

        '	-------------------------------------------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Finds the index of the maximum absolute value element between two specified indices in a column of a two-dimensional array.
        ''' </summary>
        ''' <param name="v">Two-dimensional array.</param>
        ''' <param name="i1">    Index1.</param>
        ''' <param name="i2">    Index2.</param>
        ''' <returns>Index of the maximum absolute value element between the specified indices, or -1 if not found.</returns>
        Public Shared Function ArrayDoubleFindMaxAbsBetweenIndexes(ByRef v(,) As Double, ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer) As Integer
            If v Is Nothing Then Return -1
            ' Starts at the lower index. When i1 <= i2, as in every caller here, the starting
            ' magnitude belongs to that same index.
            Dim res As Integer = Math.Min(i1, i2)
            Dim val As Double = Math.Abs(v(i1, MyN))
            ' Both ends are included. Because the test uses a strict >, ties keep the earliest
            ' row, e.g. [0, 5, 3, 5] over rows 1 to 3 returns 1.
            For i As Integer = Math.Min(i1, i2) To Math.Max(i1, i2)
                If Math.Abs(v(i, MyN)) > val Then res = i : val = Math.Abs(v(i, MyN))
            Next i
            Return res
        End Function

        '	-------------------------------------------------------------------------------------------------------------------------------------
    End Class
End Module
