' Computes the active lateral thrust that a straight trial wedge line puts on a wall by cutting
' the wedge into vertical slices, solving each slice's force balance and summing the horizontal
' results that push on the wall. Rx_Active does the main work. It builds the slice boundaries,
' calls InsertXSurfacePointsInArray so each ground-surface vertex becomes a boundary, samples
' soil, vertical stress and water pressure at each boundary, and integrates them per slice.
' CheckFlat reports whether the ground on one side stays level at the elevation found at a given
' X. Reset_Surcharges clears one stage's surcharge pressure columns, and Calculate_LineSurcharges
' passes each line load of the design section to Calculate_LineSurcharge in list order.
Option Strict Off
Imports System.Math

Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Returns the summed horizontal thrust along the trial line from (X0, Y) up to the ground
    ''' surface at X1. DX is only a target slice width. MyDIR is reset and comes back holding the
    ''' count of slices with a positive base normal force. DR_Side sets the sign of the horizontal
    ''' part of the surface water force.
    ''' </summary>
    Public Function Rx_Active(MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef GWT As MODwater.GroundWaterStageData, ByRef DR_Side As Integer, Y As Double, _
                              X0 As Double, X1 As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MySTF As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByVal Pwater As Double, _
                              ByVal DX As Double, ByVal MyD As Double, ByRef MyDIR As Integer, ByRef MyU As Integer, ByRef MySoils() As MODsoils.Soil, _
                              ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef UseCustomLineMode As Boolean, ByRef MyWinst As MOD_WallTemplate.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
        '---------------------------------------------------------------------------------------------------
        'This routine computes the total thrust on a wall by subdividing into 'n' smaller segments
        '---------------------------------------------------------------------------------------------------
        Dim n As Integer = 2        'segments in wall
        Dim i As Integer
        ' The slice count comes from the requested width: a 12 m span with DX = 1.5 gives 8
        ' slices, while a 3 m span gives round(2) = 2, which the next line lifts to 5.
        n = CInt(Round(Abs(X1 - X0) / DX, 0))
        n = Max(n, 5)           'at least 5 divisions on wall
        ' DX is reset to the signed even width, so the points run from X0 toward X1 in either
        ' direction; with X1 < X0 it is negative.
        DX = (X1 - X0) / n

        Dim XX(n) As Double
        XX(0) = X0
        XX(n) = X1
        Dim DeepWaterCalcs As Boolean = False
        For i = 1 To n - 1
            XX(i) = XX(0) + DX * i
        Next i
        'add a wall-thrust point anytime that the soil surface has a vertex
        InsertXSurfacePointsInArray(XX, MyST.SurfaceL)
        InsertXSurfacePointsInArray(XX, MyST.SurfaceR)
        n = XX.GetUpperBound(0)


        ' Node arrays have n + 1 entries, one per boundary; the segment arrays below have n
        ' entries, with segment k lying between nodes k and k + 1.
        Dim YY(n) As Double         'trial line
        Dim YY2(n) As Double        'ground surface
        Dim PxI(n) As Double        'cohesion
        Dim Phi(n) As Double        'friction angle
        Dim Ux(n) As Double         'water pressure on trial line
        Dim Pass(n) As Double       'water pressure on ground surface
        Dim SigV(n) As Double       'vertical stress
        Dim Qsub(n) As Double
        Dim sliceSoil(n) As MODsoils.Soil

        'subdivision areas
        Dim Dsurf(n - 1) As Double      'trial line length
        Dim DWall(n - 1) As Double      'surface length
        Dim AlphaSurf(n - 1) As Double  'angle of trial line
        Dim AlphaWall(n - 1) As Double  'angle of surface
        Dim Pxanswer(n - 1) As Double   'mobilized normal force
        Dim baseShearResistance(n - 1) As Double
        Dim Lpaw(n - 1) As Double
        Dim Lpavesum(n - 1) As Double
        Dim wallSegmentForce(n - 1) As Double
        Dim Ubase(n - 1) As Double
        Dim Wx_Total(n - 1) As Double
        Dim Eax(n - 1) As Double
        Dim Caveg(n - 1) As Double
        Dim phaveg(n - 1) As Double

        Dim sliceWaterEL(n) As Double
        Dim Fs As Double = 1000
        Dim isRockSoil(n) As Boolean

        Dim Wx_Gross_Total As Double = 0
        Dim totalBaseWaterForce As Double = 0
        Dim totalWallSegmentForce As Double = 0
        Dim SurfaceEL As Double
        Dim Dist As Double
        Dim wallav As Double
        Dim Cl As Double
        Dim Pav As Double
        Dim Dx_temp As Double
        Dim X As Double
        Dim MyDebug As Double
        Dim U As Integer

        ' Cohesion is later divided by Fs, which is the same as multiplying c by
        ' DS.ProjectInfo.ConvC.
        Fs = 1 / DS.ProjectInfo.ConvC

        ' The far node sits on the ground surface at X1, so the trial line ends where it meets the
        ' ground; soil there is looked up 0.1 below that point.
        YY(n) = Y_Surface(MyN, X1, MyST, MyWinst, P3, False)
        XX(n) = X1
        sliceSoil(n) = ModMain.SoilAt_XYZ(MyN, XX(n), YY(n) - 0.1, MyST, MyB, MyWinst, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3)

        PxI(n) = sliceSoil(n).c / Fs
        Phi(n) = sliceSoil(n).FR * PI / 180

        sliceWaterEL(n) = MODwater.Water_EL(MyN, GWT, XX(n), MyW.x)
        SigV(n) = SVE(P3.Slabs, MyN, XX(n), YY(n), YY(n), 0, MyST, MyB, MyWinst, False, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)

        ' SurfaceEL holds an X coordinate, not an elevation. It is the last vertex of the right
        ' surface when the wedge runs rightward, otherwise the first vertex of the left surface.
        ' Water lookups clamp X to it, so points beyond that end are evaluated at that end.
        If X1 >= X0 Then
            SurfaceEL = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
            Ux(n) = MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Min(XX(n), SurfaceEL), YY(n), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
        Else
            SurfaceEL = MyST.SurfaceL(0).X
            Ux(n) = MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Max(XX(n), SurfaceEL), YY(n), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
        End If

        ' Soil type 5 with a rock strength model takes friction and cohesion from the Hoek-Brown
        ' conversion at the node's effective vertical stress SigV - Ux, replacing the values just
        ' set. Any such node switches the solve to the iterative branch below.
        If sliceSoil(n).SoilType = 5 Then
            If sliceSoil(n).RockStrengthModel > 0 Then
                DeepWaterCalcs = True 'use for 2 stage deep water calc...
                isRockSoil(n) = True
                MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(sliceSoil(n), SigV(n) - Ux(n), tempUserCode.S(0).F_Su, Phi(n), PxI(n))
            End If
        End If

        YY2(n) = Y_Surface(MyN, XX(n), MyST, MyWinst, P3, False)
        If X1 >= X0 Then
            ' Ground-surface water pressure is clamped at zero, so negative pressures add no
            ' surface load.
            Pass(n) = Max(0, MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Min(SurfaceEL, XX(n)), YY2(n), 0, MyU, DS.ProjectInfo, DS, MyW, P3))
        Else
            Pass(n) = Max(0, MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Max(SurfaceEL, XX(n)), YY2(n), 0, MyU, DS.ProjectInfo, DS, MyW, P3))
        End If

        YY(0) = Y
        XX(0) = X0

        sliceSoil(0) = ModMain.SoilAt_XYZ(MyN, XX(0), YY(0), MyST, MyB, MyWinst, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3)
        PxI(0) = sliceSoil(0).c / Fs
        Phi(0) = sliceSoil(0).FR * PI / 180
        sliceWaterEL(0) = MODwater.Water_EL(MyN, GWT, XX(0), MyW.x)
        SigV(0) = SVE(P3.Slabs, MyN, XX(0), YY(0), sliceWaterEL(0), 0, MyST, MyB, MyWinst, False, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)

        ' Node 0 is the wedge toe at the given Y; unlike the other nodes, its water pressure is
        ' taken at X0 without clamping to the surface extent.
        Ux(0) = MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, XX(0), YY(0), 0, MyU, DS.ProjectInfo, DS, MyW, P3)

        'slope of the trial line
        Dim Shoulder1 As Double = (YY(n) - YY(0)) / (XX(n) - XX(0))

        'ground surface
        YY2(0) = Y_Surface(MyN, XX(0), MyST, MyWinst, P3, False)
        Pass(0) = Max(0, MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, XX(0), YY2(0), 0, MyU, DS.ProjectInfo, DS, MyW, P3))

        ' Lpaw(k) is the water line force on the vertical from the trial line up to the ground at
        ' node k; each slice later nets its two side values against each other.
        Lpaw(0) = MODwater.Water_LineF(MyN, GWT, MyWinst, MyST, XX(0), YY(0), XX(0), YY2(0), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
        If sliceSoil(0).SoilType = 5 Then
            If sliceSoil(0).RockStrengthModel > 0 Then
                DeepWaterCalcs = True 'use for 2 stage deep water calc...
                isRockSoil(0) = True
                MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(sliceSoil(0), SigV(0) - Ux(0), tempUserCode.S(0).F_Su, Phi(0), PxI(0))
            End If
        End If


        'Break wedge into subsections
        For i = 1 To n - 1
            ' Interior nodes lie on the straight chord from the toe to the surface point, so YY is
            ' a linear interpolation with slope Shoulder1.
            YY(i) = YY(0) + (XX(i) - XX(0)) * Shoulder1
            sliceWaterEL(i) = MODwater.Water_EL(MyN, GWT, XX(i), MyW.x)

            sliceSoil(i) = ModMain.SoilAt_XYZ(MyN, XX(i), YY(i), MyST, MyB, MyWinst, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3)

            PxI(i) = sliceSoil(i).c / Fs
            Phi(i) = sliceSoil(i).FR * PI / 180
            SigV(i) = SVE(P3.Slabs, MyN, XX(i), YY(i), sliceWaterEL(i), 0, MyST, MyB, MyWinst, False, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)

            If X1 >= X0 Then
                Ux(i) = MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Min(XX(i), SurfaceEL), YY(i), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
            Else
                Ux(i) = MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Max(XX(i), SurfaceEL), YY(i), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
            End If

            YY2(i) = Y_Surface(MyN, XX(i), MyST, MyWinst, P3, False)
            If X1 >= X0 Then
                Pass(i) = Max(0, MODwater.Water_U(MyN, GWT, Min(XX(i), SurfaceEL), YY2(i), MyW.x, MyU, DS.ProjectInfo, DS))
            Else
                Pass(i) = Max(0, MODwater.Water_U(MyN, GWT, Max(XX(i), SurfaceEL), YY2(i), MyW.x, MyU, DS.ProjectInfo, DS))
            End If

            If sliceSoil(i).SoilType = 5 Then
                If sliceSoil(i).RockStrengthModel > 0 Then
                    DeepWaterCalcs = True 'use for 2 stage deep water calc...
                    isRockSoil(i) = True
                    MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(sliceSoil(i), SigV(i) - Ux(i), tempUserCode.S(0).F_Su, Phi(i), PxI(i))
                End If
            End If
            'Element Length
            Dsurf(i - 1) = Sqrt((XX(i) - XX(i - 1)) ^ 2 + (YY(i) - YY(i - 1)) ^ 2)
            ' Dsurf measures the slice base along the trial line and DWall measures the slice top
            ' along the ground, both as chords between neighbouring nodes. Dist keeps its sign, so
            ' the angles follow the direction of travel.
            DWall(i - 1) = Sqrt((XX(i) - XX(i - 1)) ^ 2 + (YY2(i) - YY2(i - 1)) ^ 2)
            Dist = XX(i) - XX(i - 1)
            AlphaSurf(i - 1) = Atan((YY(i) - YY(i - 1)) / Dist)
            AlphaWall(i - 1) = Atan((YY2(i) - YY2(i - 1)) / Dist)

            'calculate lateral load due to water
            If X1 >= X0 Then
                Lpaw(i) = MODwater.Water_LineF(MyN, GWT, MyWinst, MyST, Min(XX(i), SurfaceEL), YY(i), Min(XX(i), SurfaceEL), YY2(i), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
            Else
                Lpaw(i) = MODwater.Water_LineF(MyN, GWT, MyWinst, MyST, Max(XX(i), SurfaceEL), YY(i), Max(XX(i), SurfaceEL), YY2(i), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
            End If
            ' Lpavesum keeps the slice's far-side water force Lpaw(i), so slice i - 1 later sees
            ' Lpaw(i) on one side and Lpaw(i - 1) on the other.
            Lpavesum(i - 1) = Lpaw(i)
            ' Slice forces are trapezoid integrals of node values: surface pressures of 10 and 20
            ' over a 2 m top give (10 + 20) * 2 / 2 = 30.
            wallSegmentForce(i - 1) = (Pass(i) + Pass(i - 1)) * DWall(i - 1) / 2
            totalWallSegmentForce += wallSegmentForce(i - 1)
            Ubase(i - 1) = (Ux(i) + Ux(i - 1)) * Dsurf(i - 1) / 2
            totalBaseWaterForce += Ubase(i - 1)
            ' Slice weight is the mean vertical stress times the horizontal width; the Pass terms
            ' are multiplied by zero, so surface water pressure does not change it.
            Wx_Total(i - 1) = (SigV(i) + SigV(i - 1) - 0 * Pass(i) - 0 * Pass(i - 1)) * Abs(XX(i) - XX(i - 1)) / 2
            Wx_Gross_Total += Wx_Total(i - 1)
            ' A slice's friction angle and cohesion are the means of its two end nodes.
            phaveg(i - 1) = (Phi(i) + Phi(i - 1)) / 2
            Caveg(i - 1) = (PxI(i) + PxI(i - 1)) / 2
        Next i

        'last subsection
        i = n
        ' The last slice is finished outside the loop because node n was filled before it; only
        ' the segment values for n - 1 remain.
        Dsurf(i - 1) = Sqrt((XX(i) - XX(i - 1)) ^ 2 + (YY(i) - YY(i - 1)) ^ 2)
        DWall(i - 1) = Sqrt((XX(i) - XX(i - 1)) ^ 2 + (YY2(i) - YY2(i - 1)) ^ 2)

        If X1 >= X0 Then
            ' Lpaw(n - 1) is computed with the same arguments the loop used. The far side gets
            ' zero, because at X1 the trial line and the ground coincide and leave no height for
            ' water to act on.
            Lpaw(i - 1) = MODwater.Water_LineF(MyN, GWT, MyWinst, MyST, Min(XX(i - 1), SurfaceEL), YY(i - 1), Min(XX(i - 1), SurfaceEL), YY2(i - 1), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
        Else
            Lpaw(i - 1) = MODwater.Water_LineF(MyN, GWT, MyWinst, MyST, Max(XX(i - 1), SurfaceEL), YY(i - 1), Max(XX(i - 1), SurfaceEL), YY2(i - 1), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
        End If

        Lpavesum(i - 1) = 0

        If X1 >= X0 Then
            Ux(i) = MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Min(XX(i), SurfaceEL), YY(i), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
        Else
            Ux(i) = MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Max(XX(i), SurfaceEL), YY(i), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
        End If

        sliceWaterEL(i) = MODwater.Water_EL(MyN, GWT, XX(i), MyW.x)

        wallSegmentForce(i - 1) = (Pass(i) + Pass(i - 1)) * DWall(i - 1) / 2
        totalWallSegmentForce += wallSegmentForce(i - 1)
        Ubase(i - 1) = (Ux(i) + Ux(i - 1)) * Dsurf(i - 1) / 2
        totalBaseWaterForce += Ubase(i - 1)

        Dist = XX(i) - XX(i - 1)
        AlphaSurf(i - 1) = Atan((YY(i) - YY(i - 1)) / Dist)
        AlphaWall(i - 1) = Atan((YY2(i) - YY2(i - 1)) / Dist)

        Wx_Total(i - 1) = (SigV(i) + SigV(i - 1) - 0 * Pass(i) - 0 * Pass(i - 1)) * Abs(XX(i) - XX(i - 1)) / 2
        Wx_Gross_Total += Wx_Total(i - 1)
        phaveg(i - 1) = (Phi(i) + Phi(i - 1)) / 2
        Caveg(i - 1) = (PxI(i) + PxI(i - 1)) / 2

        For i = 0 To n - 1
            ' Base angles are made positive, so the force balance has the same form whether the
            ' wedge runs left or right.
            AlphaSurf(i) = Abs(AlphaSurf(i))
        Next i

        U = 1
        MyDIR = 0
        MyDebug = 0
        ' X scales the cohesion term in the vertical balance and is 1 here.
        X = 1
        Dx_temp = 0

        If DeepWaterCalcs = False Then
            For i = 0 To n - 1
                ' This is vertical equilibrium of the slice: N(cos a + tan phi sin a) = W - U cos
                ' a + Psurf |cos aw| - c L sin a, solved for the base normal force N.
                Cl = Qsub(i) + Eax(i) + Wx_Total(i) - Ubase(i) * Cos(AlphaSurf(i)) + wallSegmentForce(i) * Abs(Cos(AlphaWall(i))) - X * Caveg(i) * Dsurf(i) * Sin(AlphaSurf(i))
                ' For a = 45 degrees, phi = 30 degrees, c = 0, W = 100 and no water, N = 100 /
                ' (0.707 + 0.577 * 0.707) = 89.7.
                Pxanswer(i) = Cl / (Cos(AlphaSurf(i)) + Tan(phaveg(i)) * Sin(AlphaSurf(i)))

                'Mobilized horizontal force
                If Pxanswer(i) > 0 Then MyDIR = MyDIR + 1

                baseShearResistance(i) = Pxanswer(i) * Tan(phaveg(i)) + Caveg(i) * Dsurf(i)
                ' Slice thrust is the horizontal part of the normal force less that of the base
                ' shear. Continuing the example, shear 89.7 * 0.577 = 51.8 gives Pav = (89.7 -
                ' 51.8) * 0.707 = 26.8.
                Pav = Pxanswer(i) * Sin(AlphaSurf(i)) - baseShearResistance(i) * Cos(AlphaSurf(i))
                ' The water terms add the net side force, the horizontal part of base uplift, and
                ' the horizontal part of the surface water load signed by DR_Side.
                wallav = Lpavesum(i) + Ubase(i) * Sin(AlphaSurf(i)) - Lpaw(i) - wallSegmentForce(i) * Sin(AlphaWall(i)) * DR_Side
                Pav += wallav
                ' A slice that would pull on the wall counts as zero, so slices cannot cancel one
                ' another in the sum.
                Pav = Max(Pav, 0)
                Dx_temp += Pav
            Next i
        Else
            For i = 0 To n - 1
                If isRockSoil(i) Then
                    Cl = Qsub(i) + Eax(i) + Wx_Total(i) - Ubase(i) * Cos(AlphaSurf(i)) + wallSegmentForce(i) * Abs(Cos(AlphaWall(i))) - X * Caveg(i) * Dsurf(i) * Sin(AlphaSurf(i))
                    Pxanswer(i) = Cl / (Cos(AlphaSurf(i)) + Tan(phaveg(i)) * Sin(AlphaSurf(i)))
                    ' Rock slices are solved again with strength taken from the current base
                    ' normal stress N / Dsurf. Each pass, the converter overwrites phaveg and
                    ' Caveg with values for sliceSoil(i), the slice's far node, in place of the
                    ' two-node means.
                    Dim MaxIter As Integer = 10
                    Dim Iter As Integer = 0
                    Do
                        Dim tmpPrev_Pxanswer As Double = Pxanswer(i)
                        Dim tmpPrev_Fs As Double = Pxanswer(i) / Dsurf(i)
                        MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(sliceSoil(i), tmpPrev_Fs, tempUserCode.S(0).F_Su, phaveg(i), Caveg(i))
                        Cl = Qsub(i) + Eax(i) + Wx_Total(i) - Ubase(i) * Cos(AlphaSurf(i)) + wallSegmentForce(i) * Abs(Cos(AlphaWall(i))) - X * Caveg(i) * Dsurf(i) * Sin(AlphaSurf(i))
                        Pxanswer(i) = Cl / (Cos(AlphaSurf(i)) + Tan(phaveg(i)) * Sin(AlphaSurf(i)))
                        ' The loop stops once N moves by no more than 5% of its previous value, or
                        ' when Iter passes 10, which caps the loop at 12 evaluations.
                        If Iter > MaxIter Then Exit Do
                        If Mod_Math.VAL_IsWithinTolerance(Pxanswer(i), tmpPrev_Pxanswer, Abs(0.05 * tmpPrev_Pxanswer)) Then Exit Do
                        Iter = Iter + 1
                    Loop
                Else
                    ' Non-rock slices in a wedge that contains rock keep the single-pass solution.
                    Cl = Qsub(i) + Eax(i) + Wx_Total(i) - Ubase(i) * Cos(AlphaSurf(i)) + wallSegmentForce(i) * Abs(Cos(AlphaWall(i))) - X * Caveg(i) * Dsurf(i) * Sin(AlphaSurf(i))
                    Pxanswer(i) = Cl / (Cos(AlphaSurf(i)) + Tan(phaveg(i)) * Sin(AlphaSurf(i)))
                End If

                'Mobilized horizontal force
                If Pxanswer(i) > 0 Then MyDIR = MyDIR + 1

                baseShearResistance(i) = Pxanswer(i) * Tan(phaveg(i)) + Caveg(i) * Dsurf(i)
                Pav = Pxanswer(i) * Sin(AlphaSurf(i)) - baseShearResistance(i) * Cos(AlphaSurf(i))
                wallav = Lpavesum(i) + Ubase(i) * Sin(AlphaSurf(i)) - Lpaw(i) - wallSegmentForce(i) * Sin(AlphaWall(i)) * DR_Side
                Pav += wallav
                Pav = Max(Pav, 0)
                Dx_temp += Pav
            Next i
        End If

        ' The result is the sum of the clamped slice thrusts; per-slice values are not returned.
        Return Dx_temp
    End Function

    ''' <summary>
    ''' Adds each X of a surface polyline to the point array through Mod_Math.InsertXpointInArray. X
    ''' is passed by reference, so the caller sees the array as changed, and if either argument is
    ''' Nothing, X is left as it was.
    ''' </summary>
    Public Sub InsertXSurfacePointsInArray(ByRef X() As Double, ByRef SUR() As ModMain.Dpoint)
        If X Is Nothing Then Exit Sub
        If SUR Is Nothing Then Exit Sub
        For i As Integer = 0 To SUR.GetUpperBound(0)
            Mod_Math.InsertXpointInArray(X, SUR(i).X)
        Next
    End Sub

    ''' <summary>
    ''' Returns True unless a vertex of the chosen side's surface lies at a different elevation from
    ''' the ground at X. Side -1 checks left-surface vertices at or right of X, and side 1 checks
    ''' right-surface vertices at or left of X. Equality is exact, so a tiny difference counts as
    ''' not flat, and any MySide other than -1 or 1 returns True.
    ''' </summary>
    Public Function CheckFlat(ByVal MyN As Integer, ByRef ST As MOD_StageClass.Stage, ByVal MySide As Integer, ByVal X As Double, ByRef MyW As MOD_WallTemplate.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
        Dim i As Integer, ub As Integer
        Dim Y As Double
        Y = Y_Surface(MyN, X, ST, MyW, P3, False)
        CheckFlat = True

        Select Case MySide
            Case -1
                ub = ST.SurfaceL.GetUpperBound(0)
                ' The left surface is scanned from its last vertex downward and stops at the first
                ' mismatch.
                For i = ub To 0 Step -1
                    If ST.SurfaceL(i).X >= X Then
                        If ST.SurfaceL(i).Y = Y Then

                        Else
                            CheckFlat = False
                            Exit For
                        End If
                    End If
                Next i
            Case 1
                ub = ST.SurfaceR.GetUpperBound(0)
                ' The right surface is scanned from its first vertex upward and stops at the first
                ' mismatch.
                For i = 0 To ub
                    If ST.SurfaceR(i).X <= X Then
                        If ST.SurfaceR(i).Y = Y Then

                        Else
                            CheckFlat = False
                            Exit For
                        End If
                    End If
                Next i
        End Select
    End Function

    ''' <summary>
    ''' Zeroes both surcharge pressure arrays in stage column MyN for each row up to MyW.Nd(); a row
    ''' that throws is skipped, and later rows are still cleared.
    ''' </summary>
    Public Sub Reset_Surcharges(MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults)
        Dim i As Integer
        For i = 0 To MyW.Nd()
            Try
                MyW.QpresI(i, MyN) = 0
                MyW.QpresJ(i, MyN) = 0
            Catch ex As Exception
            End Try
        Next i
    End Sub

    Public Sub Calculate_LineSurcharges(MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, _
                                        MyST As MOD_StageClass.Stage, Windex As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef TempUserCode As MOD_SoilCodes.General_SoilCode, _
                                        ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer,
                                         ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseEquationsWithRigidity As Boolean,
                                         ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef OptUseDistributionAngle As Integer, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils() As MODsoils.Soil,
                                         ByRef Winst As MOD_WallTemplate.WallInstance, ByRef MyWsec As MOD_Walls.Wall, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef p3 As MOD_3D_Project.Project3D_Deep)
        Dim j As Integer
        ' With no line loads nothing happens; otherwise each load is processed in list order, with
        ' its index j and MyST.mElasticLoads passed along.
        If DS.LineLoads.Count = 0 Then Exit Sub
        For j = 0 To DS.LineLoads.Count - 1
            Calculate_LineSurcharge(MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB,
                                    StandardFactor, UseEquationsWithRigidity, MyXML, OptUseDistributionAngle, MyB, MySoils, Winst, MyWsec,
                                    DS.LineLoads(j), j, MyST.mElasticLoads, MyScratch, p3)
        Next j
    End Sub

End Module
