' Fills per-stage vertical results along the retained levels of an RT wall, where each level holds
' polygon points xp/yp and per-point arrays indexed by point and stage MyN. The results are pore
' pressure up, total and effective vertical stress svt, sve and sveb, the net stress sy,
' distributed surcharge qy, concentrated line loads QLy, and the wall's own weight and centroid.
' Order matters: Calc_SV_RT_Wal subtracts up, so Calc_RT_Wpres must run first for the stage, and
' Calc_RT_sy reads both svt and up. The load routines add into existing arrays and swallow
' exceptions, so a failure leaves values partly summed.
Imports VALRANO.MOD_FILE_NAMES
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_Commands

Partial Module MOD_RT_WALL

#Region "RT calculations"


    ''' <summary>
    ''' Sets sy to total stress minus pore pressure at each point, using svt and up already stored
    ''' for stage MyN by Calc_SV_RT_Wal and Calc_RT_Wpres.
    ''' </summary>
    Public Sub Calc_RT_sy(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef W As WallInstance, ByRef ST As Stage, ByRef MyB As Boring, ByRef GWT As GroundWaterStageData, ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

        Dim i, j As Integer
        Dim SV_temp As Double
        Dim u_temp As Double
        Dim N_RL As Integer
        Dim h_waterAtX As Double
        Dim ySurfaceAtX As Double

        'ini retained levels and their key levels matrices
        N_RL = R.RL.GetUpperBound(0) 'there are n retaining levels

        ' The outer bound is fixed when the loop starts, so reusing N_RL below for the point count
        ' does not change how many levels are visited.
        For i = 0 To N_RL
            If R.RL(i).xp Is Nothing Then Continue For
            If R.RL(i).IsAtBot Is Nothing Then Continue For

            R.RL(i).np = R.RL(i).xp.GetUpperBound(0) 'number of polygon lines in the retained Level (same as in Base)
            N_RL = R.RL(i).np

            For j = 0 To N_RL
                ' Only levels whose first point is at or below the wall top, and that reach below
                ' it at one end or the other, get a value; a level lying at or above the top gets
                ' zero.
                If R.RL(i).yp(0) <= W.Top And Math.Min(R.RL(i).yp(N_RL), R.RL(i).yp(0)) < W.Top Then
                    ' Points flagged as bottom keep whatever sy they already had.
                    If R.RL(i).IsAtBot(j) = False Then
                        ' Only points whose yDir is negative carry stress; other points are set to
                        ' zero below.
                        If R.RL(i).yDir(j) < 0 Then
                            h_waterAtX = MODwater.Water_EL(MyN, GWT, R.RL(i).xp(j), W.X)
                            u_temp = R.RL(i).up(j, MyN)
                            SV_temp = SVE(P3.Slabs, MyN, R.RL(i).xp(j), R.RL(i).yp(j), h_waterAtX, 0, ST, MyB, W, True, MyU, MySoils, DS, R, DS.UseCustomLineMode, SoilCodes(0), False, P3)

                            ' For example, svt 85 and up 25 give sy 60.
                            R.RL(i).sy(j, MyN) = R.RL(i).svt(j, MyN) - u_temp
                            ySurfaceAtX = Y_Surface(MyN, R.RL(i).xp(j), ST, W, R, P3)
                            ' A point at or above the ground surface at its X has no overburden,
                            ' so its sy is forced to zero.
                            If R.RL(i).yp(j) >= ySurfaceAtX Then R.RL(i).sy(j, MyN) = 0

                        Else
                            R.RL(i).sy(j, MyN) = 0
                        End If
                    End If
                Else
                    R.RL(i).sy(j, MyN) = 0
                End If

            Next j
        Next i


    End Sub

    ''' <summary>
    ''' Fills up for each retained-level point only when the groundwater mode is 1 or 2; for other
    ''' modes up keeps its previous contents.
    ''' </summary>
    Public Sub Calc_RT_Wpres(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef W As WallInstance, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef Wres As WallResults)

        Dim i, j, GroundLevels As Integer

        GroundLevels = R.RL.GetUpperBound(0)

        'Water Pressures
        Select Case GWT.Mode  '0=Values entered by user,1=Piezometric Levels,2=Hydrostatic,3=Constant Piezometric Line
            Case 1, 2
                '======================================
                ' Normal generation
                '======================================
                For i = 0 To GroundLevels
                    If R.RL(i).yp Is Nothing Then Continue For
                    Dim N_RL As Integer = R.RL(i).yp.GetUpperBound(0) 'number of polygon lines in the retained Level (same as the butt line)
                    For j = 0 To N_RL
                        ' A level lying flat exactly at the wall top gets no water pressure.
                        If R.RL(i).yp(0) = W.Top And R.RL(i).yp(N_RL) = R.RL(i).yp(0) Then
                            R.RL(i).up(j, MyN) = 0
                        Else
                            R.RL(i).up(j, MyN) = Water_UatXYZ(MyN, GWT, W, ST, ST, R.RL(i).xp(j), R.RL(i).yp(j), 0, MyU, MyI, DS, Wres, R)
                        End If

                    Next j
                Next i
            ' Mode 3 deliberately computes nothing here.
            Case 3
        End Select


        'Below Base hydrostatic
        If GWT.Mode = 1 Then
            ' With piezometric levels the pressures under the base are then replaced by a
            ' hydrostatic distribution.
            Calc_RT_wall_PlaceBasePressureHydrostatic(MyN, R, ST, DS)
        End If


    End Sub

    ''' <summary>
    ''' Computes svt, sve and sveb for each retained-level point, removing the wall's own weight
    ''' from svt, then clears effective stress above the block contact for segmental block walls.
    ''' </summary>
    Public Sub Calc_SV_RT_Wal(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef Xwall As Double, ByRef Ywall As Double, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring, ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        Dim SVT_temp As Double
        Dim SVE_temp As Double
        Dim SVE_tempBottom As Double
        Dim SV_SelfW As Double
        Dim i, j, N_points As Integer
        Dim WaterEL As Double
        Dim xLeft As Double
        Dim xRight As Double
        Dim h_Water As Double
        Dim X_toCalc As Double

        N_points = R.RL.GetUpperBound(0)
        For i = 0 To N_points
            If R.RL(i).xp Is Nothing Then Continue For
            Dim MaxJ As Integer = R.RL(i).xp.GetUpperBound(0)
            For j = 0 To MaxJ
                If R.RL(i).IsAtBot Is Nothing Then Exit For
                ' Stops at the first bottom point, so any later points of that level are not
                ' computed for this stage.
                If R.RL(i).IsAtBot(j) = True Then Exit For 'avoid calculating stresses at the bottom of Slurry and slab walls
                'avoid SVE at the end points of a retaining level as it crashes SVE -> Y_at_XYellipse
                If R.RL(i).xp(0) = Xwall And R.RL(i).xp(MaxJ) > Xwall And R.RL(i).yp(0) = Ywall Then
                    R.RL(i).svt(j, MyN) = 0
                    R.RL(i).sve(j, MyN) = 0
                End If
                If R.RL(i).IsAtBot(j) = False Then
                    ' Points at or left of the wall reference X use the retained water level Z,
                    ' points to the right the excavation level Zexc; a custom water surface
                    ' overrides both.
                    If R.RL(i).xp(j) <= Xwall Then WaterEL = GWT.Z Else WaterEL = GWT.Zexc
                    If GWT.UseCustomSurface = True Then WaterEL = GWT.CustomSurface.Y_Surface(R.RL(i).xp(j))
                    Find_RT_Xlimits_AtEL(R, R.RL(i).yp(j), xLeft, xRight)
                    X_toCalc = R.RL(i).xp(j)
                    ' The stress is sampled 0.01 off the boundary point: points on the left edge
                    ' of the wall at that elevation move left, all others move right. With xLeft
                    ' 5.000 and xp 5.0004 the rounded values match, so X becomes 4.9904.
                    If Math.Round(xLeft, 3) = Math.Round(X_toCalc, 3) Then
                        X_toCalc += -0.01
                    Else
                        X_toCalc += 0.01
                    End If
                    ' First call excludes field surcharges and gives svt; the second includes them
                    ' and gives the bottom value used for sveb. Neither call adds slabs.
                    SVT_temp = SVE_RT(MyN, X_toCalc, R.RL(i).yp(j), WaterEL, 0, ST, MyB, MyW, True, MyU, MySoils, DS, R, DS.UseCustomLineMode, SoilCodes(0), False, False, P3)
                    SVE_tempBottom = SVE_RT(MyN, X_toCalc, R.RL(i).yp(j), WaterEL, 0, ST, MyB, MyW, True, MyU, MySoils, DS, R, DS.UseCustomLineMode, SoilCodes(0), False, True, P3)

                    SV_SelfW = RT_WeightAtXY(X_toCalc, R.RL(i).yp(j), WaterEL, ST, R, MyW, MyN, MyB, MySoils, DS, P3.Concrete, P3)
                    ' Own weight only lowers svt and never pushes it below zero, e.g. 120 minus 30
                    ' gives 90, while 20 minus 30 gives 0.
                    If SV_SelfW > 0 Then
                        SVT_temp = Math.Max(SVT_temp - SV_SelfW, 0)
                    End If

                    If SVT_temp > 1.8 Then
                        SVT_temp = SVT_temp
                    End If
                    R.RL(i).svt(j, MyN) = SVT_temp
                    ' sveb is taken from the surcharge-inclusive value with no own-weight
                    ' deduction.
                    R.RL(i).sve(j, MyN) = R.RL(i).svt(j, MyN) - R.RL(i).up(j, MyN)
                    R.RL(i).sveb(j, MyN) = SVE_tempBottom - R.RL(i).up(j, MyN)
                End If
            Next j
        Next i

        'Nullify vertical stresses in slurry walls at the buttom interface with the wall below it    
        If R.Type = E_WallType.V1BLOCK2 Then
            ' The contact corner is the rightmost X of the lowest blocks together with the
            ' elevation of the first right-side surface point.
            Dim contactX As Double = R.Return_RightSideXminBlocks
            Dim contactY As Double = ST.SurfaceR(0).Y
            With R
                For i = 0 To N_points
                    If R.RL(i).xp Is Nothing Then Continue For
                    Dim MaxJ As Integer = R.RL(i).xp.GetUpperBound(0)
                    For j = 0 To MaxJ
                        If .RL(i).xp(j) >= contactX Then
                            If .RL(i).yp(j) >= contactY Then
                                ' At or above and right of the contact, total stress equals pore
                                ' pressure, so both effective values become zero.
                                .RL(i).svt(j, MyN) = .RL(i).up(j, MyN)
                                .RL(i).sve(j, MyN) = 0
                                .RL(i).sveb(j, MyN) = 0
                            End If
                        End If
                    Next
                Next

            End With
        End If

        j = j
    End Sub
    ''' <summary>
    ''' Returns the net section weight at (X, Y) when X lies within the wall polygon's horizontal
    ''' extent, and the default zero otherwise.
    ''' </summary>
    Public Function RT_WeightAtXY(ByRef X As Double, ByRef Y As Double, ByRef ELW As Double, ByRef MyST As VALRANO.Stage, ByRef R As VALRANO.RT_Wall, ByRef MyW As VALRANO.WallInstance,
                                  ByRef MyN As Integer, ByRef MyB As VALRANO.Boring, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef Concrete() As StructuralMaterial, ByRef P3 As Project3D_Deep)
        Dim MaxX As Double
        Dim MinX As Double
        Dim W As Double
        MaxX = Array_FindMax(R.x)
        MinX = Array_FindMin(R.x)
        If X >= MinX And X <= MaxX Then W = RT_Wall_SectionW_NET(R, Concrete(R.ConcMatIndex).g, X, True, MyN, Y, ELW, 0, MyST, MyB, MyW, True, DS.ProjectInfo.UnitSystem, MySoils, DS, P3)
        Return W
    End Function
    ''' <summary>
    ''' Adds strip surcharge contributions to qy at the end points of every segment of eligible
    ''' retained levels for each surcharge active in stage MyN.
    ''' </summary>
    Public Sub Calc_RT_Wall_Sur(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef Xwall As Double, ByRef Ywall As Double, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring,
                                    ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep)

        ' qy is only added to, never cleared here, so the caller must reset it before the stage is
        ' computed.
        If DS.Surcharges.Count = 0 Then Exit Sub
        Try
            Dim i, j, N_RL As Integer
            Dim Q1, Q2 As Double
            Dim qy As Double
            Dim QL As Double
            Dim y1, y2, X1, X2 As Double
            Dim Y_Surface1, Y_Surface2 As Double
            Dim N_points As Integer

            ' Only the first soil-code entry supplies the vertical live-load factor.
            Dim Gammaf_LV As Double = tempUserCode.S(0).F_LV

            For i = 0 To DS.Surcharges.Count - 1
                If DS.Surcharges(i).IsActive(MyN) Then
                    N_RL = R.RL.GetUpperBound(0)
                    Try
                        For j = 0 To N_RL
                            If R.RL(j).xp Is Nothing Then Continue For
                            If R.RL(j).IsAtBot Is Nothing Then Continue For
                            ' Levels whose first point is a bottom or key point are skipped
                            ' entirely.
                            If Not R.RL(j).IsAtBot(0) And Not R.RL(j).IsKey(0) Then
                                N_points = R.RL(j).xp.GetUpperBound(0)
                                ' A vertical level (same X at both ends) receives no strip
                                ' surcharge.
                                If R.RL(j).xp(0) = R.RL(j).xp(N_points) Then Continue For
                                For L As Integer = 0 To N_points - 1 'loop all lines of the wall
                                    Q1 = 0 : Q2 = 0
                                    X1 = R.RL(j).xp(L) : y1 = R.RL(j).yp(L) : X2 = R.RL(j).xp(L + 1) : y2 = R.RL(j).yp(L + 1)
                                    Y_Surface1 = Y_Surface(MyN, X1, ST, MyW, P3, False)
                                    Y_Surface2 = Y_Surface(MyN, X2, ST, MyW, P3, False)
                                    ' =================================
                                    qy = Qy_StripLoad(MyN, DS.Surcharges(i), X1, y1, X2, y2, Y_Surface1, Y_Surface2, ST, MyW, Q1, Q2, Gammaf_LV, P3)
                                    ' =================================
                                    Q1 = Math.Max(Q1, 0)
                                    Q2 = Math.Max(Q2, 0)
                                    ' Interior points receive from both neighbouring segments, and
                                    ' loads from several surcharges add together.
                                    R.RL(j).qy(L, MyN) += Q1
                                    R.RL(j).qy(L + 1, MyN) += Q2
                                Next L
                            End If
                        Next
                    Catch ex As Exception

                    End Try
                End If
            Next i
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Applies each line load active in stage MyN; each load has its own Try, so one failing load
    ''' does not stop the others.
    ''' </summary>
    Public Sub Calc_RT_Wall_QyLineLoads(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef L As List(Of LineLoad), ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep)

        If L.Count = 0 Then Exit Sub
        Try
            Dim i As Integer
            Dim Gammaf_LV As Double = tempUserCode.S(0).F_LV

            For i = 0 To L.Count - 1
                Try
                    If L(i).IsActive(MyN) = False Then Continue For
                    Calc_RT_Wall_QyLineLoad(MyN, R, ST, MyW, L(i), Gammaf_LV, P3)
                Catch ex As Exception

                End Try

            Next i
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Adds one line load's factored vertical force Pz times LF to QLy of the retained-level
    ''' segment it lands on, choosing the landing elevation by where the load sits relative to the
    ''' wall polygon.
    ''' </summary>
    Public Sub Calc_RT_Wall_QyLineLoad(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef L As LineLoad, ByRef LF As Double, ByRef P3 As Project3D_Deep)
        Try
            Dim y_poly() As Double

            Dim i, j, N_points As Integer
            Dim QL As Double
            Dim X, y, y_2Use As Double
            Dim L1 As Double
            Dim L2 As Double
            Dim y1 As Double
            Dim y2 As Double
            Dim MaxX As Double
            Dim MinX As Double
            Dim MaxY As Double
            Dim MinY As Double
            Dim Ysurf As Double

            L1 = R.x(0)
            L2 = R.x(0)
            y1 = R.y(0)
            y2 = R.y(1)
            If L.IsActive(MyN) = False Then Exit Sub
            If L.Pz(MyN) = 0 Then Exit Sub
            ' Builds the polygon bounding box: L1 and L2 are min and max X, y1 the lowest Y; only
            ' y1 is used to reject loads lying below the wall.
            For i = 0 To R.x.GetUpperBound(0)
                L1 = Math.Min(R.x(i), L1)
                L2 = Math.Max(R.x(i), L2)
                y1 = Math.Min(R.y(i), y1)
                y2 = Math.Max(R.y(i), y2)
            Next i
            If L.X < L1 Then Exit Sub
            If L.X > L2 Then Exit Sub
            If L.Z(MyN) < y1 Then Exit Sub
            Ysurf = Y_Surface(MyN, L.X, ST, MyW, R, P3)
            Select Case Detect_RT_Wall_POS(R, L.X, L.Z(MyN))
                ' Inside the wall, execution falls out of the Select and continues at
                ' IntersectlinePoints.
                Case 0 'inside
                Case Is > 0 'bottom
                    For j = 0 To R.RL.GetUpperBound(0)
                        If R.RL(j).xp Is Nothing Then Continue For
                        N_points = R.RL(j).xp.GetUpperBound(0)
                        If R.RL(j).xp(0) <> R.RL(j).xp(N_points) Then
                            L2 = Math.Max(R.RL(j).xp(0), R.RL(j).xp(N_points))
                            L1 = Math.Min(R.RL(j).xp(0), R.RL(j).xp(N_points))
                            If L.X >= L1 And L.X <= L2 Then
                                Dim m As Double
                                ' The level is treated as the straight chord between its end
                                ' points. For example, ends (0, 10) and (4, 6) with load X 1 give
                                ' slope -1 and y 9, so a load at Z 9.0004 matches after rounding
                                ' to 3 decimals.
                                m = (R.RL(j).yp(N_points) - R.RL(j).yp(0)) / (R.RL(j).xp(N_points) - R.RL(j).xp(0))
                                y_2Use = R.RL(j).yp(0) + (L.X - R.RL(j).xp(0)) * m
                                If Math.Round(y_2Use, 3) = Math.Round(L.Z(MyN), 3) Then
                                    For i = 0 To N_points - 1
                                        If R.RL(j).xp(i) <= L.X And R.RL(j).xp(i + 1) >= L.X Then
                                            ' This adds to the segment, so a later line load
                                            ' on the same segment is summed with this one.
                                            R.RL(j).QLy(i, MyN) += L.Pz(MyN) * LF
                                            GoTo Nextj2
                                        End If
                                    Next i
                                End If
                            End If
                        End If
                    Next j
Nextj2:
                    Exit Sub
                Case Is < 0 'top
                    ' A load above the ground surface at its X is ignored; otherwise it is
                    ' projected down onto the wall.
                    If L.Z(MyN) <= Ysurf Then
                        GoTo IntersectlinePoints
                    Else
                        Exit Sub
                    End If
            End Select

IntersectlinePoints:
            ' Takes the crossings of the vertical line at L.X with the wall polygon and uses the
            ' first one, in returned order, that is at or below the load; if none qualifies,
            ' R.y(0) is used.
            If Inter_ClosedPath_MultiYatX(R.x, R.y, y_poly, L.X, True) = True Then
                Dim yline As Double = R.y(0)
                For i = 0 To y_poly.GetUpperBound(0)
                    If y_poly(i) <= L.Z(MyN) Then
                        yline = y_poly(i)
                        Exit For
                    End If
                Next
                For j = 0 To R.RL.GetUpperBound(0)
                    If R.RL(j).xp Is Nothing Then Continue For
                    N_points = R.RL(j).xp.GetUpperBound(0)
                    If R.RL(j).xp(0) <> R.RL(j).xp(N_points) Then
                        L2 = Math.Max(R.RL(j).xp(0), R.RL(j).xp(N_points))
                        L1 = Math.Min(R.RL(j).xp(0), R.RL(j).xp(N_points))
                        If L.X >= L1 And L.X <= L2 Then
                            Dim m As Double
                            m = (R.RL(j).yp(N_points) - R.RL(j).yp(0)) / (R.RL(j).xp(N_points) - R.RL(j).xp(0))
                            y_2Use = R.RL(j).yp(0) + (L.X - R.RL(j).xp(0)) * m
                            ' Same chord test as the bottom case, but matched against the
                            ' projected crossing instead of the load elevation.
                            If Math.Round(y_2Use, 3) = Math.Round(yline, 3) Then
                                For i = 0 To N_points - 1
                                    If R.RL(j).xp(i) <= L.X And R.RL(j).xp(i + 1) >= L.X Then
                                        R.RL(j).QLy(i, MyN) += L.Pz(MyN) * LF
                                        GoTo Nextj1
                                    End If
                                Next i
                            End If
                        End If
                    End If
                Next j
Nextj1:
            End If
            Exit Sub
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the wall weight in W and its centroid in Xc and Yc; on an exception all three keep
    ''' their incoming values.
    ''' </summary>
    Public Sub Calc_RT_Wall_SelfW(ByRef R As RT_Wall, ByRef W As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef gWall As Double, ByRef MyI As ProjectInformation)
        Try
            If R.Type = E_WallType.V1BLOCK2 Then
                W = SegmentalBlock.WeightAndCentroid(R.Blocks, Xc, Yc, MyI)
            Else
                Dim A As Double
                A = Region_Area(R.x, R.y)
                Region_Area_Centroid(R.x, R.y, A, Xc, Yc)
                ' Absolute area makes the weight independent of the vertex winding direction.
                W = Math.Abs(A) * gWall
            End If
            ' Sheet arrays are scaled by width over spacing, e.g. width 0.6 and spacing 2.0 keep
            ' 0.3 of the full weight.
            If R.GeneralType = RT_GeneralTypes.SheetArray Then W = W * (R.WidthH / R.SpaceH)
        Catch ex As Exception

        End Try
    End Sub
    '''<summary>
    ''' Calculates the vertical effective stress at a point at a retained ground surface (does not account for Self-W).
    ''' </summary>
    ''' <param name="MyN">index of case/stage</param>
    ''' <param name="X">DOUBLE, Horizontal coordinate.</param>
    ''' <param name="Y">DOUBLE, Vertical coordinate.</param>
    ''' <param name="ELW">DOUBLE, Elevation of the Free water or piezometric surface measured positive upwards.</param>
    ''' <param name="u">DOUBLE, Hydrodynamic or other pressure at a stratum interface.</param>
    ''' <param name="MySoils">Collection of soils present in the project.</param>
    ''' <param name="MyU">INTEGER, Index of the column used as stratum interface.</param>
    ''' <param name="MyST">Collection of Stages.</param>
    ''' <param name="MyB">current collection of borehole data</param>
    ''' <param name="MyW">Data of the current wall.</param>
    ''' <param name="AddWaterAboveY">Logical variable to decide the application of water pressure above the free water elevation.</param>
    ''' <param name="DS">Current Section in DEEPEX</param>
    ''' <param name="UseCustomLines">Logical variable to decide the usage of custom horizontal strata lines (defined by user).</param>
    ''' <param name="tempUserCode">General soil code.</param>
    ''' <param name="IncludeFieldSurchargesB">Logical variable to include the effect of field surcharges.</param>
    Public Function SVE_RT(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double,
                        ByVal ELW As Double, ByVal u As Double,
                        ByRef MyST As VALRANO.Stage,
                        ByRef MyB As VALRANO.Boring, ByRef MyW As VALRANO.WallInstance, ByVal AddWaterAboveY As Boolean,
                        ByVal MyU As Integer, ByRef MySoils() As Soil,
                        ByRef DS As DesignSection, ByRef R As RT_Wall, ByRef UseCustomLines As Boolean,
                        ByRef tempUserCode As General_SoilCode, ByRef IncludeSlabsB As Boolean, ByRef IncludeFieldSurchargesB As Boolean, ByRef p3 As Project3D_Deep) As Double
        Dim SVE_temp As Double
        Dim SVE_Total As Double
        Dim SVE_Slabs As Double
        Dim TempBoring As Boring
        ' With custom strata lines an equivalent boring is built at X from the first layer line
        ' set and used instead of MyB.
        If UseCustomLines = True Then
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, TempBoring, MySoils, p3)
            SVE_Total = SVE_BASE(MyN, X, Y, ELW, u, MyST, TempBoring, MyW, AddWaterAboveY, MyU, MySoils, DS, R, p3)
        Else
            SVE_Total = SVE_BASE(MyN, X, Y, ELW, u, MyST, MyB, MyW, AddWaterAboveY, MyU, MySoils, DS, R, p3)
        End If
        ' Slab stress is added only when requested; Calc_SV_RT_Wal always passes False here.
        If IncludeSlabsB Then
            SVE_Slabs = Slab_VerticalStressAtXZ(MyN, X, Y, DS, tempUserCode, p3.Slabs)
            SVE_Total += SVE_Slabs
        End If
        If IncludeFieldSurchargesB Then
            ' Returning here gives the same value as skipping the field term, because there are no
            ' surcharges to add.
            If DS.Surcharges.Count = 0 Then Return SVE_Total
            Dim SV_Field As Double = QfieldSuchargesAtX(MyN, X, DS.Surcharges)
            SVE_Total += SV_Field
        End If
        Return SVE_Total


    End Function

#End Region


End Module
