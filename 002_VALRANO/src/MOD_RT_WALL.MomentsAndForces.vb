' Works out earth-pressure and stability quantities for a wall block for one stage, chosen by the
' index MyN. The first routine rescales the active-side spring resultants and stresses by the
' ratio of an inclined-back Coulomb coefficient, taken horizontally, to the Rankine coefficient.
' The block-weight routine turns the vertical chord of the block outline at X into a weight
' stress. The force-and-moment routine walks the block's boundary lines segment by segment and
' splits soil, water, wave and surcharge resultants into driving and resisting totals about (Xc,
' Yc). All routines read and write shared structures passed ByRef, and every per-stage array is
' read or written at column MyN.
Option Strict Off
Option Explicit On
Imports System.Math

Partial Module MOD_RT_WALL
    ''' <summary>
    ''' For stage MyN, multiplies the resultant R and stress Sa of the active springs on one side by
    ''' Ba/Ka. Ka is the Rankine active coefficient and Ba is the Coulomb coefficient for the
    ''' spring's back-face angle, times Sin(backFaceAngle - Re). DR_Side = -1 handles the left side:
    ''' line springs SpLI through the block lines in R.RL, then outer springs SpLJ per node. DR_Side
    ''' = 1 handles SpRI and SpRJ per node. Any other DR_Side value leaves everything unchanged.
    ''' Springs with a friction value Fr of zero or less are never rescaled.
    ''' </summary>
    Public Sub Drive_ReCALC_WallFriction_With_Bwall_RT_Wal(MyN As Integer, _
                                                DR_Side As Integer, _
                                                ByRef MyW As WallResults, _
                                                ByRef MyST As Stage, _
                                               ByRef R As RT_Wall, _
                                               ByRef MyB As Boring, _
                                               ByRef MySoils() As Soil, _
                                               ByRef tempUserCode As General_SoilCode, _
                                               ByRef DS As DesignSection, _
                                               ByRef UseCustomLineMode As Boolean, _
                                               ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)

        Dim j As Integer
        Dim i As Integer
        Dim myS As Soil
        Dim ui As Double
        Dim Ua As Double
        Dim Re As Double
        Dim Ka As Double
        Dim backFaceAngle As Double
        Dim Ba As Double
        Dim Fd As Double

        If DR_Side = -1 Then
            ' The point index i of each line also picks the spring in MyW.SpLI and the back-face
            ' angle in MyW.BL, so the line points are read as matching wall nodes.
            For j = 0 To R.RL.GetUpperBound(0)

                For i = 0 To R.RL(j).xp.GetUpperBound(0)

                    backFaceAngle = MyW.BL(i)

                    ' Only points whose sve value is positive for this stage are looked up, so
                    ' points without it keep their spring values.
                    If R.RL(j).sve(i, MyN) > 0 Then
                        ' The soil found at the point only gates the rescale through its FR value.
                        ' The angle used below comes from the spring itself.
                        myS = SoilAt_XYZ(MyN, R.RL(j).xp(i), R.RL(j).yp(i), MyST, MyB, MyWi, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3)

                        If myS.FR > 0 Then
                            Fd = MyW.SpLI(i).Fr(MyN)

                            Ua = MyW.SpLI(i).R(MyN)
                            ' The new Sa is built from the line's sxi value at the point, not from
                            ' the spring's current Sa. This differs from the node loops below.
                            ui = R.RL(j).sxi(i, MyN)

                            ' The wall friction angle Re is derived from the wall instance and Fd
                            ' only when the stage enables wall friction. Otherwise the Coulomb
                            ' formula runs with no wall friction.
                            If MyST.UseWallFRA = True Then
                                Re = Return_ActiveWallFrictionDeltaRAD(MyWi, Fd)
                            Else
                                Re = 0
                            End If

                            ' Rankine active coefficient from Fd in radians. For Fd = 30 degrees,
                            ' Sin = 0.5, so Ka = 0.5 / 1.5 = 1/3.
                            Ka = (1 - Sin(Fd)) / (1 + Sin(Fd))
                            Ba = Cos(Fd) * Cos(Fd) / (Cos(Re) * (1 + Sqrt(Sin(Re + Fd) * Sin(Fd) / Cos(Re))) ^ 2)
                            ' Coulomb active coefficient for a level backfill, with backFaceAngle as the
                            ' back-face angle and Re as the wall friction angle, all in radians.
                            ' backFaceAngle must be strictly between Re and PI, or the divisor or the
                            ' square root fails. With backFaceAngle = PI/2 and Re = 0 this reduces to
                            ' Ka, so the ratio Ba/Ka is 1 and the stresses are left unchanged.
                            Ba = Sin(backFaceAngle + Fd) * Sin(backFaceAngle + Fd) / (Sin(backFaceAngle) * Sin(backFaceAngle) * Sin(backFaceAngle - Re) * (1 + Sqrt(Sin(Fd + Re) * Sin(Fd) / (Sin(backFaceAngle - Re) * Sin(backFaceAngle)))) ^ 2)
                            ' Scaling by Sin(backFaceAngle - Re) keeps only the horizontal component of
                            ' the Coulomb thrust. For a vertical back this is Ba*Cos(Re).
                            Ba *= Sin(backFaceAngle - Re)

                            ' Worked case: Fd = 30 degrees, Re = 20 degrees, vertical back (PI/2).
                            ' Coulomb Ba = 0.75 / 2.52 = 0.297, and its horizontal part is 0.297 *
                            ' Sin(70 degrees) = 0.279. The ratio to Ka = 1/3 is 0.838, so R and Sa
                            ' drop by about 16 percent.
                            MyW.SpLI(i).R(MyN) = Ua * Ba / Ka
                            MyW.SpLI(i).Sa(MyN) = ui * Ba / Ka
                        End If
                    End If
                Next i
            Next j

            ' The outer springs belong to the wall's nodes, not to a line, so each is rescaled
            ' once, as on the right side.
            For i = 0 To MyW.Nd

                backFaceAngle = MyW.BL(i)

                ' An outer spring is rescaled only when it is active in this stage and has a
                ' positive Fr. Its own Sa is the base of the new stress.
                If MyW.SpLJ(i).IsActive(MyN) = True Then
                    If MyW.SpLJ(i).Fr(MyN) > 0 Then
                        Fd = MyW.SpLJ(i).Fr(MyN)

                        Ua = MyW.SpLJ(i).R(MyN)
                        ui = MyW.SpLJ(i).Sa(MyN)
                        If MyST.UseWallFRA = True Then
                            Re = Return_ActiveWallFrictionDeltaRAD(MyWi, Fd)
                        Else
                            Re = 0
                        End If

                        Ka = (1 - Sin(Fd)) / (1 + Sin(Fd))
                        Ba = Cos(Fd) * Cos(Fd) / (Cos(Re) * (1 + Sqrt(Sin(Re + Fd) * Sin(Fd) / Cos(Re))) ^ 2)
                        Ba = Sin(backFaceAngle + Fd) * Sin(backFaceAngle + Fd) / (Sin(backFaceAngle) * Sin(backFaceAngle) * Sin(backFaceAngle - Re) * (1 + Sqrt(Sin(Fd + Re) * Sin(Fd) / (Sin(backFaceAngle - Re) * Sin(backFaceAngle)))) ^ 2)
                        Ba *= Sin(backFaceAngle - Re)

                        MyW.SpLJ(i).R(MyN) = Ua * Ba / Ka
                        MyW.SpLJ(i).Sa(MyN) = ui * Ba / Ka

                    End If
                End If

            Next i
        End If

        ' The right side uses the BR back-face angles. It rescales both the SpRI and the SpRJ
        ' spring of each node, from 0 to MyW.Nd, in one pass.
        If DR_Side = 1 Then

            For i = 0 To MyW.Nd

                backFaceAngle = MyW.BR(i)

                ' Same gates as the left outer springs: active in the stage and Fr above zero.
                ' Each spring is scaled from its own R and Sa.
                If MyW.SpRI(i).IsActive(MyN) = True Then
                    If MyW.SpRI(i).Fr(MyN) > 0 Then
                        Fd = MyW.SpRI(i).Fr(MyN)

                        Ua = MyW.SpRI(i).R(MyN)
                        ui = MyW.SpRI(i).Sa(MyN)
                        If MyST.UseWallFRA = True Then
                            Re = Return_ActiveWallFrictionDeltaRAD(MyWi, Fd)
                        Else
                            Re = 0
                        End If


                        Ka = (1 - Sin(Fd)) / (1 + Sin(Fd))
                        Ba = Cos(Fd) * Cos(Fd) / (Cos(Re) * (1 + Sqrt(Sin(Re + Fd) * Sin(Fd) / Cos(Re))) ^ 2)
                        Ba = Sin(backFaceAngle + Fd) * Sin(backFaceAngle + Fd) / (Sin(backFaceAngle) * Sin(backFaceAngle) * Sin(backFaceAngle - Re) * (1 + Sqrt(Sin(Fd + Re) * Sin(Fd) / (Sin(backFaceAngle - Re) * Sin(backFaceAngle)))) ^ 2)
                        Ba *= Sin(backFaceAngle - Re)


                        MyW.SpRI(i).R(MyN) = Ua * Ba / Ka
                        MyW.SpRI(i).Sa(MyN) = ui * Ba / Ka

                    End If
                End If


                ' The second right-side spring of the node gets the same treatment, with its own
                ' Fr and so its own Ka and Re.
                If MyW.SpRJ(i).IsActive(MyN) = True Then
                    If MyW.SpRJ(i).Fr(MyN) > 0 Then
                        Fd = MyW.SpRJ(i).Fr(MyN)

                        Ua = MyW.SpRJ(i).R(MyN)
                        ui = MyW.SpRJ(i).Sa(MyN)
                        If MyST.UseWallFRA = True Then
                            Re = Return_ActiveWallFrictionDeltaRAD(MyWi, Fd)
                        Else
                            Re = 0
                        End If


                        Ka = (1 - Sin(Fd)) / (1 + Sin(Fd))
                        Ba = Cos(Fd) * Cos(Fd) / (Cos(Re) * (1 + Sqrt(Sin(Re + Fd) * Sin(Fd) / Cos(Re))) ^ 2)
                        Ba = Sin(backFaceAngle + Fd) * Sin(backFaceAngle + Fd) / (Sin(backFaceAngle) * Sin(backFaceAngle) * Sin(backFaceAngle - Re) * (1 + Sqrt(Sin(Fd + Re) * Sin(Fd) / (Sin(backFaceAngle - Re) * Sin(backFaceAngle)))) ^ 2)
                        Ba *= Sin(backFaceAngle - Re)


                        MyW.SpRJ(i).R(MyN) = Ua * Ba / Ka
                        MyW.SpRJ(i).Sa(MyN) = ui * Ba / Ka

                    End If
                End If

            Next i

        End If

    End Sub

    ''' <summary>
    ''' Returns the block's self-weight stress at X as the height of the outline's vertical chord
    ''' there times the unit weight gWall. For example, top 5, bottom 2 and gWall 24 give 72. The
    ''' result is 0 when X misses the outline.
    ''' </summary>
    Public Function Calc_RT_Wall_WeightStress_AtX(ByRef R As RT_Wall, ByRef gWall As Double, ByRef X As Double) As Double
        Dim StressTOP As Double
        Dim StressBOT As Double
        Dim IsIn As Boolean
        Calc_RT_Wall_WeightStress_AtX = 0
        ' A failure in the intersection is swallowed. IsIn then stays False and the function
        ' returns 0 rather than raising.
        Try
            IsIn = Inter_ClosedPath_X(R.x, R.y, StressTOP, StressBOT, X)
        Catch ex As Exception

        End Try
        If IsIn = True Then
            Calc_RT_Wall_WeightStress_AtX = (StressTOP - StressBOT) * gWall
        End If
    End Function

    '*** MOD JULY 12 2017 ***
    Public Sub Place_RT_WallVstress_OnGrid(ByRef MyN As Integer, _
                                                       ByRef DS As DesignSection)

    End Sub


    ''' <summary>
    ''' Finds the block's horizontal extent from its outline and checks each surface line load that
    ''' is active in stage MyN against it. No ByRef argument is assigned.
    ''' </summary>
    Public Sub Calc_RT_Wall_LineLoads_MresMdr_FresFdr(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef L() As LineLoad, ByRef DR_Side As Integer, ByRef ST As Stage, ByRef Xc As Double, ByRef Yc As Double)
        Dim L_Range As Double
        Dim R_Range As Double
        Dim I As Integer
        Dim j As Integer

        Try

            ' The extent is the minimum and maximum of all outline x values. An outline with one
            ' point gives L_Range = R_Range.
            j = R.x.GetUpperBound(0)
            L_Range = R.x(0)
            R_Range = R.x(0)
            For I = 1 To j
                L_Range = Min(L_Range, R.x(I))
                R_Range = Max(R_Range, R.x(I))
            Next I

            j = L.GetUpperBound(0)

            For I = 0 To j

                If L(I).IsActive(MyN) = True Then

                    If L(I).IsSurface = True Then


                        ' The bounds are inclusive, so a load exactly at either edge of the block
                        ' counts as over it.
                        If L(I).X >= L_Range And L(I).X <= R_Range Then


                        End If
                    Else
                    End If
                End If
            Next I

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sums soil, water, wave and surcharge forces and moments over every boundary line of the
    ''' block, about the point (Xc, Yc). All totals are locals that start at zero on each call. The
    ''' ByRef outputs are written only after the loop completes; an exception is thrown on to the
    ''' caller, so no stability check goes on with the outputs as the caller passed them.
    ''' </summary>
    Public Sub Calc_RT_Wall_M_F_Over(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef ST As Stage, ByRef DR_Side As Integer, ByRef Mdr As Double, ByRef Mres As Double, ByRef FXdr As Double, ByRef FXres As Double, ByRef Nres As Double, ByRef Xres As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef MyW As WallInstance, _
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
                                                ByRef Mdr_WaterY As Double, ByRef FV_RES_wave As Double, ByRef Mres_waveY As Double, ByRef FVwave_UP As Double, ByRef MDR_waveUP As Double, ByRef FX_DR_Wave As Double, ByRef FX_RES_Wave As Double, ByRef M_FX_DR_Wave As Double, ByRef M_FX_RES_Wave As Double)
        ' Mri, Mdi and Fdi are reused per segment as scratch resultants: first vertical soil, then
        ' horizontal soil, water and loads.
        Dim Mri As Double
        Dim Mdi As Double
        Dim Fdi As Double

        ' NRsoil and NDRsoil collect the resisting and driving vertical force. Mws_RES and Mws_DR
        ' collect every resisting and driving moment, including those of horizontal forces.
        Dim NRsoil As Double
        Dim NDRsoil As Double
        Dim Mws_DR As Double
        Dim Mws_RES As Double

        Dim FX_DR As Double
        Dim FX_RES As Double

        Dim Fr_Soil As Double
        Dim Mri_Soil As Double
        Dim NRw_UP As Double
        Dim Mwater_RES As Double

        Dim FrSoil_XY As Double
        Dim MrSoil_XY As Double
        Dim FDrSoil_X As Double
        Dim MDrSoil_X As Double
        Dim FrSoil_X As Double
        Dim MrSoil_X As Double

        Dim NRload As Double
        Dim NDRload As Double
        Dim Mload_RES As Double
        Dim Mload_dr As Double
        Dim FrLoads_X As Double
        Dim FDrLoads_X As Double
        Dim MrLoads_X As Double
        Dim MDrLoads_X As Double

        Dim FDrWater_UP As Double
        Dim MDrWater_UP As Double
        Dim FDrWater_X As Double
        Dim FrWater_X As Double
        Dim MDrWater_X As Double
        Dim MrWater_X As Double

        '*** Mod Nov 24 2016
        Dim FRwave_UP As Double
        ' Wave totals are kept apart from the combined totals. FR* are resisting and FD* are
        ' driving, UP is vertical, X is horizontal, and _M holds the matching moment.
        Dim FRwave_UP_M As Double
        Dim FDwave_UP As Double
        Dim FDwave_UP_M As Double
        Dim FDwave_X As Double
        Dim FRwave_X As Double
        Dim FDwave_X_M As Double
        Dim FRwave_X_M As Double

        Dim Fri As Double
        Dim Frj As Double
        Dim Fri_Angle As Double
        Dim Frj_Angle As Double

        ' Adhesion factor on the ci term. It stays 0 unless the stage enables wall friction.
        Dim Fr_Soil_withAdhession As Double
        Dim SAGY_withDist As Double

        Dim I As Integer
        Dim j As Integer
        Dim Ic As Integer

        Dim BL As Double
        Dim BC As Double
        Dim Top As Double
        Dim LINko As Double
        Dim DeltaX As Double
        Dim DeltaY As Double

        Dim Wave As Double

        Try

            ' Lines with no IsAtBot data are skipped. Lines that are neither bottom nor key go to
            ' the first branch, where soil, water, wave and loads are all summed. Bottom and key
            ' lines go to the uplift branch further down.
            For I = 0 To R.RL.GetUpperBound(0)

                If R.RL(I).IsAtBot Is Nothing Then
                ElseIf R.RL(I).IsAtBot(0) = False And R.RL(I).IsKey(0) = False Then


                    If R.RL(I).xp Is Nothing Then
                    Else
                        j = R.RL(I).xp.GetUpperBound(0)

                        ' LINko first holds the straight length from the line's first to last
                        ' point, so a zero-length line adds nothing. Inside the loop it is reused
                        ' as the vertical-force lever arm.
                        LINko = Sqrt((R.RL(I).xp(j) - R.RL(I).xp(0)) ^ 2 + (R.RL(I).yp(j) - R.RL(I).yp(0)) ^ 2)

                        If LINko <> 0 Then
                            For Ic = 0 To j - 1

                                ' DeltaY holds the horizontal projection and DeltaX the vertical
                                ' projection of the segment. Vertical stresses are integrated over
                                ' width and horizontal stresses over height. A segment from (0,0)
                                ' to (3,4) gives DeltaY = 3 and DeltaX = 4.
                                DeltaY = Abs(R.RL(I).xp(Ic + 1) - R.RL(I).xp(Ic))
                                DeltaX = Abs(R.RL(I).yp(Ic + 1) - R.RL(I).yp(Ic))

                                ' BL and Top are the segment midpoint. BC starts there and can
                                ' move to the trapezoid centroid further down for the friction
                                ' moment.
                                BL = 0.5 * (R.RL(I).xp(Ic + 1) + R.RL(I).xp(Ic))
                                BC = BL
                                Top = 0.5 * (R.RL(I).yp(Ic + 1) + R.RL(I).yp(Ic))
                                LINko = Xc - BL
                                ' The lever arm of the vertical forces is mirrored for the right
                                ' side, so moments stay positive toward the resisting direction.
                                If DR_Side = 1 Then LINko = BL - Xc

                                ' Trapezoid rule on the vertical soil stress sy. End values 10 and
                                ' 20 over a width of 2 give 15 * 2 = 30, resisting and acting at
                                ' arm LINko.
                                Mri = 0.5 * (R.RL(I).sy(Ic, MyN) + R.RL(I).sy(Ic + 1, MyN)) * DeltaY
                                NRsoil = NRsoil + Mri
                                Mws_RES = Mws_RES + Mri * LINko

                                Fr_Soil = Fr_Soil + Mri
                                ' This moment uses an absolute arm, while Mws_RES keeps the sign
                                ' of the mirrored arm LINko.
                                Mri_Soil = Mri_Soil + Mri * Abs(Xc - BL)

                                '**************************
                                Fri = 0.5 * (R.RL(I).up(Ic, MyN) + R.RL(I).up(Ic + 1, MyN)) * DeltaY
                                ' Wave uplift is integrated over the same width as the pore
                                ' pressure up.
                                Wave = 0.5 * (R.RL(I).uWave(Ic, MyN) + R.RL(I).uWave(Ic + 1, MyN)) * DeltaY

                                ' With UseDriveAtBackEdge off, both water and wave vertical forces
                                ' count as resisting. With it on, only water does, and the wave
                                ' still reaches the separate wave totals below.
                                If R.UseDriveAtBackEdge = False Then
                                    NRsoil = NRsoil + Fri
                                    NRsoil = NRsoil + Wave
                                    Mws_RES = Mws_RES + Fri * LINko
                                    Mws_RES = Mws_RES + Wave * LINko

                                    NRw_UP = NRw_UP + Fri
                                    Mwater_RES = Mwater_RES + Fri * LINko
                                Else
                                    NRsoil = NRsoil + Fri

                                    Mws_RES = Mws_RES + Fri * LINko
                                    NRw_UP = NRw_UP + Fri
                                    Mwater_RES = Mwater_RES + Fri * LINko
                                End If

                                ' The wave sign is read with the segment's yDir. With yDir -1 a
                                ' positive wave resists; with yDir 1 a positive wave drives. Any
                                ' other yDir adds nothing to the vertical wave totals. The arm is
                                ' always the absolute distance to Xc.
                                If Wave <> 0 Then
                                    If R.RL(I).yDir(Ic) = -1 Then
                                        If Wave >= 0 Then
                                            FRwave_UP = FRwave_UP + Wave
                                            FRwave_UP_M = FRwave_UP_M + Wave * Abs(Xc - BL)

                                        Else
                                            FDwave_UP = FDwave_UP + Abs(Wave)
                                            FDwave_UP_M = FDwave_UP_M + Abs(Wave) * Abs(Xc - BL)

                                        End If

                                    ElseIf R.RL(I).yDir(Ic) = 1 Then
                                        If Wave >= 0 Then
                                            FDwave_UP = FDwave_UP + Abs(Wave)
                                            FDwave_UP_M = FDwave_UP_M + Abs(Wave) * Abs(Xc - BL)

                                        Else
                                            FRwave_UP = FRwave_UP + Abs(Wave)
                                            FRwave_UP_M = FRwave_UP_M + Abs(Wave) * Abs(Xc - BL)
                                        End If

                                    End If
                                End If
                                '***************************

                                Frj = 0.5 * (R.RL(I).qy(Ic, MyN) + R.RL(I).qy(Ic + 1, MyN)) * DeltaY

                                ' A positive qy surcharge counts as a resisting vertical force. A
                                ' zero or negative one is added as a positive driving magnitude at
                                ' the same arm.
                                If Frj > 0 Then
                                    NRsoil = NRsoil + Frj
                                    Mws_RES = Mws_RES + Frj * LINko


                                    NRload = NRload + Frj
                                    Mload_RES = Mload_RES + Frj * LINko
                                Else
                                    NDRsoil = NDRsoil + -Frj
                                    Mws_DR = Mws_DR + -Frj * LINko

                                    NDRload = NDRload + -Frj
                                    Mload_dr = Mload_dr + -Frj * LINko

                                End If

                                '*** MOD JUNE 15 2015

                                Fr_Soil_withAdhession = 0

                                ' Friction angles come from the per-point frj values through the
                                ' wall instance. When wall friction is off, Fri_Angle stays 0 for
                                ' the whole call, so no friction force is added below. A
                                ' percentage of 50 in adhesionPerSu gives a factor of 0.5.
                                If ST.UseWallFRA = True Then
                                    Fri_Angle = Return_ActiveWallFrictionDeltaRAD(MyW, R.RL(I).frj(Ic))
                                    Frj_Angle = Return_ActiveWallFrictionDeltaRAD(MyW, R.RL(I).frj(Ic + 1))
                                    Fr_Soil_withAdhession = MyW.adhesionPerSu / 100
                                End If


                                Dim stressMaxI As Double
                                Dim stressMaxJ As Double
                                ' At each end the horizontal stress is the larger of sxi and sxj.
                                ' Mri is their trapezoid mean times the segment height.
                                stressMaxI = Max(R.RL(I).sxi(Ic, MyN), R.RL(I).sxj(Ic, MyN))
                                stressMaxJ = Max(R.RL(I).sxi(Ic + 1, MyN), R.RL(I).sxj(Ic + 1, MyN))
                                Mri = 0.5 * (stressMaxI + stressMaxJ) * DeltaX

                                ' The horizontal-force lever height defaults to the midpoint. On a
                                ' non-horizontal segment it becomes yp(Ic) plus the offset
                                ' TrapezoidRight_Center returns for the span and the two end
                                ' stresses.
                                SAGY_withDist = Top

                                ' BC moves off the midpoint only for non-vertical segments whose
                                ' xDir is -1 or 1.
                                If R.RL(I).xp(Ic) = R.RL(I).xp(Ic + 1) Then
                                Else
                                    If R.RL(I).xDir(Ic) = -1 Or R.RL(I).xDir(Ic) = 1 Then
                                        'calc the centroid of the trapazoid
                                        BC = R.RL(I).xp(Ic) + TrapezoidRight_Center(R.RL(I).xp(Ic + 1) - R.RL(I).xp(Ic), stressMaxI, stressMaxJ)
                                    End If
                                End If


                                If R.RL(I).yp(Ic) = R.RL(I).yp(Ic + 1) Then
                                Else

                                    SAGY_withDist = R.RL(I).yp(Ic) + TrapezoidRight_Center(R.RL(I).yp(Ic + 1) - R.RL(I).yp(Ic), stressMaxI, stressMaxJ)

                                End If

                                '*** end mod June 15 2015 ***

                                If DR_Side <= 0 Then
                                    ' On the left or unset drive side, faces with xDir 1 drive and
                                    ' every other face resists. Driving parts are added only when
                                    ' UseDriveAtBackEdge is off.
                                    If R.RL(I).xDir(Ic) = 1 Then
                                        If R.UseDriveAtBackEdge = False Then
                                            FX_DR = FX_DR + Mri
                                            Mws_DR = Mws_DR + Mri * (SAGY_withDist - Yc)

                                            FDrSoil_X = FDrSoil_X + Mri
                                            MDrSoil_X = MDrSoil_X + Mri * (SAGY_withDist - Yc)

                                            ' Friction along the face is the horizontal resultant
                                            ' times the Tan of Fri_Angle + PI/2 minus the
                                            ' segment's an value, plus adhesion ci * height *
                                            ' factor. For Mri = 100 and an = PI/2 with Fri_Angle =
                                            ' 0.3, this gives about 30.9 before adhesion. It is
                                            ' summed only for a nonzero angle.
                                            Fdi = Mri * Tan(Fri_Angle + PI / 2 - R.RL(I).an(Ic)) + R.RL(I).ci(Ic) * DeltaX * Fr_Soil_withAdhession
                                            If Fri_Angle <> 0 Then
                                                FrSoil_XY = FrSoil_XY + Fdi
                                                MrSoil_XY = MrSoil_XY + Fdi * Abs(Xc - BC)
                                            End If
                                        End If
                                    Else
                                        '*** MOD AUG 9TH 2013 ***
                                        FX_RES = FX_RES + Mri
                                        ' The reported MrSoil_X uses the midpoint height Top here,
                                        ' while Mws_RES uses SAGY_withDist. The two can differ
                                        ' when the stresses vary along the segment.
                                        Mws_RES = Mws_RES + Mri * (SAGY_withDist - Yc)
                                        FrSoil_X = FrSoil_X + Mri
                                        MrSoil_X = MrSoil_X + Mri * (Top - Yc)

                                    End If
                                Else
                                    ' On the right drive side the roles flip: faces with xDir -1
                                    ' drive and all others resist.
                                    If R.RL(I).xDir(Ic) = -1 Then
                                        If R.UseDriveAtBackEdge = False Then
                                            FX_DR = FX_DR + Mri
                                            Mws_DR = Mws_DR + Mri * (SAGY_withDist - Yc)

                                            FDrSoil_X = FDrSoil_X + Mri
                                            MDrSoil_X = MDrSoil_X + Mri * (SAGY_withDist - Yc)
                                            ' The friction term is skipped when the Cos of the
                                            ' angle is exactly zero, where Tan has no finite
                                            ' value. It is added only for a positive Fri_Angle.
                                            If Cos(Fri_Angle + PI / 2 - R.RL(I).an(Ic)) = 0 Then
                                            ElseIf Fri_Angle > 0 Then
                                                Fdi = Mri * Tan(Fri_Angle + PI / 2 - R.RL(I).an(Ic)) + R.RL(I).ci(Ic) * DeltaX * Fr_Soil_withAdhession
                                                FrSoil_XY = FrSoil_XY + Fdi
                                                MrSoil_XY = MrSoil_XY + Fdi * Abs(Xc - BC)
                                            End If
                                        End If
                                    Else
                                        FX_RES = FX_RES + Mri
                                        Mws_RES = Mws_RES + Mri * (SAGY_withDist - Yc)
                                        FrSoil_X = FrSoil_X + Mri
                                        MrSoil_X = MrSoil_X + Mri * (SAGY_withDist - Yc)
                                    End If
                                End If



                                ' Horizontal water (up) and wave (uWave) resultants over the
                                ' segment height, both with lever height Top - Yc.
                                Mri = 0.5 * (R.RL(I).up(Ic, MyN) + R.RL(I).up(Ic + 1, MyN)) * DeltaX
                                Mdi = 0.5 * (R.RL(I).uWave(Ic, MyN) + R.RL(I).uWave(Ic + 1, MyN)) * DeltaX


                                If DR_Side <= 0 Then
                                    If R.RL(I).xDir(Ic) = 1 Then
                                        If R.UseDriveAtBackEdge = False Then
                                            FX_DR = FX_DR + Mri
                                            Mws_DR = Mws_DR + Mri * (Top - Yc)

                                            FDrWater_X = FDrWater_X + Mri
                                            MDrWater_X = MDrWater_X + Mri * (Top - Yc)

                                            FX_DR = FX_DR + Mdi
                                            Mws_DR = Mws_DR + Mdi * (Top - Yc)
                                        End If

                                        ' The split into driving and resisting wave totals goes by
                                        ' the sign of Mdi and ignores UseDriveAtBackEdge, so the
                                        ' wave report holds even when the combined totals leave it
                                        ' out.
                                        If Mdi > 0 Then
                                            FDwave_X = FDwave_X + Mdi
                                            FDwave_X_M = FDwave_X_M + Mdi * (Top - Yc)

                                        ElseIf Mdi < 0 Then
                                            FRwave_X = FRwave_X + Abs(Mdi)
                                            FRwave_X_M = FRwave_X_M + Abs(Mdi) * (Top - Yc)
                                        End If

                                    Else

                                        ' On resisting faces, water and wave both enter FX_RES.
                                        ' For the wave report, a positive wave resists and a
                                        ' negative one drives.
                                        FX_RES = FX_RES + Mri
                                        Mws_RES = Mws_RES + Mri * (Top - Yc)

                                        FX_RES = FX_RES + Mdi
                                        Mws_RES = Mws_RES + Mdi * (Top - Yc)
                                        FrWater_X = FrWater_X + Mri
                                        MrWater_X = MrWater_X + Mri * (Top - Yc)

                                        If Mdi > 0 Then
                                            FRwave_X = FRwave_X + Abs(Mdi)
                                            FRwave_X_M = FRwave_X_M + Abs(Mdi) * (Top - Yc)

                                        ElseIf Mdi < 0 Then
                                            FDwave_X = FDwave_X + Abs(Mdi)
                                            FDwave_X_M = FDwave_X_M + Abs(Mdi) * (Top - Yc)

                                        End If

                                    End If
                                Else
                                    If R.RL(I).xDir(Ic) = -1 Then
                                        If R.UseDriveAtBackEdge = False Then
                                            FX_DR = FX_DR + Mri
                                            Mws_DR = Mws_DR + Mri * (Top - Yc)

                                            FX_DR = FX_DR + Mdi
                                            Mws_DR = Mws_DR + Mdi * (Top - Yc)

                                            FDrWater_X = FDrWater_X + Mri
                                            MDrWater_X = MDrWater_X + Mri * (Top - Yc)
                                        End If
                                        ' Same sign rule as the left side on a driving face: a
                                        ' positive wave drives and a negative one resists.
                                        If Mdi > 0 Then
                                            FDwave_X = FDwave_X + Mdi
                                            FDwave_X_M = FDwave_X_M + Mdi * (Top - Yc)

                                        ElseIf Mdi < 0 Then
                                            FRwave_X = FRwave_X + Abs(Mdi)
                                            FRwave_X_M = FRwave_X_M + Abs(Mdi) * (Top - Yc)
                                        End If
                                    Else
                                        FX_RES = FX_RES + Mri
                                        Mws_RES = Mws_RES + Mri * (Top - Yc)

                                        FX_RES = FX_RES + Mdi
                                        Mws_RES = Mws_RES + Mdi * (Top - Yc)

                                        FrWater_X = FrWater_X + Mri
                                        MrWater_X = MrWater_X + Mri * (Top - Yc)

                                        If Mdi > 0 Then
                                            FRwave_X = FRwave_X + Abs(Mdi)
                                            FRwave_X_M = FRwave_X_M + Abs(Mdi) * (Top - Yc)

                                        ElseIf Mdi < 0 Then
                                            FDwave_X = FDwave_X + Abs(Mdi)
                                            FDwave_X_M = FDwave_X_M + Abs(Mdi) * (Top - Yc)

                                        End If

                                    End If
                                End If




                                'Water Loads
                                '*** MOD JUNE 15 2015
                                Mri = 0.5 * (R.RL(I).qx(Ic, MyN) + R.RL(I).qx(Ic + 1, MyN)) * DeltaX

                                ' Horizontal surcharge qx follows the same face split as the soil.
                                ' Driving loads count only when UseDriveAtBackEdge is off, and the
                                ' moments use the midpoint height.
                                If DR_Side <= 0 Then
                                    If R.RL(I).xDir(Ic) = 1 Then
                                        If R.UseDriveAtBackEdge = False Then
                                            FX_DR = FX_DR + Mri
                                            Mws_DR = Mws_DR + Mri * (Top - Yc)

                                            FDrLoads_X = FDrLoads_X + Mri
                                            MDrLoads_X = MDrLoads_X + Mri * (Top - Yc)
                                        End If
                                    Else
                                        FX_RES = FX_RES + Mri
                                        Mws_RES = Mws_RES + Mri * (Top - Yc)

                                        FrLoads_X = FrLoads_X + Mri
                                        MrLoads_X = MrLoads_X + Mri * (Top - Yc)
                                    End If
                                Else
                                    If R.RL(I).xDir(Ic) = -1 Then
                                        If R.UseDriveAtBackEdge = False Then
                                            FX_DR = FX_DR + Mri
                                            Mws_DR = Mws_DR + Mri * (Top - Yc)

                                            FDrLoads_X = FDrLoads_X + Mri
                                            MDrLoads_X = MDrLoads_X + Mri * (Top - Yc)
                                        End If
                                    Else
                                        FX_RES = FX_RES + Mri
                                        Mws_RES = Mws_RES + Mri * (Top - Yc)

                                        FrLoads_X = FrLoads_X + Mri
                                        MrLoads_X = MrLoads_X + Mri * (Top - Yc)

                                    End If
                                End If


                            Next Ic

                        End If 'End of Line Length > 0
                    End If
                Else

                    ' Bottom and key lines carry uplift. Pore pressure and wave over the width are
                    ' added to the driving vertical force, and their moments use absolute arms
                    ' about Xc. For Fri = 50 at a distance of 2 from Xc, Mws_DR gains 100.
                    If R.RL(I).xp Is Nothing Then
                    Else

                        j = R.RL(I).xp.GetUpperBound(0)

                        For Ic = 0 To j - 1

                            DeltaY = Abs(R.RL(I).xp(Ic + 1) - R.RL(I).xp(Ic))
                            DeltaX = Abs(R.RL(I).yp(Ic + 1) - R.RL(I).yp(Ic))

                            '*** these points are for the center of the edge
                            BL = 0.5 * (R.RL(I).xp(Ic + 1) + R.RL(I).xp(Ic))
                            Top = 0.5 * (R.RL(I).yp(Ic + 1) + R.RL(I).yp(Ic))

                            '*** Soil Water Pressures***

                            Fri = 0.5 * (R.RL(I).up(Ic, MyN) + R.RL(I).up(Ic + 1, MyN)) * DeltaY
                            Wave = 0.5 * (R.RL(I).uWave(Ic, MyN) + R.RL(I).uWave(Ic + 1, MyN)) * DeltaY

                            NDRsoil = NDRsoil + Fri
                            NDRsoil = NDRsoil + Wave
                            Mws_DR = Mws_DR + Abs(Fri * (Xc - BL))
                            ' A positive wave uplift drives and anything else resists. NDRsoil
                            ' takes the signed wave value in both cases, so a negative wave lowers
                            ' the driving vertical total.
                            If Wave > 0 Then
                                FDwave_UP = FDwave_UP + Abs(Wave)
                                FDwave_UP_M = FDwave_UP_M + Abs(Wave) * Abs(Xc - BL)
                                Mws_DR = Mws_DR + Abs(Wave * (Xc - BL))
                            Else
                                FRwave_UP = FRwave_UP + Abs(Wave)
                                FRwave_UP_M = FRwave_UP_M + Abs(Wave) * Abs(Xc - BL)
                                Mws_RES = Mws_RES + Abs(Wave * (Xc - BL))
                            End If

                            '*** MOD JUNE 2017
                            If Fri <> 0 Then
                                FDrWater_UP = FDrWater_UP + Fri
                                MDrWater_UP = MDrWater_UP + Fri * Abs(Xc - BL)
                            End If

                            ' Only segments with vertical extent, such as key faces, add
                            ' horizontal water and wave forces here. They are split by xDir as
                            ' above, and no moment is added for them.
                            If DeltaX > 0 Then
                                Mri = 0.5 * (R.RL(I).up(Ic, MyN) + R.RL(I).up(Ic + 1, MyN)) * DeltaX
                                If DR_Side <= 0 Then
                                    If R.RL(I).xDir(Ic) = 1 Then
                                        FX_DR = FX_DR + Mri
                                        FDrWater_X = FDrWater_X + Mri
                                    Else
                                        FX_RES = FX_RES + Mri
                                        FrWater_X = FrWater_X + Mri
                                    End If
                                Else
                                    If R.RL(I).xDir(Ic) = -1 Then
                                        FX_DR = FX_DR + Mri
                                        FDrWater_X = FDrWater_X + Mri
                                    Else
                                        FX_RES = FX_RES + Mri
                                        FrWater_X = FrWater_X + Mri
                                    End If
                                End If

                                Mri = 0.5 * (R.RL(I).uWave(Ic, MyN) + R.RL(I).uWave(Ic + 1, MyN)) * DeltaX
                                If Mri <> 0 Then
                                    If DR_Side <= 0 Then
                                        If R.RL(I).xDir(Ic) = 1 Then
                                            FX_DR = FX_DR + Mri
                                            FDwave_X = FDwave_X + Mri
                                        Else
                                            FX_RES = FX_RES + Mri
                                            FRwave_X = FRwave_X + Mri
                                        End If
                                    Else
                                        If R.RL(I).xDir(Ic) = -1 Then
                                            FX_DR = FX_DR + Mri
                                            FDwave_X = FDwave_X + Mri
                                        Else
                                            FX_RES = FX_RES + Mri
                                            FRwave_X = FRwave_X + Mri
                                        End If
                                    End If
                                End If
                            End If

                        Next Ic

                    End If
                End If
            Next I


            ' Friction from the soil faces adds to the resisting moment and vertical force. For
            ' NRsoil 500, NDRsoil 120 and FrSoil_XY 40, Nres = 420.
            Mres = Mws_RES + MrSoil_XY
            Mdr = Mws_DR
            Nres = NRsoil - NDRsoil + FrSoil_XY

            FXdr = FX_DR

            FXres = FX_RES


            ' The remaining outputs copy the separate soil, water, load and wave totals one to
            ' one, so each share can be reported beside the combined values.
            FXres_SoilX = FrSoil_X
            FXdrive_SoilX = FDrSoil_X
            FXres_Water = FrWater_X
            FXdrive_Water = FDrWater_X
            FXres_Loads = FrLoads_X
            FXdrive_Loads = FDrLoads_X

            Mdrive_loadsY = Mload_dr
            Mres_LoadsY = Mload_RES

            Mdrive_loadsX = MDrLoads_X
            Mres_LoadsX = MrLoads_X

            Mres_SoilX = MrSoil_X
            Mres_SoilY = Mri_Soil
            Mdr_SoilX = MDrSoil_X
            Mdr_WaterX = MDrWater_X
            Mdr_WaterY = MDrWater_UP

            Mres_WaterX = MrWater_X
            Mres_WaterY = Mwater_RES

            Mres_SoilXY = MrSoil_XY

            FYwater_UP = FDrWater_UP
            FY_soilXY = FrSoil_XY

            Ndr_Loads = NDRload

            Nres_Loads = NRload

            ' Nres_Soil is the sy soil force from non-bottom lines alone, with no water, wave,
            ' load or friction.
            Nres_Soil = Fr_Soil

            Nres_Water = NRw_UP


            ' Wave outputs are magnitudes split by direction. The vertical moments use absolute
            ' arms, and the horizontal moments use the signed height Top - Yc.
            FV_RES_wave = FRwave_UP

            Mres_waveY = FRwave_UP_M

            FVwave_UP = FDwave_UP

            MDR_waveUP = FDwave_UP_M


            FX_DR_Wave = FDwave_X

            FX_RES_Wave = FRwave_X

            M_FX_DR_Wave = FDwave_X_M

            M_FX_RES_Wave = FRwave_X_M

        Catch ex As Exception
            Throw
        End Try

    End Sub

End Module
