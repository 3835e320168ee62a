' Computes passive resistance along a straight failure line by splitting it into slices and
' summing each slice's horizontal force, plus a level-ground passive coefficient for a wall.
' Rx_Pass_PT samples soil, vertical stress and pore water at nodes from (X0, Y) to PT. It turns
' each pair of nodes into slice loads: weight, base water, surface water and water-line forces. It
' solves each slice for its base normal force, and for Hoek-Brown rock it repeats the solve until
' the normal force settles. ReturnKP_LevelGround starts from the Rankine coefficient and, when the
' stage enables wall friction, replaces it with one of several wall-friction equations.
Imports System.Math

Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Returns the summed horizontal resistance of the slices, never below zero, and reports
    ''' through MyDIR how the solve went: 2 when there is no run to slice, -1 when a slice cannot be
    ''' solved, and otherwise the count of slices with positive normal force minus those with
    ''' negative normal force. It reassigns the ByVal DX, so the caller's step is untouched.
    ''' </summary>
    Public Function Rx_Pass_PT(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef GWT As MODwater.GroundWaterStageData, ByRef R_Side As Integer, ByVal Y As Double, ByVal X0 As Double, ByVal PT As ModMain.Dpoint, ByRef MyST As MOD_StageClass.Stage, ByRef MySTF As MOD_StageClass.Stage,
                                ByRef MyB As MOD_BoringClass.Boring, ByVal Pwater As Double, ByVal DX As Double, ByVal MyD As Double,
                                ByRef MyDIR As Integer, ByRef MySoils() As MODsoils.Soil, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef UseCustomLineMode As Boolean, ByRef MyWinst As MOD_WallTemplate.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double ' *not used anywhere to calculate
        'DeepColumn approach
        'not currently used since Rankine is always selected
        Rx_Pass_PT = 0.0#
        ' A, SumPX and SumQC total the base water force, surface water force and factored weight
        ' over all slices, while d totals slice normal forces and MyDz totals the water balance
        ' terms b3.
        Dim A As Double
        Dim SumPX As Double
        Dim SumQC As Double
        Dim d As Double
        Dim MyDz As Double
        ' A zero step, or a target at the start X, returns 0 with MyDIR = 2 and skips the slice
        ' work, so callers can tell this case from the others.
        If DX = 0.0# OrElse PT.X = X0 Then

            DX = 0.1 'To avoid problems at vertical walls
            Rx_Pass_PT = 0.0#
            MyDIR = 2

        Else
            Dim hasHoekBrownRock As Boolean = False


            ' With earthquake loading, the weight factor is F = 1/(1 + ay), e.g. ay = 0.1 gives F
            ' ≈ 0.909. Cur_W is ax times R_Side floored at zero, so with a positive ax it only
            ' acts when R_Side is 1.
            Dim F As Double = 1.0#
            Dim Cur_W As Double = 0.0#
            If MyST.EQ_Use Then
                F = 1 / (1 / 1 + MyST.EQ_ay)
                Cur_W = Max(MyST.EQ_ax * R_Side, 0)
            End If

            Dim NI As Integer
            ' The slice count comes from the run length over the requested step, with a floor of
            ' five slices, e.g. a run of 2.3 with DX = 0.5 rounds 4.6 to 5.
            NI = CInt(Round(Abs(PT.X - X0) / DX, 0))
            NI = Max(NI, 5)
            ' DX is recomputed so the NI slices exactly span the run, and it keeps the sign of
            ' PT.X - X0, e.g. 2.3 / 5 = 0.46, or -0.46 when PT lies left of X0.
            DX = (PT.X - X0) / NI
            'x-------------------------
            Dim MyYI(NI) As Double
            Dim MyCI(NI) As Double
            Dim MyXI(NI) As Double
            Dim MyFR(NI) As Double
            Dim MyUI(NI) As Double

            Dim MyUI_L(NI) As Double
            Dim MyYSI(NI) As Double
            Dim MyWI(NI) As Double
            Dim MyWIF(NI - 1) As Double
            Dim MyWIF_L(NI - 1) As Double
            Dim MyWL(NI) As Double
            Dim MySoil(NI) As MODsoils.Soil
            Dim MyBoulder(NI) As Boolean
            'x-------------------x
            Dim MySLI(0 To NI - 1) As Double
            Dim MyWLI(0 To NI - 1) As Double
            Dim MySIncl(0 To NI - 1) As Double
            Dim MyWIncl(0 To NI - 1) As Double
            Dim MyDP(0 To NI - 1) As Double
            Dim MyDX(0 To NI - 1) As Double
            Dim MyB1(0 To NI - 1) As Double
            Dim MyB2(0 To NI - 1) As Double
            Dim MyPX(0 To NI - 1) As Double
            Dim MyPY(0 To NI - 1) As Double
            Dim MyPW(0 To NI - 1) As Double
            Dim MyPWL(0 To NI - 1) As Double
            Dim MyQC(0 To NI - 1) As Double
            Dim MySW(0 To NI - 1) As Double
            Dim MySLQC(0 To NI - 1) As Double
            Dim MySfi(0 To NI - 1) As Double

            Dim MySfc(0 To NI - 1) As Double
            Dim MyEL(0 To NI) As Double



            Dim SUREL As Double = 1000.0#

            ' Dividing a cohesion by SUREL multiplies it by ConvC, which puts soil cohesion into
            ' the unit used by the stress functions.
            SUREL = 1.0# / DS.ProjectInfo.ConvC
            Dim UNITsystem As Integer = DS.ProjectInfo.UnitSystem


            ' The end node is filled first and its soil is sampled 0.1 below PT. The loop later
            ' uses these node NI values for the last slice.
            MyYI(NI) = PT.Y
            MyXI(NI) = PT.X
            MySoil(NI) = SoilAt_XYZ(MyN, MyXI(NI), MyYI(NI) - 0.1, MyST, MyB, MyWinst, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3)
            MyCI(NI) = MySoil(NI).c / SUREL
            ' Friction angles are stored in degrees on the soil and are converted to radians here,
            ' because all the trigonometry below works in radians.
            MyFR(NI) = MySoil(NI).FR * PI / 180.0#
            MyEL(NI) = Water_EL(MyN, GWT, MyXI(NI), MyW.x)
            MyWI(NI) = SVE(P3.Slabs, MyN, MyXI(NI), MyYI(NI), MyEL(NI), 0.0#, MyST, MyB, MyWinst, False, UNITsystem, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)

            Dim MaxPX As Double ' x-Coordinate of Stage-/ Revetment Change. (not discrete anymore, interpolated to bottom of elements)
            'Water_UatXYZ is problem here for GW above Stage on user lines
            'would be better to just calc UW_L in a separate function that doesn't be-cross check everything
            If PT.X >= X0 Then
                MaxPX = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
                MyWL(NI) = Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Min(MyXI(NI), MaxPX), MyYI(NI), 0.0#, UNITsystem, DS.ProjectInfo, DS, MyW, P3)
            Else
                MaxPX = MyST.SurfaceL(0).X
                MyWL(NI) = Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Max(MyXI(NI), MaxPX), MyYI(NI), 0.0#, UNITsystem, DS.ProjectInfo, DS, MyW, P3)
            End If

            ' MyYSI is the ground surface elevation above each node, and MyUI is the pore pressure
            ' at that surface, clamped to zero or more.
            MyYSI(NI) = Y_Surface(MyN, MyXI(NI), MyST, MyWinst, P3, False)

            If PT.X >= X0 Then

                MyUI(NI) = Max(0.0#, Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Min(MyXI(NI), MaxPX), MyYSI(NI), 0.0#, UNITsystem, DS.ProjectInfo, DS, MyW, P3))
            Else
                MyUI(NI) = Max(0.0#, Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Max(MyXI(NI), MaxPX), MyYSI(NI), 0.0#, UNITsystem, DS.ProjectInfo, DS, MyW, P3))
            End If

            ' For rock with a strength model, Hoek-Brown gives equivalent friction and cohesion
            ' from effective stress (MyWI - MyWL). The flag hasHoekBrownRock switches the slice loop to the
            ' iterative branch.
            If MySoil(NI).SoilType = 5 Then
                If MySoil(NI).RockStrengthModel > 0 Then
                    hasHoekBrownRock = True
                    MyBoulder(NI) = True
                    MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MySoil(NI), MyWI(NI) - MyWL(NI), tempUserCode.S(0).F_Su, MyFR(NI), MyCI(NI))
                End If
            End If
            'x-------------------x
            MyYI(0) = Y
            MyXI(0) = X0
            MySoil(0) = SoilAt_XYZ(MyN, MyXI(0), MyYI(0), MyST, MyB, MyWinst, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3)
            MyCI(0) = MySoil(0).c / SUREL
            MyFR(0) = MySoil(0).FR * PI / 180.0#
            MyEL(0) = Water_EL(MyN, GWT, MyXI(0), MyW.x)
            MyWI(0) = SVE(P3.Slabs, MyN, MyXI(0), MyYI(0), MyEL(0), 0.0#, MyST, MyB, MyWinst, False, UNITsystem, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
            MyWL(0) = Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, MyXI(0), MyYI(0), 0.0#, UNITsystem, DS.ProjectInfo, DS, MyW, P3)
            Dim m1 As Double
            ' m1 is the slope of the straight failure line. The earlier branch guarantees PT.X
            ' differs from X0, so the divisor is nonzero.
            m1 = (MyYI(NI) - MyYI(0)) / (MyXI(NI) - MyXI(0))
            MyYSI(0) = Y_Surface(MyN, MyXI(0), MyST, MyWinst, P3, False)
            MyUI(0) = Max(0.0#, Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, MyXI(0), MyYSI(0), 0.0#, UNITsystem, DS.ProjectInfo, DS, MyW, P3))
            'x-------------------x
            MyWIF_L(0) = Water_LineF(MyN, GWT, MyWinst, MyST, MyXI(0), MyYI(0), MyXI(0), MyYSI(0), 1.0#, UNITsystem, DS.ProjectInfo, DS, MyW, P3, MySTF)

            If MySoil(0).SoilType = 5 Then
                If MySoil(0).RockStrengthModel > 0 Then
                    hasHoekBrownRock = True
                    MyBoulder(0) = True
                    MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MySoil(0), MyWI(0) - MyWL(0), tempUserCode.S(0).F_Su, MyFR(0), MyCI(0))
                End If
            End If
            'x-------------------x
            'x----------------------
            Dim I As Integer
            For I = 1 To NI - 1
                MyXI(I) = MyXI(0) + DX * I
                ' Interior nodes lie on the straight line from node 0 to node NI, so the failure
                ' surface has no curvature.
                MyYI(I) = MyYI(0) + (MyXI(I) - MyXI(0)) * m1
                MyEL(I) = Water_EL(MyN, GWT, MyXI(I), MyW.x)
                MySoil(I) = SoilAt_XYZ(MyN, MyXI(I), MyYI(I), MyST, MyB, MyWinst, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3)

                MyCI(I) = MySoil(I).c / SUREL
                MyFR(I) = MySoil(I).FR * PI / 180.0#
                MyWI(I) = SVE(P3.Slabs, MyN, MyXI(I), MyYI(I), MyEL(I), 0.0#, MyST, MyB, MyWinst, False, UNITsystem, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)

                If PT.X >= X0 Then
                    MyWL(I) = Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Min(MyXI(I), MaxPX), MyYI(I), 0.0#, UNITsystem, DS.ProjectInfo, DS, MyW, P3)
                Else
                    MyWL(I) = Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Max(MyXI(I), MaxPX), MyYI(I), 0.0#, UNITsystem, DS.ProjectInfo, DS, MyW, P3)
                End If

                If MySoil(I).SoilType = 5 Then
                    If MySoil(I).RockStrengthModel > 0 Then
                        hasHoekBrownRock = True
                        MyBoulder(I) = True
                        MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MySoil(I), MyWI(I) - MyWL(I), tempUserCode.S(0).F_Su, MyFR(I), MyCI(I))
                    End If
                End If

                MyYSI(I) = Y_Surface(MyN, MyXI(I), MyST, MyWinst, P3, False)

                If PT.X >= X0 Then
                    ' Interior surface pore pressures come from Water_U with the wall X, while the
                    ' two end nodes use Water_UatXYZ.
                    MyUI(I) = Max(0.0#, Water_U(MyN, GWT, Min(MyXI(I), MaxPX), MyYSI(I), MyW.x, UNITsystem, DS.ProjectInfo, DS))
                Else
                    MyUI(I) = Max(0.0#, Water_U(MyN, GWT, Max(MyXI(I), MaxPX), MyYSI(I), MyW.x, UNITsystem, DS.ProjectInfo, DS))
                End If

                ' MySLI is the base length along the failure line, and MyWLI is the surface length
                ' along the ground between the same two X positions.
                MySLI(I - 1) = Sqrt((MyXI(I) - MyXI(I - 1)) ^ 2 + (MyYI(I) - MyYI(I - 1)) ^ 2)
                MyWLI(I - 1) = Sqrt((MyXI(I) - MyXI(I - 1)) ^ 2 + (MyYSI(I) - MyYSI(I - 1)) ^ 2)

                Dim dCPX As Double = MyXI(I) - MyXI(I - 1)
                ' Both inclinations divide by the slice width, which equals DX and is nonzero.
                ' Their sign follows both the slope and the direction of travel.
                MySIncl(I - 1) = Atan((MyYI(I) - MyYI(I - 1)) / (dCPX))

                MyWIncl(I - 1) = Atan((MyYSI(I) - MyYSI(I - 1)) / (dCPX))

                If PT.X >= X0 Then

                    MyWIF_L(I) = Water_LineF(MyN, GWT, MyWinst, MyST, Min(MyXI(I), MaxPX), MyYI(I), Min(MyXI(I), MaxPX), MyYSI(I), 1.0#, UNITsystem, DS.ProjectInfo, DS, MyW, P3, MySTF)
                Else
                    MyWIF_L(I) = Water_LineF(MyN, GWT, MyWinst, MyST, Max(MyXI(I), MaxPX), MyYI(I), Max(MyXI(I), MaxPX), MyYSI(I), 1.0#, UNITsystem, DS.ProjectInfo, DS, MyW, P3, MySTF)
                End If
                ' Each slice's right-hand water line force is the one measured at its right node.
                ' The last slice gets zero after the loop.
                MyWIF(I - 1) = MyWIF_L(I)

                ' Surface water force uses the trapezoid rule, e.g. surface pressures 10 and 20
                ' over a surface length of 0.5 give 7.5.
                MyPX(I - 1) = (MyUI(I) + MyUI(I - 1)) * MyWLI(I - 1) / 2.0#
                SumPX += MyPX(I - 1)

                MyPY(I - 1) = (MyWL(I) + MyWL(I - 1)) * MySLI(I - 1) / 2.0#
                A += MyPY(I - 1)

                ' Slice weight is the average vertical stress times the horizontal width. The
                ' pore-pressure terms are multiplied by zero, so only SVE counts, e.g. (100 + 120)
                ' × 0.5 / 2 = 55, which becomes 50 after F = 0.909.
                MyQC(I - 1) = (MyWI(I) + MyWI(I - 1) - 0.0# * MyUI(I) - 0.0# * MyUI(I - 1)) * (Abs(MyXI(I) - MyXI(I - 1))) / 2.0#

                MyQC(I - 1) *= F
                SumQC += MyQC(I - 1)

                ' Slice strength is the mean of its two nodes' friction and cohesion. For rock,
                ' these are the Hoek-Brown equivalents set above.
                MySfi(I - 1) = (MyFR(I) + MyFR(I - 1)) / 2.0#
                MySfc(I - 1) = (MyCI(I) + MyCI(I - 1)) / 2.0#
            Next I

            ' The last slice is closed outside the loop because node NI was filled before it. Node
            ' NI's pore pressure and water elevation are queried again with the same arguments.
            I = NI
            MySLI(I - 1) = Sqrt((MyXI(I) - MyXI(I - 1)) ^ 2 + (MyYI(I) - MyYI(I - 1)) ^ 2)
            MyWLI(I - 1) = Sqrt((MyXI(I) - MyXI(I - 1)) ^ 2 + (MyYSI(I) - MyYSI(I - 1)) ^ 2)
            If PT.X >= X0 Then
                MyWIF_L(I - 1) = Water_LineF(MyN, GWT, MyWinst, MyST, Min(MyXI(I - 1), MaxPX), MyYI(I - 1), Min(MyXI(I - 1), MaxPX), MyYSI(I - 1), 1.0#, UNITsystem, DS.ProjectInfo, DS, MyW, P3, MySTF)
            Else
                MyWIF_L(I - 1) = Water_LineF(MyN, GWT, MyWinst, MyST, Max(MyXI(I - 1), MaxPX), MyYI(I - 1), Max(MyXI(I - 1), MaxPX), MyYSI(I - 1), 1.0#, UNITsystem, DS.ProjectInfo, DS, MyW, P3, MySTF)
            End If
            ' The last slice has no right-hand water line force.
            MyWIF(I - 1) = 0.0#

            If PT.X >= X0 Then
                MyWL(I) = Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Min(MyXI(I), MaxPX), MyYI(I), 0.0#, UNITsystem, DS.ProjectInfo, DS, MyW, P3)
            Else
                MyWL(I) = Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Max(MyXI(I), MaxPX), MyYI(I), 0.0#, UNITsystem, DS.ProjectInfo, DS, MyW, P3)
            End If
            MyEL(I) = Water_EL(MyN, GWT, MyXI(I), MyW.x)


            MyPX(I - 1) = (MyUI(I) + MyUI(I - 1)) _
                        * MyWLI(I - 1) / 2.0#
            SumPX += MyPX(I - 1)

            MyPY(I - 1) = (MyWL(I) + MyWL(I - 1)) * MySLI(I - 1) / 2.0#
            A += MyPY(I - 1)

            Dim dcp2 As Double = MyXI(I) - MyXI(I - 1)
            MySIncl(I - 1) = Atan((MyYI(I) - MyYI(I - 1)) / (dcp2))

            MyWIncl(I - 1) = Atan((MyYSI(I) - MyYSI(I - 1)) / (dcp2))

            MyQC(I - 1) = (MyWI(I) + MyWI(I - 1) - 0.0# * MyUI(I) - 0.0# * MyUI(I - 1)) * (Abs(MyXI(I) - MyXI(I - 1))) / 2.0#
            MyQC(I - 1) *= F
            SumQC += MyQC(I - 1)
            MySfi(I - 1) = (MyFR(I) + MyFR(I - 1)) / 2.0#
            MySfc(I - 1) = (MyCI(I) + MyCI(I - 1)) / 2.0#

            ' For a left-side wedge, all base inclinations become positive, so the same force
            ' equations serve both sides.
            If R_Side = -1 Then
                For I = 0 To NI - 1
                    MySIncl(I) = Abs(MySIncl(I))
                Next I
            End If

            ' MyDIR restarts at zero here and, from now on, counts slices.
            MyDIR = 0
            Dim MyFS As Double = 1.0#
            If hasHoekBrownRock = False Then
                For I = 0 To NI - 1
                    ' The denominator is cos α − tan φ · sin α. With α = 30° and φ = 30° it is
                    ' 0.866 − 0.289 = 0.577. With α = 60° and φ = 40° it is 0.5 − 0.727 < 0, so
                    ' the whole result becomes 0 with MyDIR = -1.
                    Dim pEq1 As Double = Cos(MySIncl(I)) - Tan(MySfi(I)) * Sin(MySIncl(I))
                    If pEq1 < 0 Then
                        MyDIR = -1
                        Rx_Pass_PT = 0.0#
                        Exit Function
                    End If

                    ' The vertical balance adds the weight, the vertical share of the surface
                    ' water force and the cohesion term, and subtracts the vertical share of the
                    ' base water force. Dividing by pEq1 gives the base normal force.
                    Dim Eq1 As Double = (MyUI_L(I) + MySW(I) _
                                            + MyQC(I) _
                                            - MyPY(I) * Abs(Cos(MySIncl(I))) + MyPX(I) * (Abs(Cos(MyWIncl(I)))) _
                                            + MyFS * MySfc(I) * MySLI(I) * Sin(MySIncl(I)))
                    MyDP(I) = Eq1 / pEq1
                    ' The seismic term adds weight × Cur_W × |sin α| to the normal force.
                    MyDP(I) += MyQC(I) * Cur_W * Abs(Sin(MySIncl(I)))

                    If MyDP(I) > 0.0# Then MyDIR += 1
                    ' A negative normal force is clipped to zero and counted against MyDIR, so
                    ' tension never adds friction.
                    If MyDP(I) < 0.0# Then
                        MyDP(I) = 0.0#
                        MyDIR -= 1
                    End If
                    ' Base shear is N·tan φ + c·L, less the seismic share weight × Cur_W × |cos
                    ' α|.
                    MyDX(I) = MyDP(I) * Tan(MySfi(I)) + MySfc(I) * MySLI(I)
                    MyDX(I) += -MyQC(I) * Cur_W * (Abs(Cos(MySIncl(I))))
                    d += MyDP(I)

                    ' Beta is the horizontal projection of the base normal and shear forces.
                    Dim Beta As Double = (MyDP(I) * Sin(MySIncl(I))) _
                                       + (MyDX(I) * Cos(MySIncl(I)))

                    ' b3 nets the water line forces on both slice sides against the horizontal
                    ' shares of the base and surface water forces, with the surface term signed by
                    ' R_Side. It is rounded to 8 decimals.
                    Dim b3 As Double = Round((MyWIF(I) + MyPY(I) * Sin(MySIncl(I))) _
                                           - (MyWIF_L(I)) _
                                           - (MyPX(I) * Sin(MyWIncl(I))) * R_Side, 8)

                    If b3 <> 0 Then
                        I = I
                    End If

                    MyDz += b3
                    Beta += b3
                    ' On the right side, a slice with negative net horizontal force adds nothing.
                    ' On the left side, its magnitude is added.
                    If R_Side = 1 Then
                        Beta = Max(Beta, 0.0#)
                    ElseIf R_Side = -1 Then
                        Beta = Abs(Beta)
                    End If
                    Rx_Pass_PT += Beta
                Next I
            Else

                ' This branch is taken when any node sits in Hoek-Brown rock. Slices without a
                ' rock left node follow the same equations as above.
                For I = 0 To NI - 1
                    'x---------------------
                    Dim pEq1 As Double = Cos(MySIncl(I)) - Tan(MySfi(I)) * Sin(MySIncl(I))
                    If pEq1 < 0 Then
                        MyDIR = -1
                        Rx_Pass_PT = 0.0#
                        Exit Function
                    End If


                    If Not MyBoulder(I) Then
                        Dim Eq1 = (MyUI_L(I) + MySW(I) _
                                            + MyQC(I) _
                                            - MyPY(I) * Abs(Cos(MySIncl(I))) + MyPX(I) * (Abs(Cos(MyWIncl(I)))) _
                                            + MyFS * MySfc(I) * MySLI(I) * Sin(MySIncl(I)))
                        MyDP(I) = Eq1 / pEq1


                        MyDP(I) += MyQC(I) * Cur_W * Abs(Sin(MySIncl(I)))
                    Else
                        Dim Eq1 = (MyUI_L(I) + MySW(I) _
                                           + MyQC(I) _
                                           - MyPY(I) * Abs(Cos(MySIncl(I))) + MyPX(I) * (Abs(Cos(MyWIncl(I)))) _
                                           + MyFS * MySfc(I) * MySLI(I) * Sin(MySIncl(I)))
                        MyDP(I) = Eq1 / pEq1

                        MyDP(I) += MyQC(I) * Cur_W * Abs(Sin(MySIncl(I)))

                        ' For rock slices, friction and cohesion depend on the normal stress,
                        ' which depends on the normal force, so the two are solved alternately.
                        Dim nTrials As Integer = 10
                        Dim nTry As Integer = 0
                        Do
                            Dim PrevDpi = MyDP(I)
                            ' The normal stress passed to the converter is the current normal
                            ' force over the base length.
                            Dim largeC As Double = MyDP(I) / MySLI(I)
                            ' This overwrites the slice's averaged friction and cohesion, so MyDX
                            ' and Beta below use the converged rock strength.
                            MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MySoil(I), largeC, tempUserCode.S(0).F_Su, MySfi(I), MySfc(I))
                            pEq1 = Cos(MySIncl(I)) - Tan(MySfi(I)) * Sin(MySIncl(I))
                            If pEq1 < 0 Then
                                MyDIR = -1
                                Rx_Pass_PT = 0.0#
                                Exit Function
                            End If
                            Dim Eq1_1 = (MyUI_L(I) + MySW(I) _
                                           + MyQC(I) _
                                           - MyPY(I) * Abs(Cos(MySIncl(I))) + MyPX(I) * (Abs(Cos(MyWIncl(I)))) _
                                           + MyFS * MySfc(I) * MySLI(I) * Sin(MySIncl(I)))
                            MyDP(I) = Eq1_1 / pEq1


                            MyDP(I) += MyQC(I) * Cur_W * Abs(Sin(MySIncl(I)))
                            ' The loop makes at most 12 solves. It also stops when the new normal
                            ' force is within 5 % of the previous one by
                            ' Mod_Math.VAL_IsWithinTolerance.
                            If nTry > nTrials Then Exit Do
                            If Mod_Math.VAL_IsWithinTolerance(MyDP(I), PrevDpi, Abs(0.05# * PrevDpi)) Then Exit Do
                            nTry += 1
                        Loop

                    End If
                    'x----------------------
                    If MyDP(I) > 0.0# Then MyDIR += 1
                    If MyDP(I) < 0.0# Then
                        MyDP(I) = 0.0#
                        MyDIR -= 1
                    End If
                    MyDX(I) = MyDP(I) * Tan(MySfi(I)) + MySfc(I) * MySLI(I)
                    MyDX(I) += -MyQC(I) * Cur_W * (Abs(Cos(MySIncl(I))))
                    d += MyDP(I)

                    Dim Beta As Double = (MyDP(I) * Sin(MySIncl(I))) _
                                       + (MyDX(I) * Cos(MySIncl(I)))

                    Dim b3 As Double = Round((MyWIF(I) + MyPY(I) * Sin(MySIncl(I))) _
                                           - (MyWIF_L(I)) _
                                           - (MyPX(I) * Sin(MyWIncl(I))) * R_Side, 8)

                    If b3 <> 0 Then
                        I = I
                    End If

                    MyDz += b3
                    Beta += b3
                    If R_Side = 1 Then
                        Beta = Max(Beta, 0.0#)
                    ElseIf R_Side = -1 Then
                        Beta = Abs(Beta)
                    End If
                    Rx_Pass_PT += Beta
                Next I

            End If

            ' Kp1, DX1 and WInclP treat the whole wedge as one block, using the summed weight and
            ' water forces with the first slice's inclination, friction and cohesion.
            Dim Kp1 As Double = (SumQC + SumPX - (A * Cos(MySIncl(0)))) _
                                       / (Cos(MySIncl(0)) - Tan(MySfi(0)) * Sin(MySIncl(0)))
            Dim DX1 As Double = Kp1 * Tan(MySfi(0))
            Dim WInclP = Kp1 * Sin(MySIncl(0)) + A * Sin(MySIncl(0)) - MyWIF_L(0) _
                       + DX1 * Cos(MySIncl(0)) + MySfc(0) * 0.5 / (Tan(MySIncl(0)) * Cos(MySIncl(0)))

        End If
        ' The final result is floored at zero, which covers both the left-side and right-side
        ' sums.
        Rx_Pass_PT = Max(Rx_Pass_PT, 0.0#)
        Return Rx_Pass_PT
    End Function
    ''' <summary>
    ''' Returns a passive coefficient for level ground, with FR in radians. Ax and Ay only reach the
    ''' Lancellota option.
    ''' </summary>
    Public Function ReturnKP_LevelGround(ByRef FR As Double,
                                    ByRef MyW As MOD_WallTemplate.WallInstance,
                                    ByRef MyST As MOD_StageClass.Stage, ByRef Ax As Double, ByRef Ay As Double) As Double

        ' This is the Rankine passive coefficient, e.g. FR = 30° gives (1 + 0.5)/(1 − 0.5) = 3. It
        ' is returned unchanged when the stage does not use wall friction.
        ReturnKP_LevelGround = (1 + Sin(FR)) / (1 - Sin(FR))

        'CHECK WALL FRICTION TYPES
        '0 None
        '1. friction Percentage= PDFR*spfirst/100% 
        '2. friction Percentage= input angle

        Dim DFR As Double
        'DFR_1 NONE, DFR_F *FR, DF_RD
        If MyST.UseWallFRP Then

            ' Any friction type other than 0, 1 or 2 leaves DFR at its default of zero.
            Select Case MyW.DFrictionType
                Case 0 'NONE
                    DFR = 0
                Case 1 'friction Percentage

                    ' The wall friction is a percentage of the soil friction, e.g. DFRP = 50 with
                    ' FR = 30° gives 15°.
                    DFR = MyW.DFRP * FR / 100.0#

                Case 2 'DF_RD
                    ' DFR is multiplied by π/180, so the stored wall friction is treated as
                    ' degrees.
                    DFR = MyW.DFR * PI / 180 ' Input in RAD
            End Select

            ' The equation code picks one of several wall-friction coefficient helpers. Any other
            ' code falls to the closed form below.
            Select Case MyST.RESIST_KP_EQUATION_DFR
                Case 3
                    ReturnKP_LevelGround = Lancellota_Kp(FR, 0.0#, DFR, True, True, Ax, Ay)
                Case 1
                    ReturnKP_LevelGround = Kp_ButteeTable(0.0#, DFR, FR, True, True)
                Case 2
                    ReturnKP_LevelGround = Kp_CaquotKerisel(FR, DFR, 0.0#, True, True)
                Case 4
                    ReturnKP_LevelGround = EC7_Kp(FR, 0.0#, PI / 2.0#, DFR, True, True)
                Case 5
                    ReturnKP_LevelGround = EC7_Kp_Orr(FR, 0.0#, PI / 2, DFR, True, True)
                ' The closed form divides cos²φ by cos δ·(1 − √(sin(δ+φ)·sin φ / cos δ))² and
                ' multiplies by cos δ. With DFR = 0 it reduces to cos²φ/(1 − sin φ)², which equals
                ' the Rankine value.
                Case Else
                    'Formula per Eq. A45.44
                    'on page 396 of "Foundation Design-Principles And Practices" by Donald Coduto (2001)
                    ReturnKP_LevelGround = ((Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 - Sqrt((Sin(DFR + FR) * Sin(FR)) / Cos(DFR))) ^ 2)) * Cos(DFR)

            End Select

        End If
        ' The function returns the value last assigned to ReturnKP_LevelGround.
        Exit Function
    End Function

End Module
