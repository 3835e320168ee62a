' Draws point loads in section and plan views, finds the point load under the cursor, keeps the
' array of surcharge grids, computes the vertical stress each grid receives from every surcharge
' type at each stage, and shades the grids by stress level. Stress calculation runs in two passes.
' First every grid's results are reset. Then, for each active stage, a set of load factors is
' chosen from the design section's staging and passed to the per-stage routine, which sums uniform
' area, footing, building, point load and vehicle contributions into a scratch array and then adds
' it to qZ. Drawing the grids first fixes one set of contour intervals across all active grids,
' then shades each grid cell by cell with those intervals. Most routines swallow exceptions, so a
' failing item is skipped silently and the rest are still processed.
Imports VALRANO.MOD_WallTemplate
Partial Module MOD_Surcharges

    ' 3D Pointloads
    Public Sub PointLoad_Draw2D(ByRef g As Graphics, ByRef MyL As PointLoad, ByRef MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal SCLLOAD As Double, ByRef MyFont As Font, ByRef MyI As ProjectInformation)
        ' Draws one 3D point load in the section view as a vertical leader whose length is the
        ' load magnitude, rounded to three decimals, times SCLLOAD. The leader is labelled with
        ' the value, the force unit and "(3D)", and a mark is placed at the application point.
        Dim Xm As Integer, Ym As Integer
        Dim TitleDist As Integer = 8
        Dim TLength1 As Double = SCLLOAD
        Dim PenLine As Pen = New Pen(Color.DimGray)
        Dim BrushLine As New SolidBrush(Color.Red)
        Dim ScX As Double = MyG.ScaleX
        Dim ScY As Double
        Dim dirX As Integer, dirY As Integer, Xmin As Double, Ymin As Double
        Dim I As Integer
        I = 0
        ScY = MyG.ScaleY
        Dim TEXT1 As String
        Dim Lenght1 As Double, AngleRadT As Double
        ' The stage index is clamped to the last entry of IsActive, so a stage beyond the load's
        ' stored stages reuses its last stage data for both Z and Pz.
        Dim n1 As Integer = Math.Min(MyN, MyL.IsActive.GetUpperBound(0))

        ' Colocamos el punto inicial y la dirección X
        If Not MyG.ReverseX Then dirX = 1 Else dirX = -1
        ' When the axis is reversed, the origin moves to Xmax and distances run negative; e.g.
        ' Xmin 0, Xmax 10, X 3, ScX 20, Xo 50 gives 50 + (3 - 10) * -1 * 20 = 190 pixels.
        If MyG.ReverseX Then
            Xmin = MyG.Xmax
        Else
            Xmin = MyG.Xmin
        End If

        ' The vertical axis is handled the same way, with the load's stage elevation Z taking the
        ' place of X.
        If Not MyG.ReverseY Then dirY = 1 Else dirY = -1
        If MyG.ReverseY Then
            Ymin = MyG.Ymax
        Else
            Ymin = MyG.Ymin
        End If

        PenLine.Width = 1
        Xm = CInt(Xo + (MyL.X - Xmin) * dirX * ScX)
        Ym = CInt(Yo + (MyL.Z(n1) - Ymin) * dirY * ScY)

        PenLine.Color = Color.Red

        ' With a zero angle the leader is drawn at π/2, that is, vertically.
        AngleRadT = 0

        Dim MARK1 As New DataSeriesSettings
        MARK1.MarkSize = 3
        ' Active loads are drawn solid, two pixels wide, in the load's own colour with a filled
        ' mark; inactive ones are dashed, one pixel wide, grey, with an unfilled mark.
        If MyL.IsActive(n1) Then
            PenLine.Width = 2
            PenLine.Color = MyL.MyColor
            PenLine.DashStyle = Drawing2D.DashStyle.Solid
            MARK1.ForeColor = Color.Red
            MARK1.BackColor = Color.White
            MARK1.UseBackColor = True
            MARK1.MarkSize = 4
            MARK1.MarkStyle = SymbolStyle.DrawLine135

        Else
            PenLine.Width = 1
            PenLine.Color = Color.DimGray
            PenLine.DashStyle = Drawing2D.DashStyle.Dash
            MARK1.ForeColor = Color.DimGray
            MARK1.BackColor = Color.White
            MARK1.UseBackColor = False
            MARK1.MarkSize = 4
            MARK1.MarkStyle = SymbolStyle.DrawLine135

        End If
        Lenght1 = Math.Round(MyL.Pz(n1), 3)

        TEXT1 = CStr(Lenght1) & " " & MyI.UnitF & " (3D)"
        DrawLeader(g, Xm, Ym, Lenght1 * TLength1, Math.PI / 2 - AngleRadT, TitleDist, 0,
                   TEXT1, PenLine, MyFont)
        DrawMark(g, Xm, Ym, MARK1)
        PenLine.Dispose()
        BrushLine.Dispose()
    End Sub
    ''' <summary>
    ''' Draws every point load that falls in the current section view. Its Y must lie inside the
    ''' Ymin..Ymax band passed in, its X inside the graph's horizontal range, and its stage
    ''' elevation inside the graph's vertical range, which here holds elevations.
    ''' </summary>
    Public Sub Pointloads_Draw(ByRef g As Graphics, ByRef MyL() As PointLoad, ByRef MyN1 As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting,
                               ByRef MyI As ProjectInformation, ByVal SCLLOAD As Double, ByVal Ymin As Double, ByVal Ymax As Double, ByRef MyFont As Font)
        Dim I As Integer
        Dim nU As Integer
        Dim n1 As Integer

        Try
            nU = MyL.GetUpperBound(0)
            For I = 0 To nU
                ' Each load is drawn in its own Try, so a load with short arrays or bad data is
                ' skipped without stopping the rest.
                Try
                    n1 = Math.Min(MyN1, MyL(I).IsActive.GetUpperBound(0))

                    If MyL(I).Y < Ymin Or MyL(I).Y > Ymax Then Continue For
                    If MyL(I).X < MyG.Xmin Or MyL(I).X > MyG.Xmax Then Continue For
                    If MyL(I).Z(n1) > MyG.Ymax Or MyL(I).Z(n1) < MyG.Ymin Then Continue For
                    PointLoad_Draw2D(g, MyL(I), n1, Xo, Yo, MyG, SCLLOAD, MyFont, MyI)
                Catch ex As Exception

                End Try
            Next

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Plan-view counterpart: filters loads by X and Y against the graph bounds and lets each load
    ''' draw itself, passing the rotation centre Xc, Yc and the angle THETArad through unchanged.
    ''' </summary>
    Public Sub Pointloads_DrawPlan(ByRef MyN As Integer, ByRef P() As PointLoad, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double, ByRef MyI As ProjectInformation)
        Dim I As Integer
        Dim nU As Integer
        If P Is Nothing Then Exit Sub
        Try
            nU = P.GetUpperBound(0)
            For I = 0 To nU

                If P(I).X < MyG.Xmin Or P(I).X > MyG.Xmax Then Continue For
                If P(I).Y < MyG.Ymin Or P(I).Y > MyG.Ymax Then Continue For

                P(I).Draw_Plan(g, P(I), MyN, MyG, Xo, Yo, Xc, Yc, THETArad, MyI)
            Next
        Catch ex As Exception

        End Try
    End Sub
    ' Detect Point loads and CHeck if there is any point load there
    Public Function DetectPointLoads(ByRef MyN As Integer, ByRef P() As PointLoad, ByRef Xcur As Double, ByRef Ycur As Double, ByRef Zcur As Double, ByRef Ymin As Double, ByRef Ymax As Double, ByRef MyU As Integer) As Integer
        ' Returns the index of the first load whose Detect reports a hit at Xcur, Ycur, Zcur for
        ' stage MyN, or -1 when none matches. A Nothing array raises inside the Try and also
        ' yields -1. When loads overlap, the earlier entry wins.
        Dim b As Boolean
        Dim n As Integer, nu As Integer
        DetectPointLoads = -1
        Try
            nu = P.GetUpperBound(0)
            For n = 0 To nu
                b = P(n).Detect(P(n), MyN, Xcur, Ycur, Zcur, MyU, Ymin, Ymax)
                If b Then
                    DetectPointLoads = n
                    Exit Function
                End If
            Next
        Catch ex As Exception
        End Try


    End Function
    ' Surcharges GRID

    Public Sub SurchargeGrid_Add(ByRef U() As SurchargeGrid, ByRef MyN As Integer, ByRef nST As Integer, ByRef Z1 As Double, ByRef X1 As Double, ByRef Y1 As Double, ByRef DX As Double, ByRef DY As Double, ByRef nX As Double, ByRef nY As Double)
        ' Appends a grid to U, growing the array by one. When U is Nothing the bound lookup throws
        ' and lastIndex becomes -1, so the first grid lands at index 0.
        Dim I As Integer
        Dim lastIndex As Integer
        Try
            lastIndex = U.GetUpperBound(0)
        Catch ex As Exception
            lastIndex = -1
        End Try
        Try
            lastIndex += 1
            ReDim Preserve U(lastIndex)
            If lastIndex = 0 Then
                U(lastIndex) = New SurchargeGrid("Surcharge Grid " & CStr(lastIndex), MyN, nST, nX, nY, X1, Y1, Z1, DX, DY, 0, True)
            Else
                ' For later grids, CopyTo is called from the previous grid onto the new one, and
                ' only afterwards is the name set, so the index-based name stands; e.g. with grids
                ' 0 and 1 present, the new grid is index 2 and is named "Surcharge Grid 2".
                U(lastIndex) = New SurchargeGrid("Surcharge Grid " & CStr(lastIndex), MyN, nST, nX, nY, X1, Y1, Z1, DX, DY, 0, True)
                U(lastIndex - 1).CopyTo(U(lastIndex))
                U(lastIndex).Name = "Surcharge Grid " & CStr(lastIndex)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Removes the grid at index MyN. A single grid leaves U as Nothing, and removing the last
    ''' index just truncates. Otherwise each later grid is copied one slot down and the array is
    ''' shortened; e.g. with indices 0..3 and MyN 1, grid 2 goes to 1, grid 3 goes to 2, and the
    ''' array ends at 2.
    ''' </summary>
    Public Sub SurchargeGrid_Delete(ByRef U() As SurchargeGrid, ByRef MyN As Integer)
        Dim J As Integer, N1 As Integer

        Try
            N1 = U.GetUpperBound(0)
        Catch ex As Exception
            N1 = -1
        End Try
        Try
            If N1 = 0 Then
                U = Nothing
            ElseIf N1 > 0 Then
                If N1 = MyN Then
                    ReDim Preserve U(N1 - 1)
                Else
                    For J = MyN + 1 To N1
                        U(J).CopyTo(U(J - 1))
                    Next
                    ReDim Preserve U(N1 - 1)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ' Calculates Stresses of Surcharge Arrays
    Public Sub Calculate_SurchargeGridStresses(ByRef S() As SurchargeGrid, ByRef U() As UniformAreaSurcharge, ByRef FT As List(Of Footing), ByRef BLD As List(Of Building),
                                               ByRef P3D() As PointLoad, ByRef VEH() As Vehicle, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        ' Recomputes qZ for every grid and stage. CodT holds a one-element soil code that is
        ' reused for each stage and overwritten as each stage's code is chosen.
        Dim I As Integer, J As Integer, NSU As Integer
        Dim I1 As Integer, N1 As Integer
        Dim nST As Integer, Sti As Integer
        Dim SezCod1 As Integer = 4
        Dim CodT As General_SoilCode
        ReDim CodT.S(0)
        CodT.S(0) = UserSoilCodes(0).S(0)
        Try

            NSU = S.GetUpperBound(0)
            Try
                ' The first pass clears each grid's results so that the per-stage routine, which
                ' adds into qZ, starts from zero.
                For I = 0 To NSU
                    Try
                        nST = S(I).IsActive.GetUpperBound(0)

                        For J = 0 To nST
                            S(I).ResetResults(nST)
                        Next

                    Catch ex As Exception
                    End Try
                Next

            Catch ex As Exception
            End Try
            For I = 0 To NSU

                Try
                    nST = S(I).IsActive.GetUpperBound(0)
                    For J = 0 To nST
                        Try
                            ' Only stages where the grid is active are calculated; inactive stages
                            ' keep the values left by the reset.
                            If S(I).IsActive(J) Then
                                ' Soil code for load lines
                                CodT.S(0).F_ANCH_P = 1.0
                                ' All factors are set to 1 first, so a stage with no soil code and
                                ' no multiple-code option is calculated with unfactored loads.
                                CodT.S(0).F_ANCH_T = 1.0
                                CodT.S(0).F_C = 1.0
                                CodT.S(0).F_EQ = 1.0
                                CodT.S(0).F_Fr = 1.0
                                CodT.S(0).F_LP = 1.0
                                CodT.S(0).F_LV = 1.0
                                CodT.S(0).F_Su = 1.0
                                CodT.S(0).F_Wall = 1.0
                                ' The stage used to read the staging data is capped at the
                                ' section's number of stages.
                                Sti = Math.Min(DS.GetNumberOfStages, J)
                                ' A stage with its own soil code takes the factor set
                                ' SoilCodes(Sindex).S(SCase). Otherwise the first user code is
                                ' used, but only when stage 0 enables multiple codes.
                                If DS.Staging(0).S(Sti).SoilCode_Use Then
                                    Dim Sindex As Integer, SCase As Integer
                                    Sindex = DS.Staging(0).S(Sti).SoilCode_Index
                                    SCase = DS.Staging(0).S(Sti).SoilCode_Case
                                    CodT.S(0) = SoilCodes(Sindex).S(SCase)

                                Else
                                    If DS.Staging(0).S(0).UseMultipleCodes Then CodT.S(0) = UserSoilCodes(0).S(0)
                                End If
                                Calculate_SurchargeGridStressesStage(J, S(I), U, FT, BLD, P3D, VEH, DS, CodT, P3)
                            End If

                        Catch ex As Exception

                        End Try
                    Next

                Catch ex As Exception
                End Try
            Next

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Adds one stage's vertical stress from all surcharge types to grid S. Contributions are
    ''' summed node by node into SProf, which is sized like the grid's x array, and are added to
    ''' qZ(.,.,MyN) only at the end. Each surcharge family sits in its own Try, so an error in one
    ''' family drops only that family's share.
    ''' </summary>
    Public Sub Calculate_SurchargeGridStressesStage(ByRef MyN As Integer, ByRef S As SurchargeGrid, ByRef U() As UniformAreaSurcharge, ByRef FT As List(Of Footing),
                                                    ByRef BLD As List(Of Building), ByRef PT3() As PointLoad, ByRef VEH() As Vehicle, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep)
        ' Calculate Stresses due to Surcharges
        Dim I As Integer, N1 As Integer, J As Integer, nSt As Integer, nSti As Integer, K As Integer, N2 As Integer
        Dim Ymin As Double = 1 / 4
        Dim Z1 As Double
        Dim SezCod1 As Integer = 5
        Dim SProf(,) As Double
        Dim N11 As Integer, N12 As Integer

        Try
            N11 = S.x.GetUpperBound(0)
            N12 = S.x.GetUpperBound(1)

            ReDim SProf(N11, N12)
            For I = 0 To N11
                For J = 0 To N12
                    ' Every node's v is filled with 0.35 before any contribution is computed, and
                    ' each calculation routine below receives this array.
                    S.v(I, J) = 0.35
                Next
            Next

            N1 = U.GetUpperBound(0)

            For K = 0 To N1
                Try

                    ' The stage index is clamped to the surcharge's last stored stage, as
                    ' elsewhere.
                    nSt = Math.Min(MyN, U(K).IsActive.GetUpperBound(0))

                    If U(K).IsActive(nSt) Then
                        Z1 = 1
                        ' Uniform area surcharges take the permanent-load factor F_LP when IsPerm
                        ' is set, and the live-load factor F_LV otherwise. Ymin and SezCod1 are
                        ' passed unchanged to the area routine.
                        If U(K).IsPerm Then
                            Z1 = tempUserCode.S(0).F_LP
                        Else
                            Z1 = tempUserCode.S(0).F_LV

                        End If

                        Call CALC_UniformAreaSurchargeQzArray(MyN, SProf, S.x, S.y, S.z, S.v, U(K), Ymin, SezCod1, Z1)
                    End If

                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
        Try
            ' MODULE FOOTINGS

            N1 = FT.Count - 1

            For I = 0 To N1
                nSt = MyN
                ' Check if the FOOTING is active in this stage
                nSt = Math.Min(MyN, FT(I).IsActive.GetUpperBound(0))
                ' The staging entry is capped at the section's stage count, separately from the
                ' footing's own stage clamp.
                nSti = Math.Min(nSt, DS.GetNumberOfStages)
                If FT(I).IsActive(nSt) Then
                    ' ReDim Preserve with the same bounds keeps the values already summed from the
                    ' area surcharges.
                    ReDim Preserve SProf(N11, N12)
                    For J = 0 To N11
                        For K = 0 To N12

                            ' Control elevation of points
                            If S.z(J, K) > FT(I).z(nSt) Then Continue For
                            ' Nodes above the footing's stage elevation are skipped, so only
                            ' points at or below it receive footing stress. Footing_Sz returns the
                            ' stress through tempq.
                            Dim tempq As Double = 0
                            Call Footing_Sz(FT(I), nSt, DS.Staging(0).S(nSti), S.x(J, K), S.y(J, K), S.z(J, K), tempq, DS.Staging(0).MyWall, S.v(J, K), , P3)
                            SProf(J, K) += tempq
                        Next
                    Next
                End If
            Next
        Catch ex As Exception
        End Try
        ' MODULE BUILDINGS
        Try
            N1 = BLD.Count - 1
            nSti = MyN
            ' Buildings are handled through one call per node, which receives the whole BLD list
            ' and the soil code; no elevation filter is applied here.
            nSti = Math.Min(MyN, DS.GetNumberOfStages)
            For J = 0 To N11
                For K = 0 To N12
                    Dim tempq As Double = 0
                    tempq = Calculate_SZ_BuildingFootings_AtPoint(MyN, BLD, S.x(J, K), S.y(J, K), S.z(J, K), S.v(J, K), DS.Staging(0).S(nSti), DS.Staging(0).MyWall, DS,
                                                                  tempUserCode, P3)
                    SProf(J, K) += tempq
                Next
            Next

        Catch ex As Exception
        End Try


        '  POINT loads by typical sections
        Try
            ' Point loads and vehicles both use the live-load factor F_LV.
            Z1 = tempUserCode.S(0).F_LV
            N1 = PT3.GetUpperBound(0)
            For I = 0 To N1
                Try
                    Call CALC_PointLoadQzArray(MyN, SProf, S.x, S.y, S.z, S.v, PT3(I), Z1)
                Catch ex As Exception
                End Try

            Next
        Catch ex As Exception

        End Try
        Try
            Z1 = tempUserCode.S(0).F_LV  ' move to live load factor
            N1 = VEH.GetUpperBound(0)
            For I = 0 To N1
                Try

                    Call Vehicle_surchargeArrayQZ(MyN, SProf, S.x, S.y, S.z, S.v, VEH(I), Z1)

                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try

        Try
            For J = 0 To N11
                For K = 0 To N12
                    ' qZ is added to rather than assigned, which relies on the reset done by
                    ' Calculate_SurchargeGridStresses before the stages are calculated.
                    S.qZ(J, K, MyN) += SProf(J, K)
                Next
            Next


        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Shades a grid of values VAL at stage MyN in colour bands. With CheckIntervalsB set, it first
    ''' finds the band start, end and step itself and returns them through InMin, InMax and InStep;
    ''' otherwise it only counts the bands in the caller's range.
    ''' </summary>
    Public Sub Draw_Shades_Array(ByRef g As Graphics, ByRef X(,) As Double, ByRef Y(,) As Double, ByRef VAL(,,) As Double, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByVal Xo As Integer,
                                 ByVal Yo As Integer, ByVal MyN As Integer, ByVal MyU As Integer, ByRef CheckIntervalsB As Boolean, ByRef InMin As Double, ByRef InMax As Double, ByRef InStep As Double)
        Dim N As Integer, M As Integer, I As Integer, J As Integer, K As Integer, L As Integer
        Dim N1 As Integer = X.GetUpperBound(0)
        Dim M1 As Integer = X.GetUpperBound(1)
        Dim IMS As Double, IMMS As Double
        Dim MaxLevelCap As Double = 100000
        ' When the intervals are checked here, InStep starts from 1/4, or from 5 when MyU = 2;
        ' otherwise the caller's value is kept.
        If CheckIntervalsB Then InStep = 1 / 4
        ' IC1 is the colour step per band; NM and NMin are the lowest and highest accepted band
        ' counts.
        Dim IC1 As Double = 10
        Dim NMin As Integer = 20
        Dim NM As Integer = 4
        If MyU = 2 And CheckIntervalsB Then
            InStep = 5
        End If
        Dim XX(), YY(), VV() As Double
        Dim ALFA As Integer
        Dim barcolor As Color

        Dim greenLevel, Bl, blueLevel As Integer
        If CheckIntervalsB Then
            InMax = -10000000000.0
            InMin = 10000000000.0
1:
            ' InMin and InMax are not reset inside the loop, so each pass rescans starting from
            ' the previous pass's rounded bounds.
            Do
                For N = 0 To N1
                    For M = 0 To M1
                        If VAL(N, M, MyN) > InMax Then
                            InMax = VAL(N, M, MyN)
                        End If
                        If VAL(N, M, MyN) < InMin Then
                            InMin = VAL(N, M, MyN)
                        End If

                    Next
                Next
                ' Bounds are snapped to step multiples and widened by one step, and Int floors.
                ' With step 0.25, a min of -1.3 becomes -1.75 and a max of 3.1 becomes 3.25,
                ' giving 21 counted values. That is over 20, so the step doubles to 0.5, and the
                ' next pass gives -2.5..3.5 with 13 values and stops.
                If InMin <> 0 Then InMin = (Int(InMin / InStep) * InStep) - InStep
                InMax = (Int(InMax / InStep) * InStep) + InStep

                ' The top bound is capped at 100000 before the values are counted.
                InMax = Math.Min(InMax, MaxLevelCap)
                I = 0
                For IMS = InMin To InMax Step InStep
                    I += 1
                Next
                ' Too few bands (under 4, with a non-empty range) halve the step, too many (over
                ' 20) double it, and anything else ends the search.
                If I < NM And InMax > InMin Then
                    InStep = InStep * 0.5
                ElseIf I > NMin Then
                    InStep = InStep * 2
                Else
                    Exit Do
                End If
            Loop
        Else
            ' Check Number of intervals
            I = 0
            For IMS = InMin To InMax Step InStep
                I += 1

            Next

        End If
        ' The per-band colour step shrinks so the last band stays within 255; e.g. 30 bands give
        ' IC1 = 8.5, while 13 bands keep 10.
        If IC1 * I > 255 Then
            IC1 = 255 / I
        End If
        ReDim XX(3), YY(3), VV(3)
        ALFA = 3
2:
        ' Each grid cell is the quad of nodes (N,M), (N+1,M), (N+1,M+1), (N,M+1), taken in that
        ' order with their values, so the loops stop one short of each bound.
        For M = 0 To M1 - 1

            For N = 0 To N1 - 1
                XX(0) = X(N, M)
                XX(1) = X(N + 1, M)
                XX(2) = X(N + 1, M + 1)
                XX(3) = X(N, M + 1)

                YY(0) = Y(N, M)
                YY(1) = Y(N + 1, M)
                YY(2) = Y(N + 1, M + 1)
                YY(3) = Y(N, M + 1)
                VV(0) = VAL(N, M, MyN)
                VV(1) = VAL(N + 1, M, MyN)
                VV(2) = VAL(N + 1, M + 1, MyN)
                VV(3) = VAL(N, M + 1, MyN)

                ' Every band is drawn over every cell. Band L covers InMin + L*InStep up to one
                ' step higher and is coloured red at alpha 120, with green falling by IC1 and blue
                ' rising by IC1/2 per band, so higher bands show less green.
                For L = 0 To I
                    IMS = InMin + L * InStep
                    IMMS = IMS + InStep
                    greenLevel = 255 - L * IC1
                    blueLevel = IC1 * L / 2

                    barcolor = Color.FromArgb(120, 255, greenLevel, blueLevel)
                    Call Draw_GridShade(g, IMS, IMMS, XX, YY, VV, Xo, Yo, MyG, barcolor)
                Next

            Next
        Next
    End Sub

    ' Sets the stress intervals used to shade the surcharge grids
    Public Sub SurchargeGrid_ArrayVal_SetIntervals(ByRef U() As SurchargeGrid, ByRef Type As Integer, ByRef MyN1 As Integer, ByRef InMin As Double, ByRef InMax As Double, ByRef InStep As Double)
        ' Finds contour intervals shared by all grids active at stage MyN1, using qZ when Type is
        ' 0. Grids whose IsActive array is shorter than MyN1 are skipped rather than clamped.
        Dim I As Integer, J As Integer, KK As Integer, L As Integer, nKK As Integer, m2 As Integer, m3 As Integer
        Dim IMS As Double
        Dim NM As Integer = 4
        Dim NMM As Integer = 20
        Dim VID As Double = 100000
        Dim nU As Integer, nU1 As Integer, nU2 As Integer, n1 As Integer
        Try
            InMax = -10000000000.0
            InMin = 10000000000.0
            Do
                nU = U.GetUpperBound(0)
                For KK = 0 To nU
                    nU1 = U(KK).x.GetUpperBound(0)
                    nU2 = U(KK).x.GetUpperBound(1)
                    nKK = U(KK).IsActive.GetUpperBound(0)
                    If MyN1 > nKK Then Continue For
                    n1 = Math.Min(MyN1, nKK)
                    If Not U(KK).IsActive(n1) Then Continue For
                    For J = 0 To nU1
                        For L = 0 To nU2
                            Select Case Type
                                Case 0
                                    If U(KK).qZ(J, L, n1) > InMax Then InMax = U(KK).qZ(J, L, n1)
                                    If U(KK).qZ(J, L, n1) < InMin Then InMin = U(KK).qZ(J, L, n1)
                                Case 1
                                    ' Not used
                                Case 2
                                    ' Not used
                            End Select
                        Next
                    Next
                Next

                If InMin <> 0 Then InMin = (Int(InMin / InStep) * InStep) - InStep
                Select Case Type
                    Case 0
                        ' For Type 0 the lower bound is forced to 0, so the bands always start at
                        ' zero stress.
                        InMin = 0
                    Case 1
                        ' Not used
                    Case 2
                        ' Not used
                End Select
                ' Worked case: a highest qZ of 7.3 with step 0.25 gives a top of 7.5 and 31
                ' values, so the step becomes 0.5. The next pass gives a top of 8 and 17 values,
                ' which is accepted.
                InMax = (Int(InMax / InStep) * InStep) + InStep

                InMax = Math.Min(InMax, VID)
                I = 0
                For IMS = InMin To InMax Step InStep
                    I += 1
                Next
                If I < NM And InMax > InMin Then
                    InStep = InStep * 0.5
                ElseIf I > NMM Then
                    InStep = InStep * 2
                Else
                    Exit Do
                End If
            Loop
            I = 0
            For IMS = InMin To InMax Step InStep
                I += 1
            Next
 
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Draws the vertical stress of every surcharge grid active at stage MyN1 on one common colour
    ''' scale. Intervals are found once across all grids, starting from a step of 1/4, and each grid
    ''' is then shaded with CheckIntervalsB False so those intervals are kept. The project's unit
    ''' system is passed as MyU.
    ''' </summary>
    Public Sub Draw_SurchargeGrids(ByRef g As Graphics, ByRef Type As Integer, ByRef U() As SurchargeGrid, ByRef MyN1 As Integer, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef MyXo As Integer, ByRef MyYo As Integer)
        Dim I As Integer
        Try
            Dim nU2 As Integer
            Dim InMin As Double = 0
            Dim InMax As Double = 1000000
            Dim InStep As Double = 1 / 4
            Call SurchargeGrid_ArrayVal_SetIntervals(U, Type, MyN1, InMin, InMax, InStep)
            Dim NU1 As Integer = U.GetUpperBound(0)
            For I = 0 To NU1
                nU2 = U(I).IsActive.GetUpperBound(0)
                ' A stage beyond a grid's IsActive range means the grid is not drawn, matching the
                ' interval search.
                If MyN1 > nU2 Then Continue For
                If Not U(I).IsActive(MyN1) Then Continue For

                Try
                    Select Case Type
                        Case 0
                            Call Draw_Shades_Array(g, U(I).x, U(I).y, U(I).qZ, MyG, MyI, MyXo, MyYo, MyN1, MyI.UnitSystem, False, InMin, InMax, InStep)
                        Case 1
                            ' Stress Sz  NOT USED
                        Case 2
                            ' Stress EZ  NOT used
                        Case 3
                            '   Stress SYY  NOT USED
                    End Select
                Catch ex As Exception
                End Try
            Next

        Catch ex As Exception
        End Try


    End Sub

End Module
