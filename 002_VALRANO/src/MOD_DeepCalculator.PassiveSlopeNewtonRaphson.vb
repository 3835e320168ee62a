Imports VALRANO.ModMain

Partial Module MOD_DeepCalculator


#Region "Passive P - Slope"



    ''' <summary>
    ''' Finds the passive resistance at each wall node below the top elevation for sloped ground. It
    ''' then builds the cumulative soil-plus-surcharge resistance down the wall and limits the wall
    ''' soil pressures to it. The left side is used when R_Side &lt;= 0.
    ''' </summary>
    Public Sub Calculate_PassiveP_Slope_Wall_NewtonRapsonOpt(ByVal MyN As Integer, ByVal R_Side As Integer, ByRef myW As WallResults, ByRef GWT As GroundWaterStageData, ByRef MyST As Stage, ByRef MySTF As Stage, ByRef MyB As Boring, ByVal PlaceInArray As Boolean, ByRef PP() As Double, ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseOptimizationB As Boolean, ByRef UseCustomLineMode As Boolean, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)

        'This is a new version of the Passive P calc equation.  Rather than performing the mobilized
        'passive wedge algorithm at every incremented node, this one only uses the Newton-Rapson
        'technique to find the shortest length of passive wedge over each wedge block.

        Dim TOL3 As Double = 0.0005
        Dim TOLER As Double = 1.0
        Dim ICount As Integer = 0
        Dim j As Double

        'Initialize the LOG arrays
        Dim nCT As Double = myW.Nd
        Dim LAP_LOG(nCT) As Double
        Dim A_LOG(nCT) As Double
        Dim RESIST_KP_LOG(nCT) As Double

        Dim RESOLUTION_IN_FT As Double = 1 / DS.ProjectInfo.ConvC

        'Get the Left Right Ground Water Elevation 
        Dim RWL, LWL As Double
        MyST.GetLeftRightWaterElev(RWL, LWL, myW.x)

        'Set the Maximum depth  to Wall Excavation OR Ground Surface
        Dim PTatWall As NODE
        Dim TOPEL, AT_MAXDEPTH_FOR_THIS_SIDE As Double

        If R_Side <= 0 Then
            TOPEL = MyST.SurfaceL(UBound(MyST.SurfaceL)).Y
            PTatWall.X = myW.x
        Else
            TOPEL = MyST.SurfaceR(0).Y
            PTatWall.X = MyST.SurfaceR(0).X
        End If
        Dim MyI As Integer = Find_iAtEL(myW, TOPEL)
        ' Find_iAtEL can return a negative index, so it is clamped to the first node.
        MyI = Math.Max(MyI, 0)

        Dim ELwall As Double = myW.EL(MyI)
        If ELwall < MyST.SurfaceR(0).Y Then
            AT_MAXDEPTH_FOR_THIS_SIDE = MyST.SurfaceR(0).Y - ELwall
        End If

        'No passive resistance above the top elevation
        For j = 0 To MyI
            RESIST_KP_LOG(j) = 0
        Next

        Dim PTmin(myW.Nd) As Dpoint

        If R_Side <= 0 Then
            'FILL BEHIND WALL - Left Side
            For j = MyI + 1 To myW.Nd
                PTatWall.Y = myW.EL(j)
                If myW.SpLI(j).SoilIndex(MyN) = myW.SpLJ(j).SoilIndex(MyN) Then
                Else
                    ' The soil index differs on the two sides of this node, so it sits on a layer
                    ' boundary. The elevation is nudged by 1e-8 so the wedge is not evaluated
                    ' exactly on the boundary. The weaker of the two friction angles is passed in.
                    PTatWall.Y += 0.00000001
                End If
                'Solve for this soil layer Passive force - in lbs per FT run of wall
                RESIST_KP_LOG(j) = Calculate_RpassAtElevationNewton(MyN, myW, GWT, PTatWall, TOPEL, R_Side, MyST, MySTF, MyB, MySoils, tempUserCode, DS, UseCustomLineMode, Math.Min(myW.SpLI(j).Fr(MyN), myW.SpLJ(j).Fr(MyN)), TOL3, PTmin(j), Winst, P3)
                LAP_LOG(j) = PTmin(j).X
            Next

        Else
            'FILL BEHIND WALL - Right Side
            For j = MyI + 1 To myW.Nd
                PTatWall.Y = myW.EL(j)

                If myW.SpRI(j).SoilIndex(MyN) = myW.SpRJ(j).SoilIndex(MyN) Then
                Else
                    ' Same boundary nudge as on the left side. The weaker friction angle of the
                    ' two layers is used.
                    PTatWall.Y += 0.00000001
                End If
                'Solve for this soil layers Passive force in lbs per FT run Of wall
                RESIST_KP_LOG(j) = Calculate_RpassAtElevationNewton(MyN, myW, GWT, PTatWall, TOPEL, R_Side, MyST, MySTF, MyB, MySoils, tempUserCode, DS, UseCustomLineMode, Math.Min(myW.SpRI(j).Fr(MyN), myW.SpRJ(j).Fr(MyN)), TOL3, PTmin(j), Winst, P3)
                LAP_LOG(j) = PTmin(j).X
            Next
        End If 'If R_side <=0 Then

        Call Resist_Kp(MyN, myW, R_Side)


        Dim Kp_Right_L(myW.Nd), Kp_Right_R(myW.Nd), Kp_Right_Up(myW.Nd), Kp_Right_UpR(myW.Nd) As Double
        Dim Force_Right_Rx(myW.Nd) As Double

        Dim Force_Add As Double
        Dim LevelGroundOutA, LevelGroundOutB As Double

        Dim PA_soil As Stage = New Stage
        Dim ELsurfLoadPA = SoilForceOnWallSide(myW, MyN, 0, myW.Nd, True, R_Side, False, 0)
        If R_Side = -1 Then

            Dim ELsurfHP, CELsurf As Double
            CELsurf = MyST.SurfaceL(UBound(MyST.SurfaceL)).Y
            'Find highest point on the SURFACE 
            ELsurfHP = CELsurf
            For j = 1 To MyST.SurfaceL.GetUpperBound(0)
                ELsurfHP = Math.Max(ELsurfHP, MyST.SurfaceL(j).Y)
            Next

            'Compute the Surcharge Resistance- top is at SURFACE
            'This call only needs to be made IF the wall top is lower than the surface
            Dim RSurcharge As Double
            If MyST.WallTopActive < CELsurf Then
                RSurcharge = PassiveP_LevelGround(MyN, MyST.SurfaceL(UBound(MyST.SurfaceL)).X, CELsurf, MyST.WallTopActive, 0.25, DS, LevelGroundOutA, LevelGroundOutB, Winst, LWL, MyB, MySoils, tempUserCode, UseCustomLineMode, MyST, P3)
            End If
            ReDim PA_soil.SurfaceL(1)
            PA_soil.SurfaceL(0).X = MyST.SurfaceL(0).X
            PA_soil.SurfaceL(0).Y = CELsurf
            PA_soil.SurfaceL(1).X = MyST.SurfaceL(UBound(MyST.SurfaceL)).X
            PA_soil.SurfaceL(1).Y = CELsurf
            'ok - Apply the surcharge Free water term from the 
            'active soil Pressure analysis
            Dim PA_KA, PA_Pres_from_surcharge As Double
            For j = 0 To myW.Nd
                If myW.EL(j) <= CELsurf Then
                    ' Rankine Kp = (1 + sin phi) / (1 - sin phi), with phi in radians. phi = 30
                    ' degrees gives Kp = 3.
                    PA_KA = (1 + Math.Sin(myW.SpLI(j).Fr(MyN))) / (1 - Math.Sin(myW.SpLI(j).Fr(MyN)))
                    PA_Pres_from_surcharge = SVE(P3.Slabs, MyN, myW.x, myW.EL(j), RWL, myW.WpresL(j, MyN), PA_soil, MyB, Winst, True, MyU,
                                                   MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    'Notice this is the increase pressure from the surcharge
                    'This is the Kp * FreeWater + c sq ( Kp)
                    Kp_Right_L(j) = PA_Pres_from_surcharge * PA_KA + 2 * myW.SpLI(j).c(MyN) * Math.Sqrt(PA_KA)
                    PA_KA = (1 + Math.Sin(myW.SpLJ(j).Fr(MyN))) / (1 - Math.Sin(myW.SpLJ(j).Fr(MyN)))
                    Kp_Right_R(j) = PA_Pres_from_surcharge * PA_KA + 2 * myW.SpLJ(j).c(MyN) * Math.Sqrt(PA_KA)
                End If
            Next

            'If the highest ground surface is at or above the surface at the wall,
            'the pressures are also computed up to that highest surface.
            If ELsurfHP >= CELsurf Then
                PA_soil.SurfaceL(0).X = MyST.SurfaceL(0).X
                PA_soil.SurfaceL(0).Y = ELsurfHP
                PA_soil.SurfaceL(1).X = MyST.SurfaceL(UBound(MyST.SurfaceL)).X
                PA_soil.SurfaceL(1).Y = ELsurfHP

                'ok - Apply the surcharge Free water term from the 
                'active soil Pressure analysis
                For j = 0 To myW.Nd
                    If myW.EL(j) <= ELsurfHP Then
                        ' The upper-surface arrays use the level-ground Kp rather than the Rankine
                        ' value used in the first pass.
                        PA_KA = ReturnKP_LevelGround(myW.SpLI(j).Fr(MyN), Winst, MyST, LevelGroundOutA, LevelGroundOutB) 'PassiveKp in soils layer for this node EL.
                        PA_Pres_from_surcharge = SVE(P3.Slabs, MyN, myW.x, myW.EL(j), RWL, myW.WpresL(j, MyN), PA_soil, MyB, Winst, True, MyU,
                                                       MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                        'Notice this is the increase pressure from the surcharge
                        'This is the Kp * FreeWater + c sq ( Kp)
                        Kp_Right_Up(j) = PA_Pres_from_surcharge * PA_KA + 2 * myW.SpLI(j).c(MyN) * Math.Sqrt(PA_KA)
                        PA_KA = ReturnKP_LevelGround(myW.SpLJ(j).Fr(MyN), Winst, MyST, LevelGroundOutA, LevelGroundOutB) 'PassiveKp in soils layer for this node EL.
                        'Notice this is the increase pressure from the surcharge
                        'This is the Kp * FreeWater + c sq ( Kp)
                        Kp_Right_UpR(j) = PA_Pres_from_surcharge * PA_KA + 2 * myW.SpLJ(j).c(MyN) * Math.Sqrt(PA_KA)
                    End If
                Next
            End If


            'Record deltaL(0) as  zero - then go the rest of the way down the wall
            Force_Right_Rx(0) = 0.0
            For j = 1 To myW.Nd
                ' Trapezoid rule between node j-1 and node j, using the lower-layer pressure at
                ' the upper node and the upper-layer pressure at the lower node. For example, 2 ft
                ' between nodes with pressures 200 and 300 adds 2 * 250 = 500 per ft run.
                Force_Add = (myW.EL(j - 1) - myW.EL(j)) * (Kp_Right_R(j - 1) + Kp_Right_L(j)) / 2
                Force_Right_Rx(j) = Force_Right_Rx(j - 1) + Force_Add
            Next
            'Now add the Surcharge Term from the excavation level all the way down the wall

            If RSurcharge > 0 Then
                ' The surcharge resistance is added as one constant to every node from the
                ' excavation index down.
                For j = myW.iExc(MyN) To myW.Nd
                    Force_Right_Rx(j) += RSurcharge
                Next
            End If

        Else

            Dim ELsurfHP, CELsurf As Double
            CELsurf = MyST.SurfaceR(0).Y
            'Find highest point on the SURFACE 
            ELsurfHP = CELsurf
            For j = 1 To MyST.SurfaceR.GetUpperBound(0)
                ELsurfHP = Math.Max(ELsurfHP, MyST.SurfaceR(j).Y)
            Next

            'Compute the Surcharge Resistance- top is at RIGHT SURFACE
            'This call only needs to be made IF the wall top is lower than the surface
            Dim RSurcharge As Double
            If MyST.WallTopActive < MyST.SurfaceR(0).Y Then
                'Compute the Surcharge
                RSurcharge = PassiveP_LevelGround(MyN, MyST.SurfaceR(0).X, MyST.SurfaceR(0).Y, MyST.WallTopActive, 0.25, DS, LevelGroundOutA, LevelGroundOutB, Winst, LWL, MyB, MySoils, tempUserCode, UseCustomLineMode, MyST, P3)

            End If
            ReDim PA_soil.SurfaceR(1)
            PA_soil.SurfaceR(0).X = MyST.SurfaceR(0).X
            PA_soil.SurfaceR(0).Y = CELsurf
            PA_soil.SurfaceR(1).X = MyST.SurfaceR(UBound(MyST.SurfaceR)).X
            PA_soil.SurfaceR(1).Y = CELsurf

            'ok - Apply the surcharge Free water term from the 
            'active soil Pressure analysis
            Dim PA_KA, PA_Pres_from_surcharge As Double
            For j = 0 To myW.Nd
                If myW.EL(j) <= CELsurf Then
                    PA_KA = (1 + Math.Sin(myW.SpRI(j).Fr(MyN))) / (1 - Math.Sin(myW.SpRI(j).Fr(MyN)))
                    ' The right side is evaluated at the wall's right face, x = Winst.X +
                    ' Winst.W().
                    PA_Pres_from_surcharge = SVE(P3.Slabs, MyN, Winst.X + Winst.W(), myW.EL(j), LWL, myW.WpresR(j, MyN), PA_soil, MyB, Winst, True, MyU,
                                                   MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    'Notice this is the increase pressure from the surcharge
                    'This is the Kp * FreeWater + c sq ( Kp)
                    Kp_Right_L(j) = PA_Pres_from_surcharge * PA_KA + 2 * myW.SpRI(j).c(MyN) * Math.Sqrt(PA_KA)
                    PA_KA = (1 + Math.Sin(myW.SpRJ(j).Fr(MyN))) / (1 - Math.Sin(myW.SpRJ(j).Fr(MyN)))
                    Kp_Right_R(j) = PA_Pres_from_surcharge * PA_KA + 2 * myW.SpRJ(j).c(MyN) * Math.Sqrt(PA_KA)

                End If
            Next

            'If the highest ground surface is at or above the surface at the wall,
            'the pressures are also computed up to that highest surface.
            If ELsurfHP >= CELsurf Then

                PA_soil.SurfaceR(0).X = MyST.SurfaceR(0).X
                PA_soil.SurfaceR(0).Y = ELsurfHP
                PA_soil.SurfaceR(1).X = MyST.SurfaceR(UBound(MyST.SurfaceR)).X
                PA_soil.SurfaceR(1).Y = ELsurfHP

                'ok - Apply the surcharge Free water term from the 
                'active soil Pressure analysis
                For j = 0 To myW.Nd
                    If myW.EL(j) <= ELsurfHP Then
                        PA_KA = ReturnKP_LevelGround(myW.SpRI(j).Fr(MyN), Winst, MyST, LevelGroundOutA, LevelGroundOutB) 'PassiveKp in soils layer for this node EL.

                        PA_Pres_from_surcharge = SVE(P3.Slabs, MyN, Winst.X + Winst.W(), myW.EL(j), LWL, myW.WpresR(j, MyN), PA_soil, MyB, Winst, True, MyU,
                                                       MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)


                        'Notice this is the increase pressure from the surcharge
                        'This is the Kp * FreeWater + c sq ( Kp)
                        Kp_Right_Up(j) = PA_Pres_from_surcharge * PA_KA + 2 * myW.SpRI(j).c(MyN) * Math.Sqrt(PA_KA)
                        PA_KA = ReturnKP_LevelGround(myW.SpRJ(j).Fr(MyN), Winst, MyST, LevelGroundOutA, LevelGroundOutB) 'PassiveKp in soils layer for this node EL.
                        'Notice this is the increase pressure from the surcharge
                        'This is the Kp * FreeWater + c sq ( Kp)
                        Kp_Right_UpR(j) = PA_Pres_from_surcharge * PA_KA + 2 * myW.SpRJ(j).c(MyN) * Math.Sqrt(PA_KA)
                    End If
                Next
            End If


            'Record deltaL(0) as  zero - then go the rest of the way down the wall
            Force_Right_Rx(0) = 0.0

            ' On the right side the force stays zero down to the node at the right surface
            ' elevation, and integration starts below it.
            Dim TopJ As Integer = Find_iAtEL(myW, CELsurf)
            TopJ = Math.Max(TopJ, 0)

            For j = TopJ + 1 To myW.Nd
                Force_Add = (myW.EL(j - 1) - myW.EL(j)) * (Kp_Right_R(j - 1) + Kp_Right_L(j)) / 2
                Force_Right_Rx(j) = Force_Right_Rx(j - 1) + Force_Add
            Next
            'Now add the Surcharge Term from the excavation level all the way down the wall

            If RSurcharge > 0 Then
                For j = myW.iExc(MyN) To myW.Nd
                    Force_Right_Rx(j) += RSurcharge
                Next
            End If

        End If 'R-side and L-side

        ' The pressure rating method adjusts pressures node by node. The net method adjusts them
        ' and then scales the whole side so the total force does not exceed the total resistance.
        If MyST.WedgeSettings.UsePressureRatingMethod Then
            PassiveP_Slope_AdjustSoilPressures(MyN, myW, MyI, R_Side, RESIST_KP_LOG, Force_Right_Rx, MyST, LAP_LOG, Winst, P3)
        Else
            PassiveP_Slope_AdjustSoilPressuresNetMethod(MyN, myW, R_Side, RESIST_KP_LOG, Force_Right_Rx)
            'Now if Force > Resist 
            Dim Force_Rx_temp(myW.Nd) As Double
            Set_SoilForceArray(Force_Rx_temp, myW, R_Side, MyN)
            ' Both values are rounded to 3 decimals so tiny differences do not trigger scaling.
            ' For example, a resistance of 800 against a force of 1000 scales all passive
            ' pressures by 0.8.
            If Math.Round(Force_Rx_temp(myW.Nd), 3) > Math.Round(RESIST_KP_LOG(myW.Nd), 3) Then
                Dim FsafestAll As Double = RESIST_KP_LOG(myW.Nd) / Force_Rx_temp(myW.Nd)
                'Now - set the factor to fsafest all * the SoilForce force and pressure.
                Call Multiply_PassPressures(myW, R_Side, MyN, FsafestAll)
            End If
        End If

        If Math.Round(ELsurfLoadPA, 4) = Math.Round(Force_Right_Rx(myW.Nd), 4) Then
            PassiveP_Slope_LimitPressures(MyN, myW, R_Side, Kp_Right_Up, Kp_Right_UpR)
        Else
            Exit Sub

        End If

    End Sub 'Calculate_PassiveP_Slope_Wall_NewtonRapsonOpt


    ''' <summary>
    ''' Returns the lowest passive resistance over wedge exits on the ground surface for the node at
    ''' PTatWall. PTcrit receives the critical exit point. Zero means no valid wedge was found.
    ''' </summary>
    Public Function Calculate_RpassAtElevationNewton(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef GWT As GroundWaterStageData, ByRef PTatWall As NODE, ByRef TOPEL As Double, ByRef R_Side As Integer, ByRef MyST As Stage, ByRef MySTF As Stage, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef FRrad As Double, ByRef TOLER As Double, ByRef PTcrit As Dpoint, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)

        'This is a new version of the Passive P calc equation.  Rather than performing the mobilized
        'passive wedge algorithm at every incremented node, this one only uses the Newton-Rapson
        'technique to find the shortest length of passive wedge over each wedge block.

        'Return value is the lowest passive resistance found along the ground surface.

        Dim Rx As Double
        Dim nF As Integer
        Dim FRadUse As Boolean
        Dim RxJ0 As Double

        Dim MyMAX_ComputeNODES As Double = 20
        Dim RMIN, RMAX, DeltaElevation As Double

        Dim ELtop As Double
        Dim RIGHTTopELInterval As Double

        'Set up for the Equation lengths 
        RMIN = MyST.WedgeSettings.Wedge_PASmin
        RMAX = MyST.WedgeSettings.Wedge_PASmax
        If RMIN = 0 Then
            RMIN = 0.75
        End If
        ' These lines make RMAX larger than RMIN, so the search range has a width above zero. For
        ' example, 0 and 0 become RMIN 0.75 and RMAX 0.85, which is then scaled to 1.0625.
        RMAX = Math.Max(RMAX, RMIN)
        If RMAX = RMIN Then
            RMAX = RMIN + 0.1
        End If

        RMAX = Math.Max(RMIN, 1.25 * RMAX)
        ELtop = MyST.SurfaceR(0).Y
        ' This is the height from this node up to the top elevation, and it is used for both
        ' sides.
        RIGHTTopELInterval = (TOPEL - PTatWall.Y)


        'Initialize the first NODE
        Dim ObjIND As Integer = -1
        Dim CountOS As Integer = 0
        Dim LIST_PTmin As List(Of Dpoint)
        Dim LIST_Rx_Ka As List(Of Double)
        Dim MIN_RXKa As Double
        Do
            'Compute the x range on the surface for the passive wedge lengths
            Dim DX_avg_from_Ka As Double = RIGHTTopELInterval * RMIN * Math.Tan(0.7853981633974483 + FRrad / 2)
            Dim DX_MAXfrom_Ka As Double = RIGHTTopELInterval * RMAX * Math.Tan(0.7853981633974483 + FRrad / 2)
            If R_Side <= 0 Then
                DX_avg_from_Ka = PTatWall.X - DX_avg_from_Ka
                DX_MAXfrom_Ka = PTatWall.X - DX_MAXfrom_Ka

            Else
                DX_avg_from_Ka = PTatWall.X + DX_avg_from_Ka
                DX_MAXfrom_Ka = PTatWall.X + DX_MAXfrom_Ka
            End If

            LIST_PTmin = New List(Of Dpoint)
            LIST_PTmin = StageSurfaceAssemblePointList(MyST, Winst, DX_avg_from_Ka, DX_MAXfrom_Ka, R_Side, R_Side, P3)

            LIST_Rx_Ka = New List(Of Double)
            For J As Integer = 0 To LIST_PTmin.Count - 1
                DeltaElevation = RT_PassPT_Dx(TOPEL, PTatWall, LIST_PTmin(J), MyMAX_ComputeNODES)
                Dim RxPT As Double = Rx_Pass_PT(MyN, MyW, GWT, R_Side, PTatWall.Y, PTatWall.X, LIST_PTmin(J), MyST, MySTF, MyB, 0, DeltaElevation, 0, nF, MySoils, tempUserCode, DS, UseCustomLineMode, Winst, P3)
                'Only place array values if the structure is above the node
                If nF > 1 Then
                    LIST_Rx_Ka.Add(RxPT)
                    FRadUse = True
                Else
                    LIST_Rx_Ka.Add(-1)
                End If

            Next
            ' This is a sentinel larger than any expected resistance, so the first valid candidate
            ' replaces it.
            MIN_RXKa = 1000000000000000
            If FRadUse = True Then
                For IB_R As Integer = 0 To LIST_PTmin.Count - 1
                    If LIST_Rx_Ka(IB_R) >= 0 Then
                        If LIST_Rx_Ka(IB_R) < MIN_RXKa Then
                            ObjIND = IB_R
                            MIN_RXKa = LIST_Rx_Ka(IB_R)
                        End If
                    End If
                Next
            End If

            ' No candidate had nF > 1, so Rx is never set and the function returns zero.
            If FRadUse = False Then
                GoTo NOTVALID
            End If

            'If the minimum is at the far end of the range, widen the range and search again
            If ObjIND = If(R_Side <= 0, 0, LIST_PTmin.Count - 1) Then
                RMAX *= 1.5
                CountOS += 1
                FRadUse = False
                If CountOS = 3 Then
                    Exit Do
                End If
            Else
                Exit Do
            End If

        Loop

        ' RxJ0 starts at the first positive candidate. PTcrit starts there and is moved when a
        ' later nonnegative candidate is lower.
        Dim Ind1 As Integer = 0
        For J As Integer = 0 To LIST_PTmin.Count - 1
            If LIST_Rx_Ka(J) > 0 Then
                RxJ0 = LIST_Rx_Ka(J)
                Ind1 = J
                PTcrit.X = LIST_PTmin(J).X
                PTcrit.Y = LIST_PTmin(J).Y
                Exit For
            End If
        Next
        Dim Ind2 As Integer = Ind1 + 1
        For J As Integer = Ind2 To LIST_PTmin.Count - 1
            If LIST_Rx_Ka(J) >= 0 And LIST_Rx_Ka(J) < RxJ0 Then
                Ind1 = J
                RxJ0 = LIST_Rx_Ka(J)
                PTcrit.X = LIST_PTmin(J).X
                PTcrit.Y = LIST_PTmin(J).Y
            End If
        Next

        'Pick the neighbour with the lower resistance as the other end of the search interval
        If Ind1 = 0 Then
            Ind2 = 1
        ElseIf Ind1 = LIST_Rx_Ka.Count - 1 Then
            Ind2 = LIST_Rx_Ka.Count - 2
        Else
            If LIST_Rx_Ka(Ind1 - 1) < LIST_Rx_Ka(Ind1 + 1) Then
                Ind2 = Ind1 - 1
            Else
                Ind2 = Ind1 + 1
            End If
        End If

        Dim RxJ4 As Double
        RxJ0 = LIST_Rx_Ka(Ind1)
        RxJ4 = LIST_Rx_Ka(Ind2)

        Dim PTI0, PTI2, PTI4 As Dpoint
        PTI0.X = LIST_PTmin(Ind1).X
        PTI0.Y = LIST_PTmin(Ind1).Y
        PTI4.X = LIST_PTmin(Ind2).X
        PTI4.Y = LIST_PTmin(Ind2).Y

        Dim ICount As Integer = 50
        Dim ICount2 As Integer = -1
        Dim ICount3 As Integer = 3
        'PTI2 = The surface point at % distance between PT0 and PT4
        PTI2 = SplitSurfacePointMiddle(PTI0, PTI4)
        'Now we can compute the Rpass at each point
        DeltaElevation = RT_PassPT_Dx(TOPEL, PTatWall, PTI2, MyMAX_ComputeNODES)
        Dim RXJ2 As Double = Rx_Pass_PT(MyN, MyW, GWT, R_Side, PTatWall.Y, PTatWall.X, PTI2, MyST, MySTF, MyB, 0, DeltaElevation, 0, nF, MySoils, tempUserCode, DS, UseCustomLineMode, Winst, P3)
        'Starting up the four quadrant Bisectional Method search for the 
        'Critical lower minimal Passive Force
        Dim PTI1, PTI3 As Dpoint
        Dim RDT As Double

        ' This is an interval-halving search between PTI0 and PTI4 with PTI2 as the current best.
        ' Each pass tests the midpoints on both sides of PTI2 and keeps the half holding the lower
        ' value, so the interval halves every pass.
        Do
            ICount2 += 1
            PTI3 = SplitSurfacePointMiddle(PTI0, PTI2)
            DeltaElevation = RT_PassPT_Dx(TOPEL, PTatWall, PTI3, MyMAX_ComputeNODES)
            Dim RXJ3 As Double = Rx_Pass_PT(MyN, MyW, GWT, R_Side, PTatWall.Y, PTatWall.X, PTI3, MyST, MySTF, MyB, 0, DeltaElevation, 0, nF, MySoils, tempUserCode, DS, UseCustomLineMode, Winst, P3)
            PTI1 = SplitSurfacePointMiddle(PTI4, PTI2)
            DeltaElevation = RT_PassPT_Dx(TOPEL, PTatWall, PTI1, MyMAX_ComputeNODES)
            Dim RXJ1 As Double = Rx_Pass_PT(MyN, MyW, GWT, R_Side, PTatWall.Y, PTatWall.X, PTI1, MyST, MySTF, MyB, 0, DeltaElevation, 0, nF, MySoils, tempUserCode, DS, UseCustomLineMode, Winst, P3)

            If RXJ3 < RXJ1 Then
                'Put PT2 at OBJ4
                PTI4.X = PTI2.X
                PTI4.Y = PTI2.Y
                If RXJ3 <= RXJ2 Then
                    RXJ2 = RXJ3
                    'put PT3 at OBJ2
                    PTI2.X = PTI3.X
                    PTI2.Y = PTI3.Y
                    PTcrit.X = PTI2.X
                    PTcrit.Y = PTI2.Y
                End If
            Else
                'Put OBJ2 at OBJ0
                PTI0.X = PTI2.X
                PTI0.Y = PTI2.Y
                If RXJ1 <= RXJ2 Then
                    RXJ2 = RXJ1
                    'put PT1 at OBJ2
                    PTI2.X = PTI1.X
                    PTI2.Y = PTI1.Y
                    PTcrit.X = PTI2.X
                    PTcrit.Y = PTI2.Y
                End If
            End If
            'Now solve for R(PT2)
            If nF > 1 Then
                ' A zero resistance leaves the loop with Rx still unset, so the function returns
                ' zero.
                If RXJ2 = 0 Then
                    Exit Do
                End If

                ' Convergence is tested only after more than ICount3 (3) passes. With TOLER =
                ' 0.0005, RxJ0 = 1000 and RXJ2 = 999.6 gives 0.4 / 999.6 = 0.0004, which counts as
                ' converged.
                If RXJ2 <= RxJ0 And ICount2 > ICount3 Then
                    RDT = RxJ0 - RXJ2
                    PTcrit.X = PTI2.X
                    PTcrit.Y = PTI2.Y
                    If Math.Abs(RDT / RXJ2) < TOLER And ICount2 > ICount3 Then
                        Rx = RXJ2
                        Exit Do
                    Else
                        RxJ0 = RXJ2
                    End If
                End If
            Else
                ' nF here comes from the last Rx_Pass_PT call (the PTI1 point). If that wedge is
                ' not valid, the best value so far is returned.
                Rx = RxJ0
                Exit Do
            End If
            ' This caps the search at 50 passes and returns the lower of the current and previous
            ' best.
            If ICount2 > ICount Then
                Rx = Math.Min(RXJ2, RxJ0)
                Exit Do
            End If

        Loop
NOTVALID:

        Return Rx
    End Function 'Calculate_RpassAtElevationNewton


    ''' <summary>
    ''' nF is the node count for the wedge (20 at the callers), not the wedge count returned by
    ''' Rx_Pass_PT. For example, a height of 10 and a horizontal offset of 12 give Min(0.5, 0.2) =
    ''' 0.2. The result is zero when PT is directly above the wall point.
    ''' </summary>
    Public Function RT_PassPT_Dx(ByRef TOPEL As Double, ByRef PTatWall As NODE, ByRef PT As Dpoint, ByRef nF As Integer) As Double

        'The smaller of the vertical and the horizontal step for the point PT
        Dim DX1 As Double = (TOPEL - PTatWall.Y) / nF
        Dim DX2 As Double = Math.Abs(PT.X - PTatWall.X) / (3 * nF)

        Return Math.Min(DX1, DX2)

    End Function

    Public Function StageSurfaceAssemblePointList(ByRef ST As Stage, ByRef MyW As WallInstance, ByRef x1 As Double, ByRef x2 As Double,
ByRef LookDirect1 As Integer, ByRef MySide As Integer, ByRef P3 As Project3D_Deep) As List(Of Dpoint)
        '*********************************************************************
        '*  FUNCTION:       StageSurfaceAssemblePointList                    *
        '*  INPUT:          ST - stage, X1 and X2 the ends of the interval   *
        '*  OUTPUT:         list of the stage surface points between X1 and X2
        '*                  on the side MySide, split into five segments     *
        '**********************************************************************

        Dim LIST_PT_L_R = New List(Of Dpoint)

        Dim XM1_L = x1
        Dim XM1_R = x2
        ' The ends are ordered so the list runs left to right on either side.
        If XM1_L > XM1_R Then SwapValues(XM1_L, XM1_R)

        Dim YInt_L = Y_Surface(-1, XM1_L, ST, MyW, P3, False)
        Dim YInt_R = Y_Surface(-1, XM1_R, ST, MyW, P3, False)

        If MySide <= 0 Then
            StageSurfacePointListAddPTS(ST.SurfaceL, LIST_PT_L_R, XM1_L, XM1_R, YInt_L, YInt_R, LookDirect1)

        Else

            StageSurfacePointListAddPTS(ST.SurfaceR, LIST_PT_L_R, XM1_L, XM1_R, YInt_L, YInt_R, LookDirect1)
        End If

        ' The interval is split into five equal segments.
        Dim SegmentLength As Double = (XM1_R - XM1_L) / 5
        SplitSurfacePointList(LIST_PT_L_R, SegmentLength)

        Return LIST_PT_L_R
    End Function


#End Region

End Module
