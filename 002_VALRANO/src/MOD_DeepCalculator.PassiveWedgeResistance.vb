' Estimates the horizontal passive resistance of a soil or rock wedge bounded below by a straight
' trial line. The line runs from (X0, Y) up to the ground surface at X1. Rx_Pass splits that line
' into segments and samples each end node with the module's soil, surface, stress and groundwater
' lookups. It integrates weight and water forces per segment with the trapezoid rule, then solves
' each segment for its base normal force and adds up the horizontal components. The result is
' returned, and MyDIR is used as a side channel that reports how the solve went.
Imports System.Math
Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Returns the summed horizontal resistance, never negative. MyDIR comes back as 2 when DX is
    ''' 0, as -1 when some segment has a negative SS, and otherwise as the number of segments with
    ''' positive normal force minus the number clamped from negative. DX is ByVal, so resizing it
    ''' has no effect on the caller.
    ''' </summary>
    Public Function Rx_Pass(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallInstance, ByRef GWT As MODwater.GroundWaterStageData, ByRef R_Side As Integer, ByVal Y As Double, ByVal X0 As Double, ByVal X1 As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MySTF As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByVal Pwater As Double, ByVal DX As Double, ByVal MyD As Double, ByRef MyDIR As Integer, ByRef MyU As Integer, ByRef MySoils() As MODsoils.Soil, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef UseCustomLineMode As Boolean, ByRef Wres As MOD_WallTemplate.WallResults, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
        Dim RX As Double

        Dim i As Integer
        ' Per-node arrays run from 0 to NSTEP and per-segment arrays from 0 to NSTEP-1. Segment k
        ' joins node k to node k+1.
        Dim NSTEP As Integer = 2
        Dim ALPHA As Double
        Dim Msum As Double, USUM As Double
        Dim SS As Double, SN As Double
        Dim Y_Pn() As Double, Y_pd() As Double, X_Pn() As Double, C_Pn() As Double, FR_Pn() As Double, W_Pn() As Double, Uw_Pn() As Double, B_Pn() As Double, Aw_Pn() As Double, J_Pn() As Double
        Dim Q_Pn() As Double, H_Pn() As Double, V_Pn() As Double
        Dim S_Pn() As MODsoils.Soil
        Dim new_soil() As Boolean
        Dim UseMohrCoulomb As Boolean


        'first segment along face of wall
        Dim AS_n() As Double ' length of segment
        Dim AS_rad() As Double ' segment inclination angle
        Dim AS_Kal() As Double
        Dim AS_cg() As Double
        Dim AS_b() As Double
        Dim AS_Beta() As Double ' centerline slope of segment
        Dim AS_A() As Double ' area of segment
        Dim AS_Phi() As Double ' soil friction
        Dim AS_C() As Double ' soil cohesion at node
        Dim AS_u() As Double ' pore pressure

        Dim As_cx() As Double
        Dim As_Pn() As Double
        Dim Bw_Pn() As Double
        Dim AS_T() As Double
        Dim AS_G As Double 'soil weight 
        Dim AS_DLN() As Double
        Dim AS_Hn() As Double
        Dim Ahsum() As Double
        Dim AS_PHIav() As Double

        Dim AS_cavg() As Double

        Dim DWS As Double
        Dim DXS As Double
        Dim DST As Double
        Dim DSN As Double
        Dim DX_PN As Double

        Dim AA As Double, ab As Double, ac As Double

        ' A zero spacing skips the whole wedge calculation. The function then returns 0 and sets
        ' MyDIR = 2.
        If (DX = 0) Then
            DX = 0.1
            RX = 0
            MyDIR = 2
        Else
            Dim new_y, new_x As Double
            new_y = 1
            new_x = 0

            ' With earthquake loading on, new_y scales the segment weights down and new_x adds a
            ' horizontal term. For example, EQ_ay = 0.25 gives new_y = 0.8. EQ_ax = 0.1 with
            ' R_Side = 1 gives new_x = 0.1, but with R_Side = -1 the Max call makes new_x 0.
            If MyST.EQ_Use = True Then
                new_y = 1 / (1 + MyST.EQ_ay)
                new_x = Math.Max(MyST.EQ_ax * R_Side, 0)
            End If
            ' Math.Round with 0 digits rounds halves to even. For example, |X1 - X0| = 3 with DX =
            ' 0.5 gives 6 steps, and 1.25/0.5 = 2.5 rounds to 2.
            NSTEP = Math.Round(Math.Abs(X1 - X0) / DX, 0)

            ' The count is kept between 5 and 150. For example, |X1 - X0| = 1 with DX = 0.5 gives
            ' 2, which is raised to 5, and DX then becomes 0.2.
            NSTEP = Math.Max(NSTEP, 5) ' >=5
            If NSTEP > 150 Then
                NSTEP = 150
            End If
            ' DX is recomputed so that the nodes land exactly on X1. It keeps the sign of X1 - X0,
            ' so the nodes march leftward when X1 < X0.
            DX = (X1 - X0) / NSTEP
            Dim Y_position As Double, X_position As Double
            ReDim Y_Pn(NSTEP)
            ReDim Y_pd(NSTEP)
            ReDim X_Pn(NSTEP)
            ReDim C_Pn(NSTEP)
            ReDim FR_Pn(NSTEP)
            ReDim J_Pn(NSTEP)
            ReDim B_Pn(NSTEP)
            ReDim Aw_Pn(NSTEP)
            ReDim Q_Pn(NSTEP)
            ReDim W_Pn(NSTEP)
            ReDim H_Pn(NSTEP)
            ReDim V_Pn(NSTEP)
            ReDim S_Pn(NSTEP)
            ReDim new_soil(NSTEP)

            ReDim AS_n(NSTEP - 1)
            ReDim AS_Kal(NSTEP - 1)
            ReDim AS_rad(NSTEP - 1)
            ReDim AS_Beta(NSTEP - 1)
            ReDim AS_T(NSTEP - 1)
            ReDim As_cx(NSTEP - 1)
            ReDim AS_DLN(NSTEP - 1)
            ReDim AS_Hn(NSTEP - 1)
            ReDim Ahsum(NSTEP - 1)
            ReDim AS_PHIav(NSTEP - 1)
            ReDim Bw_Pn(NSTEP - 1)
            ReDim As_Pn(NSTEP - 1)
            ReDim AS_cg(NSTEP - 1)
            ReDim AS_b(NSTEP - 1)
            ReDim AS_A(NSTEP - 1)
            ReDim AS_cavg(NSTEP - 1)
            ReDim AS_u(NSTEP - 1)
            ReDim AS_C(NSTEP - 1)
            ReDim AS_Phi(NSTEP - 1)
            ReDim Uw_Pn(NSTEP)

            Dim YZero As Double

            Dim MaxX As Double
            Dim FSw As Integer

            'surface
            Dim SoilIndex As Integer
            ' Cohesion is divided by YZero. YZero stays 1000 unless MyU is 1 or more, in which
            ' case it becomes 1 / ConvC. Both Case branches give the same value.
            YZero = 1000
            SoilIndex = MyU
            Select Case SoilIndex
                Case 1
                    YZero = 1 / DS.ProjectInfo.ConvC
                Case Is >= 2
                    YZero = 1 / DS.ProjectInfo.ConvC
            End Select

            ' The far node sits on the ground surface at X1. Its soil is looked up 0.1 below that
            ' elevation rather than exactly at it.
            Y_Pn(NSTEP) = Y_Surface(MyN, X1, MyST, MyW, P3, False)
            X_Pn(NSTEP) = X1

            S_Pn(NSTEP) = SoilAt_XYZ(MyN, X_Pn(NSTEP), Y_Pn(NSTEP) - 0.1, MyST, MyB, MyW, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3)
            C_Pn(NSTEP) = S_Pn(NSTEP).c / YZero
            ' Friction angles are stored in radians from here on, because every later trig call
            ' expects radians.
            FR_Pn(NSTEP) = S_Pn(NSTEP).FR * PI / 180
            Uw_Pn(NSTEP) = Water_EL(MyN, GWT, X_Pn(NSTEP), MyW.X)
            'compute stress effective at the surface
            Aw_Pn(NSTEP) = SVE(P3.Slabs, MyN, X_Pn(NSTEP), Y_Pn(NSTEP), Y_Pn(NSTEP), 0, MyST, MyB, MyW, False, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
            ' Pore-pressure lookups for the far and intermediate nodes clamp X to the extent of
            ' the surface on the side being analysed. That is the last SurfaceR point when going
            ' right and the first SurfaceL point when going left.
            If (X1 >= X0) Then
                MaxX = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
                J_Pn(NSTEP) = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, Min(X_Pn(NSTEP), MaxX), Y_Pn(NSTEP), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
            Else
                MaxX = MyST.SurfaceL(0).X
                J_Pn(NSTEP) = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, Max(X_Pn(NSTEP), MaxX), Y_Pn(NSTEP), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
            End If

            ' B_Pn is the water pressure at the ground surface above each node, floored at zero so
            ' that suction never adds load.
            Y_pd(NSTEP) = Y_Surface(MyN, X_Pn(NSTEP), MyST, MyW, P3, False)
            If (X1 >= X0) Then
                B_Pn(NSTEP) = Max(0, Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, Min(X_Pn(NSTEP), MaxX), Y_pd(NSTEP), 0, MyU, DS.ProjectInfo, DS, Wres, P3))
            Else
                B_Pn(NSTEP) = Max(0, Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, Max(X_Pn(NSTEP), MaxX), Y_pd(NSTEP), 0, MyU, DS.ProjectInfo, DS, Wres, P3))
            End If


            ' For rock that has a strength model, friction and cohesion are replaced by values
            ' derived from effective stress (SVE minus pore pressure). The node is also flagged,
            ' so the segment loop later refines them by iteration.
            If S_Pn(NSTEP).SoilType = 5 Then
                If S_Pn(NSTEP).RockStrengthModel > 0 Then 'rock

                    UseMohrCoulomb = True
                    new_soil(NSTEP) = True
                    Dim stress_rock As Double
                    stress_rock = Aw_Pn(NSTEP) - J_Pn(NSTEP)
                    Call MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(S_Pn(NSTEP), stress_rock, tempUserCode.S(0).F_Su, FR_Pn(NSTEP), C_Pn(NSTEP))

                End If
            End If

            ' The near node is the given start point (X0, Y). Unlike the other nodes, its water
            ' lookups are not clamped to MaxX.
            Y_Pn(0) = Y
            X_Pn(0) = X0

            S_Pn(0) = SoilAt_XYZ(MyN, X_Pn(0), Y_Pn(0), MyST, MyB, MyW, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3)
            C_Pn(0) = S_Pn(0).c / YZero
            FR_Pn(0) = S_Pn(0).FR * PI / 180
            Uw_Pn(0) = Water_EL(MyN, GWT, X_Pn(0), MyW.X)
            Aw_Pn(0) = SVE(P3.Slabs, MyN, X_Pn(0), Y_Pn(0), Uw_Pn(0), 0, MyST, MyB, MyW, False, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
            J_Pn(0) = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, X_Pn(0), Y_Pn(0), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
            ' This slope must be computed after both end nodes are set. It places every
            ' intermediate node on the straight line between them.
            ALPHA = (Y_Pn(NSTEP) - Y_Pn(0)) / (X_Pn(NSTEP) - X_Pn(0))
            Y_pd(0) = Y_Surface(MyN, X_Pn(0), MyST, MyW, P3, False)
            B_Pn(0) = Max(0, Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, X_Pn(0), Y_pd(0), 0, MyU, DS.ProjectInfo, DS, Wres, P3))
            ' Bw_Pn(k) holds the water-line force at the near node of segment k. Later, each
            ' segment's DST nets it against the value at the far node.
            Bw_Pn(0) = Water_LineF(MyN, GWT, MyW, MyST, X_Pn(0), Y_Pn(0), X_Pn(0), Y_pd(0), 1, MyU, DS.ProjectInfo, DS, Wres, P3, MySTF)


            If S_Pn(0).SoilType = 5 Then
                If S_Pn(0).RockStrengthModel > 0 Then 'rock

                    UseMohrCoulomb = True
                    new_soil(0) = True
                    Dim stress_rock As Double
                    stress_rock = Aw_Pn(0) - J_Pn(0)
                    Call MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(S_Pn(0), stress_rock, tempUserCode.S(0).F_Su, FR_Pn(0), C_Pn(0))

                End If
            End If

            ' Each pass fills node i and then closes segment i-1 between nodes i-1 and i. The last
            ' segment is closed after the loop because its far node was filled earlier.
            For i = 1 To NSTEP - 1

                X_Pn(i) = X_Pn(0) + DX * i
                Y_Pn(i) = Y_Pn(0) + (X_Pn(i) - X_Pn(0)) * ALPHA
                'compute effective stress
                Uw_Pn(i) = Water_EL(MyN, GWT, X_Pn(i), MyW.X)
                S_Pn(i) = SoilAt_XYZ(MyN, X_Pn(i), Y_Pn(i), MyST, MyB, MyW, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3)
                C_Pn(i) = S_Pn(i).c / YZero
                FR_Pn(i) = S_Pn(i).FR * PI / 180
                Aw_Pn(i) = SVE(P3.Slabs, MyN, X_Pn(i), Y_Pn(i), Uw_Pn(i), 0, MyST, MyB, MyW, False, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)

                If X1 >= X0 Then
                    J_Pn(i) = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, Min(X_Pn(i), MaxX), Y_Pn(i), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
                Else
                    J_Pn(i) = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, Max(X_Pn(i), MaxX), Y_Pn(i), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
                End If

                If S_Pn(i).SoilType = 5 Then
                    If S_Pn(i).RockStrengthModel > 0 Then 'rock

                        UseMohrCoulomb = True
                        new_soil(i) = True
                        Dim stress_rock As Double
                        stress_rock = Aw_Pn(i) - J_Pn(i)
                        Call MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(S_Pn(i), stress_rock, tempUserCode.S(0).F_Su, FR_Pn(i), C_Pn(i))

                    End If
                End If

                Y_pd(i) = Y_Surface(MyN, X_Pn(i), MyST, MyW, P3, False)
                If X1 >= X0 Then
                    B_Pn(i) = Max(0, Water_U(MyN, GWT, Min(X_Pn(i), MaxX), Y_pd(i), MyW.X, MyU, DS.ProjectInfo, DS))
                Else
                    B_Pn(i) = Max(0, Water_U(MyN, GWT, Max(X_Pn(i), MaxX), Y_pd(i), MyW.X, MyU, DS.ProjectInfo, DS))
                End If


                ' AS_n is the segment length along the trial line. AS_Kal is the matching length
                ' along the ground surface between the same two X positions.
                AS_n(i - 1) = Sqrt((X_Pn(i) - X_Pn(i - 1)) ^ 2 + (Y_Pn(i) - Y_Pn(i - 1)) ^ 2)
                AS_Kal(i - 1) = Sqrt((X_Pn(i) - X_Pn(i - 1)) ^ 2 + (Y_pd(i) - Y_pd(i - 1)) ^ 2)

                DX_PN = X_Pn(i) - X_Pn(i - 1)
                ' AS_rad is the inclination of the trial-line segment and AS_Beta is the slope of
                ' the ground above it. Both are signed by the direction of DX.
                AS_rad(i - 1) = Atan((Y_Pn(i) - Y_Pn(i - 1)) / DX_PN)
                AS_Beta(i - 1) = Atan((Y_pd(i) - Y_pd(i - 1)) / DX_PN)
                If X1 >= X0 Then
                    Bw_Pn(i) = Water_LineF(MyN, GWT, MyW, MyST, Min(X_Pn(i), MaxX), Y_Pn(i), Min(X_Pn(i), MaxX), Y_pd(i), 1, MyU, DS.ProjectInfo, DS, Wres, P3, MySTF)
                Else
                    Bw_Pn(i) = Water_LineF(MyN, GWT, MyW, MyST, Max(X_Pn(i), MaxX), Y_Pn(i), Max(X_Pn(i), MaxX), Y_pd(i), 1, MyU, DS.ProjectInfo, DS, Wres, P3, MySTF)
                End If
                ' The far-end water-line force of a segment is copied into As_Pn, so DST can take
                ' the difference between the two ends.
                As_Pn(i - 1) = Bw_Pn(i)
                ' These force terms use the trapezoid rule on end values. AS_cg is the surface
                ' water force over the surface length, and AS_b is the pore-water force on the
                ' segment base.
                AS_cg(i - 1) = (B_Pn(i) + B_Pn(i - 1)) * AS_Kal(i - 1) / 2
                DWS = DWS + AS_cg(i - 1)
                AS_b(i - 1) = (J_Pn(i) + J_Pn(i - 1)) * AS_n(i - 1) / 2
                DXS = DXS + AS_b(i - 1)
                ' AS_A is the segment weight: the average vertical effective stress times the
                ' horizontal width, reduced by new_y. For example, end values of 10 and 20 over a
                ' width of 0.5 give 7.5.
                AS_A(i - 1) = (Aw_Pn(i) + Aw_Pn(i - 1) - 0 * B_Pn(i) - 0 * B_Pn(i - 1)) * Abs(X_Pn(i) - X_Pn(i - 1)) / 2
                AS_A(i - 1) = AS_A(i - 1) * new_y
                USUM = USUM + AS_A(i - 1)
                ' Friction and cohesion per segment are the plain averages of the two end nodes.
                AS_Phi(i - 1) = (FR_Pn(i) + FR_Pn(i - 1)) / 2
                AS_C(i - 1) = (C_Pn(i) + C_Pn(i - 1)) / 2
            Next i


            ' This closes the last segment, whose far node is the surface point at X1.
            i = NSTEP
            AS_n(i - 1) = Sqrt((X_Pn(i) - X_Pn(i - 1)) ^ 2 + (Y_Pn(i) - Y_Pn(i - 1)) ^ 2)
            AS_Kal(i - 1) = Sqrt((X_Pn(i) - X_Pn(i - 1)) ^ 2 + (Y_pd(i) - Y_pd(i - 1)) ^ 2)

            If X1 >= X0 Then
                Bw_Pn(i - 1) = Water_LineF(MyN, GWT, MyW, MyST, Min(X_Pn(i - 1), MaxX), Y_Pn(i - 1), Min(X_Pn(i - 1), MaxX), Y_pd(i - 1), 1, MyU, DS.ProjectInfo, DS, Wres, P3, MySTF)
            Else
                Bw_Pn(i - 1) = Water_LineF(MyN, GWT, MyW, MyST, Max(X_Pn(i - 1), MaxX), Y_Pn(i - 1), Max(X_Pn(i - 1), MaxX), Y_pd(i - 1), 1, MyU, DS.ProjectInfo, DS, Wres, P3, MySTF)
            End If

            ' The surface end contributes no water-line force, so only the near-end Bw_Pn enters
            ' DST for this segment.
            As_Pn(i - 1) = 0
            If X1 >= X0 Then
                J_Pn(i) = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, Min(X_Pn(i), MaxX), Y_Pn(i), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
            Else
                J_Pn(i) = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, Max(X_Pn(i), MaxX), Y_Pn(i), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
            End If

            Uw_Pn(i) = Water_EL(MyN, GWT, X_Pn(i), MyW.X)
            AS_cg(i - 1) = (B_Pn(i) + B_Pn(i - 1)) * AS_Kal(i - 1) / 2
            DWS = DWS + AS_cg(i - 1)
            AS_b(i - 1) = (J_Pn(i) + J_Pn(i - 1)) * AS_n(i - 1) / 2
            DXS = DXS + AS_b(i - 1)

            DX_PN = X_Pn(i) - X_Pn(i - 1)
            AS_rad(i - 1) = Atan((Y_Pn(i) - Y_Pn(i - 1)) / DX_PN)
            AS_Beta(i - 1) = Atan((Y_pd(i) - Y_pd(i - 1)) / DX_PN)
            AS_A(i - 1) = (Aw_Pn(i) + Aw_Pn(i - 1) - 0 * B_Pn(i) - 0 * B_Pn(i - 1)) * Abs(X_Pn(i) - X_Pn(i - 1)) / 2
            AS_A(i - 1) = AS_A(i - 1) * new_y
            USUM = USUM + AS_A(i - 1)
            AS_Phi(i - 1) = (FR_Pn(i) + FR_Pn(i - 1)) / 2
            AS_C(i - 1) = (C_Pn(i) + C_Pn(i - 1)) / 2


            ' For left-side wedges the segment inclinations are made positive. This lets the same
            ' force equations serve both sides.
            If R_Side = -1 Then
                For i = 0 To NSTEP - 1
                    AS_rad(i) = Abs(AS_rad(i))
                Next i
            End If

            ' MyDIR is reset here and then used as a running tally of positive and clamped normal
            ' forces.
            MyDIR = 0

            Dim qqw As Double
            qqw = 1

            ' UseMohrCoulomb is set only when some node is rock with a strength model. The first
            ' branch keeps fixed friction and cohesion, while the second iterates them for flagged
            ' segments.
            If UseMohrCoulomb = False Then

                For i = 0 To NSTEP - 1

                    ' SS is the divisor that turns the vertical load into the base normal force.
                    ' For example, at a = 70° and phi = 30°, 0.342 - 0.577 × 0.940 < 0.
                    SS = (Cos(AS_rad(i)) - Tan(AS_Phi(i)) * Sin(AS_rad(i)))

                    ' A negative divisor means the segment cannot be balanced. The whole wedge is
                    ' then abandoned, returning 0 with MyDIR = -1.
                    If SS < 0 Then
                        MyDIR = -1
                        RX = 0
                        Return RX
                    End If
                    ' AS_G is the vertical load on the segment. It adds the weight, the vertical
                    ' share of the surface water and the cohesion term, and subtracts the vertical
                    ' share of the base pore force.
                    AS_G = W_Pn(i) + AS_u(i) + AS_A(i) - AS_b(i) * Abs(Cos(AS_rad(i))) + AS_cg(i) * Abs(Cos(AS_Beta(i))) + qqw * AS_C(i) * AS_n(i) * Sin(AS_rad(i))
                    AS_T(i) = AS_G / SS
                    ' The normal force gets an extra share of the horizontal seismic load, equal
                    ' to the weight times new_x times |sin a|.
                    AS_T(i) = AS_T(i) + AS_A(i) * new_x * Abs(Sin(AS_rad(i)))
                    ' A negative normal force is cut to zero and counted against MyDIR, so MyDIR
                    ' shows how many segments stayed in compression.
                    If AS_T(i) > 0 Then MyDIR = MyDIR + 1
                    If AS_T(i) < 0 Then
                        AS_T(i) = 0
                        MyDIR = MyDIR - 1
                    End If
                    ' The available shear is frictional plus cohesive, minus the seismic weight
                    ' term resolved along the base.
                    As_cx(i) = AS_T(i) * Tan(AS_Phi(i)) + AS_C(i) * AS_n(i)
                    As_cx(i) = As_cx(i) + (-1 * AS_A(i) * new_x * Abs(Cos(AS_rad(i))))
                    Msum = Msum + AS_T(i)
                    ' SN is the horizontal projection of the normal force and shear on the segment
                    ' base.
                    SN = AS_T(i) * Sin(AS_rad(i)) + As_cx(i) * Cos(AS_rad(i))
                    ' DST nets the horizontal water forces: the far-end water line, the horizontal
                    ' share of the base pore force, minus the near-end water line and the surface
                    ' water scaled by R_Side. It is rounded to 8 places.
                    DST = Round(As_Pn(i) + AS_b(i) * Sin(AS_rad(i)) - Bw_Pn(i) - AS_cg(i) * System.Math.Sin(AS_Beta(i)) * R_Side, 8)
                    DSN = DSN + DST
                    SN = SN + DST
                    ' On the right side a segment can only add resistance. On the left side its
                    ' magnitude is taken whatever its sign.
                    If R_Side = 1 Then SN = Max(SN, 0) Else If R_Side = -1 Then SN = Abs(SN)
                    RX = RX + SN
                Next

            Else

                For i = 0 To NSTEP - 1

                    SS = (Cos(AS_rad(i)) - Tan(AS_Phi(i)) * Sin(AS_rad(i)))


                    If SS < 0 Then
                        MyDIR = -1
                        RX = 0
                        Return RX
                    End If
                    ' A segment is iterated when its near node was flagged as rock, meaning
                    ' new_soil is indexed by segment start.
                    If (new_soil(i) = False) Then
                        AS_G = W_Pn(i) + AS_u(i) + AS_A(i) - AS_b(i) * Abs(Cos(AS_rad(i))) + AS_cg(i) * Abs(Cos(AS_Beta(i))) + qqw * AS_C(i) * AS_n(i) * Sin(AS_rad(i))
                        AS_T(i) = AS_G / SS
                        AS_T(i) = AS_T(i) + AS_A(i) * new_x * Abs(Sin(AS_rad(i)))
                    Else
                        'get updated effective stresses
                        AS_G = W_Pn(i) + AS_u(i) + AS_A(i) - AS_b(i) * Abs(Cos(AS_rad(i))) + AS_cg(i) * Abs(Cos(AS_Beta(i))) + qqw * AS_C(i) * AS_n(i) * Sin(AS_rad(i))
                        AS_T(i) = AS_G / SS
                        AS_T(i) = AS_T(i) + AS_A(i) * new_x * Abs(Sin(AS_rad(i)))

                        Dim num_iterations As Integer
                        Dim tolerance As Double
                        Dim tau As Double

                        num_iterations = 10
                        Dim i_iteration As Integer = 0
                        ' Fixed-point loop: the segment's normal stress sets friction and
                        ' cohesion, which then set a new normal force. At most 12 passes run,
                        ' because the exit test fires once the counter exceeds 10.
                        Do
                            tolerance = AS_T(i)

                            ' Normal stress is the current normal force spread over the segment
                            ' length.
                            tau = AS_T(i) / AS_n(i)

                            ' AS_Phi(i) and AS_C(i) are passed to the converter with the new
                            ' stress, and then SS, AS_G and AS_T are rebuilt from them.
                            Call MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(S_Pn(i), tau, tempUserCode.S(0).F_Su, AS_Phi(i), AS_C(i))
                            SS = (Cos(AS_rad(i)) - Tan(AS_Phi(i)) * Sin(AS_rad(i)))

                            AS_G = W_Pn(i) + AS_u(i) + AS_A(i) - AS_b(i) * Abs(Cos(AS_rad(i))) + AS_cg(i) * Abs(Cos(AS_Beta(i))) + qqw * AS_C(i) * AS_n(i) * Sin(AS_rad(i))
                            AS_T(i) = AS_G / SS
                            AS_T(i) = AS_T(i) + AS_A(i) * new_x * Abs(Sin(AS_rad(i)))


                            If (i_iteration > num_iterations) Then

                                Exit Do
                            End If
                            ' The loop stops once the new normal force is within 5% of the
                            ' previous pass. For example, moving from 100 to 103 ends it.
                            If (VAL_IsWithinTolerance(AS_T(i), tolerance, Abs(0.05 * tolerance))) Then
                                Exit Do

                            End If
                            i_iteration = i_iteration + 1
                        Loop

                    End If

                    ' From here on the steps match the fixed-strength branch, using the iterated
                    ' normal force, friction and cohesion.
                    If AS_T(i) > 0 Then MyDIR = MyDIR + 1
                    If AS_T(i) < 0 Then
                        AS_T(i) = 0
                        MyDIR = MyDIR - 1
                    End If
                    As_cx(i) = AS_T(i) * Tan(AS_Phi(i)) + AS_C(i) * AS_n(i)
                    As_cx(i) = As_cx(i) + (-1 * AS_A(i) * new_x * Abs(Cos(AS_rad(i))))
                    Msum = Msum + AS_T(i)
                    SN = AS_T(i) * Sin(AS_rad(i)) + As_cx(i) * Cos(AS_rad(i))

                    DST = Round(As_Pn(i) + AS_b(i) * Sin(AS_rad(i)) - Bw_Pn(i) - AS_cg(i) * System.Math.Sin(AS_Beta(i)) * R_Side, 8)

                    DSN = DSN + DST
                    SN = SN + DST
                    If R_Side = 1 Then SN = Max(SN, 0) Else If R_Side = -1 Then SN = Abs(SN)
                    RX = RX + SN
                Next

            End If
            AA = (USUM + DWS - DXS * Cos(AS_rad(0))) / (Cos(AS_rad(0)) - Tan(AS_Phi(0)) * Sin(AS_rad(0)))
            ab = AA * Tan(AS_Phi(0))
            ac = AA * Sin(AS_rad(0)) + DXS * System.Math.Sin(AS_rad(0)) - Bw_Pn(0) + ab * Cos(AS_rad(0)) + AS_C(0) * 0.5 / (Tan(AS_rad(0)) * Cos(AS_rad(0)))

        End If
        '***********************************************************************************************
        RX = Max(RX, 0)
        ' The previous line floors the sum, so net water terms that turn negative yield zero
        ' resistance rather than a negative value.
        Return RX
    End Function


End Module
