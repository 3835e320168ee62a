' Works out passive soil resistance on the sloped-ground side of a retaining wall for construction
' stage MyN. For each wall node below the ground surface, Calculate_PassiveP_Slope_Wall tries a
' range of wedge base positions with Rx_Pass and keeps the smallest resistance as the cumulative
' passive capacity down to that node. It also builds a cumulative force profile from Rankine
' pressures under an equivalent level surface at the wall. It then rescales the wall's passive
' pressures to match the slope result, using either the ratio or the net method chosen by the
' stage's wedge settings. SingleStageSurfaceAlpha gives the surface slope angle from a base point
' out to the far end of one side's surface.
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_PY_cap
Imports VALRANO.ModMain
Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Gives the slope angle in radians between the wall-side base point (Xbase, surface Y there)
    ''' and the far end of the chosen surface. The angle is positive when the far end is higher. It
    ''' returns the PointsBelongToLine result; when that is False, or an exception leaves it unset,
    ''' AlphaRad is forced to 0. ST.SurfaceL runs from its far-left point toward the wall, and
    ''' ST.SurfaceR runs from the wall outward.
    ''' </summary>
    Public Function SingleStageSurfaceAlpha(ByRef AlphaRad As Double, ByRef ST As Stage, ByVal LookLeft As Boolean, ByRef Xbase As Double) As Boolean

        Dim tempYbase As Double
        Dim tempBaseI As Integer
        Dim uI As Integer
        Dim passI As Integer
        Dim stI As Integer
        Dim tempBool As Boolean
        Dim tempX() As Double
        Dim tempY() As Double
        Dim cnt As Integer = 3 'look at first three points
        Try
            If LookLeft = True Then 'using left side surface
                uI = ST.SurfaceL.GetUpperBound(0)
                ReDim tempX(uI)
                ReDim tempY(uI)
                'make left side arrays of X and Y points
                For passI = 0 To uI
                    ' Copies the surface into plain X and Y arrays, because
                    ' Find_Path_surfaceY_at_x works on separate arrays.
                    tempX(passI) = ST.SurfaceL(passI).X
                    tempY(passI) = ST.SurfaceL(passI).Y
                Next


                'get y on surface at Xbase
                Find_Path_surfaceY_at_x(tempX, tempY, Xbase, tempYbase, tempBaseI)

                'add another point to arrays
                ReDim Preserve tempX(tempBaseI + 1)
                ReDim Preserve tempY(tempBaseI + 1)

                ' ReDim Preserve keeps points 0..tempBaseI and drops every point beyond the base
                ' index, so the new last slot holds the interpolated base point and the array ends
                ' exactly at Xbase.
                tempX(tempBaseI + 1) = Xbase
                tempY(tempBaseI + 1) = tempYbase

                'dtermine slope of points between top,bottom points on surface
                uI = tempX.GetUpperBound(0)
                ' Uses rise over absolute run from the far-left point (index 0) to the base point.
                ' For example, y0=12, base y=10 and a run of 8 give Atan(0.25), about 0.245 rad.
                AlphaRad = Math.Atan((tempY(0) - tempY(uI)) / Math.Abs(tempX(uI) - tempX(0)))


                'determine if slope points belong to selected surface
                tempBool = PointsBelongToLine(ST.SurfaceL(0).X, ST.SurfaceL(0).Y, ST.SurfaceL(uI).X, ST.SurfaceL(uI).Y, tempX, tempY, cnt)

            Else 'using right side surface
                uI = ST.SurfaceR.GetUpperBound(0)
                ReDim tempX(uI)
                ReDim tempY(uI)
                'make right side arrays of X and Y points
                For passI = 0 To uI
                    tempX(passI) = ST.SurfaceR(passI).X
                    tempY(passI) = ST.SurfaceR(passI).Y
                Next

                'get y on surface at Xbase
                Find_Path_surfaceY_at_x(tempX, tempY, Xbase, tempYbase, tempBaseI)

                'determine where to convert to R side-- all below tempbase theoretically
                stI = uI - tempBaseI

                'make an R side array that goes from bottom to top
                Dim x2() As Double
                ' x2/y2 run from the base point (index 0) out to the far right end (index stI), so
                ' the slope below can be measured from base to far end in the same way as on the
                ' left side.
                Dim y2() As Double
                ReDim x2(stI)
                ReDim y2(stI)
                uI = tempX.GetUpperBound(0)
                ' The loop copies the points after tempBaseI and shifts their index by tempBaseI,
                ' which leaves slot 0 free for the interpolated base point.
                For passI = uI To tempBaseI + 1 Step -1
                    x2(passI - tempBaseI) = tempX(passI)
                    y2(passI - tempBaseI) = tempY(passI)
                Next

                x2(0) = Xbase
                y2(0) = tempYbase

                'dtermine slope of points between top,bottom points on surface
                AlphaRad = Math.Atan((y2(stI) - y2(0)) / Math.Abs(x2(stI) - x2(0)))

                'determine if slope points belong to selected surface
                tempBool = PointsBelongToLine(ST.SurfaceR(0).X, ST.SurfaceR(0).Y, ST.SurfaceR(uI).X, ST.SurfaceR(uI).Y, x2, y2, cnt)

            End If

        Catch ex As Exception

        End Try

        ' A failed line-membership check or a swallowed exception returns a zero angle, so callers
        ' treat the surface as level.
        If tempBool = False Then AlphaRad = 0

        Return tempBool
    End Function
    ''' <summary>
    ''' Finds the minimum passive wedge force down to each wall node on side R_Side (1 = right, -1 =
    ''' left) and stores it in PrevP_Pos. It compares that with a level-ground Rankine cumulative
    ''' force MyPA, then adjusts the passive pressures stored in myW. PrevP_Pos, MyPA and ttBaseX
    ''' are indexed by wall node 0..myW.Nd.
    ''' </summary>
    Public Sub Calculate_PassiveP_Slope_Wall(ByVal MyN As Integer, ByVal R_Side As Integer, ByRef myW As MOD_WallTemplate.WallResults, ByRef GWT As MODwater.GroundWaterStageData, ByRef MyST As Stage, ByRef MySTF As Stage, ByRef MyB As MOD_BoringClass.Boring, ByVal PlaceInArray As Boolean, ByRef PP() As Double, ByRef MyU As Integer, ByRef MySoils() As MODsoils.Soil, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef UseOptimizationB As Boolean, ByRef UseCustomLineMode As Boolean, ByRef Winst As MOD_WallTemplate.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim myI As Integer
        Dim i As Double
        Dim j As Double
        Dim MyP As Double
        Dim StartLowLim As Double
        Dim StartHighLim As Double
        Dim dX As Double = 0.02
        Dim dY As Double
        Dim exE As Double = 1
        Dim stageI As Integer = 0

        'variables below used to adjust soil pressures
        Dim p1 As Double
        Dim t1 As Double
        Dim p2 As Double
        Dim levelP As Double
        Dim levelT As Double
        Dim tempY As Double
        Dim myY As Double
        Dim cHydro_F As Double


        ' The node arrays are sized to myW.Nd, so index j matches the wall node at elevation
        ' myW.EL(j).
        i = myW.Nd
        Dim ttBaseX(i) As Double
        Dim ttBaseY(i) As Double
        ' PrevP_Pos(j) ends up holding the least wedge resistance found for a failure plane
        ' through node j.
        Dim PrevP_Pos(i) As Double

        Dim UnitWt As Double = 1000

        Select Case MyU
            Case 1
                UnitWt = 1 / DS.ProjectInfo.ConvC
            Case Is >= 2
                UnitWt = 1 / DS.ProjectInfo.ConvC
        End Select
        Dim tempDouble1 As Double
        Dim tempVal As Double
        Dim WedgeA As Double = 0.75
        Dim WedgeB As Double = 1.25
        ' Wedge length bounds come as multiples of the Rankine passive wedge length. A zero
        ' minimum becomes 0.75, and the maximum is lifted to at least the minimum. If the two are
        ' equal, 0.1 is added so the search range is never empty. For example, settings 0/0 give
        ' 0.75/0.85.
        WedgeA = MyST.WedgeSettings.Wedge_PASmin
        WedgeB = MyST.WedgeSettings.Wedge_PASmax
        If WedgeA = 0 Then WedgeA = 0.75
        WedgeB = Math.Max(WedgeB, WedgeA)
        If WedgeB = WedgeA Then WedgeB = WedgeA + 0.1

        Dim LeftWaterElev As Double
        Dim RightWaterElev As Double
        Dim yAtZero As Double


        'sub to set variables
        MyST.GetLeftRightWaterElev(LeftWaterElev, RightWaterElev, myW.x)
        ' Right side: the retained ground starts at SurfaceR(0), next to the wall.
        If R_Side = 1 Then
            'right side start

            myI = Find_iAtEL(myW, MyST.SurfaceR(0).Y)
            ' yAtZero adds the height of the surface above the node found at that elevation, so
            ' the depths below are measured from the ground surface.
            myI = Math.Max(myI, 0)
            If myW.EL(myI) < MyST.SurfaceR(0).Y Then yAtZero = MyST.SurfaceR(0).Y - myW.EL(myI)

            ' Nodes at or above the ground surface get no passive resistance.
            For j = 0 To myI
                PrevP_Pos(j) = 0
            Next


            If myI < myW.Nd Then
                StartLowLim = 0.95 * (yAtZero + myW.EL(myI) - myW.EL(myI + 1))
                StartHighLim = 5 * (yAtZero + myW.EL(myI) - myW.EL(j))
                For j = myI + 1 To myW.Nd
                    ' The trial wedge length is depth H times the WedgeA..WedgeB multiple of
                    ' tan(45°+φ/2). For example, H=4, φ=30° and 0.75/1.25 give lengths 5.20 to
                    ' 8.66.
                    StartLowLim = (yAtZero + myW.EL(myI) - myW.EL(j)) * WedgeA * Math.Tan(Math.PI / 4 + myW.SpRJ(j).Fr(MyN) / 2)
                    StartHighLim = (yAtZero + myW.EL(myI) - myW.EL(j)) * WedgeB * Math.Tan(Math.PI / 4 + myW.SpRJ(j).Fr(MyN) / 2)
                    ' Deeper than ten nodes below the surface, the search is narrowed to ±0.1H
                    ' around the last best wedge length (tempVal), with the lower end kept at no
                    ' less than 0.7H.
                    If UseOptimizationB = True And j > myI + 10 Then
                        StartLowLim = Math.Max(tempVal - 0.1 * (yAtZero + myW.EL(myI) - myW.EL(j)), (0.7) * (yAtZero + myW.EL(myI) - myW.EL(j)))
                        StartHighLim = tempVal + 0.1 * (yAtZero + myW.EL(myI) - myW.EL(j))
                    End If
                    If dY = 0 Then
                        dY = 0.025 * myW.L
                    End If

                    ' Starts at a very large value, so the first accepted trial always becomes the
                    ' minimum.
                    PrevP_Pos(j) = 10 ^ 10
                    tempDouble1 = 0
                    ' The step shrinks with depth below the surface, within 0.1..0.5, and with the
                    ' range/20. For example, H=4 and j-myI=5 give 4/37.5≈0.107, while the range
                    ' 3.46/20=0.173, so the step is 0.107.
                    dY = Math.Max(0.1, (yAtZero + myW.EL(myI) - myW.EL(j)) / (1.5 * ((j - myI) + 20)))
                    dY = Math.Min(dY, 0.5)
                    dY = Math.Min(dY, Math.Abs(StartHighLim - StartLowLim) / 20)

                    ' Trial base points step outward from the wall's right face (myW.x + Winst.W).
                    For MyP = myW.x + Winst.W + StartLowLim To myW.x + Winst.W + StartHighLim Step dY
                        p2 = Y_Surface(MyN, MyP, MyST, Winst, P3, False)
                        ' tempY is the rise/run from node j up to the surface at the trial point.
                        ' It is used only to stop the search once the plane gets flatter than
                        ' 0.25.
                        tempY = (p2 - myW.EL(j)) / (MyP - myW.x - Winst.W)
                        tempDouble1 = Rx_Pass(MyN, Winst, MyST.Water, R_Side, myW.EL(j), myW.x + Winst.W, MyP, MyST, MySTF, MyB, 0, dY, 0, stageI, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, myW, P3)

                        ' A trial is kept only when it lowers the minimum and stageI is above 1.
                        ' Negative results are clamped to 0. ttBaseX and tempVal record where the
                        ' minimum was found, for the pressure-rating method and for the narrowed
                        ' search.
                        If tempDouble1 < PrevP_Pos(j) And stageI > 1 Then
                            PrevP_Pos(j) = tempDouble1
                            PrevP_Pos(j) = Math.Max(PrevP_Pos(j), 0)
                            stageI = 1
                            ttBaseX(j) = MyP
                            tempVal = MyP - myW.x - Winst.W
                            t1 = 0.8 * (MyP - myW.x - Winst.W)
                            p1 = 1.5 * (MyP - myW.x - Winst.W)
                        End If
                        If tempY < 0.25 Then Exit For
                        If Double.IsInfinity(tempY) = True Then Exit For
                    Next

                    StartLowLim = t1
                    StartHighLim = p1
                Next j
            End If
        End If

        ' Left side: the ground next to the wall is the last point of SurfaceL, and trial points
        ' step leftward from myW.x.
        If R_Side = -1 Then
            'left side start

            myI = Find_iAtEL(myW, MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y)
            myI = Math.Max(myI, 0)
            If myW.EL(myI) < MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y Then yAtZero = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y - myW.EL(myI)

            For j = 0 To myI
                PrevP_Pos(j) = 0
            Next

            If myI < myW.Nd Then
                StartLowLim = -0.95 * (yAtZero + myW.EL(myI) - myW.EL(myI + 1))
                StartHighLim = -5 * (yAtZero + myW.EL(myI) - myW.EL(myI + 1))
                For j = myI + 1 To myW.Nd
                    PrevP_Pos(j) = 10 ^ 10
                    tempDouble1 = 0
                    ' Uses the same wedge-length range as the right side, but here the optimized
                    ' lower bound is 0.75 of the node drop without yAtZero.
                    StartLowLim = (yAtZero + myW.EL(myI) - myW.EL(j)) * WedgeA * Math.Tan(Math.PI / 4 + myW.SpRJ(j).Fr(MyN) / 2)
                    StartHighLim = (yAtZero + myW.EL(myI) - myW.EL(j)) * WedgeB * Math.Tan(Math.PI / 4 + myW.SpRJ(j).Fr(MyN) / 2)

                    If UseOptimizationB = True And j > myI + 10 Then
                        StartLowLim = Math.Max(tempVal - 0.1 * (yAtZero + myW.EL(myI) - myW.EL(j)), (0.75) * (myW.EL(myI) - myW.EL(j)))
                        StartHighLim = tempVal + 0.1 * (yAtZero + myW.EL(myI) - myW.EL(j))
                    End If

                    If dY = 0 Then
                        dY = 0.025 * myW.L
                    End If
                    ' The step uses a divisor of (j-myI)+30 with no 0.1 floor. A zero step is
                    ' replaced by 0.1 so that the For loop can advance.
                    dY = (yAtZero + myW.EL(myI) - myW.EL(j)) / (1.5 * ((j - myI) + 30))
                    dY = Math.Min(dY, 0.5)
                    dY = Math.Min(dY, Math.Abs(StartHighLim - StartLowLim) / 20)
                    If dY = 0 Then dY = 0.1

                    For MyP = myW.x - StartLowLim To myW.x - StartHighLim Step -dY
                        p2 = Y_Surface(MyN, MyP, MyST, Winst, P3, False)
                        ' Run is measured as myW.x - MyP, so it stays positive while MyP moves
                        ' left.
                        tempY = (p2 - myW.EL(j)) / (myW.x - MyP)
                        tempDouble1 = Rx_Pass(MyN, Winst, MyST.Water, R_Side, myW.EL(j), myW.x, MyP, MyST, MySTF, MyB, 0, dY, 0, stageI, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, myW, P3)
                        If tempDouble1 < PrevP_Pos(j) And stageI > 1 Then
                            PrevP_Pos(j) = tempDouble1

                            PrevP_Pos(j) = Math.Max(PrevP_Pos(j), 0)

                            stageI = 1
                            ttBaseX(j) = MyP
                            tempVal = myW.x - MyP
                            p1 = 1.5 * (MyP - myW.x)
                            t1 = 0.8 * (MyP - myW.x)
                        End If
                        If tempY < 0.25 Then Exit For
                        If Double.IsInfinity(tempY) = True Then Exit For
                    Next


                Next j
            End If
        End If

        'determine soil pressure array as per active and passive soil pressures
        'Find free body diagram of wall components
        Call Resist_Kp(MyN, myW, R_Side)


        'set this wall's soil pressures
        Dim MyPA(myW.Nd) As Double
        Dim P1Pres(myW.Nd) As Double
        Dim P2Pres(myW.Nd) As Double
        Dim P1Press(myW.Nd) As Double
        Dim P2Press(myW.Nd) As Double
        Dim myStageExc As New Stage
        ' Captures the side's soil force from SoilForceOnWallSide before any adjustment, for the
        ' final comparison with MyPA.
        Dim tempReturn As Object = SoilForceOnWallSide(myW, MyN, 0, myW.Nd, True, R_Side, False, 0)

        Dim tempExc As Double
        Dim topI As Integer
        If R_Side = -1 Then

            ' myY is the ground elevation at the wall, and yAtZero becomes the highest surface
            ' elevation on the left side.
            myY = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            yAtZero = myY
            For j = 1 To MyST.SurfaceL.GetUpperBound(0)
                yAtZero = Math.Max(yAtZero, MyST.SurfaceL(j).Y)
            Next

            ' When the active wall top is below the ground at the wall, PassiveP_LevelGround gives
            ' an extra force, which is added to MyPA from the excavation node down.
            If MyST.WallTopActive < myY Then
                'adj for exc
                tempExc = PassiveP_LevelGround(MyN, MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X, myY, MyST.WallTopActive, 0.25, DS, levelP, levelT, Winst, LeftWaterElev, MyB, MySoils, tempUserCode, UseCustomLineMode, MyST, P3)
            End If

            ' A temporary two-point flat surface at myY lets SVE return vertical stress as if the
            ' ground were level at the wall.
            myStageExc.SurfaceL = New Dpoint(1) {}

            myStageExc.SurfaceL(0).X = MyST.SurfaceL(0).X
            myStageExc.SurfaceL(0).Y = myY
            myStageExc.SurfaceL(1).X = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
            myStageExc.SurfaceL(1).Y = myY


            For j = 0 To myW.Nd
                If myW.EL(j) <= myY Then
                    'P = kp*val1+val2 -> basic formula
                    p1 = (1 + Math.Sin(myW.SpLI(j).Fr(MyN))) / (1 - Math.Sin(myW.SpLI(j).Fr(MyN)))
                    p2 = SVE(P3.Slabs, MyN, myW.x, myW.EL(j), LeftWaterElev, myW.WpresL(j, MyN), myStageExc, MyB, Winst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    ' Rankine passive pressure is σv·Kp + 2c√Kp with Kp=(1+sinφ)/(1−sinφ). For
                    ' example, φ=30° gives Kp=3, and σv=20 with c=5 gives 60+17.3=77.3.
                    P1Pres(j) = p2 * p1 + 2 * (myW.SpLI(j).c(MyN)) * Math.Sqrt(p1)

                    'so set passive pressures based on slope rankine
                    p1 = (1 + Math.Sin(myW.SpLJ(j).Fr(MyN))) / (1 - Math.Sin(myW.SpLJ(j).Fr(MyN)))
                    P2Pres(j) = p2 * p1 + 2 * (myW.SpLJ(j).c(MyN)) * Math.Sqrt(p1)

                End If
            Next

            ' yAtZero starts at myY and is only raised, so this flat surface sits at the highest
            ' left surface point. Here Kp comes from ReturnKP_LevelGround instead of the closed
            ' form.
            If yAtZero >= myY Then
                myStageExc.SurfaceL(0).X = MyST.SurfaceL(0).X
                myStageExc.SurfaceL(0).Y = yAtZero
                myStageExc.SurfaceL(1).X = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
                myStageExc.SurfaceL(1).Y = yAtZero

                'P = kp*val1+val2 -> basic formula

                For j = 0 To myW.Nd
                    If myW.EL(j) <= yAtZero Then
                        p1 = ReturnKP_LevelGround(myW.SpLI(j).Fr(MyN), Winst, MyST, levelP, levelT)
                        p2 = SVE(P3.Slabs, MyN, myW.x, myW.EL(j), LeftWaterElev, myW.WpresL(j, MyN), myStageExc, MyB, Winst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                        P1Press(j) = p2 * p1 + 2 * (myW.SpLI(j).c(MyN)) * Math.Sqrt(p1)

                        p1 = ReturnKP_LevelGround(myW.SpLJ(j).Fr(MyN), Winst, MyST, levelP, levelT)
                        P2Press(j) = p2 * p1 + 2 * (myW.SpLJ(j).c(MyN)) * Math.Sqrt(p1)
                    End If
                Next
            End If
            MyPA(0) = 0
            For j = 1 To myW.Nd
                cHydro_F = (myW.EL(j - 1) - myW.EL(j)) * (P2Pres(j - 1) + P1Pres(j)) / 2
                MyPA(j) = MyPA(j - 1) + cHydro_F
            Next

            'atop exc
            If tempExc > 0 Then
                ' The excavation force is added as a constant from the excavation node to the
                ' bottom.
                For j = myW.iExc(MyN) To myW.Nd
                    MyPA(j) += tempExc
                Next
            End If
        Else
            'right side
            myY = MyST.SurfaceR(0).Y
            ' myY is the right-side ground at the wall (SurfaceR(0)), and yAtZero is the highest
            ' right surface point.
            yAtZero = myY
            For j = 1 To MyST.SurfaceR.GetUpperBound(0)
                yAtZero = Math.Max(yAtZero, MyST.SurfaceR(j).Y)
            Next

            If MyST.WallTopActive < MyST.SurfaceR(0).Y Then
                'adj for exc
                tempExc = PassiveP_LevelGround(MyN, MyST.SurfaceR(0).X, MyST.SurfaceR(0).Y, MyST.WallTopActive, 0.25, DS, levelP, levelT, Winst, RightWaterElev, MyB, MySoils, tempUserCode, UseCustomLineMode, MyST, P3)
            End If
            myStageExc.SurfaceR = New Dpoint(1) {}

            myStageExc.SurfaceR(0).X = MyST.SurfaceR(0).X
            myStageExc.SurfaceR(0).Y = myY
            myStageExc.SurfaceR(1).X = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
            myStageExc.SurfaceR(1).Y = myY


            For j = 0 To myW.Nd
                If myW.EL(j) <= myY Then

                    'P = kp*val1+val2 -> basic formula
                    p1 = (1 + Math.Sin(myW.SpRI(j).Fr(MyN))) / (1 - Math.Sin(myW.SpRI(j).Fr(MyN)))
                    ' Stress is taken at the wall's right face, Winst.X + Winst.W.
                    p2 = SVE(P3.Slabs, MyN, Winst.X + Winst.W, myW.EL(j), RightWaterElev, myW.WpresR(j, MyN), myStageExc, MyB, Winst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    P1Pres(j) = p2 * p1 + 2 * (myW.SpRI(j).c(MyN)) * Math.Sqrt(p1)

                    'so set passive pressures based on slope rankine
                    p1 = (1 + Math.Sin(myW.SpRJ(j).Fr(MyN))) / (1 - Math.Sin(myW.SpRJ(j).Fr(MyN)))
                    P2Pres(j) = p2 * p1 + 2 * (myW.SpRJ(j).c(MyN)) * Math.Sqrt(p1)

                End If
            Next

            If yAtZero >= myY Then
                myStageExc.SurfaceR(0).X = MyST.SurfaceR(0).X
                myStageExc.SurfaceR(0).Y = yAtZero
                myStageExc.SurfaceR(1).X = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
                myStageExc.SurfaceR(1).Y = yAtZero


                'P = kp*val1+val2 -> basic formula

                For j = 0 To myW.Nd
                    If myW.EL(j) <= yAtZero Then
                        p1 = ReturnKP_LevelGround(myW.SpRI(j).Fr(MyN), Winst, MyST, levelP, levelT)
                        p2 = SVE(P3.Slabs, MyN, Winst.X + Winst.W, myW.EL(j), RightWaterElev, myW.WpresR(j, MyN), myStageExc, MyB, Winst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                        P1Press(j) = p2 * p1 + 2 * (myW.SpRI(j).c(MyN)) * Math.Sqrt(p1)

                        p1 = ReturnKP_LevelGround(myW.SpRJ(j).Fr(MyN), Winst, MyST, levelP, levelT)
                        P2Press(j) = p2 * p1 + 2 * (myW.SpRJ(j).c(MyN)) * Math.Sqrt(p1)
                    End If
                Next
            End If
            'atop exc
            MyPA(0) = 0
            ' Accumulation starts below the node at the ground elevation. Entries up to topI keep
            ' their initial value of 0.
            topI = Find_iAtEL(myW, myY)
            topI = Math.Max(topI, 0)
            For j = topI + 1 To myW.Nd
                cHydro_F = (myW.EL(j - 1) - myW.EL(j)) * (P2Pres(j - 1) + P1Pres(j)) / 2
                MyPA(j) = MyPA(j - 1) + cHydro_F
            Next
            If tempExc > 0 Then
                For j = myW.iExc(MyN) To myW.Nd
                    MyPA(j) += tempExc
                Next
            End If
        End If


        ' Chooses how the slope result is applied: the ratio method rescales pressures using
        ' PrevP_Pos against MyPA and the recorded wedge bases; the net method uses PrevP_Pos and
        ' MyPA only.
        If MyST.WedgeSettings.UsePressureRatingMethod = True Then
            'this assumes K for active stage is kp, -> multiple new soil pressures by ratio of 'kp orig' to 'kp added slope forces'

            Call PassiveP_Slope_AdjustSoilPressures(MyN, myW, myI, R_Side, PrevP_Pos, MyPA, MyST, ttBaseX, Winst, P3)

        Else
            Call PassiveP_Slope_AdjustSoilPressuresNetMethod(MyN, myW, R_Side, PrevP_Pos, MyPA)

            'check soil pressures
            Dim tempSoilFArray(myW.Nd) As Double
            ' After the net adjustment, the cumulative soil force at the bottom node is checked
            ' against the minimum wedge resistance. Both are rounded to 3 places, so tiny
            ' differences do not trigger scaling.
            Call Set_SoilForceArray(tempSoilFArray, myW, R_Side, MyN)
            If Math.Round(tempSoilFArray(myW.Nd), 3) > Math.Round(PrevP_Pos(myW.Nd), 3) Then
                'reduce all pressures on wall to achieve equilibrium
                Dim PressMultFactor As Double = PrevP_Pos(myW.Nd) / tempSoilFArray(myW.Nd)
                Call Multiply_PassPressures(myW, R_Side, MyN, PressMultFactor)
            End If

            'net method smooth spikes
            Call PassiveP_Slope_Wedge_SmoothSpikes(MyN, R_Side, 3, myW, PrevP_Pos)


        End If

        'in case last point has no soil forces

        If Math.Round(tempReturn, 4) = Math.Round(MyPA(myW.Nd), 4) Then
            'assuming no pressures were added to wall- using wrong values of kp
            Call PassiveP_Slope_LimitPressures(MyN, myW, R_Side, P1Press, P2Press)
        End If


    End Sub
End Module
