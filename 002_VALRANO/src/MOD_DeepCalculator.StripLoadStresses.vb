' Computes the horizontal and vertical stresses that strip surcharges cause at a point in the
' soil. Each strip is cut into short segments, and the effect of each segment is summed as a
' concentrated resultant. Calculate_SH_StripLoads_AtPoint and Calculate_SZ_StripLoads_AtPoint loop
' over a surcharge list, choose the stage and wall each load is checked against, and add each
' result times its load-case factor. SH_StripLoad and SZ_StripLoad do the cutting for three
' geometries: a load on the ground surface, an inclined load line, or a vertical load line. For
' horizontal stress, each segment goes through DH_StripLoad, which reduces the trapezoidal segment
' to a resultant at its centroid and passes that to SH_LineLoad; vertical segments go to
' DZ_StripLoad.
Imports System.Runtime.InteropServices
Imports System.Collections.Concurrent
Imports VALRANO.MOD_3D_Project
Imports VALRANO.ModMain
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_StageClass
Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Returns the summed horizontal stress at P from one surcharge in stage MyN. Loads on the wall
    ''' add nothing. Any exception inside the main Try makes the whole result zero, not a partial
    ''' sum.
    ''' </summary>
    Public Function SH_StripLoad(ByVal MyS As MOD_StripSurcharges.Surcharge,
                             ByVal MyN As Integer,
                             ByVal P As Dpoint,
                             ByVal v As Double,
                             ByVal IsSurface As Boolean,
                             ByRef MyST As Stage,
                             ByRef MyWinst As MOD_WallTemplate.WallInstance,
                             ByRef DS As DesignSection, ByRef UseRigidityEquations As Boolean, ByRef CutOffAboveLoad As Double, ByRef P3 As Project3D_Deep) As Double

        Dim i As Integer
        Dim nPoints As Integer
        Dim dx As Double
        Dim ySUR As Double
        Dim Hwall As Double
        Dim tmpX As Double
        Dim tmpZ As Double
        Dim DeltaX As Double
        Dim DeltaZ As Double
        Dim qLAvg As Double
        Dim P0 As Dpoint
        Dim P1 As Dpoint
        Dim Q0 As Dpoint
        Dim Q1 As Dpoint
        Dim qVerPolygon As Double
        Dim qVerAvg As Double
        SH_StripLoad = 0.0#
        nPoints = 50
        DeltaX = MyS.X(1) - MyS.X(0)
        DeltaZ = MyS.Z(1, MyN) - MyS.Z(0, MyN)

        ' The segment count starts at 50 and grows with strip width so that no segment is longer
        ' than m. A 40-wide strip with m = 0.5 gives 80 segments, a 10-wide strip keeps 50, and
        ' with m = 0.25 the 40-wide strip gives 160. A strip with zero width keeps 50.
        If Math.Abs(DeltaX) > 0.0# Then
            Dim m As Double = 0.5
            If DS.ProjectInfo.UnitSystem > 1 Then m = 0.25 ' use higher resolution for the english unit system
            nPoints = CInt(Math.Max(CDbl(nPoints), Math.Abs(DeltaX) / m))
        End If

        ' These are the heights of the last left-surface point and the first right-surface point
        ' above MyWinst.Top minus MyWinst.L. For example, a surface at 10 with Top 10 and L 12
        ' gives 12. If reading a surface array throws, the exception is swallowed and the value
        ' stays 0.
        Dim qsurR0 As Double
        Dim qsurL0 As Double
        Try
            qsurL0 = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y - (MyWinst.Top - MyWinst.L)
        Catch ex As Exception
        End Try
        Try
            qsurR0 = MyST.SurfaceR(0).Y - (MyWinst.Top - MyWinst.L)
        Catch ex As Exception
        End Try
        ' Zero or negative heights are clamped to 1, so the value handed on to DH_StripLoad is
        ' always positive.
        If qsurL0 <= 0.0# Then qsurL0 = 1.0#
        If qsurR0 <= 0.0# Then qsurR0 = 1.0#
        Try

            If MyS.X(0) = MyS.X(1) And MyS.Z(0, MyN) = MyS.Z(1, MyN) Then Exit Function 'point load. skip it!

            Dim qsurX As Double
            If Not MyS.IsOnWall Then
                If MyS.IsSurface Then
                    dx = DeltaX / nPoints
                    ' A strip whose right end X(1) is at or left of the wall X uses the left-side
                    ' height. Any other strip, including one that straddles the wall, uses the
                    ' right-side height.
                    If MyS.X(1) <= MyWinst.X Then
                        qsurX = qsurL0
                    Else
                        qsurX = qsurR0
                    End If

                    P0.X = MyS.X(0)
                    P0.Y = MyS.Z(0, MyN)
                    Q0.X = MyS.qX(0, MyN)
                    Q0.Y = MyS.qZ(0, MyN)
                    ' The point-load check above exits only when both X and Z match. A surface
                    ' strip with equal X ends but different Z ends therefore stops here and
                    ' returns zero.
                    If DeltaX = 0 Then
                        SH_StripLoad = 0.0#
                        Exit Function
                    End If
                    ' These are intensity gradients per unit X for the horizontal (qX) and
                    ' vertical (qZ) components. The intensity at any X is the start value plus
                    ' gradient times distance from X(0).
                    Try
                        qLAvg = (MyS.qX(1, MyN) - MyS.qX(0, MyN)) / DeltaX
                    Catch ex As Exception
                        qLAvg = 0.0#
                    End Try
                    Try
                        qVerAvg = (MyS.qZ(1, MyN) - MyS.qZ(0, MyN)) / DeltaX
                    Catch ex As Exception
                        qVerAvg = 0.0#
                    End Try
                    Hwall = 0.0#
                    tmpX = MyS.X(0) + dx
                    ' Each pass builds one segment from tmpX - dx to tmpX. Its end elevations
                    ' follow the ground surface rather than the surcharge's own Z values, while
                    ' its intensities vary linearly in X. Q0 carries the previous end intensity so
                    ' neighbouring segments share values, and the integer counter makes exactly
                    ' nPoints passes.
                    For i = 1 To nPoints
                        P0.X = tmpX - dx
                        P0.Y = Y_Surface(MyN, tmpX - dx, MyST, MyWinst, P3, False)
                        P1.X = tmpX
                        P1.Y = Y_Surface(MyN, tmpX, MyST, MyWinst, P3, False)
                        Q1.X = MyS.qX(0, MyN) + qLAvg * (tmpX - MyS.X(0))
                        Q1.Y = MyS.qZ(0, MyN) + qVerAvg * (tmpX - MyS.X(0))
                        ' qsurX is passed in DH_StripLoad's Hwall slot, and the local Hwall, held
                        ' at zero, in its ySUR slot. Only this surface branch forwards
                        ' UseRigidityEquations; the other branches pass False.
                        SH_StripLoad = SH_StripLoad + DH_StripLoad(Q0, Q1, P0, P1, P, v, IsSurface, Hwall, UseRigidityEquations, qsurX, 0, DS.ProjectInfo)

                        Q0 = Q1
                        tmpX += dx

                    Next
                Else

                    'Vertical strip load used in inclined ground surface
                    If Not MyS.X(0) = MyS.X(1) Then

                        ' For a buried strip with distinct X ends, the load lies on the straight
                        ' line between the two end elevations and is split into nPoints pieces of
                        ' width dx.
                        dx = DeltaX / nPoints
                        P0.X = MyS.X(0)
                        P0.Y = MyS.Z(0, MyN)


                        Q0.X = MyS.qX(0, MyN)
                        Q0.Y = MyS.qZ(0, MyN)
                        Try
                            ' qVerPolygon is the slope of that load line; each segment end is
                            ' placed on it at tmpX.
                            qVerPolygon = (MyS.Z(1, MyN) - MyS.Z(0, MyN)) / DeltaX
                        Catch ex As Exception
                            qVerPolygon = 0.0#
                        End Try
                        Try
                            qLAvg = (MyS.qX(1, MyN) - MyS.qX(0, MyN)) / DeltaX
                        Catch ex As Exception
                            qLAvg = 0.0#
                        End Try

                        Try
                            qVerAvg = (MyS.qZ(1, MyN) - MyS.qZ(0, MyN)) / DeltaX
                        Catch ex As Exception
                            qVerAvg = 0.0#
                        End Try
                        Hwall = 0.0#

                        ' CutOffAboveLoad arrives as CInt of a Boolean, so -1 means the cutoff
                        ' flag is True. In that case a point at or above the lower end of the load
                        ' gets nothing from it.
                        If CutOffAboveLoad = -1 And P.Y >= Math.Min(MyS.Z(0, MyN), MyS.Z(1, MyN)) Then Exit Function
                        tmpX = MyS.X(0) + dx
                        For i = 1 To nPoints
                            P1.X = tmpX
                            ySUR = Y_Surface(MyN, tmpX, MyST, MyWinst, P3, False)
                            P1.Y = MyS.Z(0, MyN) + qVerPolygon * (tmpX - MyS.X(0))

                            ' A segment end above the ground at that X carries zero intensity. An
                            ' end exactly on the ground marks the segment as a surface load, and
                            ' one below it as a buried load. IsSurface is ByVal, so the change
                            ' only carries over to later segments within this call.
                            If P1.Y > ySUR Then
                                Q1.X = 0.0#
                                Q1.Y = 0.0#
                            ElseIf P1.Y = ySUR Then
                                Q1.X = MyS.qX(0, MyN) + qLAvg * (tmpX - MyS.X(0))
                                Q1.Y = MyS.qZ(0, MyN) + qVerAvg * (tmpX - MyS.X(0))
                                IsSurface = True
                            Else
                                Q1.X = MyS.qX(0, MyN) + qLAvg * (tmpX - MyS.X(0))
                                Q1.Y = MyS.qZ(0, MyN) + qVerAvg * (tmpX - MyS.X(0))
                                IsSurface = False

                            End If



                            ' This branch is reached only when MyS.IsSurface is False, so Hwall is
                            ' always recomputed before each segment. It is the Y_SurfaceGeneral
                            ' elevation at the segment start minus that start's elevation.
                            If Not MyS.IsSurface Then Hwall = Y_SurfaceGeneral(MyN, P0.X, DS, P3) - P0.Y
                            SH_StripLoad = SH_StripLoad + DH_StripLoad(Q0, Q1, P0, P1, P, v, IsSurface, Hwall, False, 0.0#, 0, DS.ProjectInfo)

                            ' Unlike the surface branch, P0 advances to the previous end, so
                            ' consecutive segments stay joined along the load line.
                            P0 = P1
                            Q0 = Q1
                            tmpX += dx
                        Next
                    Else
                        ' In a vertical strip X is constant, so the step runs along Z. nPoints
                        ' stays 50 because the width refinement needs a non-zero DeltaX. A
                        ' negative DeltaZ gives a negative step that walks downward.
                        dx = DeltaZ / nPoints
                        P0.X = MyS.X(0)
                        P0.Y = MyS.Z(0, MyN)

                        Q0.X = MyS.qX(0, MyN)
                        Q0.Y = MyS.qZ(0, MyN)
                        ' These gradients are per unit Z, because the intensity varies along the
                        ' vertical line.
                        Try
                            qLAvg = (MyS.qX(1, MyN) - MyS.qX(0, MyN)) / DeltaZ
                        Catch ex As Exception
                            qLAvg = 0.0#
                        End Try
                        Try
                            qVerAvg = (MyS.qZ(1, MyN) - MyS.qZ(0, MyN)) / DeltaZ
                        Catch ex As Exception
                            qVerAvg = 0.0#
                        End Try
                        ' Hwall holds the Y_SurfaceGeneral elevation at the strip's X. Each call
                        ' passes Hwall - P1.Y, which is that elevation minus the segment end's
                        ' elevation.
                        If Not MyS.IsSurface Then Hwall = Y_SurfaceGeneral(MyN, P0.X, DS, P3)
                        For tmpZ = MyS.Z(0, MyN) + dx To MyS.Z(1, MyN) Step dx
                            P1.X = P0.X
                            P1.Y = tmpZ
                            ySUR = Y_Surface(MyN, P1.X, MyST, MyWinst, P3, False)
                            ' A segment whose end lies above the ground adds nothing. P0 still
                            ' advances, and Q1 keeps its last computed value.
                            If Not (ySUR < P1.Y) Then
                                Q1.X = MyS.qX(0, MyN) + qLAvg * (tmpZ - MyS.Z(0, MyN))
                                Q1.Y = MyS.qZ(0, MyN) + qVerAvg * (tmpZ - MyS.Z(0, MyN))
                                SH_StripLoad = SH_StripLoad + DH_StripLoad(Q0, Q1, P0, P1, P, v, IsSurface, Hwall - P1.Y, False, qsurX, 0, DS.ProjectInfo)
                            End If
                            P0 = P1
                            Q0 = Q1
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            SH_StripLoad = 0.0#
        End Try

    End Function

    ''' <summary>
    ''' Returns the horizontal stress at P from a surcharge laid flat at elevation ELsurface and
    ''' always treated as a surface load, whatever its own geometry or the ground profile. The
    ''' caller's Hwall goes straight into DH_StripLoad's Hwall slot, its ySUR slot gets zero, and
    ''' rigidity equations are never used.
    ''' </summary>
    Public Function SH_StripLoad_ForceTreatAsSurfaceLoad(ByVal MyS As MOD_StripSurcharges.Surcharge,
                             ByVal MyN As Integer,
                             ByVal P As Dpoint,
                             ByVal v As Double,
                             ByRef DS As DesignSection, ByRef Hwall As Double, ByRef ELsurface As Double) As Double

        Dim i As Integer
        Dim nPoints As Integer
        Dim dx As Double
        Dim ySUR As Double
        Dim tmpX As Double
        Dim DeltaX As Double
        Dim DeltaZ As Double
        Dim qLAvg As Double
        Dim P0 As Dpoint
        Dim P1 As Dpoint
        Dim Q0 As Dpoint
        Dim Q1 As Dpoint
        Dim qVerAvg As Double
        SH_StripLoad_ForceTreatAsSurfaceLoad = 0.0#

        nPoints = 50
        DeltaX = MyS.X(1) - MyS.X(0)
        DeltaZ = MyS.Z(1, MyN) - MyS.Z(0, MyN)

        ' Segments are sized the same way as in SH_StripLoad: at least 50, and no longer than m
        ' when the strip has width.
        If Math.Abs(DeltaX) > 0.0# Then
            Dim m As Double = 0.5
            If DS.ProjectInfo.UnitSystem > 1 Then m = 0.25 ' use higher resolution for the english unit system
            nPoints = CInt(Math.Max(CDbl(nPoints), Math.Abs(DeltaX) / m))
        End If

        Try

            dx = DeltaX / nPoints

            P0.X = MyS.X(0)
            P0.Y = MyS.Z(0, MyN)

            Q0.X = MyS.qX(0, MyN)
            Q0.Y = MyS.qZ(0, MyN)
            'note nothing is calculated If DeltaX = PX1-Px2 = 0 i.e, for line load
            If DeltaX = 0 Then
                SH_StripLoad_ForceTreatAsSurfaceLoad = 0.0#
                Exit Function
            End If
            Try
                qLAvg = (MyS.qX(1, MyN) - MyS.qX(0, MyN)) / DeltaX
            Catch ex As Exception
                qLAvg = 0.0#
            End Try
            Try
                qVerAvg = (MyS.qZ(1, MyN) - MyS.qZ(0, MyN)) / DeltaX
            Catch ex As Exception
                qVerAvg = 0.0#
            End Try
            ySUR = 0.0#
            tmpX = MyS.X(0) + dx
            ' Both ends of every segment sit at ELsurface, so each segment is horizontal and its
            ' length equals the absolute value of dx.
            For i = 1 To nPoints
                P0.X = tmpX - dx
                P0.Y = ELsurface
                P1.X = tmpX
                P1.Y = ELsurface
                Q1.X = MyS.qX(0, MyN) + qLAvg * (tmpX - MyS.X(0)) : Q1.Y = MyS.qZ(0, MyN) + qVerAvg * (tmpX - MyS.X(0))
                SH_StripLoad_ForceTreatAsSurfaceLoad = SH_StripLoad_ForceTreatAsSurfaceLoad + DH_StripLoad(Q0, Q1, P0, P1, P, v, True, ySUR, False, Hwall, 0, DS.ProjectInfo)
                Q0 = Q1
                tmpX += dx
            Next

        Catch ex As Exception
            SH_StripLoad_ForceTreatAsSurfaceLoad = 0.0#
        End Try

    End Function


    ''' <summary>
    ''' Reduces one segment with linearly varying loads to two resultants. A_trap comes from the qX
    ''' ends and H_trap from the qY ends; each is the mean intensity times the segment length.
    ''' SH_LineLoad is then evaluated at their centroid, and ySUR and Hwall are passed through
    ''' unchanged.
    ''' </summary>
    Public Function DH_StripLoad(ByVal q1 As Dpoint, ByVal q2 As Dpoint,
                             ByVal P1 As Dpoint, ByVal P2 As Dpoint,
                             ByVal P As Dpoint, ByVal v As Double,
                             ByVal IsSurface As Boolean, ByRef ySUR As Double, ByRef UseRigidityEquations As Boolean, ByRef Hwall As Double, ByRef OptEquationMethod As Integer, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

        Dim X_Cent As Double
        Dim Y_Cent As Double
        Dim DeltaL As Double
        Dim A_trap As Double
        Dim H_trap As Double
        Dim DeltaX As Double
        Dim DeltaY As Double
        Dim v1 As Double
        DH_StripLoad = 0.0#

        Try

            DeltaX = P2.X - P1.X
            DeltaY = P2.Y - P1.Y
            DeltaL = (DeltaX ^ 2 + DeltaY ^ 2) ^ 0.5
            A_trap = ((q1.X + q2.X) * DeltaL) / 2
            H_trap = ((q1.Y + q2.Y) * DeltaL) / 2

            ' This is the trapezoid centroid along the segment. The uniform part q1 acts at half
            ' the projected length and the triangular excess q2 - q1 at two thirds of it, each
            ' weighted by its share of the resultant. For example, with q1 = 0, q2 = 10 and a
            ' horizontal segment of length 2, A_trap is 10 and X_Cent is P1.X + 4/3.
            If A_trap = 0 Then
                X_Cent = (P1.X + P2.X) / 2  'average in cases of zero A_trap
            Else
                X_Cent = P1.X + q1.X * DeltaL / A_trap * DeltaX / 2 + (q2.X - q1.X) * DeltaL / A_trap * DeltaX / 3
            End If

            ' Y_Cent uses the vertical intensities the same way, projected on DeltaY. For a
            ' horizontal segment it equals P1.Y in both cases.
            If H_trap = 0 Then
                Y_Cent = (P1.Y + P2.Y) / 2 'average in cases of zero H_trap
            Else
                Y_Cent = P1.Y + q1.Y * DeltaL / H_trap * DeltaY / 2 + (q2.Y - q1.Y) * DeltaL / H_trap * DeltaY / 3
            End If

            ' SH_LineLoad receives only the unsigned vertical and horizontal distances from the
            ' centroid to P. The sign comes from v1: +1 when P is at or right of the centroid, -1
            ' when it is left. Loads on either side of P therefore contribute with opposite signs.
            Dim AbsHwall As Double = Math.Abs(Y_Cent - P.Y)
            Dim absDX As Double = Math.Abs(P.X - X_Cent)
            If P.X >= X_Cent Then
                v1 = 1
            Else
                v1 = -1
            End If
            DH_StripLoad = v1 * SH_LineLoad(A_trap, H_trap, v, AbsHwall, absDX, IsSurface, ySUR, Hwall, UseRigidityEquations, OptEquationMethod, MyI)
            Exit Function
        Catch ex As Exception
            DH_StripLoad = 0.0#
        End Try

    End Function

    ''' <summary>
    ''' Sums the horizontal stress at (x, z) from each active surcharge in stage MyN that is neither
    ''' on the wall nor a field surcharge. Each result is scaled by its load-case factor, and the y
    ''' argument is unused. An exception during the loop is swallowed and the sum built so far is
    ''' returned.
    ''' </summary>
    Public Function Calculate_SH_StripLoads_AtPoint(ByRef MyN As Integer, ByRef S As List(Of MOD_StripSurcharges.Surcharge), ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef ST As Stage, ByRef MyW As MOD_WallTemplate.WallInstance, ByRef DS As DesignSection, ByRef UseRigidityEquations As Boolean, ByRef SC As MOD_SoilCodes.SoilCodeCase, ByRef P3 As Project3D_Deep) As Double


        Dim i As Integer
        Dim CasefqLoadFactor As Double, CasefqRLoadFactor As Double
        Dim PointStrip As Double
        Dim IsSurface1 As Boolean
        ' An empty list returns the default zero before anything else runs.
        If S.Count = 0 Then Exit Function
        Calculate_SH_StripLoads_AtPoint = 0.0#
        Dim P As Dpoint
        Dim cutOffAboveLoad As Double
        Dim tmpd As Double
        P.X = x : P.Y = z

        Try

            For i = 0 To S.Count - 1
                ' Only the first factor, CasefqLoadFactor, is applied to the horizontal sum.
                MOD_SoilCodes.SetSoilCaseLoadFactors(S(i).Type, SC, CasefqLoadFactor, CasefqRLoadFactor)
                IsSurface1 = S(i).IsSurface

                If Not DS.UseRightWall Then
                    If S(i).IsActive(MyN) And Not S(i).IsOnWall Then
                        If S(i).IsFieldSurcharge Then Continue For

                        ' CutOffAboveElevation makes a Boolean-to-number round trip. CInt gives -1
                        ' for True and 0 for False, SH_StripLoad only reads the value, and CBool
                        ' writes back the same flag.
                        cutOffAboveLoad = CInt(S(i).CutOffAboveElevation)
                        PointStrip = SH_StripLoad(S(i), MyN, P, v, IsSurface1, ST, MyW, DS, UseRigidityEquations, cutOffAboveLoad, P3)
                        S(i).CutOffAboveElevation = CBool(cutOffAboveLoad)
                        Calculate_SH_StripLoads_AtPoint = Calculate_SH_StripLoads_AtPoint + PointStrip * CasefqLoadFactor

                    End If
                Else  'right wall is active

                    If S(i).IsActive(MyN) And Not S(i).IsOnWall Then
                        If S(i).IsFieldSurcharge Then Continue For

                        ' With a right wall in use, surcharges with WallIndex above zero are
                        ' evaluated against the stage and wall of DS.Staging(1). All others use
                        ' the ST and MyW passed in.
                        If S(i).WallIndex <= 0 Then
                            cutOffAboveLoad = CInt(S(i).CutOffAboveElevation)
                            tmpd = SH_StripLoad(S(i), MyN, P, v, IsSurface1, ST, MyW, DS, UseRigidityEquations, cutOffAboveLoad, P3)
                            S(i).CutOffAboveElevation = CBool(cutOffAboveLoad)
                            PointStrip = tmpd

                        Else
                            cutOffAboveLoad = CInt(S(i).CutOffAboveElevation)
                            PointStrip = SH_StripLoad(S(i), MyN, P, v, IsSurface1, DS.Staging(1).S(MyN), DS.Staging(1).MyWall, DS, UseRigidityEquations, cutOffAboveLoad, P3)
                            S(i).CutOffAboveElevation = CBool(cutOffAboveLoad)
                        End If
                        Calculate_SH_StripLoads_AtPoint = Calculate_SH_StripLoads_AtPoint + PointStrip * CasefqLoadFactor

                    End If
                End If
            Next i
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Sums the vertical stress at (x, z) from active surcharges in stage MyN that are not on the
    ''' wall, each scaled by its load-case factor. Field surcharges are included unless
    ''' IncludeFieldSurchargesB is False; even then, only those that are also surface loads are
    ''' skipped. Factored permanent contributions are added to qPermCalculated, which is never reset
    ''' here.
    ''' </summary>
    Public Function Calculate_SZ_StripLoads_AtPoint(ByRef MyN As Integer, ByRef S As List(Of MOD_StripSurcharges.Surcharge), ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef ST As Stage, ByRef MyW As MOD_WallTemplate.WallInstance, ByRef DS As DesignSection, ByRef qPermCalculated As Double, ByRef IncludeFieldSurchargesB As Boolean, ByRef sc As MOD_SoilCodes.SoilCodeCase, ByRef P3 As Project3D_Deep) As Double

        If S.Count = 0 Then Exit Function
        Dim PointStrip As Double
        Calculate_SZ_StripLoads_AtPoint = 0.0#
        Dim P As Dpoint
        Dim CasefqLoadFactor As Double, CasefqRLoadFactor As Double
        Dim i As Integer
        P.X = x : P.Y = z

        Try
            If S.Count - 1 >= 0 Then


                For i = 0 To S.Count - 1
                    MOD_SoilCodes.SetSoilCaseLoadFactors(S(i).Type, sc, CasefqLoadFactor, CasefqRLoadFactor)

                    If IncludeFieldSurchargesB = False Then
                        If S(i).IsSurface = True And S(i).IsFieldSurcharge = True Then GoTo NextS
                    End If
                    If Not DS.UseRightWall Then

                        If S(i).IsActive(MyN) And Not S(i).IsOnWall Then
                            PointStrip = SZ_StripLoad(S(i), MyN, P, v, S(i).IsSurface, ST, MyW, P3)
                            Calculate_SZ_StripLoads_AtPoint = Calculate_SZ_StripLoads_AtPoint + PointStrip * CasefqLoadFactor

                            If MOD_LoadTypes.LoadType.IsPermanent(S(i).Type) Then qPermCalculated += PointStrip * CasefqLoadFactor


                        End If
                    Else


                        If S(i).IsActive(MyN) And Not S(i).IsOnWall Then
                            ' A WallIndex above zero selects the stage of DS.Staging at that
                            ' index, but the MyW passed in is kept as the wall.
                            If S(i).WallIndex <= 0 Then
                                PointStrip = SZ_StripLoad(S(i), MyN, P, v, S(i).IsSurface, ST, MyW, P3)

                            Else
                                PointStrip = SZ_StripLoad(S(i), MyN, P, v, S(i).IsSurface, DS.Staging(S(i).WallIndex).S(MyN), MyW, P3)
                            End If
                            Calculate_SZ_StripLoads_AtPoint = Calculate_SZ_StripLoads_AtPoint + PointStrip * CasefqLoadFactor
                            If MOD_LoadTypes.LoadType.IsPermanent(S(i).Type) Then qPermCalculated += PointStrip * CasefqLoadFactor
                        End If
                    End If
' This label is the target of the GoTo that skips excluded field surcharges.
NextS:
                Next i

            End If
        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' This is the vertical counterpart of SH_StripLoad, covering the same three geometries and
    ''' summing DZ_StripLoad over the segments. It always uses 50 segments, takes no cutoff flag,
    ''' and returns zero on any exception.
    ''' </summary>
    Public Function SZ_StripLoad(ByRef MyS As MOD_StripSurcharges.Surcharge, ByVal MyN As Integer, ByVal P As Dpoint, ByVal v As Double, ByVal IsSurface As Boolean, ByRef MyST As Stage, ByRef MyW As MOD_WallTemplate.WallInstance, ByRef P3 As Project3D_Deep) As Double

        Dim nPoints As Integer
        Dim dx As Double
        Dim ySUR As Double
        Dim tmpX As Double
        Dim tmpZ As Double
        Dim DeltaX As Double
        Dim DeltaZ As Double
        Dim qLAvg As Double
        Dim P0 As Dpoint
        Dim P1 As Dpoint
        Dim Q0 As Dpoint
        Dim Q1 As Dpoint
        Dim qVerPolygon As Double
        Dim qVerAvg As Double
        SZ_StripLoad = 0.0#
        nPoints = 50
        DeltaX = MyS.X(1) - MyS.X(0)
        DeltaZ = MyS.Z(1, MyN) - MyS.Z(0, MyN)

        Try

            If Not MyS.IsOnWall Then
                If MyS.IsSurface Then

                    dx = DeltaX / nPoints
                    P0.X = MyS.X(0)
                    P0.Y = MyS.Z(0, MyN)
                    Q0.X = MyS.qX(0, MyN)
                    Q0.Y = MyS.qZ(0, MyN)

                    If DeltaX = 0 Then
                        SZ_StripLoad = 0.0#
                        Exit Function
                    End If
                    Try
                        qLAvg = (MyS.qX(1, MyN) - MyS.qX(0, MyN)) / DeltaX
                    Catch ex As Exception
                        qLAvg = 0.0#
                    End Try
                    Try
                        qVerAvg = (MyS.qZ(1, MyN) - MyS.qZ(0, MyN)) / DeltaX
                    Catch ex As Exception
                        qVerAvg = 0.0#
                    End Try
                    '1/Oct/2024 add this to verify the surcharge below the ground surface
                    If (P.Y = Y_Surface(MyN, P.X, MyST, MyW, P3, False)) And P.X >= P0.X And P.X <= MyS.X(1) Then
                        ' When P lies on the ground surface within the strip's X span, the result
                        ' is the applied vertical intensity interpolated at P.X rather than a
                        ' segment sum. For example, with qZ from 10 to 20 over X 0 to 10 and P.X =
                        ' 4, qVerAvg is 1 and the result is 14. The elevation match is an exact
                        ' comparison.
                        SZ_StripLoad = qVerAvg * (P.X - P0.X) + MyS.qZ(0, MyN)
                        Exit Function
                    End If
                    ' The Double loop's end bound is padded by half a step, so rounding in the
                    ' accumulated tmpX does not drop the last segment. P0 and Q0 are set as in
                    ' SH_StripLoad's surface branch.
                    For tmpX = MyS.X(0) + dx To MyS.X(1) + dx / 2 Step dx
                        P0.X = tmpX - dx
                        P0.Y = Y_Surface(MyN, tmpX - dx, MyST, MyW, P3, False)
                        P1.X = tmpX
                        P1.Y = Y_Surface(MyN, tmpX, MyST, MyW, P3, False)

                        Q1.X = MyS.qX(0, MyN) + qLAvg * (tmpX - MyS.X(0))
                        Q1.Y = MyS.qZ(0, MyN) + qVerAvg * (tmpX - MyS.X(0))
                        SZ_StripLoad = SZ_StripLoad + DZ_StripLoad(Q0, Q1, P0, P1, P, v, IsSurface)
                        Q0 = Q1
                    Next
                Else


                    'Vertical strip load used in inclined ground surface
                    If Not MyS.X(0) = MyS.X(1) Then

                        dx = DeltaX / nPoints
                        P0.X = MyS.X(0)
                        P0.Y = MyS.Z(0, MyN)

                        Q0.X = MyS.qX(0, MyN)
                        Q0.Y = MyS.qZ(0, MyN)
                        Try
                            qVerPolygon = (MyS.Z(1, MyN) - MyS.Z(0, MyN)) / DeltaX
                        Catch ex As Exception
                            qVerPolygon = 0.0#
                        End Try
                        Try
                            qLAvg = (MyS.qX(1, MyN) - MyS.qX(0, MyN)) / DeltaX
                        Catch ex As Exception
                            qLAvg = 0.0#
                        End Try
                        Try
                            qVerAvg = (MyS.qZ(1, MyN) - MyS.qZ(0, MyN)) / DeltaX
                        Catch ex As Exception
                            qVerAvg = 0.0#
                        End Try
                        '30 Sep inserted this check to verify the vertical load below the ground surface
                        If P.X >= P0.X And P.X <= MyS.X(1) Then
                            ' The same shortcut applies to the inclined load. P must lie exactly
                            ' on the straight line between the strip ends, and the result is the
                            ' vertical intensity interpolated at P.X.
                            If P.Y = P0.Y + DeltaZ * (P.X - P0.X) / DeltaX Then
                                SZ_StripLoad = qVerAvg * (P.X - P0.X) + MyS.qZ(0, MyN)
                                Exit Function
                            End If
                        End If

                        ' Segment ends follow the load line. The same above, on or below ground
                        ' test as in SH_StripLoad sets each end intensity and the surface flag.
                        For tmpX = MyS.X(0) + dx To MyS.X(1) Step dx

                            P1.X = tmpX
                            ySUR = Y_Surface(MyN, tmpX, MyST, MyW, P3, False)
                            P1.Y = MyS.Z(0, MyN) + qVerPolygon * (tmpX - MyS.X(0))

                            If P1.Y > ySUR Then
                                Q1.X = 0.0#
                                Q1.Y = 0.0#

                            ElseIf P1.Y = ySUR Then
                                Q1.X = MyS.qX(0, MyN) + qLAvg * (tmpX - MyS.X(0))
                                Q1.Y = MyS.qZ(0, MyN) + qVerAvg * (tmpX - MyS.X(0))
                                IsSurface = True
                            Else
                                Q1.X = MyS.qX(0, MyN) + qLAvg * (tmpX - MyS.X(0))
                                Q1.Y = MyS.qZ(0, MyN) + qVerAvg * (tmpX - MyS.X(0))
                                IsSurface = False

                            End If

                            SZ_StripLoad = SZ_StripLoad + DZ_StripLoad(Q0, Q1, P0, P1, P, v, IsSurface)
                            P0 = P1 : Q0 = Q1
                        Next

                    Else
                        dx = DeltaZ / nPoints
                        P0.X = MyS.X(0)
                        P0.Y = MyS.Z(0, MyN)

                        Q0.X = MyS.qX(0, MyN)
                        Q0.Y = MyS.qZ(0, MyN)
                        Try
                            qLAvg = (MyS.qX(1, MyN) - MyS.qX(0, MyN)) / DeltaZ
                        Catch ex As Exception
                            qLAvg = 0.0#
                        End Try
                        Try
                            qVerAvg = (MyS.qZ(1, MyN) - MyS.qZ(0, MyN)) / DeltaZ
                        Catch ex As Exception
                            qVerAvg = 0.0#
                        End Try

                        ' The vertical load line is stepped along Z. Only segments whose end is at
                        ' or below the ground add to the sum, while P0 and Q0 still move on.
                        For tmpZ = MyS.Z(0, MyN) + dx To MyS.Z(1, MyN) Step dx
                            P1.X = P0.X
                            P1.Y = tmpZ
                            ySUR = Y_Surface(MyN, P1.X, MyST, MyW, P3, False)
                            If Not (ySUR < P1.Y) Then
                                Q1.X = MyS.qX(0, MyN) + qLAvg * (tmpZ - MyS.Z(0, MyN))
                                Q1.Y = MyS.qZ(0, MyN) + qVerAvg * (tmpZ - MyS.Z(0, MyN))
                                SZ_StripLoad = SZ_StripLoad + DZ_StripLoad(Q0, Q1, P0, P1, P, v, IsSurface)
                            End If
                            P0 = P1 : Q0 = Q1
                        Next
                    End If
                End If
            End If
            ' The explicit exit keeps the accumulated sum; only the catch below replaces it with
            ' zero.
            Exit Function
        Catch ex As Exception
            SZ_StripLoad = 0.0#
        End Try
    End Function
End Module
