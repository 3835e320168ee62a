' Sets up and maintains retaining-wall models of type RT_Wall. It fills in default dimensions,
' builds the closed outline of the wall section, sizes the per-stage result arrays and copies one
' wall into another member by member. Set_Default_RTwall fills the dimensions and a single
' reinforcement line, then calls Set_RT_WallPath. Set_RT_WallPath picks user points, the
' segmental-block path for Type 14, or the standard outline from Set_RT_WallPath_BASE. The BASE
' path writes vertices into R.x and R.y, optionally inserts a cap, rotates the vertices for an
' inclined wall, rebuilds the wall lines and lays reinforcement along the leading segments.
' Redim_RT_Wall_Param and Redim_RT_Line size every result array to the stage count n and discard
' any values already held.
Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Fills R with default dimensions, a #3 shrinkage bar at spacing 6 and one reinforcement line,
    ''' then builds the outline. With these defaults (H=75, B=75, Xs=35, Ts=5, Th=Tt=15) the base is
    ''' 75 wide and the stem top is 5 wide.
    ''' </summary>
    Public Sub Set_Default_RTwall( ByRef R As RT_Wall,ByRef W As WallInstance, ByRef MyI As ProjectInformation, ByRef p3 As Project3D_Deep)
        R.H = 75
        R.B = 75
        R.UseBackSlope = True
        R.UseFrontSlope = True

        R.Xs = 35
        R.Ys = 15
        R.Ts = 5

        R.UseKey = True
        R.Xk = 19
        R.Yk = 9
        R.Tk = 9

        R.Xh = 15
        R.Th = 15

        R.Tt = 15
        R.Xt = 5
        R.REB_Shrink = RebarFrom(Rebars, "#3")
        R.REB_ShrinkS = 6
        R.REB_ShrinkAS = 0
        ' One reinforcement line, as a file with no saved bars gets from the wall section's diaphragm;
        ' Set_RT_Wall_Lines repeats it along each line of the outline.
        Dim D As ConcreteSection = p3.WallSections(0).Diaphragm(0)
        R.REB = {D.RSbot(0).R} : R.REB_C = {D.RSbot(0).C} : R.REB_N = {1} : R.REB_Use = {True} : R.REB_Ast = {D.RSbot(0).R.Ast}
        ' Spacing is the diaphragm width Bf divided by the bar count, rounded to two decimals; for
        ' example Bf=12 with N=4 gives 3. With no bars the spacing falls back to 12, which also
        ' keeps the division from running with zero.
        R.REB_S = {If(D.RSbot(0).N >= 1, Math.Round(D.Bf / D.RSbot(0).N, 2), 12)}

        ' The outline is built before GeneralType is set to NoFooting below, so the pile check
        ' inside Set_RT_WallPath sees whatever GeneralType R already held.
        Set_RT_WallPath(R, W, MyI, p3)
        R.GeneralType = enumGeneralRtPileType.NoFooting
        R.WidthH = 1
        R.SpaceH = 1
        R.Sact = 1
        R.Spass = 1

    End Sub
    ''' <summary>
    ''' Resizes every per-stage result array of R to upper bound n, so each holds n+1 stages indexed
    ''' 0 to n. ReDim without Preserve discards old values, so all results start again from default
    ''' values. When OptionResetRLlines is set, each line in R.RL is also resized through
    ''' Redim_RT_Line; otherwise the line arrays keep their current size.
    ''' </summary>
    Public Sub Redim_RT_Wall_Param(ByRef R As RT_Wall, ByRef n As Integer, ByVal OptionResetRLlines As Boolean)
        Dim i As Integer
        Dim d As Integer
        Dim N1 As Integer
        If OptionResetRLlines Then
            N1 = R.RL.GetUpperBound(0)
            For i = 0 To N1
                Redim_RT_Line(R.RL(i), n)
            Next
        End If

        ReDim R.Vheel(n)
        ReDim R.Vtoe(n)
        ReDim R.Mheel(n)
        ReDim R.Mtoe(n)

        ReDim R.FXdr(n)
        ReDim R.FXres(n)
        ReDim R.FXres_SUP(n)
        ReDim R.FXres_Key(n)
        ReDim R.FXres_Piles(n)

        ReDim R.Mdr(n)
        ReDim R.Mres(n)

        ReDim R.Nres(n)
        ReDim R.tBase(n)
        ReDim R.BaseShear(n)
        ReDim R.McapHeel(n)
        ReDim R.MCapToe(n)
        ReDim R.VcapHeel(n)
        ReDim R.VcapToe(n)


        ReDim R.Qmax(n)


        ReDim R.Nc(n)
        ReDim R.Nq(n)
        ReDim R.Ng(n)

        ReDim R.Fcs(n)
        ReDim R.Fqs(n)
        ReDim R.Fgs(n)

        ReDim R.Fcd(n)
        ReDim R.Fqd(n)
        ReDim R.Fgd(n)

        ReDim R.Fci(n)
        ReDim R.Fqi(n)
        ReDim R.Fgi(n)

        ReDim R.Qmax_FU(n)
        ReDim R.Mres_FU(n)

        ReDim R.Nrbase(n)
        ReDim R.Nrbase_FU(n)

        ReDim R.QbaseMax(n)
        ReDim R.QbaseMin(n)
        ReDim R.Wsoil(n)


        ReDim R.MyResults.Wwall(n)

        ReDim R.MyResults.Nres_Soil(n)
        ReDim R.MyResults.Nres_SUP(n)
        ReDim R.MyResults.Nres_water(n)
        ReDim R.MyResults.Fuplift_water(n)
        ReDim R.MyResults.Nres_Loads(n)
        ReDim R.MyResults.Ndr_Loads(n)

        ReDim R.MyResults.FZdown_LL(n)
        ReDim R.MyResults.FZup_LL(n)
        ReDim R.MyResults.FZdown_LP(n)
        ReDim R.MyResults.FZup_LP(n)
        ReDim R.MyResults.FY_EQwall(n)
        ReDim R.MyResults.FY_EQsoil(n)
        ReDim R.MyResults.FZdown_FL(n)
        ReDim R.MyResults.FZup_FL(n)
        ReDim R.MyResults.FY_SoilXY(n)
        ReDim R.MyResults.FZdfr_Edge(n)
        ReDim R.MyResults.Nbase(n)

        ReDim R.MyResults.FZdown_LL_U(n)
        ReDim R.MyResults.FZup_LL_U(n)
        ReDim R.MyResults.FZdown_LP_U(n)
        ReDim R.MyResults.FZup_LP_U(n)
        ReDim R.MyResults.FZdown_FL_U(n)
        ReDim R.MyResults.FZup_FL_U(n)

        ReDim R.MyResults.FXres_SoilX(n)
        ReDim R.MyResults.FXres_Sup(n)
        ReDim R.MyResults.FXres_LP(n)
        ReDim R.MyResults.FXres_LL(n)
        ReDim R.MyResults.FXres_LP_U(n)
        ReDim R.MyResults.FXres_LL_U(n)
        ReDim R.MyResults.FXresKey(n)
        ReDim R.MyResults.FXres(n)

        ReDim R.MyResults.FXdr_SoilX(n)
        ReDim R.MyResults.FDR_Edge(n)
        ReDim R.MyResults.FXdr_Water(n)
        ReDim R.MyResults.FXres_Water(n)
        ReDim R.MyResults.FXdr_EQwall(n)
        ReDim R.MyResults.FXdr_EQbackface(n)
        ReDim R.MyResults.FxDR_FL(n)
        ReDim R.MyResults.FxDR_LP(n)
        ReDim R.MyResults.FxDR_LL(n)
        ReDim R.MyResults.FxDR_FL_U(n)
        ReDim R.MyResults.FxDR_LP_U(n)
        ReDim R.MyResults.FxDR_LL_U(n)
        ReDim R.MyResults.FXdr_SUP(n)
        ReDim R.MyResults.FxDR(n)

        ReDim R.MyResults.MresW(n)
        ReDim R.MyResults.Mres_SoilY(n)
        ReDim R.MyResults.Mres_SoilXY(n)
        ReDim R.MyResults.Mres_LoadsX(n)
        ReDim R.MyResults.Mres_LoadsY(n)
        ReDim R.MyResults.Mres_FL(n)
        ReDim R.MyResults.Mres_LL(n)
        ReDim R.MyResults.Mres_LP(n)
        ReDim R.MyResults.Mres_FL_U(n)
        ReDim R.MyResults.Mres_LL_U(n)
        ReDim R.MyResults.Mres_LP_U(n)
        ReDim R.MyResults.MRes_Zfriction(n)
        ReDim R.MyResults.MresTotal(n)

        ReDim R.MyResults.Mdr_SoilX(n)
        ReDim R.MyResults.Mdrive_WaterX(n)
        ReDim R.MyResults.Mdrive_WaterY(n)
        ReDim R.MyResults.Mres_WaterX(n)
        ReDim R.MyResults.Mres_WaterY(n)
        ReDim R.MyResults.M_EQsoil(n)
        ReDim R.MyResults.M_EQwall(n)
        ReDim R.MyResults.M_EQbackface(n)
        ReDim R.MyResults.Mdr_FL(n)
        ReDim R.MyResults.Mdr_LL(n)
        ReDim R.MyResults.Mdr_LP(n)
        ReDim R.MyResults.Mdr_FL_U(n)
        ReDim R.MyResults.Mdr_LL_U(n)
        ReDim R.MyResults.Mdr_LP_U(n)
        ReDim R.MyResults.Mdrive_LoadsX(n)
        ReDim R.MyResults.Mdrive_LoadsY(n)
        ReDim R.MyResults.MDR_Edge(n)
        ReDim R.MyResults.Mdr(n)
        ReDim R.MyResults.Mnet(n)
        ReDim R.MyResults.qMax(n)
        ReDim R.MyResults.qMin(n)

        ReDim R.MyResults.FSrot(n)
        ReDim R.MyResults.FSpas(n)

        ReDim R.MyResults.Nbase_BC(n)
        ReDim R.MyResults.MresTotal_BC(n)
        ReDim R.MyResults.Mdr_BC(n)
        ' New Double(n) {} gives the same n+1 zeroed slots as the ReDim calls around it.
        R.MyResults.B_BC = New Double(n) {}
        R.MyResults.eXX_BC = New Double(n) {}
        R.MyResults.qMax_BC = New Double(n) {}
        R.MyResults.Qu_BC = New Double(n) {}
        R.MyResults.FSbear_BC = New Double(n) {}

        ReDim R.MyResults.Qu(n)

        ReDim R.MyResults.FSbear(n)

        ReDim R.MyResults.BackRT(n)


        ' Block results are dropped for every wall, and only a segmental wall (Type 14) gets them
        ' back, one group per block, each sized to the same n stages. With no blocks d is -1, so
        ' the array stays Nothing and the loop does not run.
        R.MyBlockResults = Nothing
        If R.Type = 14 Then
            d = R.Blocks.Count - 1
            If d >= 0 Then ReDim R.MyBlockResults(d)
            For i = 0 To d
                R.MyBlockResults(i) = New MOD_SegmentalBlock.BlockStageGroupResults
                R.MyBlockResults(i).Resize(n)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Allocates the per-point, per-stage arrays of one line as (np, n), giving np+1 points by n+1
    ''' stages. The per-point arrays get np+1 entries. Earlier values are discarded.
    ''' </summary>
    Public Sub Redim_RT_Line(ByRef R As RT_Line, ByRef n As Integer)
        Dim k As Integer
        Dim N1 As Integer
        N1 = R.np

        ReDim R.sy(N1, n)
        ReDim R.sxi(N1, n), R.sxj(N1, n)
        ReDim R.sve(N1, n)
        ReDim R.sveb(N1, n)
        ReDim R.svt(N1, n)
        ReDim R.st(N1, n)
        ReDim R.up(N1, n)
        ReDim R.uWave(N1, n)

        ReDim R.EQx(N1, n)
        ReDim R.EQy(N1, n)
        ReDim R.QLx(N1, n)
        ReDim R.QLy(N1, n)
        ReDim R.qx(N1, n)
        ReDim R.qy(N1, n)

        ReDim R.cj(N1)
        ReDim R.ci(N1)
        ReDim R.fri(N1)
        ReDim R.frj(N1)

        ReDim R.EurI(N1)
        ReDim R.EurJ(N1)

    End Sub
    ''' <summary>
    ''' Copies wall RT1 into RT2, creating RT2 when it is Nothing. Coordinate and reinforcement
    ''' arrays are rebuilt element by element, so RT2 gets arrays of its own. Piles, infill zones
    ''' and blocks are filled through each item's Copy or Clone.
    ''' </summary>
    Public Sub Copy_RT_Wall(ByRef RT1 As RT_Wall, ByRef RT2 As RT_Wall)
        If RT2 Is Nothing Then RT2 = New RT_Wall
        RT2.Type = RT1.Type
        RT2.B = RT1.B
        RT2.H = RT1.H
        RT2.IboTR = RT1.IboTR
        RT2.iKey1 = RT1.iKey1
        RT2.iKey2 = RT1.iKey2
        RT2.iTopL = RT1.iTopL
        RT2.iTopR = RT1.iTopR
        RT2.Th = RT1.Th
        RT2.Tk = RT1.Tk
        RT2.Ts = RT1.Ts
        RT2.Tt = RT1.Tt
        RT2.UseBackSlope = RT1.UseBackSlope
        RT2.UseFrontSlope = RT1.UseFrontSlope
        RT2.UseKey = RT1.UseKey
        RT2.Xh = RT1.Xh
        RT2.Xk = RT1.Xk
        RT2.Xs = RT1.Xs
        RT2.Xt = RT1.Xt
        RT2.Yk = RT1.Yk
        RT2.Ys = RT1.Ys
        RT2.REB_Shrink = RT1.REB_Shrink
        RT2.REB_ShrinkS = RT1.REB_ShrinkS
        RT2.REB_ShrinkAS = RT1.REB_ShrinkAS
        RT2.GeneralType = RT1.GeneralType
        RT2.Sact = RT1.Sact
        RT2.SpaceH = RT1.SpaceH
        RT2.Spass = RT1.Spass
        RT2.WidthH = RT1.WidthH

        RT2.AbutmentWidth = RT1.AbutmentWidth

        RT2.UseCap = RT1.UseCap
        RT2.h1_cap = RT1.h1_cap
        RT2.h2_cap = RT1.h2_cap
        RT2.L1_cap = RT1.L1_cap
        RT2.L2_cap = RT1.L2_cap
        RT2.CopeTop = RT1.CopeTop
        RT2.Hcope = RT1.Hcope
        RT2.AngleCope = RT1.AngleCope

        Dim i As Integer, N As Integer
        ' If RT1.x is Nothing, GetUpperBound throws and the Catch leaves RT2.x and RT2.y as they
        ' were, so copying goes on with the remaining members.
        Try
            N = RT1.x.GetUpperBound(0)
            ReDim RT2.x(N)
            ReDim RT2.y(N)
            For i = 0 To N
                RT2.x(i) = RT1.x(i)
                RT2.y(i) = RT1.y(i)
            Next
        Catch ex As Exception
        End Try
        ' All six reinforcement arrays are sized from REB alone, so they rely on sharing its
        ' length. A shorter source array ends the loop through the Catch, and the remaining
        ' entries keep their defaults.
        Try
            N = RT1.REB.GetUpperBound(0)
            ReDim RT2.REB(N)
            ReDim RT2.REB_C(N)
            ReDim RT2.REB_N(N)
            ReDim RT2.REB_S(N)
            ReDim RT2.REB_Use(N)
            ReDim RT2.REB_Ast(N)
            For i = 0 To N
                RT2.REB(i) = RT1.REB(i)

                RT2.REB_C(i) = RT1.REB_C(i)
                RT2.REB_N(i) = RT1.REB_N(i)
                RT2.REB_S(i) = RT1.REB_S(i)
                RT2.REB_Use(i) = RT1.REB_Use(i)
                RT2.REB_Ast(i) = RT1.REB_Ast(i)
            Next
        Catch ex As Exception
        End Try
        RT2.UseStem = RT1.UseStem
        RT2.UseToe = RT1.UseToe
        RT2.DrainBackFace = RT1.DrainBackFace
        RT2.UseHeel = RT1.UseHeel
        RT2.UseDriveAtBackEdge = RT1.UseDriveAtBackEdge
        RT2.ConcSteelIndex = RT1.ConcSteelIndex
        RT2.ConcMatIndex = RT1.ConcMatIndex


        RT2.useUserPTS = RT1.useUserPTS

        '----------v2017

        RT2.UserPT.Clear()

        ' RT2's existing user points were cleared just above, so RT2 ends with exactly RT1's count
        ' of points.
        N = RT1.UserPT.Count
        If N > 0 Then
            Dim pt As New Dpoint
            For i = 0 To N - 1

                pt.X = RT1.UserPT(i).X
                pt.Y = RT1.UserPT(i).Y
                RT2.UserPT.Add(pt)

            Next i
        End If

        ' Each pile is written into a new FootingPile through RT1's Copy, so RT2's list holds new
        ' objects.
        RT2.Piles.Clear()
        RT2.GeneralType = RT1.GeneralType
        RT2.PilesAreFixed = RT1.PilesAreFixed
        For i = 0 To RT1.Piles.Count - 1
            Dim newP As New FootingPile
            RT1.Piles(i).Copy(newP)
            RT2.Piles.Add(newP)
        Next
        RT2.Quay_Nx = RT1.Quay_Nx
        RT2.Quay_Ny = RT1.Quay_Ny
        RT2.Quay_TwallExternal = RT1.Quay_TwallExternal
        RT2.Quay_TwallInternal = RT1.Quay_TwallInternal
        RT2.Quay_Tceiling = RT1.Quay_Tceiling
        RT2.Quay_Tfloor = RT1.Quay_Tfloor

        RT2.InfillZones.Clear()
        For Each el In RT1.InfillZones
            RT2.InfillZones.Add(el.Clone)
        Next
        RT2.Blocks.Clear()
        For Each b In RT1.Blocks
            RT2.Blocks.Add(b.Clone)
        Next

    End Sub
    ''' <summary>
    ''' Chooses how the outline is built. User points take precedence. Type 14 uses the
    ''' segmental-block path followed by Set_RT_Wall_Lines, and every other type uses
    ''' Set_RT_WallPath_BASE, which rebuilds the lines itself.
    ''' </summary>
    Public Sub Set_RT_WallPath(ByRef R As RT_Wall, ByRef W As WallInstance, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
        If R.useUserPTS Then
            Set_RT_WallPath_USER(R, W, MyI)
        Else
            If R.Type = 14 Then
                Set_RT_WallPath_Blocks(R, W, MyI)
                Set_RT_Wall_Lines(R, W)
            Else
                Set_RT_WallPath_BASE(R, W, MyI)
            End If
        End If
        ' For piles set from the footing upward, pile positions are reset at the wall location
        ' with elevation W.Top - R.H, the base level of the outline; with the defaults that is 75
        ' below the top.
        If R.GeneralType = MOD_RT_WALL.enumGeneralRtPileType.DeepFoundationUpward Then
            R.ResetPileXYZ(W.X, W.Y, W.Top - R.H, P3, 0)
        End If
    End Sub
    ''' <summary>
    ''' Builds the closed outline of the wall section as vertices in R.x and R.y. It starts at the
    ''' bottom back corner, goes up the back and across the stem top, down the front and toe, back
    ''' along the base and around an optional key, and ends on the starting point. The base count
    ''' n=8 gives nine vertices, plus one for a back slope with a stem, one for a front slope and
    ''' four for the key.
    ''' </summary>
    Public Sub Set_RT_WallPath_BASE(ByRef R As RT_Wall, ByRef W As WallInstance, ByRef MyI As ProjectInformation)

        Dim i As Integer
        Dim [iS] As Integer
        Dim unit As Integer
        Dim N1 As Integer
        Dim n As Integer
        n = 8
        If R.UseBackSlope And R.UseStem Then
            n = n + 1
        End If

        If R.UseFrontSlope Then
            n = n + 1
        End If


        If R.UseKey Then
            n = n + 4
        End If

        ' With every option on and the defaults, n=14; taking x0=W.X-35 and y0=W.Top-75, the
        ' vertices are (x0,y0), (x0,y0+15), (x0+15,y0+15), (x0+35,W.Top-15), (x0+35,W.Top),
        ' (x0+40,W.Top), (x0+40,W.Top-15), (x0+70,y0+15), (x0+75,y0+15), (x0+75,y0), (x0+28,y0),
        ' (x0+28,y0-9), (x0+19,y0-9), (x0+19,y0) and back to (x0,y0).
        ReDim R.x(n)
        ReDim R.y(n)
        i = 0
        R.x(i) = W.X - R.Xs
        R.y(i) = W.Top - R.H

        i = 1
        R.x(i) = R.x(i - 1)
        R.y(i) = R.y(i - 1) + R.Th
        i = i + 1

        ' Without a back slope the heel top runs straight across by Xs to the stem's back face.
        If Not R.UseBackSlope Then
            R.x(i) = R.x(i - 1) + R.Xs
            R.y(i) = R.y(i - 1)
            i = i + 1
        Else
            If R.UseStem Then


                If R.UseHeel Then
                    R.x(i) = R.x(i - 1) + R.Xh
                    R.y(i) = R.y(i - 1)
                    i = i + 1

                Else
                    ' With a stem but no heel the heel vertex is skipped, so the arrays lose one
                    ' slot to keep the closing vertex on the last index.
                    n = R.x.GetUpperBound(0)
                    ReDim Preserve R.x(n - 1)
                    ReDim Preserve R.y(n - 1)

                End If

                R.x(i) = R.x(0) + R.Xs
                R.y(i) = W.Top - R.Ys
                i = i + 1

            Else
                ' Without a stem the back-slope vertex was not counted in n, so a heel vertex
                ' grows the arrays by one.
                If R.UseHeel Then
                    R.x(i) = R.x(i - 1) + R.Xh
                    R.y(i) = R.y(i - 1)
                    i = i + 1

                    n = n + 1
                    ReDim Preserve R.x(n)
                    ReDim Preserve R.y(n)
                End If
            End If
        End If

        ' Without a stem the back face rises to W.Top at x0+Xs and the arrays are trimmed by one.
        ' Otherwise the stem's back face goes straight up to W.Top.
        If R.UseStem = False And R.UseBackSlope Then
            If Not R.UseHeel Then
                R.x(i) = R.x(i - 1) + R.Xs
                R.y(i) = W.Top
                i = i + 1
                ReDim Preserve R.x(n - 1)
                ReDim Preserve R.y(n - 1)
            Else
                R.x(i) = R.x(0) + R.Xs
                R.y(i) = W.Top
                i = i + 1
                ReDim Preserve R.x(n - 1)
                ReDim Preserve R.y(n - 1)
            End If
        Else
            R.x(i) = R.x(i - 1)
            R.y(i) = W.Top
            i = i + 1
        End If

        ' The stem top is Ts wide; with the defaults it spans 5 at W.Top.
        R.x(i) = R.x(i - 1) + R.Ts
        R.y(i) = W.Top
        i = i + 1

        ' Without a front slope the front face drops straight to the toe top at W.Top - H + Tt.
        If R.UseFrontSlope = False Then
            R.x(i) = R.x(i - 1)
            R.y(i) = W.Top - R.H + R.Tt
            i = i + 1
        Else
            If R.UseStem Then
                R.x(i) = R.x(i - 1)
                R.y(i) = W.Top - R.Ys
                i = i + 1
                ' The toe vertex lies Xt in from the front end of the base at height Tt above it;
                ' with the defaults that is x0+70 at W.Top-60. Without a toe the arrays are
                ' trimmed by one.
                If R.UseToe Then
                    R.x(i) = R.x(0) + R.B - R.Xt
                    R.y(i) = W.Top - R.H + R.Tt
                    i = i + 1
                Else
                    n = R.x.GetUpperBound(0)
                    ReDim Preserve R.x(n - 1)
                    ReDim Preserve R.y(n - 1)
                End If
            Else
                If R.UseToe Then
                    R.x(i) = R.x(0) + R.B - R.Xt
                    R.y(i) = W.Top - R.H + R.Tt
                    i = i + 1

                Else
                    n = R.x.GetUpperBound(0)
                    ReDim Preserve R.x(n - 1)
                    ReDim Preserve R.y(n - 1)
                End If
                ' Without a stem no vertex was placed at W.Top - Ys, so one more slot is trimmed
                ' after the toe case.
                n = R.x.GetUpperBound(0)
                ReDim Preserve R.x(n - 1)
                ReDim Preserve R.y(n - 1)
            End If
        End If

        ' At the front end of the base the outline goes up by Tt at x0+B, then down to the base
        ' level.
        R.x(i) = R.x(0) + R.B
        R.y(i) = R.y(0) + R.Tt
        i = i + 1

        R.x(i) = R.x(i - 1)
        R.y(i) = R.y(0)
        i = i + 1
        ' The key hangs Yk below the base between x0+Xk and x0+Xk+Tk and is traced from its front
        ' edge back toward x0; the defaults give a key 9 deep from x0+19 to x0+28.
        If R.UseKey Then


            R.x(i) = R.x(0) + R.Xk + R.Tk
            R.y(i) = R.y(0)
            i = i + 1


            R.x(i) = R.x(i - 1)
            R.y(i) = R.y(0) - R.Yk
            i = i + 1


            R.x(i) = R.x(0) + R.Xk
            R.y(i) = R.y(0) - R.Yk
            i = i + 1

            R.x(i) = R.x(i - 1)
            R.y(i) = R.y(0)
            i = i + 1
        End If

        ' The closing vertex repeats vertex 0, so each segment i runs from vertex i to vertex i+1
        ' around the full outline.
        R.x(i) = R.x(0)
        R.y(i) = R.y(0)

        If R.UseCap Then
            InsertCapToPath(R)
        End If

        ' Rotation about (W.X, W.Top) comes after the cap is inserted, so every vertex, cap
        ' included, turns by BetaWall together.
        If W.WallIsInclined Then
            Rotate_CoordinatesMult(R.x, R.y, W.X, W.Top, RAD(W.BetaWall))
        End If

        ' The wall lines are rebuilt from the final, rotated vertices.
        Set_RT_Wall_Lines(R, W)


        unit = MyI.UnitSystem

        ' Reinforcement line iS lies along outline segment iS, from vertex iS to vertex iS+1, at
        ' cover REB_C(iS). With the single default line that is segment 0, the back edge from
        ' (x0,y0) to (x0,y0+Th) before rotation. REB_ShrX is resized with Preserve to one entry
        ' per line, and any exception is caught and ends the loop.
        Try
            If R.REB Is Nothing Then Exit Sub
            ReDim Preserve R.REB_ShrX(R.REB.GetUpperBound(0))

            N1 = R.REB_ShrX.GetUpperBound(0)

            For [iS] = 0 To N1
                n = [iS] + 1
                SetNormalLine_Reinforcement(R.REB([iS]), R.REB_Shrink, R.REB_ShrinkS, R.REB_ShrX([iS]).X, R.REB_ShrX([iS]).Y, R.x([iS]), R.x(n), R.y([iS]), R.y(n), R.REB_C([iS]), -R.REB_C([iS]), -R.REB_C([iS]), unit, MyI)


            Next
        Catch ex As Exception

        End Try


    End Sub
End Module
