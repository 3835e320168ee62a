Imports System.Math
Imports VALRANO.Mod_Math
Imports VALRANO.ModMain

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Builds a closed polyline in VAL from S: an exterior corner, then the points of S inside
    ''' [xmin, xmax] walked in the LookDir1 direction, then the opposite corner. Points with X
    ''' outside the range are dropped.
    ''' </summary>
    Sub StageSurfacePointListAddPTS(ByRef S() As ModMain.Dpoint, ByRef VAL As List(Of Dpoint), ByRef xmin As Double, ByRef xmax As Double, ByRef Ymin As Double, ByRef Ymax As Double, ByRef LookDir1 As Integer)
        Dim i As Integer
        Dim MP As Dpoint
        Dim LP, Nn As Integer
        ' LP starts at 0, so a positive LookDir1 walks 0..upper bound, and a negative one walks
        ' upper bound..0 once the bounds are swapped.
        Nn = S.GetUpperBound(0)

        If LookDir1 > 0 Then
            MP.X = xmin
            MP.Y = Ymin
            VAL.Add(MP) ' Estensione semispazio a sinistra
        Else
            MP.X = xmax
            MP.Y = Ymax
            VAL.Add(MP) ' Estensione semispazio a sinistra
        End If

        If LookDir1 < 0 Then SwapValues(LP, Nn)

        For i = LP To Nn Step LookDir1
            If S(i).X > xmin And S(i).X < xmax Then
                VAL.Add(S(i))
            ElseIf S(i).X = xmin Then
                ' A point on the xmin edge is skipped when it coincides with the corner (xmin,
                ' Ymin), so that corner is not listed twice.
                If S(i).Y <> Ymin Then VAL.Add(S(i))
            ElseIf S(i).X = xmax Then
                ' Same duplicate check on the xmax edge against the corner (xmax, Ymax).
                If S(i).Y <> Ymax Then VAL.Add(S(i))
            End If
        Next i

        ' ENSURE to add EXTERIOR points to close the shape
        If LookDir1 < 0 Then
            MP.X = xmin
            MP.Y = Ymin
            VAL.Add(MP)  ' Close shape
        Else
            MP.X = xmax
            MP.Y = Ymax
            VAL.Add(MP)  ' Close shape
        End If
    End Sub

    ''' <summary>
    ''' Densifies VAL in place so that long segments get evenly spaced intermediate points. A list
    ''' with one point or fewer, or DL = 0, is left unchanged.
    ''' </summary>
    Sub SplitSurfacePointList(ByRef VAL As List(Of Dpoint), ByRef DL As Double)
        Dim I, I0 As Integer
        Dim NewP, P2 As Dpoint
        Dim N As Double
        If VAL.Count <= 1 Then Exit Sub
        If DL = 0.0 Then Exit Sub
' The loop restarts here after each insertion because a For bound is evaluated only once and
' VAL.Count has grown.
L0:
        For I = I0 To VAL.Count - 2
            N = Node_DistancePlan(VAL(I), VAL(I + 1))
            If N > DL Then
                ' Converting to Integer rounds N/DL to the nearest whole number, with at least 2
                ' pieces. Example: N = 2.6, DL = 1 gives Spn = 3, so points are added at 1/3 and
                ' 2/3 of the segment, and pieces are near DL but not guaranteed below it.
                Dim Spn As Integer = N / DL
                Spn = Max(Spn, 2)
                ' The far endpoint is copied before inserting, because each insertion shifts VAL(I
                ' + 1) to a new point.
                P2.X = VAL(I + 1).X : P2.Y = VAL(I + 1).Y
                For K As Integer = 1 To Spn - 1
                    NewP.X = VAL(I).X + (P2.X - VAL(I).X) * K / Spn
                    NewP.Y = VAL(I).Y + (P2.Y - VAL(I).Y) * K / Spn
                    VAL.Insert(I + K, NewP)
                Next
                ' After Spn - 1 insertions the original endpoint sits at I + Spn, so scanning
                ' resumes there and the new sub-segments are not rechecked.
                I0 = I + Spn
                GoTo L0
            End If
        Next I
    End Sub

    ''' <summary>
    ''' Inserts the midpoint of VAL(i1) and VAL(i2) at the larger index, which puts it between them
    ''' when the two are adjacent.
    ''' </summary>
    Sub SplitSurfacePointMiddle(ByRef VAL As List(Of Dpoint), ByRef i1 As Integer, ByRef i2 As Integer)
        Dim NewP As Dpoint
        NewP.X = (VAL(i1).X + VAL(i2).X) * 0.5
        NewP.Y = (VAL(i1).Y + VAL(i2).Y) * 0.5
        VAL.Insert(Max(i1, i2), NewP)
    End Sub

    Function SplitSurfacePointMiddle(ByRef VP1 As Dpoint, ByRef VP2 As Dpoint) As Dpoint
        Dim NewP As Dpoint
        NewP.X = (VP1.X + VP2.X) * 0.5
        NewP.Y = (VP1.Y + VP2.Y) * 0.5
        Return NewP
    End Function

    ''' <summary>
    ''' Fills SUMFF with the cumulative soil force from the top node down, adding one trapezoid per
    ''' interval. Example: EL 10 to 8 with J(0) = 0 and I(1) = 20 adds 0.5*2*20 = 20.
    ''' </summary>
    Sub Set_SoilForceArray(ByRef SUMFF() As Double, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MySide As Integer, ByRef MyN As Integer)
        ' ASSUME to use trapeze/rectangle method to find total soil force
        Dim i As Integer
        SUMFF(0) = 0
        If MySide <= 0 Then
            For i = 1 To MyW.Nd
                ' The += keeps any value already in SUMFF(i), so the entries from 1 to Nd are
                ' expected to be zero on entry.
                SUMFF(i) += SUMFF(i - 1) + 0.5 * ((MyW.EL(i - 1) - MyW.EL(i)) * (MyW.SpLJ(i - 1).Sp(MyN) + MyW.SpLI(i).Sp(MyN)))
            Next i
        Else
            For i = 1 To MyW.Nd
                SUMFF(i) += SUMFF(i - 1) + 0.5 * ((MyW.EL(i - 1) - MyW.EL(i)) * (MyW.SpRJ(i - 1).Sp(MyN) + MyW.SpRI(i).Sp(MyN)))
            Next i
        End If
    End Sub

    Sub Multiply_PassPressures(ByRef MyW As MOD_WallTemplate.WallResults, ByRef MySide As Integer, ByRef MyN As Integer, ByRef m As Double)
        Dim i As Integer
        If MySide <= 0 Then
            For i = 0 To MyW.EL.GetUpperBound(0)
                MyW.SpLI(i).Sp(MyN) *= m
                MyW.SpLJ(i).Sp(MyN) *= m
            Next
        Else
            For i = 0 To MyW.EL.GetUpperBound(0)
                MyW.SpRI(i).Sp(MyN) *= m
                MyW.SpRJ(i).Sp(MyN) *= m
            Next
        End If
    End Sub

    Sub PassiveP_Slope_AdjustSoilPressures(ByRef MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef nExc As Double, ByRef R_Side As Integer, ByRef RPS() As Double, ByRef RPSF() As Double, ByRef MyST As MOD_StageClass.Stage, ByRef xf() As Double, ByRef Winst As MOD_WallTemplate.WallInstance, ByRef P3 As Project3D_Deep)
        ' ********************************************************************************
        ' adjust for slope model
        ' ********************************************************************************
        Dim i As Integer
        Dim m0 As Double
        Dim isFlat As Boolean

        ' Rescales each node's pressure by m0 = RPS/RPSF, or zeroes it when either value is not
        ' positive. For example, RPS = 30 and RPSF = 60 halve it.
        If R_Side = -1 Then
            For i = 0 To MyW.Nd
                If RPSF(i) > 0 And RPS(i) > 0 Then
                    m0 = RPS(i) / RPSF(i)
                    ' At the node nExc the ratio is taken from the node below, so the vertical
                    ' face uses the next interval's reduction, or zero if RPSF there is not
                    ' positive.
                    If i = nExc And i < MyW.Nd Then ' Vertical Edge of Slope
                        If RPSF(i + 1) > 0 Then
                            m0 = RPS(i + 1) / RPSF(i + 1)
                        Else
                            m0 = 0
                        End If
                    End If
                    isFlat = CheckFlat(MyN, MyST, R_Side, xf(i), Winst, P3)

                    ' A point that CheckFlat reports as flat keeps its unreduced pressure.
                    If isFlat = False Then
                        MyW.SpLI(i).Sp(MyN) *= m0
                        MyW.SpLJ(i).Sp(MyN) *= m0
                    Else
                        ' ignore slope inclination from reduction
                        MyW.SpLI(i).Sp(MyN) = MyW.SpLI(i).Sp(MyN)
                        MyW.SpLJ(i).Sp(MyN) = MyW.SpLJ(i).Sp(MyN)
                    End If
                Else
                    MyW.SpLI(i).Sp(MyN) = 0
                    MyW.SpLJ(i).Sp(MyN) = 0
                End If

                ' R is refreshed from Sp on each pass, so it mirrors the adjusted value.
                MyW.SpLI(i).R(MyN) = MyW.SpLI(i).Sp(MyN)
                MyW.SpLJ(i).R(MyN) = MyW.SpLJ(i).Sp(MyN)
            Next

            i = MyW.Nd
            ' At the last node the J pressure is forced to zero after the loop, overriding
            ' whatever the loop produced.
            MyW.SpLJ(MyW.Nd).Sp(MyN) = 0  ' assume rock wall has no earth pressure at the end
            MyW.SpLI(i).R(MyN) = MyW.SpLI(i).Sp(MyN)
            MyW.SpLJ(i).R(MyN) = MyW.SpLI(i).Sp(MyN)            ' assume rock wall has no earth pressure at the end
        Else
            For i = 0 To MyW.Nd
                If RPSF(i) > 0 And RPS(i) > 0 Then
                    m0 = RPS(i) / RPSF(i)

                    If i = nExc And i < MyW.Nd Then ' Vertical Edge of Slope
                        If RPSF(i + 1) > 0 Then
                            m0 = RPS(i + 1) / RPSF(i + 1)
                        Else
                            m0 = 0
                        End If
                    End If
                    isFlat = CheckFlat(MyN, MyST, R_Side, xf(i), Winst, P3)

                    If isFlat = False Then
                        MyW.SpRI(i).Sp(MyN) *= m0
                        MyW.SpRJ(i).Sp(MyN) *= m0
                    Else
                        MyW.SpRI(i).Sp(MyN) = MyW.SpRI(i).Sp(MyN)
                        MyW.SpRJ(i).Sp(MyN) = MyW.SpRJ(i).Sp(MyN)
                    End If
                Else
                    MyW.SpRI(i).Sp(MyN) = 0
                    MyW.SpRJ(i).Sp(MyN) = 0
                End If

                MyW.SpRI(i).R(MyN) = MyW.SpRI(i).Sp(MyN)
                MyW.SpRJ(i).R(MyN) = MyW.SpRJ(i).Sp(MyN)
            Next

            i = MyW.Nd
            MyW.SpRJ(MyW.Nd).Sp(MyN) = 0  ' assume rock wall has no earth pressure at the end
            MyW.SpRI(i).R(MyN) = MyW.SpRI(i).Sp(MyN)
            MyW.SpRJ(i).R(MyN) = MyW.SpRI(i).Sp(MyN)            ' assume rock wall has no earth pressure at the end

        End If

    End Sub

    Sub PassiveP_Slope_LimitPressures(ByRef MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef R_Side As Integer, ByRef SPImax() As Double, ByRef SPJmax() As Double)
        ' ********************************************************************************
        ' Do not exceed vertical effective pressure at In/Out for active pressure
        ' ********************************************************************************
        Dim i As Integer

        If R_Side = -1 Then
            For i = 0 To MyW.Nd
                MyW.SpLI(i).Sp(MyN) = Min(MyW.SpLI(i).Sp(MyN), SPImax(i))
                MyW.SpLJ(i).Sp(MyN) = Min(MyW.SpLJ(i).Sp(MyN), SPJmax(i))

                MyW.SpLI(i).R(MyN) = MyW.SpLI(i).Sp(MyN)
                MyW.SpLJ(i).R(MyN) = MyW.SpLJ(i).Sp(MyN)
            Next
            i = MyW.Nd
            ' Only this left-side branch zeroes the end J pressure after capping.
            MyW.SpLJ(MyW.Nd).Sp(MyN) = 0  ' assume rock wall has no earth pressure at the end
            MyW.SpLI(i).R(MyN) = MyW.SpLI(i).Sp(MyN)
            MyW.SpLJ(i).R(MyN) = MyW.SpLI(i).Sp(MyN)   ' assume rock wall has no earth pressure at the end
        Else
            For i = 0 To MyW.Nd
                MyW.SpRI(i).Sp(MyN) = Min(MyW.SpRI(i).Sp(MyN), SPImax(i))
                MyW.SpRJ(i).Sp(MyN) = Min(MyW.SpRJ(i).Sp(MyN), SPJmax(i))

                MyW.SpRI(i).R(MyN) = MyW.SpRI(i).Sp(MyN)
                MyW.SpRJ(i).R(MyN) = MyW.SpRJ(i).Sp(MyN)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Re-derives pressures so that the trapezoid force of each interval follows the increase in
    ''' RPS, avoiding jumps between nodes. Nodes run top-down, so the already adjusted J(i-1) feeds
    ''' node i. R is not updated here.
    ''' </summary>
    Sub PassiveP_Slope_AdjustSoilPressuresNetMethod(ByRef MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef R_Side As Integer, ByRef RPS() As Double, ByRef RPSF() As Double)
        ' AVOID jump of soil pressures.... while following the slope condition
        Dim i As Integer
        Dim DSV, Kneg, Sp_OLD As Double
        If R_Side = -1 Then
            i = 0
            MyW.SpLI(i).Sp(MyN) = 0
            MyW.SpLJ(i).Sp(MyN) = 0
            For i = 1 To MyW.Nd
                If RPSF(i) > 0 Then

                    DSV = RPS(i) - RPS(i - 1)

                    ' Kneg is the bottom pressure that makes 0.5*h*(J(i-1) + Kneg) equal DSV.
                    ' Example: RPS rises 10 to 30 over EL 10 to 8 with J(i-1) = 5, so Kneg =
                    ' 2*20/2 - 5 = 15, and a negative result is clipped to 0.
                    Kneg = Max(2 * DSV / (MyW.EL(i - 1) - MyW.EL(i)) - MyW.SpLJ(i - 1).Sp(MyN), 0)
                    Sp_OLD = MyW.SpLI(i).Sp(MyN)

                    If Kneg > 0 Then
                        ' Kneg replaces the old value unless it falls below 0.6 times the ratio of
                        ' the old value. With Sp_OLD = 40 and a ratio of 0.5, 15/40 = 0.375 is not
                        ' below 0.3, so 15 is used. An old value of 0 gives an infinite quotient
                        ' and also takes Kneg.
                        If Kneg / Sp_OLD < 0.6 * RPS(i) / RPSF(i) Then
                            MyW.SpLI(i).Sp(MyN) *= (RPS(i) / RPSF(i))
                        Else
                            MyW.SpLI(i).Sp(MyN) = Kneg  ' found negative side (not safe side method, since it's only to match the slope condition)
                        End If
                    Else
                        MyW.SpLI(i).Sp(MyN) *= (RPS(i) / RPSF(i))
                    End If

                    If MyW.SpLJ(i).SoilIndex(MyN) = MyW.SpLI(i).SoilIndex(MyN) Then
                        MyW.SpLJ(i).Sp(MyN) = MyW.SpLI(i).Sp(MyN)
                    Else
                        MyW.SpLJ(i).Sp(MyN) *= (RPS(i) / RPSF(i))
                    End If
                Else
                    MyW.SpLI(i).Sp(MyN) = 0
                    MyW.SpLJ(i).Sp(MyN) = 0
                End If
            Next

        Else
            i = 0
            MyW.SpRI(i).Sp(MyN) = 0
            MyW.SpRJ(i).Sp(MyN) = 0
            For i = 1 To MyW.Nd

                If RPSF(i) > 0 Then
                    DSV = RPS(i) - RPS(i - 1)
                    Kneg = Max(2 * DSV / (MyW.EL(i - 1) - MyW.EL(i)) - MyW.SpRJ(i - 1).Sp(MyN), 0)
                    Sp_OLD = MyW.SpRI(i).Sp(MyN)

                    If Kneg > 0 Then
                        If Kneg / Sp_OLD < 0.6 * RPS(i) / RPSF(i) Then
                            MyW.SpRI(i).Sp(MyN) *= (RPS(i) / RPSF(i))
                        Else
                            MyW.SpRI(i).Sp(MyN) = Kneg  ' found negative side (not safe side method, since it's only to match the slope condition)
                        End If
                    Else
                        MyW.SpRI(i).Sp(MyN) *= (RPS(i) / RPSF(i))
                    End If

                    If MyW.SpRJ(i).SoilIndex(MyN) = MyW.SpRI(i).SoilIndex(MyN) Then
                        MyW.SpRJ(i).Sp(MyN) = MyW.SpRI(i).Sp(MyN)
                    Else
                        MyW.SpRJ(i).Sp(MyN) *= (RPS(i) / RPSF(i))
                    End If
                Else
                    MyW.SpRI(i).Sp(MyN) = 0
                    MyW.SpRJ(i).Sp(MyN) = 0
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Flattens pressure spikes at interior nodes after skipping the start of the profile. Only
    ''' R_SIDE = 1 selects the right side; any other value works on the left.
    ''' </summary>
    Sub PassiveP_Slope_Wedge_SmoothSpikes(ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef Flimit As Double, ByRef MyW As MOD_WallTemplate.WallResults, ByRef RPS() As Double)
        Dim i0, i, i2 As Integer
        Dim DSV, Kp, Kn As Double

        ' Ensure to skip the first 10 points, because convegence is difficult in a "noisy" wedge area
        i0 = 0
        ' i0 counts positive RPS entries rather than marking an index. Reaching 10 sets it to 11,
        ' so the scan starts at node 12. With fewer positives, i0 is just their count.
        For i = 0 To RPS.GetUpperBound(0)
            If RPS(i) > 0 Then
                i0 += 1
                If i0 = 10 Then
                    i0 = 11
                    Exit For
                End If
            End If
        Next
        i2 = RPS.GetUpperBound(0)

        ' At least one interior node with neighbours on both sides is needed, otherwise nothing is
        ' done.
        If i0 + 1 >= i2 Then Exit Sub

        If R_SIDE = 1 Then
            For i = i0 + 1 To i2 - 1
                ' Smoothing is applied only where the neighbours above and below are in the same
                ' soil and the upper pressure is positive.
                If MyW.SpRJ(i - 1).SoilIndex(MyN) = MyW.SpRI(i + 1).SoilIndex(MyN) Then
                    If MyW.SpRJ(i - 1).Sp(MyN) > 0 Then
                        DSV = MyW.SvR(i, MyN) - MyW.SvR(i - 1, MyN)
                        Kn = Rankine_Kp(MyW.SpRI(i).Fr(MyN), True)
                        Kp = MyW.SpRJ(i - 1).Sp(MyN) + DSV * Kn
                        If MyW.SpRJ(i).Sp(MyN) > Kn * Flimit Then
                            MyW.SpRJ(i).Sp(MyN) = Find_VALinBetweenX(MyW.EL(i), MyW.EL(i - 1), MyW.SpRJ(i - 1).Sp(MyN), MyW.EL(i + 1), MyW.SpRI(i + 1).Sp(MyN))
                            MyW.SpRI(i).Sp(MyN) = MyW.SpRJ(i).Sp(MyN)
                        End If
                    End If
                End If
            Next
        Else
            For i = i0 + 1 To i2 - 1
                If MyW.SpLJ(i - 1).SoilIndex(MyN) = MyW.SpLI(i + 1).SoilIndex(MyN) Then
                    If MyW.SpLJ(i - 1).Sp(MyN) > 0 Then
                        DSV = MyW.SvL(i, MyN) - MyW.SvL(i - 1, MyN)
                        Kn = Rankine_Kp(MyW.SpLI(i).Fr(MyN), True)
                        Kp = MyW.SpLJ(i - 1).Sp(MyN) + DSV * Kn
                        If MyW.SpLJ(i).Sp(MyN) > Kn * Flimit Then
                            MyW.SpLJ(i).Sp(MyN) = Find_VALinBetweenX(MyW.EL(i), MyW.EL(i - 1), MyW.SpLJ(i - 1).Sp(MyN), MyW.EL(i + 1), MyW.SpLI(i + 1).Sp(MyN))
                            MyW.SpLI(i).Sp(MyN) = MyW.SpLJ(i).Sp(MyN)
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the passive force between ELtop and ELbot by sampling pressure at Nslices + 1
    ''' elevations and summing trapezoids. ELtop is expected above ELbot; otherwise DF is negative.
    ''' Example: ELtop = 10, ELbot = 4.5, DZ = 2 gives 5.5/2 = 2.75, rounded to 3 slices of about
    ''' 1.83.
    ''' </summary>
    Function PassiveP_LevelGround(ByRef MyN As Integer, ByRef MyX As Double, ByRef ELtop As Double, ByRef ELbot As Double, ByVal DZ As Double, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Ax As Double, ByRef Ay As Double, ByRef MyW As MOD_WallTemplate.WallInstance, ByVal ELWR As Double, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils() As Soil, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef UseCustomLineMode As Boolean, ByRef MyST As MOD_StageClass.Stage, ByRef P3 As Project3D_Deep) As Double
        Dim ELi As Double
        Dim MyS As Soil
        Dim SVEi, KpF, Ci, Fi As Double
        Dim Nslices As Integer
        Dim I As Integer
        Dim FF(), DF, Uw As Double

        ' DZ = 0 means one slice over the whole depth, so only the top and bottom are sampled.
        If DZ = 0 Then
            Nslices = 1
            DZ = ELtop - ELbot
        Else
            Nslices = (ELtop - ELbot) / DZ
            Nslices = Max(Nslices, 1)
        End If

        PassiveP_LevelGround = 0

        ReDim FF(Nslices)

        For I = 0 To Nslices
            ELi = ELtop - (ELtop - ELbot) * I / Nslices
            MyS = SoilAt_XYZ(MyN, MyX, ELi, DS, MyB, MySoils, tempUserCode, True, UseCustomLineMode, False, False, P3.Slabs, P3)
            Uw = MODwater.Water_UatXYZ(MyN, DS, MyX, 0.0, ELi, DS.ProjectInfo)

            SVEi = SVE(P3.Slabs, MyN, MyX, ELi, ELWR, Uw, MyST, MyB, MyW, True, DS.ProjectInfo.UnitSystem, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)

            ' For soil type 5 with a rock strength model, the Hoek-Brown converter replaces
            ' friction and cohesion using the local effective vertical stress.
            Ci = MyS.c : Fi = MyS.FR
            If MyS.SoilType = 5 Then
                If MyS.RockStrengthModel > 0 Then Call HoekBrownConverter.SetFrictionAndCohesion(MyS, SVEi, tempUserCode.S(0).F_Su, Fi, Ci)
            End If

            KpF = ReturnKP_LevelGround(Fi, MyW, MyST, Ax, Ay)
            ' Passive pressure is effective vertical stress times Kp plus 2c*sqrt(Kp).
            FF(I) = SVEi * KpF + 2 * Ci * Sqrt(KpF)
        Next

        DF = (ELtop - ELbot) / Nslices
        For I = 1 To Nslices
            PassiveP_LevelGround += 0.5 * DF * (FF(I - 1) + FF(I))
        Next
    End Function

    ''' <summary>
    ''' Returns the active force between ELtop and ELbot with the same slicing and trapezoid sum as
    ''' PassiveP_LevelGround, but with Rankine Ka.
    ''' </summary>
    Function ActiveP_LevelGround(ByRef MyN As Integer, ByRef MyX As Double, ByRef ELtop As Double, ByRef ELbot As Double, ByVal DZ As Double, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Ax As Double, ByRef Ay As Double, ByRef MyW As MOD_WallTemplate.WallInstance, ByVal ELWR As Double, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils() As Soil, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef UseCustomLineMode As Boolean, ByRef MyST As MOD_StageClass.Stage, ByRef P3 As Project3D_Deep) As Double
        Dim ELi As Double
        Dim MyS As Soil
        Dim SVEi, KaF, Ci, Fi As Double
        Dim Nslices As Integer
        Dim I As Integer
        Dim FF(), DF, Uw As Double

        If DZ = 0 Then
            Nslices = 1
            DZ = ELtop - ELbot
        Else
            Nslices = (ELtop - ELbot) / DZ
            Nslices = Max(Nslices, 1)
        End If

        ActiveP_LevelGround = 0

        ReDim FF(Nslices)

        For I = 0 To Nslices
            ELi = ELtop - (ELtop - ELbot) * I / Nslices
            MyS = SoilAt_XYZ(MyN, MyX, ELi, DS, MyB, MySoils, tempUserCode, True, UseCustomLineMode, False, False, P3.Slabs, P3)
            Uw = MODwater.Water_UatXYZ(MyN, DS, MyX, 0.0, ELi, DS.ProjectInfo)

            SVEi = SVE(P3.Slabs, MyN, MyX, ELi, ELWR, Uw, MyST, MyB, MyW, True, DS.ProjectInfo.UnitSystem, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)

            Fi = MyS.FR : Ci = MyS.c
            If MyS.SoilType = 5 Then
                If MyS.RockStrengthModel > 0 Then Call HoekBrownConverter.SetFrictionAndCohesion(MyS, SVEi, tempUserCode.S(0).F_Su, Fi, Ci)
            End If
            KaF = Rankine_Ka(Fi, True)
            ' Active pressure is effective vertical stress times Ka minus 2c*sqrt(Ka), clipped at
            ' zero so cohesion never produces tension.
            FF(I) = Max(SVEi * KaF - 2 * Ci * Sqrt(KaF), 0)
        Next

        DF = (ELtop - ELbot) / Nslices
        For I = 1 To Nslices
            ActiveP_LevelGround += 0.5 * DF * (FF(I - 1) + FF(I))
        Next
    End Function

End Module
