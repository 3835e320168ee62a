' Computes the bending moment and vertical shear that act on the heel and toe slabs of a rigid
' wall, and adds line loads and footings to the wall's driving and resisting totals. The heel and
' toe routines work segment by segment along the reaction lines in R.RL for stage MyN. Each
' segment is a trapezoid of the nodal sy, qy, up and EQy values. Pressure from lines flagged
' IsAtBot is taken off, then nodal surcharge, self weight, FZend and support reactions are added.
' Footing pressure reaches those sums only if Calc_RT_WallFootingsSur has already added it into
' qy. Each load or footing list has a wrapper that passes every active item to a single-item
' routine, which does the geometry tests and sorts each force by sign. Most exceptions are caught
' and ignored.
Imports System.Math
Imports VALRANO.CONSTANTS


Imports csDXF
Imports csDXF.DXFDimensionType
Imports System.Drawing
Imports DeepEx2
Imports GeometryLibNet
Imports VALRANO.ReportClass

Imports Elegant.Ui.Common
Imports System.Collections.Generic

Partial Module MOD_RT_WALL

#Region "Rigid Wall Resultant Calculation "


    ''' <summary>
    ''' Returns the heel moment in M and the shear in V. Moment arms are measured from Xmid, the
    ''' heel end. The shear is summed only from the section at dDPE back to the wall edge. Returns
    ''' True when no exception occurred. If UseHeel is False, M and V come back as 0 with True.
    ''' </summary>
    Public Function Calc_RT_HeelMV(ByVal MyN As Integer,
                                    ByRef R As RT_Wall,
                                    ByRef gConc As Double, ByRef M As Double, ByRef V As Double, ByRef FZend As Double, ByRef LookV_Dhalf As Boolean, ByRef MyU As Integer, ByRef SP As List(Of Support), ByRef Windex As Integer, ByRef MyI As ProjectInformation) As Boolean

        Dim X1, X2, L, I As Integer

        Dim R_Force As Double
        Dim R_ForceDhalf As Double
        Dim R_Overturning As Double
        Dim R_Stabilizing As Double

        Dim K As Double

        Dim Xmid As Double

        Dim R_OverturningArmDhalf As Double
        Dim R_StabilizingArmDhalf As Double
        Dim U As Double

        Dim dDPE As Double

        ' The cover REB_C is divided by this before it is subtracted from the thickness. The
        ' default 12 is replaced by MyI.ConvLD when MyU is 2 or more.
        Dim CNV As Object = 12


        Dim calcOk As Boolean = False
        If MyU >= 2 Then CNV = MyI.ConvLD
        Try
            If R.UseHeel Then

                ' Line index 1 is treated as the heel line, and its last xp becomes Xmid.
                L = 1

                ' Exit Function leaves the Boolean result at its default False and does not assign
                ' M or V.
                If R.RL(L).xp Is Nothing Then Exit Function


                I = R.RL(L).xp.GetUpperBound(0)

                Xmid = R.RL(L).xp(I)


                ' Moves the shear section back from Xmid by half the effective depth. For example,
                ' Xmid=10, Th=2, cover 3 and CNV 12 give U=1.75 and dDPE=9.125.
                If LookV_Dhalf Then


                    U = R.Th - R.REB_C(R.REB_C.GetUpperBound(0)) / CNV
                    dDPE = Xmid - U / 2

                Else
                    dDPE = Xmid
                End If

                ' A section that falls at or past the wall edge x(0) is moved to R.x(2).
                If dDPE <= R.x(0) Then dDPE = R.x(2)

                For X1 = 0 To I - 1

                    X2 = X1 + 1

                    K = Abs(R.RL(L).xp(X2) - R.RL(L).xp(X1))

                    'Get Cohesive Force
                    R_Force = R.RL(L).sy(X1, MyN) + R.RL(L).qy(X1, MyN) + R.RL(L).up(X1, MyN) - R.RL(L).EQy(X1, MyN)
                    ' A segment's force is the average of its two nodal net pressures times its
                    ' length. For example, nodes 4 and 6 over K=2 give 10.
                    R_Force += R.RL(L).sy(X2, MyN) + R.RL(L).qy(X2, MyN) + R.RL(L).up(X2, MyN) - R.RL(L).EQy(X2, MyN)
                    R_Force /= 2
                    R_Force = R_Force * K

                    ' The arm runs from Xmid to the trapezoid's centroid, which is the
                    ' TrapezoidRight_Center offset added to the segment start xp(X1).
                    R_Overturning = R_Overturning + R_Force * (Abs(Xmid - (TrapezoidRight_Center(K, R.RL(L).sy(X1, MyN) + R.RL(L).qy(X1, MyN) + R.RL(L).up(X1, MyN) - R.RL(L).EQy(X1, MyN), R.RL(L).sy(X2, MyN) + R.RL(L).qy(X2, MyN) + R.RL(L).up(X2, MyN) - R.RL(L).EQy(X2, MyN)) + R.RL(L).xp(X1))))
                    ' Adds the force itself, not a moment, for segments whose start node lies at
                    ' or left of dDPE.
                    If R.RL(L).xp(X1) <= dDPE Then R_Stabilizing = R_Stabilizing + R_Force


                Next

                ' Walks every line flagged IsAtBot(0). Their sy and up pressure is collected here
                ' so it can be taken off the heel sums below.
                For L = 0 To R.RL.GetUpperBound(0)

                    If R.RL(L).xp Is Nothing Then Continue For
                    I = R.RL(L).xp.GetUpperBound(0)


                    If Not (R.RL(L).IsAtBot Is Nothing) Then
                        If R.RL(L).IsAtBot(0) Then
                            ' Lines with equal first and last x are skipped.
                            If Not (R.RL(L).xp(0) = R.RL(L).xp(R.RL(L).xp.GetUpperBound(0))) Then

                                For X1 = 0 To I - 1

                                    X2 = X1 + 1

                                    K = Abs(R.RL(L).xp(X2) - R.RL(L).xp(X1))

                                    'Get Cohesive Force
                                    If R.RL(L).xp(X2) <= Xmid Then
                                        ' Only sy and up are used here. qy and EQy are left out,
                                        ' unlike the heel line above.
                                        R_ForceDhalf = R.RL(L).sy(X1, MyN) + R.RL(L).up(X1, MyN)
                                        R_ForceDhalf = R_ForceDhalf + (R.RL(L).sy(X2, MyN) + R.RL(L).up(X2, MyN))
                                        R_ForceDhalf = R_ForceDhalf / 2
                                        R_ForceDhalf = R_ForceDhalf * K

                                        R_OverturningArmDhalf = R_OverturningArmDhalf + R_ForceDhalf * (Abs(Xmid - (TrapezoidRight_Center(K, R.RL(L).sy(X1, MyN) + R.RL(L).up(X1, MyN), R.RL(L).sy(X2, MyN) + R.RL(L).up(X2, MyN)) + R.RL(L).xp(X1))))
                                    End If
                                    ' This test uses the segment end xp(X2), while the heel-line
                                    ' loop uses the start node.
                                    If R.RL(L).xp(X2) <= dDPE Then R_StabilizingArmDhalf = R_StabilizingArmDhalf + R_ForceDhalf

                                Next


                            End If
                        End If
                    End If
                Next


                ' Subtracts the pressure from the lines flagged IsAtBot, so it opposes the loads
                ' acting on the heel line.
                R_Stabilizing = R_Stabilizing - R_StabilizingArmDhalf
                R_Overturning = R_Overturning - R_OverturningArmDhalf


                'Heel Surcharge ------------------------------
                L = 1
                ' QLy holds a point load at each node, so this loop includes the last node. Each
                ' load's arm is its distance to Xmid.
                I = R.RL(L).xp.GetUpperBound(0)

                For X1 = 0 To I
                    R_Force = R.RL(L).QLy(X1, MyN)
                    R_Overturning = R_Overturning + R_Force * (Abs(Xmid - R.RL(L).xp(X1)))
                    If R.RL(L).xp(X1) <= dDPE Then R_Stabilizing = R_Stabilizing + R_Force
                Next


                'Self weight
                R_Force = R.Th * Abs(Xmid - R.x(0)) * gConc
                ' The slab weight between x(0) and Xmid acts at half that length. For example,
                ' Th=2, length 6 and gConc=0.15 give 1.8 with an arm of 3, so 5.4. The shear uses
                ' only the length up to dDPE.
                R_Overturning = R_Overturning + R_Force * (Abs(Xmid - R.x(0))) / 2
                R_Force = R.Th * Abs(dDPE - R.x(0)) * gConc
                R_Stabilizing = R_Stabilizing + R_Force

                'FZend
                R_Stabilizing = R_Stabilizing + FZend
                ' FZend is added in full to the shear, and its arm is the gap between Xmid and
                ' dDPE.
                R_Overturning = R_Overturning + FZend * Abs(Xmid - dDPE)

                ' An exception here stops the remaining supports but still lets the routine return
                ' True.
                Try

                    For X1 = 0 To SP.Count - 1

                        ' Only supports active at stage MyN, on this wall, within the heel slab
                        ' depth and between x(0) and Xmid are counted.
                        If SP(X1).IsActive(MyN) And SP(X1).WallIndex = Windex Then
                            If SP(X1).Z <= R.y(0) + R.Th And SP(X1).Z >= R.y(0) Then
                                If SP(X1).X >= R.x(0) And SP(X1).X <= Xmid Then
                                    ' Fx per unit spacing S is resolved by the sine of Angle,
                                    ' which is converted from degrees. For example, Fx=10, S=2 and
                                    ' Angle=30 give -2.5. The arm Xmid-X is signed.
                                    R_Force = -(SP(X1).Fx(MyN) / SP(X1).S) * Sin(SP(X1).Angle * Math.PI / 180)
                                    R_Stabilizing = R_Stabilizing + R_Force
                                    R_Overturning = R_Overturning + R_Force * (Xmid - SP(X1).X)
                                End If
                            End If
                        End If

                    Next

                Catch ex As Exception

                End Try




            End If

            calcOk = True
        Catch ex As Exception
            ' M and V are still written below, so after an exception they hold whatever partial
            ' sums were reached.
            calcOk = False
        End Try



        M = R_Overturning
        V = R_Stabilizing

        Return calcOk

    End Function
    ''' <summary>
    ''' The toe counterpart of Calc_RT_HeelMV. Arms are measured from x0, the inner end of the toe,
    ''' and the shear is taken from dDPE out to x(0)+B. Returns False when no toe line matches. In
    ''' that case M and V are 0.
    ''' </summary>
    Public Function Calc_RT_ToeMV(ByVal MyN As Integer,
                                    ByRef R As RT_Wall,
                                    ByRef gConc As Double, ByRef M As Double, ByRef V As Double, ByRef FZend As Double, ByRef LookV_Dhalf As Boolean, ByRef MyU As Integer, ByRef SP As List(Of Support), ByRef Windex As Integer, ByRef MyI As ProjectInformation) As Boolean

        Dim X1, X2, L, I As Integer
        Dim IRL As Integer = -1

        Dim R_Force As Double
        Dim R_ForceDhalf As Double
        Dim R_Overturning As Double
        Dim R_Stabilizing As Double
        Dim x0 As Double

        Dim K As Double

        Dim R_OverturningArmDhalf As Double
        Dim R_StabilizingArmDhalf As Double

        Dim U As Double

        Dim dDPE As Double
        Dim CNV As Object = 12

        Dim calcOk As Boolean = False


        If MyU >= 2 Then CNV = MyI.ConvDX
        Try
            If R.UseToe Then

                ' The toe starts at x0, which is the footing's far edge minus the toe length. For
                ' example, x(0)=0, B=12 and Xt=4 give x0=8.
                x0 = R.x(0) + R.B - R.Xt

                ' The toe line must lie on the footing top at both ends (y = R.y(0) + R.Tt) and
                ' run from x0 to R.x(0) + R.B. X is compared after rounding to 3 decimals so that
                ' small floating-point differences still match. If no line matches, the routine
                ' returns False.
                For X1 = 0 To R.RL.GetUpperBound(0)
                    If Not (R.RL(X1).yp Is Nothing) Then
                        If R.RL(X1).yp(0) = R.y(0) + R.Tt And R.RL(X1).yp(R.RL(X1).yp.GetUpperBound(0)) = R.y(0) + R.Tt Then

                            If Round(R.RL(X1).xp(0), 3) = Round(x0, 3) And Round(R.RL(X1).xp(R.RL(X1).xp.GetUpperBound(0)), 3) = Round(R.x(0) + R.B, 3) Then

                                IRL = X1
                                L = IRL
                                Exit For

                            End If


                        End If
                    End If
                Next

                ' The jump skips calcOk = True, so the result is False. M and V get the zero sums,
                ' because nothing has been added yet.
                If IRL < 0 Then GoTo NEXT_UP_RT

                If R.RL(L).xp Is Nothing Then GoTo NEXT_UP_RT
                If R.RL(L).IsAtBot Is Nothing Then GoTo NEXT_UP_RT


                I = R.RL(L).xp.GetUpperBound(0)

                ' The shear section moves out from x0 by half the effective depth, this time
                ' converted with ConvDX. For example, x0=8, Tt=2, cover 3 and CNV 12 give
                ' dDPE=8.875.
                If LookV_Dhalf Then


                    U = R.Tt - R.REB_C(R.REB_C.GetUpperBound(0)) / CNV
                    dDPE = x0 + U / 2

                Else
                    dDPE = x0
                End If


                ' A section at or beyond the toe tip falls back to x0.
                If dDPE >= R.x(0) + R.B Then dDPE = x0

                For X1 = 0 To I - 1

                    X2 = X1 + 1

                    K = Abs(R.RL(L).xp(X2) - R.RL(L).xp(X1))

                    'Get Cohesive Force
                    R_Force = R.RL(L).sy(X1, MyN) + R.RL(L).qy(X1, MyN) + R.RL(L).up(X1, MyN) - R.RL(L).EQy(X1, MyN)
                    R_Force += R.RL(L).sy(X2, MyN) + R.RL(L).qy(X2, MyN) + R.RL(L).up(X2, MyN) - R.RL(L).EQy(X2, MyN)
                    R_Force /= 2
                    R_Force = R_Force * K

                    ' As on the heel, but the arm runs from x0 to the trapezoid centroid.
                    R_Overturning = R_Overturning + R_Force * (Abs(x0 - (TrapezoidRight_Center(K, R.RL(L).sy(X1, MyN) + R.RL(L).qy(X1, MyN) + R.RL(L).up(X1, MyN) - R.RL(L).EQy(X1, MyN), R.RL(L).sy(X2, MyN) + R.RL(L).qy(X2, MyN) + R.RL(L).up(X2, MyN) - R.RL(L).EQy(X2, MyN)) + R.RL(L).xp(X1))))
                    ' Adds the force of segments that start at or right of dDPE.
                    If R.RL(L).xp(X1) >= dDPE Then R_Stabilizing = R_Stabilizing + R_Force

                Next

                For L = 0 To R.RL.GetUpperBound(0)

                    If R.RL(L).xp Is Nothing Then Continue For
                    If R.RL(L).IsAtBot Is Nothing Then Continue For
                    I = R.RL(L).xp.GetUpperBound(0)
                    If R.RL(L).IsAtBot(0) Then
                        If Not (R.RL(L).xp(0) = R.RL(L).xp(R.RL(L).xp.GetUpperBound(0))) Then

                            For X1 = 0 To I - 1

                                X2 = X1 + 1

                                K = Abs(R.RL(L).xp(X2) - R.RL(L).xp(X1))

                                'Get Cohesive Force
                                If R.RL(L).xp(X2) >= x0 Then
                                    R_ForceDhalf = R.RL(L).sy(X1, MyN) + R.RL(L).up(X1, MyN)
                                    R_ForceDhalf = R_ForceDhalf + (R.RL(L).sy(X2, MyN) + R.RL(L).up(X2, MyN))
                                    R_ForceDhalf = R_ForceDhalf / 2
                                    R_ForceDhalf = R_ForceDhalf * K

                                    R_OverturningArmDhalf = R_OverturningArmDhalf + R_ForceDhalf * (Abs(x0 - (TrapezoidRight_Center(K, R.RL(L).sy(X1, MyN) + R.RL(L).up(X1, MyN), R.RL(L).sy(X2, MyN) + R.RL(L).up(X2, MyN)) + R.RL(L).xp(X1))))
                                End If

                                ' This adds the latest R_ForceDhalf for every segment ending at or
                                ' beyond dDPE, including segments that skipped the block above.
                                If R.RL(L).xp(X2) >= dDPE Then R_StabilizingArmDhalf = R_StabilizingArmDhalf + R_ForceDhalf

                            Next


                        End If
                    End If
                Next


                R_Stabilizing = R_Stabilizing - R_StabilizingArmDhalf
                R_Overturning = R_Overturning - R_OverturningArmDhalf


                'Toe Surcharge ------------------------------
                L = IRL
                I = R.RL(L).xp.GetUpperBound(0)

                For X1 = 0 To I
                    R_Force = R.RL(L).QLy(X1, MyN)
                    R_Overturning = R_Overturning + R_Force * (Abs(x0 - R.RL(L).xp(X1)))
                    If R.RL(L).xp(X1) >= dDPE Then R_Stabilizing = R_Stabilizing + R_Force
                Next


                'Self weight
                R_Force = R.Tt * Abs(R.x(0) + R.B - x0) * gConc
                ' The toe slab weight acts at half the toe length. The shear counts only the slab
                ' from dDPE to the tip.
                R_Overturning = R_Overturning + R_Force * (Abs(R.x(0) + R.B - x0)) / 2
                R_Force = R.Tt * Abs(R.x(0) + R.B - dDPE) * gConc
                R_Stabilizing = R_Stabilizing + R_Force

                'FZend
                R_Stabilizing = R_Stabilizing + FZend
                R_Overturning = R_Overturning + FZend * Abs(x0 - dDPE)

                Try
                    For X1 = 0 To SP.Count - 1
                        If SP(X1).IsActive(MyN) And SP(X1).WallIndex = Windex Then
                            If SP(X1).Z <= R.y(0) + R.Tt And SP(X1).Z >= R.y(0) Then
                                If SP(X1).X >= x0 And SP(X1).X <= R.x(0) + R.B Then
                                    ' The sign is positive here, opposite to the heel. The arm
                                    ' X-x0 is signed.
                                    R_Force = (SP(X1).Fx(MyN) / SP(X1).S) * Sin(SP(X1).Angle * Math.PI / 180)
                                    R_Stabilizing = R_Stabilizing + R_Force
                                    R_Overturning = R_Overturning + R_Force * (SP(X1).X - x0)
                                End If
                            End If
                        End If

                    Next
                Catch ex As Exception

                End Try

            End If

            calcOk = True
        Catch ex As Exception
            calcOk = False
        End Try

' Reached both by normal flow and by the jump taken when no toe line matched.
NEXT_UP_RT:

        M = R_Overturning
        V = R_Stabilizing

        Return calcOk


    End Function
    ''' <summary>
    ''' Uses a load factor LF of 1 and sends each active line load to the variable (_LL) or
    ''' permanent (_LP) accumulators.
    ''' </summary>
    Public Sub Calc_RT_Mlineloads(ByRef MyN As Integer, ByRef L As List(Of LineLoad), ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef ST As Stage, ByRef Xc As Double, ByRef Yc As Double, ByRef Mdr_LL As Double, ByRef Mres_LL As Double, ByRef FxDR_LL As Double, ByRef FXres_LL As Double, ByRef DR_Side As Double, ByRef FZdown_LL As Double, ByRef FZup_LL As Double,
                                 ByRef Mdr_LP As Double, ByRef Mres_LP As Double, ByRef FxDR_LP As Double, ByRef FXres_LP As Double, ByRef FZdown_LP As Double, ByRef FZup_LP As Double, ByRef P3 As Project3D_Deep)


        If L.Count = 0 Then Exit Sub
        Dim I As Integer
        Dim LF As Double = 1

        ' An exception stops the remaining loads without reporting anything, keeping what was
        ' accumulated so far.
        Try

            LF = 1
            For I = 0 To L.Count - 1
                If L(I).IsActive(MyN) Then
                    ' LoadType.IsPermanent decides which set of six accumulators receives the
                    ' load.
                    If Not LoadType.IsPermanent(L(I).Type) Then
                        Calc_RT_MlineLoad(MyN, L(I), R, MyW, ST, Xc, Yc, Mdr_LL, Mres_LL, FxDR_LL, FXres_LL, DR_Side, FZdown_LL, FZup_LL, LF, P3)
                    Else
                        Calc_RT_MlineLoad(MyN, L(I), R, MyW, ST, Xc, Yc, Mdr_LP, Mres_LP, FxDR_LP, FXres_LP, DR_Side, FZdown_LP, FZup_LP, LF, P3)
                    End If

                End If
            Next

        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Adds one line load to the given moment and force totals about (Xc, Yc). DR_Side sets which
    ''' direction counts as driving.
    ''' </summary>
    Public Sub Calc_RT_MlineLoad(ByRef MyN As Integer, ByRef L As LineLoad, ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef ST As Stage, ByRef Xc As Double, ByRef Yc As Double, ByRef Mdr As Double, ByRef Mres As Double, ByRef FxDR As Double, ByRef FXres As Double, ByRef DR_Side As Double, ByRef FZdown As Double, ByRef FZup As Double, ByRef LF As Double, ByRef P3 As Project3D_Deep)

        Dim Y(),
                 P, M As Double


        Try

            If Not L.IsActive(MyN) Then Exit Sub
            Dim tempBool As Boolean
            Dim tempInt As Integer

            ' Finds where the vertical through L.X crosses the wall outline. A load below the last
            ' crossing is ignored.
            tempBool = Inter_ClosedPath_MultiYatX(R.x, R.y, Y, L.X, True)


            Dim Y_Surf As Double

            If tempBool Then
                If L.Z(MyN) < Y(Y.GetUpperBound(0)) Then Exit Sub

                ' When Detect_RT_Wall_POS returns a negative value, the load counts only if it is
                ' not above the ground surface at L.X.
                tempInt = Detect_RT_Wall_POS(R, L.X, L.Z(MyN))

                If tempInt < 0 Then
                    Y_Surf = Y_Surface(MyN, L.X, ST, MyW, R, P3)
                    If L.Z(MyN) > Y_Surf Then Exit Sub
                End If

                ' For example, Xc=5, L.X=3, Pz=10 and DR_Side=1 give M=-20, which goes to Mdr as
                ' 20. A positive M goes to Mres instead.
                M = (Xc - L.X) * L.Pz(MyN) * LF * -DR_Side

                If M >= 0 Then
                    Mres = Mres + Abs(M)
                Else
                    Mdr = Mdr + Abs(M)
                End If

                ' Downward Pz goes to FZdown, and upward Pz goes to FZup as a magnitude.
                FZdown = FZdown + Max(L.Pz(MyN) * LF, 0)
                FZup = FZup + Abs(Min(L.Pz(MyN) * LF, 0))

                ' Px in the DR_Side direction resists, and Px against it drives. Both act with arm
                ' L.Z-Yc.
                P = Abs(Max(DR_Side * L.Px(MyN) * LF, 0))
                FXres = FXres + P
                Mres = Mres + P * (L.Z(MyN) - Yc)

                P = Abs(Max(-DR_Side * L.Px(MyN) * LF, 0))
                FxDR = FxDR + P
                Mdr = Mdr + P * (L.Z(MyN) - Yc)

            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Same routing as the LF overload, but each load is factored by the soil code case s instead
    ''' of a single factor.
    ''' </summary>
    Public Sub Calc_RT_Mlineloads(ByRef MyN As Integer, ByRef L As List(Of LineLoad), ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef ST As Stage, ByRef Xc As Double, ByRef Yc As Double, ByRef Mdr_LL As Double, ByRef Mres_LL As Double, ByRef FxDR_LL As Double, ByRef FXres_LL As Double, ByRef DR_Side As Double, ByRef FZdown_LL As Double, ByRef FZup_LL As Double,
                                   ByRef Mdr_LP As Double, ByRef Mres_LP As Double, ByRef FxDR_LP As Double, ByRef FXres_LP As Double, ByRef FZdown_LP As Double, ByRef FZup_LP As Double, ByRef s As SoilCodeCase, ByRef FAVORABLE_IS_DOWN As Boolean, ByRef P3 As Project3D_Deep)
        If L.Count = 0 Then Exit Sub


        Try

            Dim I As Integer
            For I = 0 To L.Count - 1
                If L(I).IsActive(MyN) Then
                    If Not LoadType.IsPermanent(L(I).Type) Then
                        Calc_RT_MlineLoad(MyN, L(I), R, MyW, ST, Xc, Yc, Mdr_LL, Mres_LL, FxDR_LL, FXres_LL, DR_Side, FZdown_LL, FZup_LL, s, FAVORABLE_IS_DOWN, P3)
                    Else
                        Calc_RT_MlineLoad(MyN, L(I), R, MyW, ST, Xc, Yc, Mdr_LP, Mres_LP, FxDR_LP, FXres_LP, DR_Side, FZdown_LP, FZup_LP, s, FAVORABLE_IS_DOWN, P3)
                    End If

                End If
            Next

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Factored version of Calc_RT_MlineLoad. The partial factors come from the load type and s.
    ''' P_H is applied to resisting parts and P_D to driving parts.
    ''' </summary>
    Public Sub Calc_RT_MlineLoad(ByRef MyN As Integer, ByRef L As LineLoad, ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef ST As Stage, ByRef Xc As Double, ByRef Yc As Double, ByRef Mdr As Double, ByRef Mres As Double, ByRef FxDR As Double, ByRef FXres As Double, ByRef DR_Side As Double, ByRef FZdown As Double, ByRef FZup As Double, ByRef s As SoilCodeCase, ByRef FAVORABLE_VERT_IS_DOWN As Boolean, ByRef P3 As Project3D_Deep)


        Dim Y(),
            P, M As Double
        Dim tempBool As Boolean
        Dim tempInt As Integer
        Dim Y_Surf As Double
        Dim P_D, P_H As Double

        Try
            If Not L.IsActive(MyN) Then Exit Sub

            tempBool = Inter_ClosedPath_MultiYatX(R.x, R.y, Y, L.X, True)

            If tempBool Then
                ' Fills P_D and P_H for this load type and code case.
                SetSoilCaseLoadFactors(L.Type, s, P_D, P_H)
                If L.Z(MyN) < Y(Y.GetUpperBound(0)) Then Exit Sub

                tempInt = Detect_RT_Wall_POS(R, L.X, L.Z(MyN))
                If tempInt < 0 Then
                    Y_Surf = Y_Surface(MyN, L.X, ST, MyW, R, P3)
                    If L.Z(MyN) > Y_Surf Then Exit Sub
                End If

                ' The moment is formed unfactored, and its sign picks the factor. A positive M is
                ' resisting and takes P_H, a negative M takes P_D.
                M = (Xc - L.X) * L.Pz(MyN) * -DR_Side

                If M >= 0 Then
                    Mres = Mres + Abs(M) * P_H
                Else
                    Mdr = Mdr + Abs(M) * P_D
                End If

                ' The flag chooses whether the downward or the upward vertical component gets the
                ' resisting factor P_H.
                If FAVORABLE_VERT_IS_DOWN Then
                    FZdown = FZdown + Max(L.Pz(MyN) * P_H, 0)
                    FZup = FZup + Abs(Min(L.Pz(MyN) * P_D, 0))
                Else
                    FZdown = FZdown + Max(L.Pz(MyN) * P_D, 0)
                    FZup = FZup + Abs(Min(L.Pz(MyN) * P_H, 0))
                End If

                ' The horizontal components split as in the LF overload, with P_H on the resisting
                ' side and P_D on the driving side.
                P = Abs(Max(DR_Side * L.Px(MyN) * P_H, 0))
                FXres = FXres + P
                Mres = Mres + P * (L.Z(MyN) - Yc)

                P = Abs(Max(-DR_Side * L.Px(MyN) * P_D, 0))
                FxDR = FxDR + P
                Mdr = Mdr + P * (L.Z(MyN) - Yc)

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Passes each active footing to Calc_RT_Wall_FootingSur with a band of half the wall height
    ''' above and below. MyW.y is passed as the wall level.
    ''' </summary>
    Public Sub Calc_RT_WallFootingsSur(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef FT As List(Of Footing), ByRef MyW As WallResults, ByRef Xwall As Double, ByRef Ywall As Double,
                                      ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring, ByRef MyU As Integer, ByRef MySoils As Soil(), ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)


        If FT.Count = 0 Then Exit Sub

        Dim I As Integer

        Dim ySur As Double = R.H * 0.5
        Dim yB As Double = ySur

        Try

            For I = 0 To FT.Count - 1
                If FT(I).IsActive(MyN) Then
                    Calc_RT_Wall_FootingSur(MyN, R, FT(I), MyW, Xwall, MyW.y, ST, MyU, DS, tempUserCode, ySur, yB, MyWi, P3)

                End If
            Next

        Catch ex As Exception

        End Try





    End Sub
    ''' <summary>
    ''' Spreads one footing's pressure onto the reaction lines that are neither at the bottom nor
    ''' keys. Vertical pressure is added into qy per segment, and horizontal stress into qx per
    ''' node, for stage MyN.
    ''' </summary>
    Public Sub Calc_RT_Wall_FootingSur(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef FT As Footing, ByRef MyW As WallResults, ByRef Xwall As Double, ByRef Ywall As Double,
                                      ByRef ST As Stage, ByRef MyU As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByVal Yplus As Double, ByVal Yminus As Double, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)


        Dim MySXX As Double


        Dim OS_X As Double = DS.AngleFromY * Math.PI / 180.0

        Dim iAtEL As Integer

        Dim Y, Y_, yNew As Double


        Dim temppoisson As Double = 0.25

        Dim DR As Double = 1

        Dim FACTOR_Persistant As Double


        Dim FAVORABLE_VERT_IS_DOWN As Boolean

        Dim L1, L2 As Integer



        Dim i1, i2 As Integer
        Dim X_RL_1, Y_RL_1, Y_RL_2 As Double
        Dim Y_RL_B11, Y_RL_B22 As Double
        Dim avgDX As Double


        Y = MyW.y - Yminus
        Y_ = MyW.y + Yplus

        Try

            ' Every pressure below is scaled by the F_LP factor of the first soil code set.
            FACTOR_Persistant = tempUserCode.S(0).F_LP

            ' A footing that sits on the wall top within the stem width Ts is skipped.
            If FT.x >= MyW.x And FT.x <= MyW.x + R.Ts And FT.z(MyN) = MyW.Top Then Exit Sub

            If FT.IsActive(MyN) Then


                L2 = R.RL.GetUpperBound(0)

                Dim PressureL, PressureR, y_slice, PressureLast As Double
                Dim XrlFrom, XrlTo As Double
                ' Width of the footing projected by THETA. THETA=0 gives By, and THETA=90 gives
                ' Bx.
                Dim BF As Double = FT.Bx * Math.Sin(FT.THETA * Math.PI / 180.0) + FT.By * Math.Cos(FT.THETA * Math.PI / 180.0)
                Dim frmX, toX As Double

                frmX = FT.x - FT.Bx / 2
                toX = FT.x + FT.Bx / 2

                Try
                    For L1 = 0 To L2

                        If R.RL(L1).xp Is Nothing Then Continue For
                        If R.RL(L1).IsAtBot Is Nothing Then Continue For

                        ' Only lines that are neither at the bottom nor keys receive footing
                        ' pressure.
                        If Not (R.RL(L1).IsAtBot(0)) And Not R.RL(L1).IsKey(0) Then


                            ' A line with equal first and last x skips the qy pass but still goes
                            ' through the qx pass at NEXT_RL_f.
                            i2 = R.RL(L1).xp.GetUpperBound(0)
                            If R.RL(L1).xp(0) = R.RL(L1).xp(i2) Then GoTo NEXT_RL_f

                            ' Reset for each line so the first segment's start node has nothing to
                            ' replace.
                            PressureLast = 0
                            For i1 = 0 To i2 - 1

                                PressureL = 0
                                PressureR = 0

                                XrlFrom = R.RL(L1).xp(i1)
                                Y_RL_1 = R.RL(L1).yp(i1)

                                XrlTo = R.RL(L1).xp(i1 + 1)
                                Y_RL_2 = R.RL(L1).yp(i1 + 1)

                                Y_RL_B11 = Y_Surface(MyN, XrlFrom, ST, MyWi, P3, False)
                                Y_RL_B22 = Y_Surface(MyN, XrlTo, ST, MyWi, P3, False)

                                ' The band is centred on MyW.y with half the height from the
                                ' segment start up to the footing level plus BF. For example,
                                ' BF=2, z=10, Y_RL_1=6 and MyW.y=0 give -3 to 3, with y_slice=6.
                                Y = MyW.y - (BF + FT.z(MyN) - Y_RL_1) * 0.5
                                Y_ = MyW.y + (BF + FT.z(MyN) - Y_RL_1) * 0.5
                                y_slice = Abs(BF + FT.z(MyN) - Y_RL_1)
                                PressureR = 0
                                PressureR = FACTOR_Persistant * P_FootingWithinSlice(FT, MyN, Y, Y_, XrlFrom, XrlTo, DS, Y_RL_1, Y_RL_2, P3)
                                If XrlFrom >= frmX And XrlFrom <= toX Then
                                    PressureR = PressureR
                                End If

                                ' Dividing by the band height and then by the segment length turns
                                ' the total into a pressure. For example, 12 over 6 over 2 gives
                                ' 1. A zero height skips the first division.
                                If y_slice > 0 Then PressureR = PressureR / y_slice

                                If Not PressureR = 0 Then

                                    avgDX = Abs(XrlFrom - XrlTo)
                                    PressureL = PressureR / avgDX
                                    PressureR = PressureR / avgDX
                                    ' qy adds to what the other footings and the strip loads
                                    ' put there, as qx below does. Both ends get the same value,
                                    ' so the segment carries a uniform pressure; its start node
                                    ' takes it in place of the previous segment's end value.
                                    R.RL(L1).qy(i1, MyN) += PressureL - PressureLast
                                    R.RL(L1).qy(i1 + 1, MyN) += PressureR
                                End If
                                ' For example, segment pressures 5 then 3 leave node 1 at 5+3-5=3.
                                ' A zero segment leaves PressureLast at 0.
                                PressureLast = PressureR


                            Next
                        End If
NEXT_RL_f:

                        If Not (R.RL(L1).IsAtBot(0)) And Not R.RL(L1).IsKey(0) Then
                            'Sx
                            i2 = R.RL(L1).xp.GetUpperBound(0)
                            ' Horizontal lines and footings below the wall base R.y(0) get no qx.
                            If R.RL(L1).yp(0) = R.RL(L1).yp(i2) Then GoTo NEXT_RL

                            If FT.z(MyN) < R.y(0) Then GoTo NEXT_RL
                            For i1 = 0 To i2


                                X_RL_1 = R.RL(L1).xp(i1)
                                Y_RL_1 = R.RL(L1).yp(i1)

                                yNew = Y_Surface(MyN, X_RL_1, ST, MyWi, R, P3)

                                ' Nodes above the ground surface are skipped.
                                If Y_RL_1 > yNew Then Continue For
                                ' With xDir 1, only footings left of the node count and DR is 1.
                                ' Otherwise only footings to the right count and DR is -1.
                                If R.RL(L1).xDir(i1) = 1 Then
                                    If FT.x >= X_RL_1 Then Continue For
                                    DR = 1
                                Else
                                    If FT.x <= X_RL_1 Then Continue For
                                    DR = -1
                                End If

                                ' The Poisson ratio is taken from the layer at the node's
                                ' elevation.
                                iAtEL = Find_iAtEL(MyW, Y_RL_1)
                                temppoisson = MyW.nPoissonI(iAtEL)

                                Footing_Sx(FT, MyN, ST, X_RL_1, MyW.y, Y_RL_1, MySXX, DR, MyWi, temppoisson, OS_X, FACTOR_Persistant,
                                           FAVORABLE_VERT_IS_DOWN, DS, P3)


                                ' Footing_Sx leaves its result in MySXX, which is added into qx so
                                ' that several footings accumulate.
                                R.RL(L1).qx(i1, MyN) += MySXX

                            Next

NEXT_RL:

                        End If


                    Next

                Catch
                End Try

            End If


        Catch

        End Try

    End Sub
    ''' <summary>
    ''' Runs Calc_RT_Wall_FootingOnTop for each active footing with its own zeroed totals, then adds
    ''' them into the caller's totals.
    ''' </summary>
    Public Sub Calc_RT_Wall_FootingsOnTop(ByRef MyN As Integer, ByRef FT As List(Of Footing), ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef ST As Stage, ByRef DR_Side As Integer, ByRef Xc As Double, ByRef Yc As Double,
                                           ByRef Mres As Double, ByRef Mdr As Double, ByRef FXres As Double, ByRef FXdr As Double,
                                           ByRef FZdown As Double, ByRef FZup As Double, ByRef LFP As Double, ByRef P3 As Project3D_Deep)
        Dim I As Integer


        Try
            Dim Mres__ As Double
            Dim Mdr__ As Double
            Dim FXres__ As Double
            Dim Fxdr__ As Double
            Dim FZdown__ As Double
            Dim FZup__ As Double

            For I = 0 To FT.Count - 1
                If FT(I).IsActive(MyN) Then

                    ' Reset so each call's results cover only that footing before they are added.
                    Mres__ = 0
                    Mdr__ = 0
                    FXres__ = 0
                    Fxdr__ = 0
                    FZup__ = 0
                    FZdown__ = 0
                    Calc_RT_Wall_FootingOnTop(MyN, FT(I), R, MyW, ST, DR_Side, Xc, Yc, Mres__, Mdr__, FXres__, Fxdr__, FZdown__, FZup__, LFP, P3)

                    Mres = Mres + Mres__
                    Mdr = Mdr + Mdr__
                    FXres = FXres + FXres__
                    FXdr = FXdr + Fxdr__
                    FZup = FZup + FZup__
                    FZdown = FZdown + FZdown__
                End If
            Next

        Catch ex As Exception
        End Try

    End Sub

#End Region

End Module
