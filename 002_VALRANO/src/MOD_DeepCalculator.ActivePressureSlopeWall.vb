Imports VALRANO.ModMain
Imports VALRANO.MOD_BasicGeoTech
Imports VALRANO.MODwater
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.Reports
Imports VALRANO.MODsoils
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_Walls
Imports VALRANO.MOD_wallloadClass
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_TempTools
Imports VALRANO.MODDeepCalculator
Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.MOD_BoringClass


Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' MyN selects the stage column in the wall arrays, and DR_Side picks the driving side: 1 for
    ''' right, -1 for left. UseOptimizationB is ByRef and can be cleared here. TXT_Up and MyScratch
    ''' may be Nothing and are checked before most uses.
    ''' </summary>
    Public Sub Calculate_ActiveP_Slope_Wall(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef myW As WallResults, ByRef GWT As GroundWaterStageData, ByRef MyST As Stage, ByRef MySTF As Stage, ByRef MyB As Boring, ByVal PlaceInArray As Boolean, ByRef PA() As Double, ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseOptimizationB As Boolean, ByRef TXT_Up As System.Windows.Forms.TextBox, ByRef UseCustomLineMode As Boolean, ByRef MyWinst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        ' The outer loop exists only for the retry at the end; every other path leaves through the
        ' Exit Do after the scaling. As in VB, locals declared here without an initializer keep
        ' their values across passes, while the sized arrays are created fresh.
        Do
            'this version of DEEPEX will try to find the shortest wedge for the tailwater condition (most conservative active force calc)
            Dim Wt, Wtmin, Wtmax As Double
            Dim i, j, iwst As Integer
            Dim dw, Wres As Double
            Dim Wdz, DRWP1(0 To myW.Nd) As Double
            ' In optimized mode, this is the number of trials below the running maximum that a
            ' node's sweep allows before it stops.
            Dim L5 As Integer = 10
            Dim n As Integer = 0
            ' Width of the best wedge, measured horizontally from the reference X to the toe. It
            ' starts at 0 and carries from node to node, feeding the 1.4x cap and the optimized
            ' window of the next node.
            Dim mac As Double
            Dim WLeft, WR As Double
            Dim High As Double
            Dim Highest As Integer
            Dim WaterUnitWt, dhw As Double
            Dim Wrat As Double
            Dim Msg1 As String

            Dim ma1 As Double = 0.75 'to be the inverse of passive wedge ratios of 1 vert to 1.25*howizontal
            Dim ma2 As Double = 1.25 'to be the inverse of passive wedge ratios of 1 vert to 0.75 *howizontal
            ' Stage settings replace the defaults. A zero minimum falls back to 0.75, and the
            ' maximum is raised to at least the minimum so the window never inverts: settings of 0
            ' and 0.5 become 0.75 and 0.75.
            ma1 = MyST.WedgeSettings.Wedge_ACTmin
            ma2 = MyST.WedgeSettings.Wedge_ACTmax
            If ma1 = 0 Then ma1 = 0.75
            ma2 = Math.Max(ma2, ma1)

            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("        ACTIVE PRESSURES DUE TO SOIL BASED ON A SLICE INTERGRATION METHOD")
            ' Water elevations on each side at the wall X; WLeft feeds the left reference profile
            ' and WR the right.
            Call MyST.GetLeftRightWaterElev(WLeft, WR, myW.x)

            Dim ma1_o As Double
            Dim ma2_o As Double
            ' Keeps the starting multipliers. Without optimization each node restarts from them,
            ' so widening at one node does not carry to the next; with optimization, widened
            ' limits persist down the wall.
            ma1_o = ma1
            ma2_o = ma2


            Select Case DR_Side
                Case Is = 1
                    ' Set locations of search limits
                    'first: find the wall station with the top of wall
                    iwst = Find_iAtEL(myW, MyST.SurfaceR(0).Y) 'find the wall point at elevation of surface
                    ' Clamps a negative index to the top node so the loops below stay in range.
                    iwst = Math.Max(iwst, 0)
                    ' Nodes at or above the ground surface carry no wedge force.
                    For i = 0 To iwst 'set the active loads to 0
                        DRWP1(i) = 0
                    Next
                    If iwst < myW.Nd Then
                        For i = iwst + 1 To myW.Nd
                            If UseOptimizationB = False Then
                                ma1 = ma1_o
                                ma2 = ma2_o
                            End If
                            Do
                                j = 0
                                DRWP1(i) = 0
                                Wres = 0
                                ' Trial step is 2% of the depth below the crest node, capped at
                                ' 0.25: a depth of 10 gives 0.2 and a depth of 20 gives 0.25. It
                                ' is zero when the node is level with the crest node, which the
                                ' fallback below handles.
                                Wdz = Math.Min(0.25, 0.02 * (myW.EL(iwst) - myW.EL(i)))
                                ' Window bounds come from the Rankine failure plane, depth times
                                ' tan(45° − φ/2), with Fr in radians. For depth 10 and φ = 30°
                                ' (tan 30° = 0.577), ma1 = 0.75 gives 4.33 and ma2 = 1.25 gives
                                ' 7.22.
                                Wtmin = (myW.EL(iwst) - myW.EL(i)) * ma1 * Math.Tan(Math.PI * 0.25 - myW.SpRJ(i).Fr(MyN) * 0.5)
                                Wtmax = (myW.EL(iwst) - myW.EL(i)) * ma2 * Math.Tan(Math.PI * 0.25 - myW.SpRJ(i).Fr(MyN) * 0.5)
                                ' Past the sixth node, the outer limit is at least 1.4 times the
                                ' best width found at an earlier node, so deeper wedges are
                                ' allowed to grow.
                                If i > 5 Then Wtmax = Math.Max(Wtmax, mac * 1.4) 'second limit on max depth
                                If UseOptimizationB = True And i > iwst + 10 Then
                                    ' The optimized window hugs the previous best width. For depth
                                    ' 40 and mac = 12, Wtmin = max(11, 1) = 11 and Wtmax = 16.
                                    Wtmin = Math.Max(mac - 0.025 * (myW.EL(iwst) - myW.EL(i)), 0.025 * (myW.EL(iwst) - myW.EL(i)))
                                    Wtmax = mac + 0.1 * (myW.EL(iwst) - myW.EL(i))

                                End If
                                If Wdz = 0 Then
                                    ' Fallback step of 2.5% of the wall instance length when the
                                    ' depth-based step is zero.
                                    Wdz = (0.025 * MyWinst.L)
                                    If Wtmax = Wtmin Then
                                        If Wtmax = myW.x Then Wtmax = MyST.SurfaceR(0).X + 0.01
                                        If Wtmin = myW.x Then Wtmax = MyST.SurfaceR(0).X + 0.05 * MyWinst.L
                                    End If
                                End If

                                j = 0
                                ' The sweep starts at the outer limit and moves toward the wall.
                                ' If the best result is the first trial, mac equals Wtmax, which
                                ' is what the limit test below detects.
                                For dw = MyST.SurfaceR(0).X + Wtmax To MyST.SurfaceR(0).X + Wtmin Step -Wdz
                                    ' Rx_Active receives the node elevation, the surface reference
                                    ' X and the trial toe X. Its return is treated as the total
                                    ' horizontal force Fx on that wedge.
                                    Wres = Rx_Active(MyN, myW, GWT, DR_Side, myW.EL(i), MyST.SurfaceR(0).X, dw, MyST, MySTF, MyB, 0, 1.0, 0.0, n, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, MyWinst, P3)

                                    ' Only a strictly larger force replaces the best, so ties keep
                                    ' the farther trial. If no trial exceeds zero, DRWP1 stays 0
                                    ' and mac keeps its earlier value.
                                    If Wres > DRWP1(i) Then
                                        ModMain.Calc_Message = "Iteration Stage " & MyN & ": Active Wedge (right side) at El. " & CStr(myW.EL(i)) & ", with X= " & CStr(Math.Round(dw, 4)) & " total Fx= " & CStr(Wres) & vbNewLine
                                        Call Update_TXTbox(TXT_Up, Calc_Message)
                                        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                                        DRWP1(i) = Wres
                                        mac = dw - MyST.SurfaceR(0).X  'max wedge value in feet
                                    End If
                                    If UseOptimizationB = True Then
                                        ' j counts every trial below the running maximum, not only
                                        ' consecutive ones. After ten such trials the sweep ends
                                        ' early, trading completeness for speed.
                                        If Wres < DRWP1(i) Then j = j + 1
                                        If j = L5 Then Exit For
                                    End If
                                Next
                                ' Without limit adjustment, each node gets exactly one sweep.
                                If MyST.WedgeSettings.WEDGE_ADJUST_FOR_LIMITS = False Then
                                    Exit Do
                                Else
                                    ' A best result sitting on the outer limit means the force was
                                    ' still rising. The multipliers widen by 0.25 and 0.5, and the
                                    ' node is swept again from zero.
                                    If Math.Round(mac, 6) = Math.Abs(Math.Round(Wtmax, 6)) Then

                                        ma1 = ma1 + 0.25
                                        ma2 = ma2 + 0.5
                                        If ma2 < 5 Then
                                            Calc_Message = "Iteration Stage " & MyN & ": Active Wedge (right side) at El. " & CStr(myW.EL(i)) & ", solution with initial limits did not converge Xop1= left limit " & CStr(Math.Round(mac, 4)) & " total Fx= " & CStr(Wres) & vbNewLine
                                            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                                            Calc_Message = "Active search limits changed with mL1= " & CStr(Math.Round(ma1, 3)) & ", mL2= " & CStr(Math.Round(ma2, 3))
                                            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                                        Else
                                            ' Once ma2 reaches 5 or more, the node keeps the last
                                            ' sweep's result and processing moves to the next
                                            ' node, skipping the text box clear below.
                                            Continue For
                                        End If

                                    Else
                                        Exit Do
                                    End If
                                End If

                            Loop
                            If Not TXT_Up Is Nothing Then TXT_Up.Text = "" 'this clears the screen update box
                        Next i
                    End If
                Case Else
            End Select

            Select Case DR_Side
                Case Is = -1
                    ' The left side takes its reference elevation from the last point of SurfaceL,
                    ' where the right side uses the first point of SurfaceR.
                    iwst = Find_iAtEL(myW, MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y)
                    iwst = Math.Max(iwst, 0)
                    For i = 0 To iwst
                        DRWP1(i) = 0
                    Next
                    If iwst < myW.Nd Then
                        For i = iwst + 1 To myW.Nd

                            If UseOptimizationB = False Then
                                ma1 = ma1_o
                                ma2 = ma2_o
                            End If
                            Do
                                DRWP1(i) = 0
                                Wres = 0
                                ' Same step and window rules as the right side, using the J
                                ' entries on the left. Here the zero-step fallback uses myW.L.
                                Wdz = Math.Min(0.25, 0.02 * (myW.EL(iwst) - myW.EL(i)))
                                Wtmin = (myW.EL(iwst) - myW.EL(i)) * ma1 * Math.Tan(Math.PI * 0.25 - myW.SpLJ(i).Fr(MyN) * 0.5)
                                Wtmax = (myW.EL(iwst) - myW.EL(i)) * ma2 * Math.Tan(Math.PI * 0.25 - myW.SpLJ(i).Fr(MyN) * 0.5)
                                If i > 5 Then Wtmax = Math.Max(Wtmax, mac * 1.4)        'second limit on max dept
                                If Wdz = 0 Then Wdz = 0.025 * myW.L

                                j = 0
                                If UseOptimizationB = True And i > iwst + 10 Then
                                    ' On the left, the optimized window is asymmetric the other
                                    ' way: 0.1 times the depth below the previous best and 0.025
                                    ' times above it.
                                    Wtmin = Math.Max(mac - 0.1 * (myW.EL(iwst) - myW.EL(i)), 0.1 * (myW.EL(iwst) - myW.EL(i)))
                                    Wtmax = mac + 0.025 * (myW.EL(iwst) - myW.EL(i))
                                End If
                                If Wtmax = Wtmin And Wtmax = myW.x Then
                                    If Wtmax = myW.x Then Wtmax = myW.x - 0.01
                                    If Wtmin = myW.x Then Wtmax = myW.x - 0.05 * myW.L
                                End If
                                ' Presets mac to the window middle, so a node where no trial is
                                ' positive still leaves a width for the next node's limits.
                                mac = (Wtmax + Wtmin) / 2

                                ' Toe X runs from the far left (myW.x − Wtmax) toward the wall in
                                ' positive steps, and widths are measured back from myW.x.
                                For dw = myW.x - Wtmax To myW.x - Wtmin Step Wdz
                                    Wres = Rx_Active(MyN, myW, GWT, DR_Side, myW.EL(i), myW.x, dw, MyST, MySTF, MyB, 0, 1.0, 0.0, n, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, MyWinst, P3)
                                    If Wres > DRWP1(i) Then
                                        ModMain.Calc_Message = "Iteration Stage " & MyN & ": Active Wedge (left side) at El. " & CStr(myW.EL(i)) & ", with X= " & CStr(Math.Round(dw, 4)) & " total Fx= " & CStr(Wres) & vbNewLine
                                        Call Update_TXTbox(TXT_Up, Calc_Message)
                                        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                                        DRWP1(i) = Wres
                                        mac = myW.x - dw  'max wedge value in feet
                                    End If
                                    If UseOptimizationB = True Then
                                        If Wres < DRWP1(i) Then j = j + 1
                                        If j = L5 Then Exit For
                                    End If
                                    ' On this side the text box is cleared after every trial, not
                                    ' once per node.
                                    If TXT_Up Is Nothing = False Then TXT_Up.Text = ""
                                Next
                                If MyST.WedgeSettings.WEDGE_ADJUST_FOR_LIMITS = False Then
                                    Exit Do
                                Else
                                    If Math.Round(mac, 6) = Math.Abs(Math.Round(Wtmax, 6)) Then
                                        ' Unlike the right side, the cap is checked before
                                        ' widening; at ma2 ≥ 5 the node keeps its last sweep.
                                        If ma2 >= 5 Then Exit Do

                                        ma1 = ma1 + 0.25
                                        ma2 = ma2 + 0.5
                                        Calc_Message = "Iteration Stage " & MyN & ": Active Wedge (left side) at El. " & CStr(myW.EL(i)) & ", solution with initial limits did not converge Xop1= left limit " & CStr(Math.Round(mac, 4)) & " total Fx= " & CStr(Wres) & vbNewLine
                                        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                                        Calc_Message = "Active search limits changed with mL1= " & CStr(Math.Round(ma1, 3)) & ", mL2= " & CStr(Math.Round(ma2, 3))
                                        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                                    Else
                                        Exit Do
                                    End If
                                End If
                            Loop
                        Next i
                    End If

            End Select
            If UseOptimizationB = False Then
                ' Only posts a message, and only for long walls (more than 50 nodes) from the
                ' third stage on.
                If myW.Nd > 50 And MyN >= 3 Then
                    ModMain.Calc_Message = "Reset text to speed up performance" & vbNewLine
                    Call Update_TXTbox(TXT_Up, Calc_Message)
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                End If
            End If


            ' Smooths dips in the wedge force down the wall. A value below the node above becomes
            ' the mean of its neighbours: 10, 8, 14 gives 12 for the middle node. The updated
            ' upper value is reused, and the last node is never smoothed.
            For i = 1 To myW.Nd - 1
                If DRWP1(i) < DRWP1(i - 1) Then DRWP1(i) = (DRWP1(i - 1) + DRWP1(i + 1)) / 2
            Next i
            ' Runs after the wedge forces are final. The scaling loops below write Sa for every
            ' node on the driving side.
            Call Drive_Ka(MyN, myW, DR_Side) 'this sets myW .Sa based on MyN
            Dim Wpa(0 To myW.Nd) As Double
            Dim DRWP(0 To myW.Nd) As Double
            Dim cDRWP(0 To myW.Nd) As Double
            Dim gamColl(0 To myW.Nd) As Double
            Dim C1Coll(0 To myW.Nd) As Double
            ' Scratch stage carrying a flat surface at the crest elevation, so SVE returns
            ' level-ground vertical stress.
            Dim MyStTemp As New Stage
            Dim GamH, FRH As Double
            Dim SvePrime As Double
            Dim SvePrimeExtra As Double

            ' Any DR_Side of zero or less builds the reference profile from the left side.
            If DR_Side <= 0 Then 'left driving case
                High = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
                If MyST.WallTopActive < High Then
                    ' If the active wall top lies below the crest, the level-ground force over
                    ' that height is computed once and added to the cumulative force below.
                    SvePrimeExtra = ActiveP_LevelGround(MyN, MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X, High, MyST.WallTopActive, 0.25, DS, 0, 0, MyWinst, WLeft, MyB, MySoils, tempUserCode, UseCustomLineMode, MyST, P3)
                End If
                ' Two-point surface spanning SurfaceL's X range at the crest elevation.
                ReDim MyStTemp.SurfaceL(0 To 1)
                MyStTemp.SurfaceL(0).X = MyST.SurfaceL(0).X
                MyStTemp.SurfaceL(0).Y = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y 'for horizontal ground
                MyStTemp.SurfaceL(1).X = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
                MyStTemp.SurfaceL(1).Y = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y 'for horizontal ground


                'now compute the vertical soil and water pressures as well as initial Ka values
                If MyST.Water.Mode <= 1 Or MyST.Water.Mode = 3 Then 'mode 3 is new and allow 3D pore pressures
                    For i = 0 To myW.Nd
                        ' Rankine Ka = (1 − sin φ)/(1 + sin φ); φ = 30° gives 0.333.
                        GamH = (1 - (Math.Sin(myW.SpLI(i).Fr(MyN)))) / (1 + (Math.Sin((myW.SpLI(i).Fr(MyN)))))
                        'next line treats uplift based on mode , but does the effective stress method because ground is horizontal
                        SvePrime = SVE(P3.Slabs, MyN, myW.x, myW.EL(i), WLeft, myW.WpresL(i, MyN), MyStTemp, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                        DRWP(i) = Math.Max(SvePrime * GamH - 2 * myW.SpLI(i).c(MyN) * Math.Sqrt(GamH), 0)
                        FRH = (1 - (Math.Sin(myW.SpLJ(i).Fr(MyN)))) / (1 + (Math.Sin((myW.SpLJ(i).Fr(MyN)))))
                        cDRWP(i) = Math.Max(SvePrime * FRH - 2 * myW.SpLJ(i).c(MyN) * Math.Sqrt(FRH), 0) 'computer active pressure (not smaller than 0)
                        gamColl(i) = DRWP(i)
                        C1Coll(i) = cDRWP(i)
                    Next
                Else 'must set W Pressures and computes DRWP
                    'First must find Allowable head increase at each point due to the water mode
                    With DS.Water(0)
                        WaterUnitWt = .g * DS.ProjectInfo.ConvG  ' gives Lbs/ft3 for conversion
                    End With
                    For i = 0 To myW.Nd
                        GamH = (1 - (Math.Sin(myW.SpLI(i).Fr(MyN)))) / (1 + (Math.Sin((myW.SpLI(i).Fr(MyN)))))
                        ' Hydrostatic pressure below WLeft, zero above it. With WLeft = 100, EL =
                        ' 90 and a unit weight of 62.4, dhw = 624.
                        dhw = Math.Max(WLeft - (myW.EL(i)), 0) * WaterUnitWt
                        ' The reference profile uses hydrostatic pressure; only it feeds the
                        ' cumulative force Wpa.
                        SvePrime = SVE(P3.Slabs, MyN, myW.x, myW.EL(i), WLeft, dhw, MyStTemp, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                        DRWP(i) = Math.Max(SvePrime * GamH - 2 * myW.SpLI(i).c(MyN) * Math.Sqrt(GamH), 0)
                        FRH = (1 - (Math.Sin(myW.SpLJ(i).Fr(MyN)))) / (1 + (Math.Sin((myW.SpLJ(i).Fr(MyN)))))
                        cDRWP(i) = Math.Max(SvePrime * FRH - 2 * myW.SpLJ(i).c(MyN) * Math.Sqrt(FRH), 0) 'computer active pressure (not smaller than 0)
                        GamH = (1 - (Math.Sin(myW.SpLI(i).Fr(MyN)))) / (1 + (Math.Sin((myW.SpLI(i).Fr(MyN)))))
                        ' The shape profile uses the stored wall pore pressures, so scaling places
                        ' the wedge force on a shape that reflects those pressures.
                        SvePrime = SVE(P3.Slabs, MyN, myW.x, myW.EL(i), WLeft, myW.WpresL(i, MyN), MyStTemp, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                        gamColl(i) = Math.Max(SvePrime * GamH - 2 * myW.SpLI(i).c(MyN) * Math.Sqrt(GamH), 0)
                        FRH = (1 - (Math.Sin(myW.SpLJ(i).Fr(MyN)))) / (1 + (Math.Sin((myW.SpLJ(i).Fr(MyN)))))
                        C1Coll(i) = Math.Max(SvePrime * FRH - 2 * myW.SpLJ(i).c(MyN) * Math.Sqrt(FRH), 0) 'computer active pressure (not smaller than 0)
                    Next
                End If

                Wpa(0) = 0
                For i = 1 To myW.Nd
                    Wt = (((myW.EL(i - 1) - myW.EL(i))) * (cDRWP(i - 1) + DRWP(i))) / 2
                    Wpa(i) = Wpa(i - 1) + Wt
                Next i
                'add any extra level ground surcharge---for preliminary testing
                If SvePrimeExtra > 0 Then
                    ' The surcharge force applies from the stage's iSur index downward, clamped to
                    ' the top node.
                    For i = Math.Max(myW.iSur(MyN), 0) To myW.Nd
                        Wpa(i) += SvePrimeExtra
                    Next
                End If
            Else 'right driving case
                High = MyST.SurfaceR(0).Y
                Highest = MyST.SurfaceR.GetUpperBound(0)
                For i = 1 To Highest
                    High = Math.Max(High, MyST.SurfaceR(i).Y)
                Next
                If MyST.WallTopActive < MyST.SurfaceR(0).Y Then
                    ' Right-side counterpart, using the first SurfaceR point and WR.
                    SvePrimeExtra = ActiveP_LevelGround(MyN, MyST.SurfaceR(0).X, MyST.SurfaceR(0).Y, MyST.WallTopActive, 0.25, DS, 0, 0, MyWinst, WR, MyB, MySoils, tempUserCode, UseCustomLineMode, MyST, P3)
                End If
                ' Flat two-point surface at the elevation of the first SurfaceR point.
                ReDim MyStTemp.SurfaceR(0 To 1)
                MyStTemp.SurfaceR(0).X = MyST.SurfaceR(0).X
                MyStTemp.SurfaceR(0).Y = MyST.SurfaceR(0).Y
                MyStTemp.SurfaceR(1).X = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
                MyStTemp.SurfaceR(1).Y = MyST.SurfaceR(0).Y 'for horizontal ground


                'now compute the vertical soil and water pressures as well as initial Ka values
                If MyST.Water.Mode <= 1 Or MyST.Water.Mode = 3 Then 'mode 3 is new and allow 3D pore pressures
                    For i = 0 To myW.Nd
                        GamH = (1 - (Math.Sin(myW.SpRI(i).Fr(MyN)))) / (1 + (Math.Sin((myW.SpRI(i).Fr(MyN)))))
                        ' Right-side stresses are taken at MyWinst.x + MyWinst.W; the left side
                        ' uses myW.x.
                        SvePrime = SVE(P3.Slabs, MyN, (MyWinst.x + MyWinst.W), myW.EL(i), WR, myW.WpresR(i, MyN), MyStTemp, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                        DRWP(i) = Math.Max(SvePrime * GamH - 2 * myW.SpRI(i).c(MyN) * Math.Sqrt(GamH), 0)
                        FRH = (1 - (Math.Sin(myW.SpRJ(i).Fr(MyN)))) / (1 + (Math.Sin((myW.SpRJ(i).Fr(MyN)))))
                        cDRWP(i) = Math.Max(SvePrime * FRH - 2 * myW.SpRJ(i).c(MyN) * Math.Sqrt(FRH), 0) 'computer active pressure (not smaller than 0)
                        gamColl(i) = DRWP(i)
                        C1Coll(i) = cDRWP(i)
                    Next
                Else 'must set W Pressures and computes DRWP
                    With DS.Water(0)
                        WaterUnitWt = .g * DS.ProjectInfo.ConvG  ' gives Lbs/ft3 for conversion
                    End With
                    For i = 0 To myW.Nd
                        GamH = (1 - (Math.Sin(myW.SpRI(i).Fr(MyN)))) / (1 + (Math.Sin((myW.SpRI(i).Fr(MyN)))))
                        ' Hydrostatic pressure below WR, zero above it, as on the left.
                        dhw = Math.Max(WR - (myW.EL(i)), 0) * WaterUnitWt
                        SvePrime = SVE(P3.Slabs, MyN, (MyWinst.x + MyWinst.W), myW.EL(i), WR, dhw, MyStTemp, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                        DRWP(i) = Math.Max(SvePrime * GamH - 2 * myW.SpRI(i).c(MyN) * Math.Sqrt(GamH), 0)
                        FRH = (1 - (Math.Sin(myW.SpRJ(i).Fr(MyN)))) / (1 + (Math.Sin((myW.SpRJ(i).Fr(MyN)))))
                        cDRWP(i) = Math.Max(SvePrime * FRH - 2 * myW.SpRJ(i).c(MyN) * Math.Sqrt(FRH), 0) 'computer active pressure (not smaller than 0)
                        GamH = (1 - (Math.Sin(myW.SpRI(i).Fr(MyN)))) / (1 + (Math.Sin((myW.SpRI(i).Fr(MyN)))))
                        SvePrime = SVE(P3.Slabs, MyN, (MyWinst.x + MyWinst.W), myW.EL(i), WR, myW.WpresR(i, MyN), MyStTemp, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                        gamColl(i) = Math.Max(SvePrime * GamH - 2 * myW.SpRI(i).c(MyN) * Math.Sqrt(GamH), 0)
                        FRH = (1 - (Math.Sin(myW.SpRJ(i).Fr(MyN)))) / (1 + (Math.Sin((myW.SpRJ(i).Fr(MyN)))))
                        C1Coll(i) = Math.Max(SvePrime * FRH - 2 * myW.SpRJ(i).c(MyN) * Math.Sqrt(FRH), 0) 'computer active pressure (not smaller than 0)
                    Next
                End If

                ' Same cumulative trapezoid integration as the left branch.
                Wpa(0) = 0
                For i = 1 To myW.Nd
                    Wt = (((myW.EL(i - 1) - myW.EL(i))) * (cDRWP(i - 1) + DRWP(i))) / 2
                    Wpa(i) = Wpa(i - 1) + Wt
                Next i
                If SvePrimeExtra > 0 Then
                    For i = Math.Max(myW.iSur(MyN), 0) To myW.Nd
                        Wpa(i) += SvePrimeExtra
                    Next
                End If

            End If
            ' Each node's pressure is scaled by the ratio of wedge force to level-ground
            ' cumulative force. With DRWP1 = 1500 and Wpa = 1200, Wrat = 1.25, so a shape pressure
            ' of 300 becomes 375.
            If DR_Side = -1 Then 'now scale the horizontal pressures and save in the wall array
                For i = 0 To myW.Nd
                    ' Where the cumulative force is not positive, Sa is zero; this includes node
                    ' 0, since Wpa(0) = 0.
                    If Wpa(i) > 0 Then
                        Wrat = DRWP1(i) / Wpa(i)
                        myW.SpLI(i).Sa(MyN) = gamColl(i) * Wrat
                        myW.SpLJ(i).Sa(MyN) = C1Coll(i) * Wrat
                    Else
                        myW.SpLI(i).Sa(MyN) = 0
                        myW.SpLJ(i).Sa(MyN) = 0
                    End If
                Next
            Else
                For i = 0 To myW.Nd
                    If Wpa(i) > 0 Then
                        Wrat = DRWP1(i) / Wpa(i)
                        myW.SpRI(i).Sa(MyN) = gamColl(i) * Wrat
                        myW.SpRJ(i).Sa(MyN) = C1Coll(i) * Wrat
                    Else
                        myW.SpRI(i).Sa(MyN) = 0
                        myW.SpRJ(i).Sa(MyN) = 0
                    End If

                Next
            End If


            If UseOptimizationB = True Then
                ' Compares base-level forces: with Wpa = 10000, a wedge force of 6500 is below
                ' 7000 and triggers a full rerun.
                If DRWP1(DRWP1.GetUpperBound(0)) < 0.7 * Wpa(Wpa.GetUpperBound(0)) Then
                    'Restore to normal optimization
                    Msg1 = Lstr(5278) + vbNewLine
                    Msg1 = Msg1 + Lstr(5277)

                    MsgBox(Msg1, MsgBoxStyle.OkOnly, Lstr(5276))
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG("        " & Msg1)
                    ' ByRef, so the caller also sees optimization switched off; the rerun then
                    ' does unrestricted sweeps at every node.
                    UseOptimizationB = False
                    Continue Do
                End If
            End If

            Exit Do
        Loop
    End Sub


End Module
