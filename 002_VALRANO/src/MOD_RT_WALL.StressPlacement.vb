' Adjusts and fills the calculation lines (RL) of a retaining wall. It snaps line nodes to boring
' layer elevations, gives each node the soil strength found at it, and places the stage ground
' surfaces against the wall outline. Calculate_RT_WallStress runs the per-stage chain in a fixed
' order: water and vertical stress first, then horizontal stress taken from the wall results, then
' surcharges, factors, blocks and heel/toe/cap design. Calc_RT_sx_FromWall reads horizontal
' pressures through Set_RT_pressX_FromWall and relies on the IsAtBot flags that
' Set_RT_WallBaseUserLines sets. Bar rows for the reinforcement drawing come from
' SetNormalLine_Reinforcement, and the rebar arrays are kept the same length by RT_Wall_RedimREB.
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MOD_Concrete
Imports VALRANO.MOD_LineClass
Imports Elegant.Ui
Imports System
Imports System.Security.Cryptography
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Reflection
Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Moves one node of a line segment onto a layer elevation when that elevation falls inside the
    ''' segment, so that a node lies on each layer change it meets.
    ''' </summary>
    Public Sub Refine_RT_Wall_EL(ByRef R As RT_Wall, ByRef MyB As Boring)
        ' k is set once for the whole sub and is never reset between lines. Layers are used up in
        ' order across all lines, so a layer matched on one line is not tested again on the next.
        Dim m, i, k As Integer
        Dim n As Integer = R.RL.GetUpperBound(0)
        Dim np As Integer
        Dim d1, d2 As Double
        For i = 0 To n
            np = R.RL(i).sxi.GetUpperBound(0)
            For m = 0 To np - 1
                If MyB.Nlayers > 1 Then
                    ' The test m + 1 < np leaves out the last segment (np-1, np) of each line.
                    ' Nothing is done while k points at the last layer.
                    If k < MyB.Nlayers And m + 1 < np Then
                        If R.RL(i).yp(m) > R.RL(i).yp(m + 1) Then
                            ' For a descending segment the layer elevation must lie in (yp(m+1),
                            ' yp(m)]. Example: yp(m)=10, yp(m+1)=8 and EL=9.5 give d1=0.5 and
                            ' d2=1.5, so yp(m) becomes 9.5.
                            If MyB.MyLayers(k + 1).EL <= R.RL(i).yp(m) And MyB.MyLayers(k + 1).EL > R.RL(i).yp(m + 1) Then
                                d1 = Math.Abs(R.RL(i).yp(m) - MyB.MyLayers(k + 1).EL)
                                d2 = Math.Abs(MyB.MyLayers(k + 1).EL - R.RL(i).yp(m + 1))
                                ' The closer endpoint moves. On a tie (d1 = d2) the first node of
                                ' the segment is chosen.
                                If d1 <= d2 Then
                                    R.RL(i).yp(m) = MyB.MyLayers(k + 1).EL
                                End If
                                If d1 > d2 Then
                                    R.RL(i).yp(m + 1) = MyB.MyLayers(k + 1).EL
                                End If
                                ' Moves on to the next layer only after a match. The clamp keeps k
                                ' no greater than Nlayers.
                                k = k + 1
                                If k > MyB.Nlayers Then k = MyB.Nlayers
                            End If
                        ElseIf R.RL(i).yp(m) < R.RL(i).yp(m + 1) Then
                            ' This is the mirror of the descending case for a rising segment: the
                            ' layer must lie in [yp(m), yp(m+1)), and d1 is now measured from the
                            ' upper node m+1.
                            If MyB.MyLayers(k + 1).EL >= R.RL(i).yp(m) And MyB.MyLayers(k + 1).EL < R.RL(i).yp(m + 1) Then
                                d1 = Math.Abs(R.RL(i).yp(m + 1) - MyB.MyLayers(k + 1).EL)
                                d2 = Math.Abs(MyB.MyLayers(k + 1).EL - R.RL(i).yp(m))
                                If d1 <= d2 Then
                                    R.RL(i).yp(m + 1) = MyB.MyLayers(k + 1).EL
                                End If
                                If d1 > d2 Then
                                    R.RL(i).yp(m) = MyB.MyLayers(k + 1).EL
                                End If
                                k = k + 1
                                If k > MyB.Nlayers Then k = MyB.Nlayers
                            End If
                        End If
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Resizes the six parallel rebar arrays to upper bound n. Any new slots copy the entry at the
    ''' old last index. Example: old bound 2 and n=4 means slots 3 and 4 take the values of slot 2.
    ''' A smaller n drops the tail.
    ''' </summary>
    Public Sub RT_Wall_RedimREB(ByRef R As RT_Wall, ByRef n As Integer)
        Try
            Dim i, k As Integer
            ' If REB has not been allocated, this throws. The empty Catch then returns with every
            ' array left unchanged.
            k = R.REB.GetUpperBound(0)
            ReDim Preserve R.REB(n)
            ReDim Preserve R.REB_C(n)
            ReDim Preserve R.REB_S(n)
            ReDim Preserve R.REB_Use(n)
            ReDim Preserve R.REB_N(n)
            ReDim Preserve R.REB_Ast(n)
            ' New slots are filled only when the arrays grew. ReDim Preserve alone would leave
            ' them at their default values.
            If k < n Then
                For i = k + 1 To n
                    R.REB(i) = R.REB(k)
                    R.REB_C(i) = R.REB_C(k)
                    R.REB_S(i) = R.REB_S(k)
                    R.REB_Use(i) = R.REB_Use(k)
                    R.REB_N(i) = R.REB_N(k)
                    R.REB_Ast(i) = R.REB_Ast(k)
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a row of bar positions along the segment (X1,Y1)-(X2,Y2), offset by cover and bar
    ''' diameters. The points go into XP/YP, which are resized to n+1 entries.
    ''' </summary>
    Public Sub SetNormalLine_Reinforcement(ByRef RB As Rebar, ByRef RBN As Rebar, ByRef SRBN As Double,
                                           ByRef XP() As Double, ByRef YP() As Double, ByRef X1 As Double,
                                           ByRef X2 As Double, ByRef Y1 As Double, ByRef Y2 As Double,
                                           ByVal Coff As Double, ByVal Ext1 As Double, ByVal Ext2 As Double, ByRef MyU As Integer, ByRef MyI As ProjectInformation)
        Dim MyP As Pen = New Pen(Color.Black)
        Dim i, d1, ua, ub, uc, ud, ue, uf, ug As Integer
        Dim toIN As Double
        ' The divisor converts cover, extensions and diameters into the units of the coordinates:
        ' 12 for unit mode 1 and ConvLD for modes 2 and up.
        If MyU = 1 Then toIN = 12.0#
        If MyU >= 2 Then toIN = MyI.ConvLD
        Coff = Coff * (1.0# / toIN)
        Ext1 = Ext1 * (1.0# / toIN)
        Ext2 = Ext2 * (1.0# / toIN)
        d1 = CInt(RB.D)
        Dim L As Double = Math.Sqrt((Y2 - Y1) ^ 2 + (X2 - X1) ^ 2)
        Dim xpFI(1), yPFI(1), AngFI As Double
        Dim nst As Double
        Dim n As Integer
        ' The row runs from the extension before X1 to the extension past the segment length,
        ' pulled in by one RBN diameter at each end. It is laid out flat first and rotated
        ' afterwards.
        xpFI(0) = X1 - Ext1 + RBN.D / toIN
        ' The row sits below Y1 by the cover plus half of each bar diameter, so the centres of the
        ' two bar sizes clear each other.
        yPFI(0) = Y1 - Coff - RB.D / (2 * toIN) - RBN.D / (2.0# * toIN) 'Reinforcement Diameter
        xpFI(1) = X1 + L + Ext2 - RBN.D / toIN
        yPFI(1) = Y1 - Coff - RB.D / (2 * toIN) - RBN.D / (2.0# * toIN) 'Reinforcement Diameter
        AngFI = FindAnglefromX(X2, Y2, X1, Y1)

        ' Bar count is span / spacing, with the span converted back by toIN. Math.Round with no
        ' digits rounds a midpoint to the even number.
        nst = Math.Abs(xpFI(1) - xpFI(0)) * toIN / SRBN
        ' A zero spacing gives count 0, which the next lines raise to 1. The spacing check then
        ' adds a second bar whenever the span is positive.
        If SRBN = 0 Then nst = 0
        nst = Math.Round(nst, 0)
        n = CInt(nst)
        If n < 1 Then n = 1
        Dim NewST As Double = Math.Abs(xpFI(1) - xpFI(0)) / n
        ' If rounding down left the gaps wider than SRBN, one more bar is added. Example: span
        ' 10.3, toIN 12, SRBN 12 gives n=10 and gap 1.03 > 1, so n becomes 11 with gap of about
        ' 0.936. A span of 10 keeps n=10, since a gap of 1 is not greater than 1.
        If NewST > SRBN / toIN Then
            n = n + 1
            NewST = Math.Abs(xpFI(1) - xpFI(0)) / n
        End If
        ' Preserve keeps old entries past n+1 from being kept. The array always ends with exactly
        ' n+1 points.
        ReDim Preserve XP(n)
        ReDim Preserve YP(n)
        For i = 0 To n
            XP(i) = xpFI(0) + NewST * i
            YP(i) = yPFI(0)

        Next
        ' The flat row is turned about (X1,Y1) by the segment angle so that it lies parallel to
        ' the segment.
        If AngFI <> 0 Then Rotate_CoordinatesMult(XP, YP, X1, Y1, AngFI)
        MyP.Dispose()
    End Sub

    ''' <summary>
    ''' Flags every node of a line as IsAtBot when its outline segment faces downward.
    ''' Calc_RT_sx_FromWall gives no horizontal pressure to flagged nodes.
    ''' </summary>
    Public Sub Set_RT_WallBaseUserLines(ByRef R As RT_Wall)
        Dim i1, i2, i As Integer
        Dim a1, c1 As Double
        Dim k1 As Integer = R.RL.GetUpperBound(0)
        For i = 0 To k1
            i1 = i
            i2 = i + 1
            ' Line i uses outline points i and i+1, so R.x and R.y need at least one more point
            ' than RL has lines.
            a1 = FindAnglefromX(R.x(i2), R.y(i2), R.x(i1), R.y(i1))
            a1 += Math.PI / 2
            c1 = Math.Sin(a1)
            ' After the quarter-turn, a sine of -0.8 or less keeps only directions within about 37
            ' degrees of straight down.
            If c1 <= -0.8 Then
                Dim k1B As Integer = R.RL(i).xp.GetUpperBound(0)
                For i2 = 0 To k1B
                    R.RL(i).IsAtBot(i2) = True
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Dpoint is passed ByRef so that the caller's point is the one changed.
    ''' </summary>
    Public Sub Set_RT_UserPTX(ByRef PT As Dpoint, ByRef x As Double)
        PT.X = x
    End Sub

    Public Sub Set_RT_UserPTY(ByRef PT As Dpoint, ByRef y As Double)
        PT.Y = y
    End Sub

    ''' <summary>
    ''' Moves the wall-side end points of every stage's left and right ground surfaces onto the wall
    ''' outline at their own elevation. It then removes surface points that would fall past those
    ''' ends.
    ''' </summary>
    Public Sub Recheck_StagePoints_RT_Wall(ByRef MyST As List(Of Stage), ByRef R As RT_Wall, ByRef MyW As WallInstance)
        Dim h As Double
        Dim h1 As Double
        Dim xLeftAtEL As Double
        Dim xRightAtEL As Double
        Dim ns1 = MyST.Count - 1
        ' Bounding box of the outline. Points above the top or below the bottom skip the outline
        ' search.
        Dim xWallMax As Double = R.x(0)
        Dim xWallMin As Double = R.x(0)
        Dim yWallMax As Double = R.y(0)
        Dim yWallMin As Double = R.y(0)
        For i = 0 To R.x.GetUpperBound(0)
            xWallMax = Math.Max(xWallMax, R.x(i))
            xWallMin = Math.Min(xWallMin, R.x(i))
            yWallMax = Math.Max(yWallMax, R.y(i))
            yWallMin = Math.Min(yWallMin, R.y(i))
        Next
        Dim XWallLeft As Double = MyW.X
        ' With a cap, a left surface at or above the top stops at xWallMin + L1_cap instead of
        ' MyW.X.
        If R.UseCap Then
            XWallLeft = xWallMin + R.L1_cap
        End If
        For i = 0 To ns1
            Dim n11 As Integer = MyST(i).SurfaceL.GetUpperBound(0)
            For j = 0 To ns1
                h = MyST(i).SurfaceL(n11).Y
                ' Only the last left-surface point, the one nearest the wall, is moved. At exactly
                ' yWallMax it counts as above the top.
                If h >= yWallMax Then
                    MyST(i).SurfaceL(n11).X = XWallLeft
                ElseIf h < yWallMin Then
                    MyST(i).SurfaceL(n11).X = MyW.X
                Else
                    ' Within the wall height the left outline limit at h is used. If no limit is
                    ' found, the point falls back to MyW.X.
                    If Find_RT_Xlimits_AtEL(R, h, xLeftAtEL, xRightAtEL) Then
                        MyST(i).SurfaceL(n11).X = xLeftAtEL
                    Else
                        MyST(i).SurfaceL(n11).X = MyW.X
                    End If
                End If
            Next
        Next
        For i = 0 To ns1
            Dim n12 As Integer = 0
            For j = 0 To ns1
                Dim n13 As Integer = MyST(i).SurfaceL.GetUpperBound(0)

                h = MyST(i).SurfaceR(n12).Y
                ' Unlike the left side, the test here is strict, so a right point exactly at
                ' yWallMax goes through the outline search.
                If h > yWallMax Then
                    ' Above the wall the right start is placed just right of the left end, so the
                    ' two surfaces do not share an x.
                    h1 = MyST(i).SurfaceL(n13).X + 0.0001
                ElseIf h < yWallMin Then
                    h1 = xWallMax
                Else
                    Find_RT_Xlimits_AtEL(R, MyST(i).SurfaceR(n12).Y, xLeftAtEL, xRightAtEL)
                    If xLeftAtEL = xWallMin Then If h = R.y(1) Then xLeftAtEL = R.x(2)
                    h1 = xRightAtEL
                End If
                MyST(i).SurfaceR(n12).X = h1
            Next
        Next

        For i = 0 To ns1
RecheckLeft:
            ' After each erase the upper bound changes, so the scan restarts from the label.
            ' Points 0 and n11 are never erased here.
            Dim n11 As Integer = MyST(i).SurfaceL.GetUpperBound(0)
            ' Interior left points at or right of the wall-side end would double back, so they are
            ' removed.
            For j = 1 To n11 - 1
                If MyST(i).SurfaceL(j).X >= MyST(i).SurfaceL(n11).X Then
                    Erase_SurfacePoint(MyST(i), j, True)
                    GoTo RecheckLeft
                End If
            Next
        Next
        For i = 0 To ns1
RecheckRight:
            ' The same pruning runs on the right surface. Points at or left of the first point are
            ' erased, and the first and last points are kept.
            Dim n11 As Integer = MyST(i).SurfaceR.GetUpperBound(0)
            For j = 1 To n11 - 1
                If MyST(i).SurfaceR(j).X <= MyST(i).SurfaceR(0).X Then
                    Erase_SurfacePoint(MyST(i), j, False)
                    GoTo RecheckRight
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Sets cohesion (ci/cj) and friction in radians (fri/frj) at both ends of each node of every
    ''' calculation line, from the soil found at that node.
    ''' </summary>
    Public Sub Place_RT_Wal_SoilP(ByRef MyN As Integer, ByVal MyB1 As Boring, ByRef ST As Stage, ByVal MyW As WallInstance, ByRef R As RT_Wall,
                                  ByRef MySoils As Soil(), ByRef tempUserCode As General_SoilCode, ByVal MyU As Integer, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef P3 As Project3D_Deep)
        Dim j1, Jm As Integer
        Dim NodeSoil As Soil
        Dim MyB As Boring
        Dim NLayerchanged As Integer
        ' Cohesion is divided by 1000 unless units are 2 or more, where 1 / ConvC is used
        ' instead.
        Dim MyConv As Double = 1000.0#
        If MyU >= 2 Then MyConv = 1 / P3.GeneralInfo.ConvC
        Dim UseUniqueId1 As Boolean = True
        ' Equivalent borings built in custom line mode are written into this new Boring filled by
        ' CopyTo, so MyB1's data is not changed.
        MyB = New Boring(False)
        MyB1.CopyTo(MyB)
        For j1 = 0 To R.RL.GetUpperBound(0)
            If R.RL(j1).xp IsNot Nothing Then
                Jm = R.RL(j1).xp.GetUpperBound(0)
                '@------------------------------------------------------------
                For i1 = 0 To Jm
                    '@-------------------------------------------------------
                    '  Check on Boring Layers Change
                    '@-------------------------------------------------------
                    If UseCustomLineMode Then
                        ' In custom line mode the boring is rebuilt at every node's x before the
                        ' soil lookup.
                        DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, R.RL(j1).xp(i1), DS, MyB, MySoils, P3)
                    End If
                    NodeSoil = SoilAt_XYZ(MyN, R.RL(j1).xp(i1), R.RL(j1).yp(i1), ST, MyB, MyW, MySoils, tempUserCode, UseUniqueId1, DS, Nothing, Nothing, Nothing, P3.Slabs, P3)
                    ' The result of Is_At_LayerChange picks the branch below. Only -1 and values
                    ' above 1 are acted on.
                    NLayerchanged = MyB.Is_At_LayerChange(R.RL(j1).yp(i1))

                    ' A line whose first and last elevations match takes one soil for both ends.
                    ' At a layer change, that soil comes from 0.01 below the node.
                    If R.RL(j1).yp(0) = R.RL(j1).yp(Jm) Then
                        '@---------------------------------------------------------
                        '@check on layer change mantle above with new soil soil UCS
                        '@check if vertical segment belong to 2 different layers
                        '@---------------------------------------------------------
                        '@if new layer cause UCS change above
                        '@------------------------------------------
                        R.RL(j1).ci(i1) = NodeSoil.c / MyConv
                        R.RL(j1).cj(i1) = NodeSoil.c / MyConv
                        R.RL(j1).fri(i1) = RAD(NodeSoil.FR)
                        R.RL(j1).frj(i1) = RAD(NodeSoil.FR)
                        ' Resampling 0.01 below the node reads the soil under the layer change,
                        ' not the one at the boundary itself.
                        If NLayerchanged > 1 Then
                            NodeSoil = SoilAt_XYZ(MyN, R.RL(j1).xp(i1), R.RL(j1).yp(i1) - 0.01, ST, MyB, MyW, MySoils, tempUserCode, UseUniqueId1, DS, Nothing, Nothing, Nothing, P3.Slabs, P3)
                            R.RL(j1).ci(i1) = NodeSoil.c / MyConv
                            R.RL(j1).cj(i1) = NodeSoil.c / MyConv
                            R.RL(j1).fri(i1) = RAD(NodeSoil.FR)
                            R.RL(j1).frj(i1) = RAD(NodeSoil.FR)
                        End If
                    Else
                        '@--------------------------------------------------------
                        '@on different y level each node take the soul at its y level
                        '@--------------------------------------------------------
                        If NLayerchanged = -1 Then
                            R.RL(j1).ci(i1) = NodeSoil.c / MyConv
                            R.RL(j1).cj(i1) = NodeSoil.c / MyConv
                            R.RL(j1).fri(i1) = RAD(NodeSoil.FR)
                            R.RL(j1).frj(i1) = RAD(NodeSoil.FR)
                        End If
                        ' At a layer change the i end takes the soil 0.01 above the node and the j
                        ' end the soil 0.01 below, so each side of the node carries its own layer.
                        If NLayerchanged > 1 Then
                            NodeSoil = SoilAt_XYZ(MyN, R.RL(j1).xp(i1), R.RL(j1).yp(i1) + 0.01, ST, MyB, MyW, MySoils, tempUserCode, UseUniqueId1, DS, Nothing, Nothing, Nothing, P3.Slabs, P3)
                            R.RL(j1).ci(i1) = NodeSoil.c / MyConv
                            R.RL(j1).fri(i1) = RAD(NodeSoil.FR)

                            NodeSoil = SoilAt_XYZ(MyN, R.RL(j1).xp(i1), R.RL(j1).yp(i1) - 0.01, ST, MyB, MyW, MySoils, tempUserCode, UseUniqueId1, DS, Nothing, Nothing, Nothing, P3.Slabs, P3)
                            R.RL(j1).cj(i1) = NodeSoil.c / MyConv
                            R.RL(j1).frj(i1) = RAD(NodeSoil.FR)
                        End If
                    End If
                    '@
                Next
            End If
            '@
        Next

    End Sub
    ''' <summary>
    ''' Runs the stress steps for stage n in order. Each later step adds to or zeroes values on R.RL
    ''' and Wres that earlier steps have set.
    ''' </summary>
    Public Sub Calculate_RT_WallStress(ByRef R As RT_Wall, ByRef W As WallInstance, ByRef n As Integer, ByRef ST As Stage,
                               ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef GWT As GroundWaterStageData, ByRef MyU As Integer,
                               ByRef MySoils As Soil(), ByRef DS As DesignSection, ByRef Windex As Integer, ByRef TempUserCode As General_SoilCode,
                               ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
                               ByRef CC As ConcreteCode, ByRef UseCustomLineMode As Boolean, ByRef DSindex As Integer, ByRef ImpactWindex As Integer,
                               ByRef Wres As WallResults, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        '**************************************************
        Dim MyAng = 0.0#
        ' The wall angle is converted to radians once and used only to rebuild the base from user
        ' points.
        If W.WallIsInclined Then
            MyAng = RAD(W.BetaWall)
        End If
        ' With user points the base B is rebuilt before any pressure step reads it.
        If R.useUserPTS Then
            R.B = R.ReturnWallBase(MyAng)
        End If

        '******************************
        Calc_RT_Wpres(n, R, W, ST, GWT, MyU, DS.ProjectInfo, DS, Wres)
        If ST.WaveSettings.DesignMethod > 0 Then R.SetWavePressures(Wres, n, ST, DS)
        ' Calc_RT_sx_FromWall below reads sveb on R's lines and the pressures in Wres. It
        ' therefore comes after this call and Calc_RT_Wpres, which receive R and Wres.
        Calc_SV_RT_Wal(n, R, W, W.X, W.Top, ST, GWT, MyB, MyU, MySoils, DS, P3)
        '@--------------------------------------------
        Calc_RT_sy(n, R, W, ST, MyB, GWT, MyU, MySoils, DS, P3)
        Calc_RT_sx_FromWall(R, Wres, n, DR_Side, ST, W)
        '@-------------------------------------------------
        '@Calculate the stress contribute due to key
        '@-------------------------------------------------


        If R.UseKey And R.useUserPTS = False Then Calculate_ShearKeyStresses(n, R, ST, MySoils, GWT, W, TempUserCode, DR_Side, MyB, DS, MyU, UseCustomLineMode, P3)

        ' Surcharge steps for surface load, line loads, footings and buildings come after the base
        ' soil stresses, before factors are computed.
        Calc_RT_Wall_Sur(n, R, W, W.X, W.Y, ST, GWT, MyB, MyU, MySoils, DS, TempUserCode, P3)
        Calc_RT_Wall_QyLineLoads(n, R, ST, W, DS.LineLoads, TempUserCode, P3)
        Calc_RT_WallFootingsSur(n, R, P3.Footings, Wres, W.X, W.Y, ST, GWT, MyB, MyU, MySoils, DS, TempUserCode, W, P3)
        '@***************************************************************************
        Calc_RT_Wall_BuildingsSur(n, P3.Buildings, R, Wres, W.X, W.Y, ST, GWT, MyB, MyU, MySoils, DS, TempUserCode, W, P3)
        '**************************************************************************
        '@*********************************************
        '@    Wall Factors
        '@********************************************

        Calc_RT_Wall_Factors(n, R, W, W.X, W.Top, ST, GWT, MyB, MyU, MySoils, DS, DR_Side, Windex, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, CC, UseCustomLineMode, ImpactWindex, Wres, False, MyScratch, False, Nothing, P3)

        '******************************************
        Dim MyFs As Double
        ' Block results are passed from the stage only for walls of type RW that have blocks.
        If R.Type = E_WallType.RW Then
            If R.Blocks.Count > 0 Then
                R.MyBlockResults(0).PassFromStage(ST, R, n)
                Calc_RT_Wall_AllBlocks(n, R, W, W.X, W.Top, ST, GWT, MyB, MyU, MySoils, DS, DR_Side, Windex, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, CC, UseCustomLineMode, ImpactWindex, Wres, MyScratch, P3)
            End If
        End If
        ' The structural factor is 1 unless the stage enables the wall factor.
        MyFs = 1.0#
        If ST.UseWallFS Then MyFs = ST.FS_STR_Wall
        Calc_RT_Wall_HeelToeCap(n, R, MyFs, DR_Side, MyU, ST.UseWallAxial, CC, DS, DSindex, P3)
    End Sub
    ''' <summary>
    ''' Sets the horizontal stresses sxi/sxj at each node of stage n, using the wall's left or right
    ''' pressure at the node's elevation. It then zeroes every stress on nodes at or above the
    ''' ground line between the two surfaces.
    ''' </summary>
    Public Sub Calc_RT_sx_FromWall(ByRef R As RT_Wall, ByRef W As WallResults, ByRef n As Integer, ByVal DR_Side As Integer, ByRef ST As Stage, ByRef MyW As WallInstance)
        Dim i, k As Integer, h1 As Double
        Dim k1 As Integer = R.RL.GetUpperBound(0)
        Dim np As Integer
        Dim m1 As Double, m2 As Double, mT1 As Double
        Dim x1, y1, y2, x2 As Double  'Coordinates for ti and tj
        Dim t1 As Double
        Dim IsIN As Boolean 'True is the point lay inside the Wall ' False otherwise
        Dim kstar As Integer
        Dim wy1 As Double
        ' kstar keeps its default of 0 unless a line lying at the wall top is found. It sets where
        ' the terrain pass below starts.
        For k = 0 To k1
            If R.RL(k).xp IsNot Nothing Then
                If R.RL(k).IsAtBot IsNot Nothing Then
                    np = R.RL(k).np
                    x1 = R.RL(k).xp(0)
                    y1 = R.RL(k).yp(0)

                    x2 = R.RL(k).xp(np)
                    y2 = R.RL(k).yp(np)
                    wy1 = R.RL(k).sveb(CInt(np / 2), n)
                    For i = 0 To np
                        ' Nodes flagged IsAtBot keep whatever sx values they already hold.
                        If R.RL(k).IsAtBot(i) = False Then
                            ' Ends are compared to 5 decimals, so a line whose two ends both lie
                            ' at the top elevation gets zero sx and sy on each node.
                            If Math.Round(y1, 5) = Math.Round(W.Top, 5) And Math.Round(y2, 5) = Math.Round(W.Top, 5) Then
                                '@----------------------------------------------------------------------------------------------------------------
                                '@ if the vertical segment is on the Far side the Top works for lateral wall only in the non inclined wall case
                                '@----------------------------------------------------------------------------------------------------------------
                                kstar = k
                                R.RL(k).sxi(i, n) = 0.0#
                                R.RL(k).sxj(i, n) = 0.0#
                                R.RL(k).sy(i, n) = 0.0#
                                GoTo NextLine
                            End If
                            ' A node with xDir 0 gets no horizontal stress.
                            If R.RL(k).xDir(i) = 0 Then
                                '@----------------------------------------------
                                '@IF the EL is horizontal for traction WALL work just for vertical facing
                                '@----------------------------------------------
                                R.RL(k).sxi(i, n) = 0.0#
                                R.RL(k).sxj(i, n) = 0.0#
                                GoTo NextLine
                            End If

                            m1 = R.RL(k).xp(i)
                            t1 = R.RL(k).yp(i)
                            h1 = R.RL(k).yp(i)
                            ' IsIN tells whether h1 falls within the outline's height. m2 receives
                            ' the left outline limit at that elevation.
                            IsIN = Find_RT_Xlimits_AtEL(R, h1, m2, mT1)

                            ' With no vertical stress on the node, sx is zero whatever the side.
                            If R.RL(k).sveb(i, n) = 0 Then
                                R.RL(k).sxi(i, n) = 0.0#
                                R.RL(k).sxj(i, n) = 0.0#
                                GoTo NextLine
                            ElseIf IsIN Then
                                ' Inside the outline, a node at the x of outline point 2 (3
                                ' decimals) or at or left of the left limit takes the left
                                ' pressure. Other inside nodes go on to the side test.
                                If Math.Round(m1, 3) = Math.Round(R.x(2), 3) Then
                                    ' the nearest point to the wall has a different X
                                    '@-------------------------------------------------------------------------------------------------------------------------------------
                                    R.RL(k).sxi(i, n) = Set_RT_pressX_FromWall(True, R.RL(k).yp(i), W, n, True)
                                    R.RL(k).sxj(i, n) = Set_RT_pressX_FromWall(True, R.RL(k).yp(i), W, n, False)
                                    GoTo NextLine

                                ElseIf Math.Round(m1, 3) <= Math.Round(m2, 3) And R.RL(k).xDir(i) <> 0 Then
                                    R.RL(k).sxi(i, n) = Set_RT_pressX_FromWall(True, R.RL(k).yp(i), W, n, True)
                                    R.RL(k).sxj(i, n) = Set_RT_pressX_FromWall(True, R.RL(k).yp(i), W, n, False)
                                    GoTo NextLine

                                End If

                            Else
                                ' Outside the outline, a node at the wall top with positive
                                ' vertical stress and xDir > 0 takes the left pressure at once.
                                If R.RL(k).yp(i) = W.Top Then
                                    If R.RL(k).sveb(i, n) > 0 And R.RL(k).xDir(i) > 0 Then
                                        R.RL(k).sxi(i, n) = Set_RT_pressX_FromWall(True, R.RL(k).yp(i), W, n, True)
                                        R.RL(k).sxj(i, n) = Set_RT_pressX_FromWall(True, R.RL(k).yp(i), W, n, False)
                                        GoTo NextLine
                                    End If

                                End If
                            End If
                            ' Outside the outline, the node's side of W.x picks left or right wall
                            ' pressure. A node exactly at W.x takes the left side, and so does a node
                            ' of a face that looks left (xDir 1) right of W.x, as the top corner of a
                            ' block face set back under the block above.
                            If (m1 <= W.x Or R.RL(k).xDir(i) = 1) And R.RL(k).xDir(i) <> 0 Then
                                '@---------------------------------------------------------
                                '@ X on the left side of the wall
                                '@---------------------------------------------------------
                                R.RL(k).sxi(i, n) = Set_RT_pressX_FromWall(True, R.RL(k).yp(i), W, n, True)
                                R.RL(k).sxj(i, n) = Set_RT_pressX_FromWall(True, R.RL(k).yp(i), W, n, False)

                            ElseIf m1 >= W.x And R.RL(k).xDir(i) <> 0 Then
                                R.RL(k).sxi(i, n) = Set_RT_pressX_FromWall(False, R.RL(k).yp(i), W, n, True)
                                R.RL(k).sxj(i, n) = Set_RT_pressX_FromWall(False, R.RL(k).yp(i), W, n, False)
                            End If
NextLine:

                        Else
                            '@------------------------------------------------------------------
                            '@ These are all the nodes of the wall belonging to strip of Seament j
                            '@ For the wall without key there is no such shear due to NODE belonging to a Layer
                            '@ NODE belonging to a layer work just for le key case
                            '@------------------------------------------------------------------

                        End If
                    Next
                    ' m1 still holds the last node's x from the loop above, so the side test uses
                    ' the line's last node; a face that looks left (xDir 1) is on the left side.
                    If m1 <= W.x Or R.RL(k).xDir(np) = 1 Then
                        If R.RL(k).sveb(0, n) = 0 Then R.RL(k).sxj(0, n) = 0.0#
                        If R.RL(k).sveb(np, n) = 0 Then R.RL(k).sxi(np, n) = 0.0#
                    Else
                        '@ bottom node of Wall seg can have sxi or sxij only if k=2
                        If k = 2 Then
                            R.RL(k).sxi(0, n) = 0.0#
                            R.RL(k).sxj(np, n) = 0.0#
                        Else
                            R.RL(k).sxi(0, n) = 0.0#
                            R.RL(k).sxj(np, n) = 0.0#
                        End If


                    End If

                End If
            End If
        Next
        '@ Assign the sxi and sxj to the terrain
        Dim LeftER1, RightER1 As Double, LeftX1, RightX1, SlopeSurface1, MySurfaceEL As Double

        ' The ground between the surfaces is a straight line from the wall-side end of the left
        ' surface to the first point of the right surface.
        LeftX1 = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X
        RightX1 = ST.SurfaceR(0).X
        LeftER1 = ST.GetSurfaceELleft
        RightER1 = ST.GetSurfaceELright
        ' When both ends share an x there is no slope, and the terrain pass is skipped.
        If RightX1 <> LeftX1 Then
            SlopeSurface1 = (RightER1 - LeftER1) / (RightX1 - LeftX1)
            '@ The last segment is done in Calc_Sx_RT_at_Surface
            For k = Math.Max(1, kstar) To k1 - 1
                If R.RL(k).xp IsNot Nothing Then
                    For i = 0 To R.RL(k).xp.GetUpperBound(0)
                        ' Outside the two ends the ground is flat at the nearer end's elevation.
                        ' Example: ends (0,10) and (2,11) give slope 0.5, so a node at x=1 has
                        ' ground 10.5, and one at y=10.6 is zeroed.
                        If R.RL(k).xp(i) < LeftX1 Then
                            MySurfaceEL = LeftER1
                        ElseIf R.RL(k).xp(i) > RightX1 Then
                            MySurfaceEL = RightER1
                        Else
                            MySurfaceEL = LeftER1 + SlopeSurface1 * (R.RL(k).xp(i) - LeftX1)
                        End If
                        If R.RL(k).yp(i) >= MySurfaceEL Then
                            R.RL(k).sxi(i, n) = 0.0#
                            R.RL(k).sxj(i, n) = 0.0#
                            R.RL(k).sy(i, n) = 0.0#
                            R.RL(k).sve(i, n) = 0.0#
                        End If
                    Next
                End If
            Next

        End If

    End Sub
    ''' <summary>
    ''' Returns the wall pressure at elevation yt for stage nST, from the left (SpL) or right (SpR)
    ''' values of the wall element that spans yt. If no element spans yt, it returns 0.
    ''' </summary>
    Public Function Set_RT_pressX_FromWall(ByRef IsLeft As Boolean, ByRef yt As Double, ByRef W As WallResults, ByVal nST As Integer, ByVal FindInode As Boolean) As Double
        Dim i As Integer
        Try
            ' Elevations run downward (EL(i) ≥ EL(i+1)). The first element that brackets yt wins,
            ' so a yt equal to a shared node EL(i+1) is handled by element i.
            For i = 0 To W.Nd - 1
                If yt <= W.EL(i) And yt >= W.EL(i + 1) Then
                    '            @-----------------------------------------------------------------------
                    '           @ the X is on the ELEMENT (i,i+1) of W
                    '            @------------------------------------------------------------------------
                    If IsLeft Then
                        ' Between the nodes, the value comes from Find_VALinBetweenX using the
                        ' j-end value of node i and the i-end value of node i+1. Example: EL 10
                        ' and 8 with yt 9 lies inside element 0.
                        Set_RT_pressX_FromWall = Find_VALinBetweenX(yt, W.EL(i), W.SpLJ(i).R(nST), W.EL(i + 1), W.SpLI(i + 1).R(nST))
                        ' The Else belongs to the inner If. At an exact node elevation, FindInode
                        ' picks the I-end value and otherwise the J-end value, so sxi and sxj can
                        ' differ at a node.
                        If yt = W.EL(i) Then If FindInode Then Set_RT_pressX_FromWall = W.SpLI(i).R(nST) Else Set_RT_pressX_FromWall = W.SpLJ(i).R(nST)
                        If yt = W.EL(i + 1) Then If FindInode Then Set_RT_pressX_FromWall = W.SpLI(i + 1).R(nST) Else Set_RT_pressX_FromWall = W.SpLJ(i + 1).R(nST)
                    Else
                        Set_RT_pressX_FromWall = Find_VALinBetweenX(yt, W.EL(i), W.SpRJ(i).R(nST), W.EL(i + 1), W.SpRI(i + 1).R(nST))
                        If yt = W.EL(i) Then If FindInode Then Set_RT_pressX_FromWall = W.SpRI(i).R(nST) Else Set_RT_pressX_FromWall = W.SpRJ(i).R(nST)
                        If yt = W.EL(i + 1) Then If FindInode Then Set_RT_pressX_FromWall = W.SpRI(i + 1).R(nST) Else Set_RT_pressX_FromWall = W.SpRJ(i + 1).R(nST)
                    End If
                    Exit For
                End If

            Next
        Catch ex As Exception
        End Try
    End Function


End Module
