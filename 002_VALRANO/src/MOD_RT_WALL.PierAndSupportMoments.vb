' Sums the horizontal and vertical forces and their moments that act on a retaining wall at one
' stage, first from the soil regions of an RT_Wall and then from the supports attached to that
' wall. Each routine adds into local totals and copies them to the ByRef outputs only after its
' loop ends, so the caller gets one complete set of sums. DR_Side picks the sides: zero or less
' treats segments with xDir 1 as driving, and any other value treats xDir -1 as driving. Vertical
' forces take their moment arms from Xc and horizontal forces from Yc. Region forces are scaled by
' width-to-spacing ratios of the wall, and support forces by SPACING over each support's own S.
Imports System.Math
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_Water
Imports VALRANO.MOD_WallTemplate

Imports VALRANO.MOD_DeepProject
Imports VALRANO.MOD_Materials
Imports VALRANO.MOD_Soil
Imports VALRANO.MOD_Math
Imports VALRANO.MOD_DeepCalculator
Imports VALRANO.MOD_XmlManager
Imports VALRANO.MOD_RT_WALL.RT_Wall

Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Sums forces and moments about (Xc, Yc) for stage MyN over every region in R.RL, split into
    ''' driving and resisting parts. If anything throws, the Catch throws it on to the caller, so
    ''' no stability check goes on with the outputs left at the values the caller passed in.
    ''' </summary>
    Public Sub Calc_RT_Wall_M_F_OverPier(ByRef MyN As Integer, _
                                     ByRef R As RT_Wall, _
                                     ByRef ST As Stage, _
                                     ByRef DR_Side As Integer, _
                                     ByRef Mdr As Double, _
                                     ByRef Mres As Double, _
                                     ByRef FXdr As Double, _
                                     ByRef FXres As Double, _
                                     ByRef Nres As Double, _
                                     ByRef Xres As Double, _
                                     ByRef Xc As Double, _
                                     ByRef Yc As Double, _
                                     ByRef MyW As WallInstance, _
                                     ByRef Nres_Soil As Double, _
                                     ByRef Nres_Water As Double, _
                                     ByRef Nres_Loads As Double, _
                                     ByRef Ndr_Loads As Double, _
                                     ByRef Mres_SoilY As Double, _
                                     ByRef Mres_WaterY As Double, _
                                     ByRef Mres_LoadsY As Double, _
                                     ByRef Mdrive_loadsY As Double, _
                                     ByRef Mres_SoilX As Double, _
                                     ByRef Mres_WaterX As Double, _
                                     ByRef Mres_LoadsX As Double, _
                                     ByRef Mdrive_loadsX As Double, _
                                     ByRef Mdr_WaterX As Double, _
                                     ByRef FXres_SoilX As Double, _
                                     ByRef FXdrive_SoilX As Double, _
                                     ByRef FXres_Water As Double, _
                                     ByRef FXdrive_Water As Double, _
                                     ByRef FXres_Loads As Double, _
                                     ByRef FXdrive_Loads As Double, _
                                     ByRef FYwater_UP As Double, _
                                     ByRef FY_soilXY As Double, _
                                     ByRef Mres_SoilXY As Double, _
                                     ByRef Mdr_SoilX As Double, _
                                     ByRef Mdr_WaterY As Double)

        ' Running totals for the region loop. VB starts every Double local at zero, and the totals
        ' reach the ByRef outputs only after all regions are summed.
        Dim FXdr_t, FXres_t, Nres_t, Ndr_t, Mres_t, Mdr_t As Double
        Dim i As Integer
        Dim ka As Double
        Dim Nres_Soil_t, Nres_Water_t, Mres_SoilY_t, Mres_WaterY_t As Double
        Dim FY_soilXY_t, Mres_SoilXY_t, FXdrive_SoilX_t, Mdr_SoilX_t As Double
        Dim FXres_SoilX_t, Mres_SoilX_t As Double
        Dim Nres_Loads_t, Ndr_Loads_t, Mres_LoadsY_t, Mdrive_loadsY_t As Double
        Dim FXres_Loads_t, Mres_LoadsX_t, FXdrive_Loads_t, Mdrive_loadsX_t As Double
        Dim FYwater_UP_t, Mdr_WaterY_t As Double
        Dim FXdrive_Water_t, FXres_Water_t, Mdr_WaterX_t, Mres_WaterX_t As Double

        ' HH is the lower of the two ground levels: the last point of the left surface and the
        ' first point of the right surface. Segments that start below it get the Sact, Spass and
        ' width scaling further down.
        Dim HH As Double = Min(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, _
                               ST.SurfaceR(0).Y)
        ' These ratios turn per-spacing pressures into forces on the wall width. For example,
        ' WidthH 0.6 with SpaceH 2.0 gives Width_F 0.3. A zero SpaceH makes all three ratios
        ' infinite or NaN, and they carry straight into the sums.
        Dim Sact_F As Double = R.Sact / R.SpaceH
        Dim Spass_F As Double = R.Spass / R.SpaceH
        Dim Width_F As Double = R.WidthH / R.SpaceH

        Try

            Dim t2_wall, t2, b, W, kp, L, M As Double
            Dim Lrl, Ypr, Xpr, xcg, Xarm As Double
            Dim s, z, idx1 As Integer

            ' Regions are taken in array order. The sums do not depend on that order, because
            ' every contribution is simply added.
            idx1 = R.RL.GetUpperBound(0)

            For s = 0 To idx1

                ' A region with no IsAtBot array is left out of every total.
                If R.RL(s).IsAtBot Is Nothing = True Then    'NON IMPORTERA

                Else


                    '************************************************************************************
                    ' SOIL PRESSURES
                    '************************************************************************************
                    If R.RL(s).IsAtBot(0) = False And _
                        R.RL(s).IsKey(0) = False Then

                        ' A region with no xp array adds nothing, but the loop still goes on to
                        ' the next region.
                        If Not R.RL(s).xp Is Nothing Then
                            z = R.RL(s).xp.GetUpperBound(0)

                            ' Lrl is the chord from the first to the last point. It serves only to
                            ' skip a region whose two end points coincide, e.g. xp (0,2), yp (0,0)
                            ' give Lrl 2 and the region is kept.
                            Lrl = Sqrt((R.RL(s).xp(z) - R.RL(s).xp(0)) ^ 2 + _
                                       (R.RL(s).yp(z) - R.RL(s).yp(0)) ^ 2)

                            'ERROR CATCHERS
                            If Lrl = 0 Then GoTo skip_RL
                            '*******************************************************************************************

                            For i = 0 To z - 1

                                '*****************************************************************************
                                'EARTH PRES X
                                '*****************************************************************************
                                L = Abs(R.RL(s).xp(i + 1) - R.RL(s).xp(i))
                                ' L and M are the horizontal and vertical projections of segment
                                ' i. L takes the vertical pressures and M the horizontal ones, so
                                ' a flat segment gets no horizontal force and a vertical segment
                                ' gets no vertical force.
                                M = Abs(R.RL(s).yp(i + 1) - R.RL(s).yp(i))
                                Xpr = 0.5 * (R.RL(s).xp(i + 1) + R.RL(s).xp(i))
                                ' xcg starts at the midpoint and is only moved to a trapezoid
                                ' centroid further down. It is used only as the arm of the
                                ' wall-friction force W.
                                xcg = Xpr
                                Ypr = 0.5 * (R.RL(s).yp(i + 1) + R.RL(s).yp(i))
                                ' The arm of the vertical forces is mirrored for the right side, as
                                ' in Calc_RT_Wall_M_F_Over, so weights on the wall resist about Xc.
                                Xarm = Xc - Xpr
                                If DR_Side = 1 Then Xarm = Xpr - Xc


                                '*************************************************************************
                                ' EARTH AREA
                                '*************************************************************************
                                t2_wall = 0.5 * (R.RL(s).sy(i, MyN) + R.RL(s).sy(i + 1, MyN)) * L * Width_F

                                ' Vertical soil weight on the segment, e.g. sy 20 and 30 with L 2
                                ' and Width_F 0.3 gives 0.5*50*2*0.3 = 15. This is added to the
                                ' resisting vertical sum and to the resisting moment with the
                                ' signed arm Xarm.
                                Nres_t = Nres_t + t2_wall
                                Mres_t = Mres_t + t2_wall * Xarm

                                Nres_Soil_t = Nres_Soil_t + t2_wall
                                ' The soil-only Y moment uses the absolute distance from Xc, so a
                                ' positive weight always adds a positive amount here, whichever
                                ' side of Xc the segment lies on.
                                Mres_SoilY_t = Mres_SoilY_t + t2_wall * Abs((Xc - Xpr))


                                ' In soil regions, the averaged up values over the horizontal
                                ' projection are added with the resisting vertical forces and with
                                ' their moment about Xc.
                                t2 = 0.5 * (R.RL(s).up(i, MyN) + R.RL(s).up(i + 1, MyN)) * L * Width_F

                                If R.UseDriveAtBackEdge = False Then

                                    Nres_t = Nres_t + t2
                                    Mres_t = Mres_t + t2 * Xarm

                                    Nres_Water_t = Nres_Water_t + t2
                                    Mres_WaterY_t = Mres_WaterY_t + t2 * Xarm

                                Else

                                    Nres_t = Nres_t + t2
                                    Mres_t = Mres_t + t2 * Xarm

                                    Nres_Water_t = Nres_Water_t + t2
                                    Mres_WaterY_t = Mres_WaterY_t + t2 * Xarm

                                End If

                                'Surcharge dr to right (take max for now....)
                                t2 = 0.5 * (R.RL(s).qy(i, MyN) + R.RL(s).qy(i + 1, MyN)) * L * Width_F


                                ' A positive vertical surcharge resists. Zero or negative values
                                ' go to the driving sums with their sign flipped, so a qy average
                                ' of -5 adds +5 times L times Width_F to Ndr.
                                If t2 > 0 Then

                                    Nres_t = Nres_t + t2
                                    Mres_t = Mres_t + t2 * Xarm

                                    Nres_Loads_t = Nres_Loads_t + t2
                                    Mres_LoadsY_t = Mres_LoadsY_t + t2 * Xarm

                                Else

                                    Ndr_t = Ndr_t - t2
                                    Mdr_t = Mdr_t - t2 * Xarm

                                    Ndr_Loads_t = Ndr_Loads_t - t2
                                    Mdrive_loadsY_t = Mdrive_loadsY_t - t2 * Xarm

                                End If


                                ' ka is set only when the stage uses wall friction. Otherwise it
                                ' keeps its last value, which is zero until the first time it is
                                ' set. It enters only the friction force W.
                                If ST.UseWallFRA = True Then
                                    ka = Return_ActiveWallFrictionDeltaRAD(MyW, R.RL(s).frj(i))
                                    kp = Return_ActiveWallFrictionDeltaRAD(MyW, R.RL(s).frj(i + 1))


                                End If


                                ' *************** area *********************
                                b = 0.5 * (R.RL(s).sxi(i, MyN) + R.RL(s).sxj(i + 1, MyN)) * M


                                ' b is the horizontal soil force over the vertical projection M.
                                ' For a sloping segment whose xDir is 1 or -1, xcg is moved to
                                ' xp(i) plus the offset that TrapezoidRight_Center returns for the
                                ' horizontal run and the two sx values.
                                If R.RL(s).xp(i) <> R.RL(s).xp(i + 1) Then

                                    If R.RL(s).xDir(i) = -1 Or R.RL(s).xDir(i) = 1 Then


                                        xcg = R.RL(s).xp(i) + TrapezoidRight_Center(R.RL(s).xp(i + 1) - R.RL(s).xp(i), _
                                                                        R.RL(s).sxi(i, MyN), _
                                                                        R.RL(s).sxj(i + 1, MyN))


                                    End If


                                End If

                                ' The branches mirror each other for the two sides. Only the xDir
                                ' value that counts as driving changes, while the Sact and Spass
                                ' scaling and the sums being filled stay the same.
                                If DR_Side <= 0 Then

                                    If R.RL(s).xDir(i) = 1 Then  'drive to leftt


                                        ' Driving soil force is scaled by Sact_F only when the
                                        ' segment starts below HH. Segments at or above the lower
                                        ' ground level keep their full value.
                                        If R.RL(s).yp(i) < HH Then b = b * Sact_F

                                        ' When UseDriveAtBackEdge is True, driving soil force on
                                        ' the segment is left out entirely, including its friction
                                        ' component W.
                                        If R.UseDriveAtBackEdge = False Then
                                            FXdr_t = FXdr_t + b
                                            Mdr_t = Mdr_t + b * (Ypr - Yc)

                                            FXdrive_SoilX_t = FXdrive_SoilX_t + b
                                            Mdr_SoilX_t = Mdr_SoilX_t + b * (Ypr - Yc)


                                            ' W is the vertical friction part of the driving soil
                                            ' force, taken from the segment angle an(i) and ka. It
                                            ' goes to FY_soilXY, which later adds to both Nres and
                                            ' Mres.
                                            W = b * Tan(ka + PI / 2 - R.RL(s).an(i))

                                            FY_soilXY_t = FY_soilXY_t + W

                                            Mres_SoilXY_t = Mres_SoilXY_t + W * Abs((Xc - xcg))


                                        End If
                                    Else  'restoring to the left

                                        ' A segment starting exactly at HH is not scaled here either.
                                        If R.RL(s).yp(i) < HH Then b = b * Spass_F

                                        FXres_t = FXres_t + b
                                        ' Horizontal moments use the signed arm Ypr - Yc. A force
                                        ' acting below Yc therefore lowers the resisting or
                                        ' driving moment instead of raising it.
                                        Mres_t = Mres_t + b * (Ypr - Yc)
                                        FXres_SoilX_t = FXres_SoilX_t + b
                                        Mres_SoilX_t = Mres_SoilX_t + b * (Ypr - Yc)

                                    End If
                                Else


                                    ' Right-side driving case: segments with xDir -1 drive and all
                                    ' others resist, mirroring the left-side test on xDir 1.
                                    If R.RL(s).xDir(i) = -1 Then 'drive to left


                                        If R.RL(s).yp(i) < HH Then b = b * Sact_F

                                        If R.UseDriveAtBackEdge = False Then
                                            FXdr_t = FXdr_t + b
                                            Mdr_t = Mdr_t + b * (Ypr - Yc)

                                            FXdrive_SoilX_t = FXdrive_SoilX_t + b
                                            Mdr_SoilX_t = Mdr_SoilX_t + b * (Ypr - Yc)


                                            ' The friction force is skipped when the cosine is
                                            ' exactly zero, since the tangent has no value at that
                                            ' angle.
                                            If Cos(ka + PI / 2 - R.RL(s).an(i)) = 0 Then

                                            Else
                                                W = b * Tan(ka + PI / 2 - R.RL(s).an(i))

                                                FY_soilXY_t = FY_soilXY_t + W
                                                Mres_SoilXY_t = Mres_SoilXY_t + W * Abs((Xc - xcg))

                                            End If
                                        End If
                                    Else 'restoring to the right


                                        ' Passive scaling uses the same test on the start point
                                        ' yp(i) as the active scaling.
                                        If R.RL(s).yp(i) < HH Then b = b * Spass_F


                                        FXres_t = FXres_t + b
                                        Mres_t = Mres_t + b * (Ypr - Yc)
                                        FXres_SoilX_t = FXres_SoilX_t + b

                                        Mres_SoilX_t = Mres_SoilX_t + b * (Ypr - Yc)


                                    End If
                                End If


                                'water area
                                t2 = 0.5 * (R.RL(s).up(i, MyN) + R.RL(s).up(i + 1, MyN)) * M


                                ' Horizontal water over M is scaled by Width_F only below HH.
                                ' Above it, the full per-spacing value is used.
                                If R.RL(s).yp(i) < HH Then t2 = t2 * Width_F


                                ' Water on driving segments counts only when UseDriveAtBackEdge is
                                ' False. Water on resisting segments always counts.
                                If DR_Side <= 0 Then

                                    If R.RL(s).xDir(i) = 1 Then  'drive to left

                                        '********************************
                                        If R.UseDriveAtBackEdge = False Then
                                            FXdr_t = FXdr_t + t2
                                            Mdr_t = Mdr_t + t2 * (Ypr - Yc)

                                            FXdrive_Water_t = FXdrive_Water_t + t2


                                            Mdr_WaterX_t = Mdr_WaterX_t + t2 * (Ypr - Yc)

                                        End If

                                    Else 'wter area to the left FXres
                                        FXres_t = FXres_t + t2
                                        Mres_t = Mres_t + t2 * (Ypr - Yc)


                                        FXres_Water_t = FXres_Water_t + t2


                                        Mres_WaterX_t = Mres_WaterX_t + t2 * (Ypr - Yc)


                                    End If
                                Else


                                    If R.RL(s).xDir(i) = -1 Then  'drive to left

                                        '********************************
                                        If R.UseDriveAtBackEdge = False Then
                                            FXdr_t = FXdr_t + t2
                                            Mdr_t = Mdr_t + t2 * (Ypr - Yc)

                                            FXdrive_Water_t = FXdrive_Water_t + t2

                                            Mdr_WaterX_t = Mdr_WaterX_t + t2 * (Ypr - Yc)

                                        End If
                                    Else 'wter area to the left FXres
                                        FXres_t = FXres_t + t2
                                        Mres_t = Mres_t + t2 * (Ypr - Yc)

                                        FXres_Water_t = FXres_Water_t + t2

                                        Mres_WaterX_t = Mres_WaterX_t + t2 * (Ypr - Yc)

                                    End If
                                End If
                                'surcharge drive =restoring

                                'Surchare to left of wall
                                t2 = 0.5 * (R.RL(s).qx(i, MyN) + R.RL(s).qx(i + 1, MyN)) * M

                                ' The horizontal surcharge qx follows the same Width_F rule and
                                ' the same driving or resisting split as the water above.
                                If R.RL(s).yp(i) < HH Then t2 = t2 * Width_F

                                If DR_Side <= 0 Then
                                    If R.RL(s).xDir(i) = 1 Then  'drive to left

                                        '********************************
                                        If R.UseDriveAtBackEdge = False Then
                                            FXdr_t = FXdr_t + t2
                                            Mdr_t = Mdr_t + t2 * (Ypr - Yc)

                                            FXdrive_Loads_t = FXdrive_Loads_t + t2
                                            Mdrive_loadsX_t = Mdrive_loadsX_t + t2 * (Ypr - Yc)

                                        End If

                                    Else 'surchare to right area to the left FXres
                                        FXres_t = FXres_t + t2
                                        Mres_t = Mres_t + t2 * (Ypr - Yc)

                                        FXres_Loads_t = FXres_Loads_t + t2
                                        Mres_LoadsX_t = Mres_LoadsX_t + t2 * (Ypr - Yc)

                                    End If
                                Else 'drive to right
                                    If R.RL(s).xDir(i) = -1 Then  'drive to left

                                        '********************************
                                        If R.UseDriveAtBackEdge = False Then
                                            FXdr_t = FXdr_t + t2
                                            Mdr_t = Mdr_t + t2 * (Ypr - Yc)

                                            FXdrive_Loads_t = FXdrive_Loads_t + t2
                                            Mdrive_loadsX_t = Mdrive_loadsX_t + t2 * (Ypr - Yc)


                                        End If

                                    Else 'surchare to right area to the left FXres
                                        FXres_t = FXres_t + t2

                                        Mres_t = Mres_t + t2 * (Ypr - Yc)

                                        FXres_Loads_t = FXres_Loads_t + t2
                                        Mres_LoadsX_t = Mres_LoadsX_t + t2 * (Ypr - Yc)
                                    End If
                                End If
                            Next

                        End If

                    Else

                        'key / bottom layers: water uplift and horizontal water
                        If Not R.RL(s).xp Is Nothing Then
                            ' Key and bottom regions add no soil weight. They add only water
                            ' uplift and the horizontal water on their non-horizontal segments.
                            z = R.RL(s).xp.GetUpperBound(0)

                            For i = 0 To z - 1

                                L = Abs(R.RL(s).xp(i + 1) - R.RL(s).xp(i))
                                M = Abs(R.RL(s).yp(i + 1) - R.RL(s).yp(i))
                                Xpr = 0.5 * (R.RL(s).xp(i + 1) + R.RL(s).xp(i))
                                Ypr = 0.5 * (R.RL(s).yp(i + 1) + R.RL(s).yp(i))
                                ' Mirrored for the right side as above, so the uplift drives.
                                Xarm = Xc - Xpr
                                If DR_Side = 1 Then Xarm = Xpr - Xc

                                ' Uplift over the horizontal projection is always scaled by
                                ' Width_F here and counts as driving. With the mirrored Xarm it
                                ' raises the overturning moment on either side.
                                t2 = 0.5 * (R.RL(s).up(i, MyN) + R.RL(s).up(i + 1, MyN)) * L * Width_F

                                Ndr_t = Ndr_t + t2
                                Mdr_t = Mdr_t + t2 * Xarm

                                FYwater_UP_t = FYwater_UP_t + t2
                                Mdr_WaterY_t = Mdr_WaterY_t + t2 * Xarm

                                ' Horizontal water on key or bottom segments is scaled by Width_F
                                ' with no HH test. It goes only into the force sums, not into the
                                ' moments.
                                If M > 0 Then

                                    t2 = 0.5 * (R.RL(s).up(i, MyN) + R.RL(s).up(i + 1, MyN)) * M * Width_F

                                    If DR_Side <= 0 Then
                                        If R.RL(s).xDir(i) = 1 Then
                                            FXdr_t = FXdr_t + t2
                                            FXdrive_Water_t = FXdrive_Water_t + t2
                                        Else
                                            FXres_t = FXres_t + t2
                                            FXres_Water_t = FXres_Water_t + t2
                                        End If
                                    Else
                                        If R.RL(s).xDir(i) = -1 Then
                                            FXdr_t = FXdr_t + t2
                                            FXdrive_Water_t = FXdrive_Water_t + t2
                                        Else
                                            FXres_t = FXres_t + t2
                                            FXres_Water_t = FXres_Water_t + t2
                                        End If
                                    End If

                                End If
                            Next
                        End If

                    End If
                End If


skip_RL:
                ' Target for the zero-chord skip. The assignment gives the label a statement, and
                ' control then moves to the next region.
                i = i

            Next

            ' The resisting moment is the signed resisting sum plus the friction moment, which is
            ' kept in its own sum until now.
            Mres = Mres_t + Mres_SoilXY_t

            Mdr = Mdr_t

            ' Net resisting vertical force. For example, Nres_t 120, Ndr_t 30 (uplift plus
            ' negative surcharge) and FY_soilXY_t 10 give 100.
            Nres = Nres_t - Ndr_t + FY_soilXY_t

            ' The component outputs below are the sums collected alongside the totals. They let a
            ' caller show how each of soil, water and loads contributes to FXdr, FXres, Mdr and
            ' Mres.
            FXdr = FXdr_t
            FXres = FXres_t
            FXres_SoilX = FXres_SoilX_t

            FXdrive_SoilX = FXdrive_SoilX_t

            FXres_Water = FXres_Water_t
            FXdrive_Water = FXdrive_Water_t

            FXres_Loads = FXres_Loads_t
            FXdrive_Loads = FXdrive_Loads_t


            Mdrive_loadsY = Mdrive_loadsY_t
            Mres_LoadsY = Mres_LoadsY_t

            Mdrive_loadsX = Mdrive_loadsX_t
            Mres_LoadsX = Mres_LoadsX_t

            Mres_SoilX = Mres_SoilX_t
            Mres_SoilY = Mres_SoilY_t

            Mdr_SoilX = Mdr_SoilX_t
            Mdr_WaterX = Mdr_WaterX_t
            Mdr_WaterY = Mdr_WaterY_t


            Mres_WaterX = Mres_WaterX_t
            Mres_WaterY = Mres_WaterY_t

            Mres_SoilXY = Mres_SoilXY_t


            FYwater_UP = FYwater_UP_t


            FY_soilXY = FY_soilXY_t

            Ndr_Loads = Ndr_Loads_t
            Nres_Loads = Nres_Loads_t


            Nres_Soil = Nres_Soil_t
            Nres_Water = Nres_Water_t

            '********************************************************************


        Catch ex As Exception
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Sums the forces and moments from the active non-pile supports at wall Windex for stage MyN.
    ''' The horizontal component is split into resisting and driving by its sign, the vertical
    ''' component into down and up, and each moment about (Xc, Yc) into resisting or driving by its
    ''' sign. Each support's share is scaled by SPACING over its own S.
    ''' </summary>
    Public Sub Calc_RT_Wall_M_F_OverSupports(ByRef MyN As Integer, _
                                        ByRef R As RT_Wall, _
                                        ByRef SP As List(Of Support), _
                                        ByRef DR_Side As Integer, _
                                        ByRef MdrSUP As Double, _
                                        ByRef MresSUP As Double, _
                                        ByRef FXdrSUP As Double, _
                                        ByRef FXresSUP As Double, _
                                        ByRef FYupSUP As Double, _
                                        ByRef FYdownSUP As Double, _
                                        ByRef NresSUP As Double, _
                                        ByVal Windex As Integer, _
                                        ByRef SPACING As Double, _
                                        ByRef Xc As Double, _
                                        ByRef Yc As Double, _
                                        ByRef MyU As Integer, _
                                        ByRef MyI As ProjectInformation, _
                                        ByRef FXresSUP_ULT As Double, _
                                        ByRef FXresSUP_ALL As Double, ByRef P3 As Project3D_Deep)

        ' With no support list the routine returns at once, and every output keeps the value the
        ' caller passed in.
        If SP Is Nothing = True Then Exit Sub

        ' Support totals, starting at zero and copied to the outputs after the loop.
        Dim FXdrSUP_t, FXresSUP_t, FYdownSUP_t As Double
        Dim FYupSUP_t, MresSUP_t, MdrSUP_t As Double

        Dim Fy, Fx, Mx, Mxr As Double
        Dim i As Integer

        Dim t0, l1, ipr, Pslab, Pstatic As Double

        Dim PALL, PULT As Double
        Dim FXresSUP_ALL_t, FXresSUP_ULT_t As Double

        ' Support i is skipped if it is inactive at this stage or attached at neither end to wall
        ' Windex. It is also skipped if SupportIsPile reports it as a pile, and the jump to
        ' nextsupp avoids counting it.
        For i = 0 To SP.Count - 1
            If SP(i).IsActive(MyN) = True Then


                If SP(i).WallIndex = Windex Or _
                   SP(i).WallIndexEnd = Windex Then
                    If SupportIsPile(MyN, R, Windex, SP(i), True) = True Then GoTo nextsupp

                    'find the max extension force...
                    Fx = 0
                    ' A prestressed support uses its prestress as the axial force. Any other
                    ' support uses its stage force Fx.
                    If SP(i).IsPrestressed(MyN) = True Then
                        'Prestressted....
                        Fx = SP(i).Prestress(MyN)
                    Else
                        Fx = SP(i).Fx(MyN)
                        t0 = SP(i).FxST(MyN)
                        l1 = SP(i).FxEND(MyN)

                    End If

                    Pslab = 0
                    Pstatic = 0
                    ipr = 0

                    ' The axial force is capped by the type's ultimate capacities, and PULT and
                    ' PALL are set for the capacity sums below.
                    Select Case SP(i).Type

                        Case support_types.Anchor_Plane ' "Plane Anchorages" 'OK
                            'controlled by the yield strength of the strand 250 KSI so...skip
                            Fx = Min(Fx, SP(i).PultGEO(MyN))
                            ' Plane anchorages are capped by both the geotechnical and the
                            ' structural ultimate values, and their capacities are the lower of
                            ' each pair.
                            Fx = Min(Fx, SP(i).PultSTR(MyN))
                            PULT = Min(SP(i).PultSTR(MyN), SP(i).PultGEO(MyN))
                            PALL = Min(SP(i).PallSTR(MyN), SP(i).PallGEO(MyN))

                        Case support_types.Anchor_ICE  '"ICE Anchorages" 'OK
                            Fx = Min(Fx, SP(i).PultSTR(MyN))

                            If SP(i).IsPrestressed(MyN) = False Then
                                ' For non-prestressed ICE, SAND and soldier anchors, multiplying
                                ' by DR_Side makes the force's sign follow the driving side. With
                                ' DR_Side 0 their force becomes zero.
                                Fx = Fx * DR_Side
                            End If

                            PULT = SP(i).PultSTR(MyN)
                            PALL = SP(i).PallSTR(MyN)


                        Case support_types.Anchor_SAND  ' "SAND Anchorages" 'OK
                            'pull outstrength
                            Fx = Min(Fx, SP(i).PultSTR(MyN))

                            If SP(i).IsPrestressed(MyN) = False Then
                                Fx = Fx * DR_Side
                            End If

                            PULT = SP(i).PultSTR(MyN)
                            PALL = SP(i).PallSTR(MyN)
                        Case support_types.Anchor_Soldier ' "Soldier Anchorages" 'OK
                            'pull outstrength
                            Fx = Min(Fx, SP(i).PultSTR(MyN))
                            If SP(i).IsPrestressed(MyN) = False Then
                                Fx = Fx * DR_Side
                            End If

                            'GET WD SLABS
                            l1 = SP(i).Lfree / 2
                            If SP(i).UseCustomUnbraced = True Then
                                l1 = SP(i).LuV / 2
                            End If

                            ' Soldier anchors add a vertical load made of the slab weight and the
                            ' stage line load wL over half the free length, or over half of LuV
                            ' when a custom unbraced length is set, divided by S. The slab weight
                            ' comes from W_Slab for the slab at SP(i).Index and its concrete
                            ' material.
                            Pslab = l1 * W_Slab(P3.Slabs(SP(i).Index), MyU, MyI, P3.Concrete(P3.Slabs(SP(i).Index).ConcMatIndex).g) / SP(i).S
                            Pstatic = l1 * SP(i).wL(MyN) / SP(i).S
                            PULT = SP(i).PultSTR(MyN)
                            PALL = SP(i).PallSTR(MyN)

                        Case support_types.Anchor_Helical_P  'PUSH ALL totalfg+1.5*EQ 'OK

                            ' Helical anchors report their axial force as both capacities, with no
                            ' cap applied.
                            PULT = Fx
                            PALL = Fx

                        Case support_types.Anchor_Helical_T    'Totalfg+1.5 EQ 'OK
                            PULT = Fx
                            PALL = Fx

                    End Select


                    'destab support....

                    '120216 UNITY FACTOR--------------------------
                    Fy = (Fx) * Cos(SP(i).Angle * PI / 180) 'NO FACTOR, STAGING
                    ' Angle is in degrees, so Fy above holds the horizontal component and Fx
                    ' becomes the vertical component plus the soldier loads. For example, an axial
                    ' force of 100 at 30 degrees gives Fy 86.6 and Fx 50 plus Pstatic plus Pslab.
                    Fx = (Fx) * Sin(SP(i).Angle * PI / 180) + Pstatic + Pslab


                    '120216 UNITY FACTOR--------------------------
                    PALL = PALL * Cos(SP(i).Angle * PI / 180)
                    PULT = PULT * Cos(SP(i).Angle * PI / 180)


                    'calc shear force
                    FXresSUP_ALL_t = FXresSUP_ALL_t + PALL * SPACING / SP(i).S
                    ' Capacity sums add every support's capacity whatever the sign of its force.
                    ' SPACING over S converts one support into the share on the run, e.g. SPACING
                    ' 2 and S 4 gives half.
                    FXresSUP_ULT_t = FXresSUP_ULT_t + PULT * SPACING / SP(i).S

                    'calc utimate horiz
                    If Fy > 0 Then
                        ' A positive horizontal component resists sliding. A zero or negative one
                        ' is added with its sign to the driving sum, so FXdrSUP ends up zero or
                        ' negative.
                        FXresSUP_t = FXresSUP_t + Fy * SPACING / SP(i).S


                    Else
                        FXdrSUP_t = FXdrSUP_t + Fy * SPACING / SP(i).S

                    End If

                    ' A non-negative vertical component counts as downward. A negative one counts
                    ' as upward and is added as a magnitude.
                    If Fx >= 0 Then
                        FYdownSUP_t = FYdownSUP_t + Fx * SPACING / SP(i).S
                    Else
                        FYupSUP_t = FYupSUP_t + Abs(Fx) * SPACING / SP(i).S

                    End If

                    'calc moments 
                    Mx = Fy * (SP(i).Z - Yc) 'restoring...
                    ' Mx is the horizontal component times the height of the support above Yc. Mxr
                    ' is the vertical component times the horizontal distance from the support to
                    ' Xc.
                    Mxr = Fx * (Xc - (SP(i).X)) 'drive


                    'Sum moments 
                    If Mx >= 0 Then
                        ' Each moment is sorted by its own sign. A positive moment adds to the
                        ' resisting sum, and a negative one adds its magnitude to the driving sum.
                        MresSUP_t = MresSUP_t + Mx * SPACING / SP(i).S
                    Else
                        MdrSUP_t = MdrSUP_t + Abs(Mx) * SPACING / SP(i).S
                    End If
                    If Mxr >= 0 Then
                        MresSUP_t = MresSUP_t + Mxr * SPACING / SP(i).S
                    Else
                        MdrSUP_t = MdrSUP_t + Abs(Mxr) * SPACING / SP(i).S
                    End If
                End If

            End If

nextsupp:
        Next

        MdrSUP = MdrSUP_t
        MresSUP = MresSUP_t

        FXresSUP = FXresSUP_t
        FXdrSUP = FXdrSUP_t

        FYupSUP = FYupSUP_t

        FYdownSUP = FYdownSUP_t

        ' Net vertical support force, down minus up, to match how Nres is formed for the regions.
        NresSUP = FYdownSUP_t - FYupSUP_t

        FXresSUP_ALL = FXresSUP_ALL_t
        FXresSUP_ULT = FXresSUP_ULT_t


    End Sub

End Module
