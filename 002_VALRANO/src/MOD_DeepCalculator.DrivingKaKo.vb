Imports System.Runtime
Imports DevExpress.Utils

Partial Module MOD_DeepCalculator
    '
    Function AverageStageSurfaceEL(ByRef S() As Dpoint) As Double
        ' Errors are suppressed, so a failing element read is skipped rather than raised. An empty
        ' array gives iUp = -1, the loop never runs and 0 / 0 returns NaN. Example: Y = 10, 12, 14
        ' gives 36 / 3 = 12.
        On Error Resume Next
        Dim i As Integer
        Dim iUp As Integer = S.GetUpperBound(0)
        For i = 0 To iUp
            AverageStageSurfaceEL = AverageStageSurfaceEL + S(i).Y
        Next i
        AverageStageSurfaceEL = AverageStageSurfaceEL / (1 + iUp)
    End Function
    '
    Public Sub Drive_Ka(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer)
        ' Assumes k = Ka for active stage in which multiplier is used
        ' All wall segments are assigned same multiplier
        ' Positive Is assumed lateral pressure
        Dim I As Integer
        ' MySide = -1 writes the SpL springs and MySide = 1 the SpR springs. Any other value
        ' leaves R unchanged.
        If MySide = -1 Then
            For I = 0 To MyW.Nd
                ' Multiplying by IsActive zeroes inactive springs. Math.Abs keeps R positive,
                ' which also covers True converting to -1 in VB, but it drops any sign carried by
                ' Sa.
                MyW.SpLI(I).R(MyN) = Math.Abs(MyW.SpLI(I).Sa(MyN) * CInt(MyW.SpLI(I).IsActive(MyN)))
                MyW.SpLJ(I).R(MyN) = Math.Abs(MyW.SpLJ(I).Sa(MyN) * CInt(MyW.SpLJ(I).IsActive(MyN)))
            Next
            ' Asume ZERO pressure below lowest wall point
            MyW.SpLJ(MyW.Nd).R(MyN) = 0
        End If
        If MySide = 1 Then
            For I = 0 To MyW.Nd
                MyW.SpRI(I).R(MyN) = Math.Abs(MyW.SpRI(I).Sa(MyN) * CInt(MyW.SpRI(I).IsActive(MyN)))
                MyW.SpRJ(I).R(MyN) = Math.Abs(MyW.SpRJ(I).Sa(MyN) * CInt(MyW.SpRJ(I).IsActive(MyN)))
            Next
            ' Asume ZERO pressure below lowest wall point
            MyW.SpRJ(MyW.Nd).R(MyN) = 0
        End If
    End Sub
    '
    Public Sub Drive_Ka(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer, ByRef Itop As Integer, ByRef Ibot As Integer)
        ' Assumes k = Ka for active stage in which multiplier is used
        ' All wall segments are assigned same multiplier
        ' Positive Is assumed lateral pressure
        Dim I As Integer
        If MySide = -1 Then
            ' Top Element assign EL[iTOP]-EL[Itop-1] Bar Pressure
            I = Itop
            MyW.SpLJ(I).R(MyN) = Math.Abs(MyW.SpLJ(I).Sa(MyN) * CInt(MyW.SpLJ(I).IsActive(MyN)))
            For I = Itop + 1 To Ibot - 1
                MyW.SpLI(I).R(MyN) = Math.Abs(MyW.SpLI(I).Sa(MyN) * CInt(MyW.SpLI(I).IsActive(MyN)))
                MyW.SpLJ(I).R(MyN) = Math.Abs(MyW.SpLJ(I).Sa(MyN) * CInt(MyW.SpLJ(I).IsActive(MyN)))
            Next
            ' Bottom Element assign EL[Ibot-1]-EL[Ibot] Bar Pressure
            I = Ibot
            ' The J end at Ibot is not written here. It is zeroed only when Ibot is the last EL
            ' node.
            MyW.SpLI(I).R(MyN) = Math.Abs(MyW.SpLI(I).Sa(MyN) * CInt(MyW.SpLI(I).IsActive(MyN)))
            ' If bottom wall node, Set Zero Below EL[Ibot]
            If MyW.EL.GetUpperBound(0) = Ibot Then MyW.SpLJ(MyW.Nd).R(MyN) = 0
        End If
        If MySide = 1 Then
            ' Top Element assign EL[iTOP]-EL[Itop-1] Bar Pressure
            I = Itop
            MyW.SpRJ(I).R(MyN) = Math.Abs(MyW.SpRJ(I).Sa(MyN) * CInt(MyW.SpRJ(I).IsActive(MyN)))
            For I = Itop + 1 To Ibot - 1
                MyW.SpRI(I).R(MyN) = Math.Abs(MyW.SpRI(I).Sa(MyN) * CInt(MyW.SpRI(I).IsActive(MyN)))
                MyW.SpRJ(I).R(MyN) = Math.Abs(MyW.SpRJ(I).Sa(MyN) * CInt(MyW.SpRJ(I).IsActive(MyN)))
            Next
            ' Bottom Element assign EL[Ibot-1]-EL[Ibot] Bar Pressure
            I = Ibot
            MyW.SpRI(I).R(MyN) = Math.Abs(MyW.SpRI(I).Sa(MyN) * CInt(MyW.SpRI(I).IsActive(MyN)))
            ' If bottom wall node, Set Zero Below EL[Ibot]
            If MyW.EL.GetUpperBound(0) = Ibot Then MyW.SpRJ(MyW.Nd).R(MyN) = 0
        End If
    End Sub
    '
    Public Sub Drive_Ko(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer)
        ' Assumes k = Ko for stage in which multiplier is used
        ' All wall segments are assigned same multiplier
        Dim I As Integer
        If MySide = -1 Then
            For I = 0 To MyW.Nd
                MyW.SpLI(I).R(MyN) = Math.Abs(MyW.SpLI(I).So(MyN) * CInt(MyW.SpLI(I).IsActive(MyN)))
                MyW.SpLJ(I).R(MyN) = Math.Abs(MyW.SpLJ(I).So(MyN) * CInt(MyW.SpLJ(I).IsActive(MyN)))
            Next
            ' Asume ZERO pressure below lowest wall point
            MyW.SpLJ(MyW.Nd).R(MyN) = 0
        End If
        If MySide = 1 Then
            For I = 0 To MyW.Nd
                MyW.SpRI(I).R(MyN) = Math.Abs(MyW.SpRI(I).So(MyN) * CInt(MyW.SpRI(I).IsActive(MyN)))
                MyW.SpRJ(I).R(MyN) = Math.Abs(MyW.SpRJ(I).So(MyN) * CInt(MyW.SpRJ(I).IsActive(MyN)))
            Next
            ' Asume ZERO pressure below lowest wall point
            MyW.SpRJ(MyW.Nd).R(MyN) = 0
        End If
    End Sub
    '
    Public Sub Drive_KaKo(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer, ByRef RAT_KaKo As Double)
        ' Compute an average ratio of K-passive above the contact
        ' Use K=Ka to K=Ko 
        Dim I As Integer
        If MySide = -1 Then
            For I = 0 To MyW.Nd
                ' This interpolates linearly from Sa toward So. Example: Sa = 10, So = 20,
                ' RAT_KaKo = 0.25 gives 12.5. A ratio of 0 gives Sa and 1 gives So, while values
                ' outside 0..1 extrapolate before Math.Abs.
                MyW.SpLI(I).R(MyN) = Math.Abs((MyW.SpLI(I).Sa(MyN) + (RAT_KaKo * (MyW.SpLI(I).So(MyN) - MyW.SpLI(I).Sa(MyN)))) * CInt(MyW.SpLI(I).IsActive(MyN)))
                MyW.SpLJ(I).R(MyN) = Math.Abs((MyW.SpLJ(I).Sa(MyN) + (RAT_KaKo * (MyW.SpLJ(I).So(MyN) - MyW.SpLJ(I).Sa(MyN)))) * CInt(MyW.SpLJ(I).IsActive(MyN)))
            Next
            ' Asume ZERO pressure below lowest wall point
            MyW.SpLJ(MyW.Nd).R(MyN) = 0
        End If
        If MySide = 1 Then
            For I = 0 To MyW.Nd
                MyW.SpRI(I).R(MyN) = Math.Abs((MyW.SpRI(I).Sa(MyN) + (RAT_KaKo * (MyW.SpRI(I).So(MyN) - MyW.SpRI(I).Sa(MyN)))) * CInt(MyW.SpRI(I).IsActive(MyN)))
                MyW.SpRJ(I).R(MyN) = Math.Abs((MyW.SpRJ(I).Sa(MyN) + (RAT_KaKo * (MyW.SpRJ(I).So(MyN) - MyW.SpRJ(I).Sa(MyN)))) * CInt(MyW.SpRJ(I).IsActive(MyN)))
            Next
            ' Asume ZERO pressure below lowest wall point
            MyW.SpRJ(MyW.Nd).R(MyN) = 0
        End If
    End Sub
    '
    Public Sub Drive_KaMult(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer, ByRef LF As Double)
        ' Multiply Existing Active Pressure by LF
        Dim I As Integer
        If MySide = -1 Then
            For I = 0 To MyW.Nd
                ' This scales whatever R already holds for stage MyN, so one of the Drive_Ka/Ko
                ' routines must run first. Calling it twice compounds LF.
                MyW.SpLI(I).R(MyN) = Math.Abs(LF * MyW.SpLI(I).R(MyN))
                MyW.SpLJ(I).R(MyN) = Math.Abs(LF * MyW.SpLJ(I).R(MyN))
            Next
            ' Asume ZERO pressure below lowest wall point
            MyW.SpLJ(MyW.Nd).R(MyN) = 0
        End If
        If MySide = 1 Then
            For I = 0 To MyW.Nd
                MyW.SpRI(I).R(MyN) = Math.Abs(LF * MyW.SpRI(I).R(MyN))
                MyW.SpRJ(I).R(MyN) = Math.Abs(LF * MyW.SpRJ(I).R(MyN))
            Next
            ' Asume ZERO pressure below lowest wall point
            MyW.SpRJ(MyW.Nd).R(MyN) = 0
        End If
    End Sub
    '
    Public Sub Drive_Ka_Trap(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer,
                             ByVal MyMult As Double, ByVal Hptr As Double, ByVal HptrB As Double,
                             ByVal IncludeWallFR As Boolean,
                             ByRef MyST As Stage, ByRef MyB As Boring,
                             ByRef MySoils() As Soil,
                             ByRef tempUserCode As General_SoilCode, ByVal SkipKaCalcs As Boolean,
                             ByRef tempECHO As String, ByRef MySpaceS As String, ByRef MyXML As MyXML_Result,
                             ByRef DS As DesignSection, ByRef Windex As Integer, ByRef Winst As WallInstance,
                             ByVal OptSetMinKa As Boolean, ByRef Soils() As Soil)
        '
        ' Given excavation level Iex at N-th node
        ' user defines trapezoidal zone above excavation level having Hptr height
        '   and also maximum pressures of a minimum value at bottom of trapezoid below a trianagle  HptrB
        ' Compute thrust of trapezoidal shaped combining existing active pressures multiplied by factor Mt above Iex
        ' Replace k=Ka >> Recompute Active Wall Friction, And Adjust Soil Spring to consider new value of total K 
        '
        tempECHO = tempECHO & vbCrLf
        tempECHO = tempECHO & MySpaceS & "* User is assuming a trapezoidal pressure diagram by summing the active soil " & vbCrLf
        tempECHO = tempECHO & MySpaceS & "* pressures times a multiplying factor M, above the excavation level " & vbCrLf
        '
        If MyST.Drive_KaTrap_UseHdefinition = True And MyST.Drive_PressureMethod = PressureMethod.HazenMethod Then
            MyXML.Add_SimpleText("User defined trapezoid earth pressures from factor x Excavation Height for stage: " & MyST.Name)
        Else
            MyXML.Add_SimpleText("Calculate trapezoidal driving earth pressures from active x factor for stage: " & MyST.Name)
            MyXML.Add_SimpleEqual("Multiplication factor for active pressures M", "a", Math.Round(MyMult, 3), " ")
        End If
        '
        If SkipKaCalcs = True Then GoTo LABEL_AT_SKIP_KACALCSTEP
        '
        ' Decrease Ka to Crressponding Ka
        Drive_Ka(MyN, MyW, MySide)
        '
            ' Recompute Total wall friction assuming new Ka's
            If IncludeWallFR = True Then
                Call Drive_ReCALC_WallFriction(MyN, MySide, MyW, MyST, tempECHO, MySpaceS, False, MyXML, Winst, Soils, DS.ProjectInfo)
            End If
            Call MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, True, Winst, 1)
' Reached directly when SkipKaCalcs is True. R then keeps the pressures already set for stage MyN,
' and wall friction and springs are not recomputed.
LABEL_AT_SKIP_KACALCSTEP:
        '
        '
        ' ==========================================================================================================
        ' Compute Minimum Pressures on soil springs
        '
        Drive_ShMIN_Clays(MyN, MyW, MySide, MyST, MyB, True, MySoils, tempUserCode, tempECHO, MySpaceS, MyXML, DS.ProjectInfo)
        '
        If OptSetMinKa = True Then
            ' Minimum pressures are applied after Ka is reset, so they raise the active values
            ' that the thrust sum below integrates.
            MyST.MinPressureOpts.SetMinActivePressures(MyW, MyN, MySide, MyST, DS, Windex, -1)
        End If
        ' =============================================================================================================
        ' Modify Ka's 'P=k x v
        ' =============================================================================================================
        '
        Dim I As Integer
        Dim SumF As Double
        Dim Hexc As Double, Htrap As Double, HtrapB As Double
        Dim Pbot As Double
        Dim PLinkRat As Double, PLinkRatB As Double ' Ratio Of Pbot to Differences
        Dim Fexc As Double
        '
        ' Step #1: Determine Active Pressures & Sum Up active force Fexc acting on wall thrust
        ' to maintain stability to the level of excavation zone
        '
        If MySide = -1 Then
            For I = 0 To MyW.iExc(MyN) - 1
                ' This is trapezoidal integration between nodes, with EL decreasing downward.
                ' Example: R = 0 at the top, 10 at the bottom and a 5 m segment add (0 + 10) * 5 =
                ' 50 to SumF, which is halved to 25 below.
                SumF = SumF + (MyW.SpLJ(I).R(MyN) + MyW.SpLI(I + 1).R(MyN)) * (MyW.EL(I) - MyW.EL(I + 1))
            Next I
        End If
        If MySide = 1 Then
            For I = 0 To MyW.iExc(MyN) - 1
                SumF = SumF + (MyW.SpRJ(I).R(MyN) + MyW.SpRI(I + 1).R(MyN)) * (MyW.EL(I) - MyW.EL(I + 1))
            Next I
        End If
        ' The unscaled thrust is kept for the report, while SumF becomes M times it.
        Fexc = 0.5 * SumF
        ' Scale the existing layered pressures with the multiplier K_wall/K_existing and find thrust F above the excavation line
        SumF = 0.5 * SumF * MyMult
        '
        ' Step #2: Determine Triangular and Trapezoidal Zone Above Excavation Level
        '
        Hexc = MyW.EL(MyW.iSur(MyN)) - MyW.EL(MyW.iExc(MyN))
        ' Hptr and HptrB are percentages of Hexc. Example: Hexc = 10, Hptr = 20 gives Htrap = 2.
        Htrap = Hexc * Hptr / 100
        HtrapB = Hexc * HptrB / 100
        '
        tempECHO = tempECHO & vbCrLf
        tempECHO = tempECHO & MySpaceS & vbTab & "* Excavation Level: Hexc = " & Math.Round(Hexc, 3) & DS.ProjectInfo.UnitL & vbCrLf
        tempECHO = tempECHO & MySpaceS & vbTab & "* Multiplying Factor: M = " & Math.Round(MyMult, 3) & vbCrLf
        tempECHO = tempECHO & MySpaceS & vbTab & "* User is assuming Triangular portion at top of Trapezoidal Diagram: Htr.percent = " & Math.Round(Hptr, 2) & "% x Hexcavation" & vbCrLf
        tempECHO = tempECHO & MySpaceS & vbTab & "* Triangular portion at top of Trapezoidal Diagram: Htr = " & Math.Round(Htrap, 3) & DS.ProjectInfo.UnitL & vbCrLf
        tempECHO = tempECHO & MySpaceS & vbTab & "* User is assuming Triangular portion at bottom of Trapezoidal Diagram: Htr.percent = " & Math.Round(HptrB, 2) & "% x Hexcavation" & vbCrLf
        tempECHO = tempECHO & MySpaceS & vbTab & "* Triangular portion at bottom of Trapezoidal Diagram: HtrB = " & Math.Round(HtrapB, 3) & DS.ProjectInfo.UnitL & vbCrLf
        tempECHO = tempECHO & MySpaceS & vbTab & "* Active thrust: Fx.Active = " & Math.Round(Fexc, 3) & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & vbCrLf
        tempECHO = tempECHO & MySpaceS & vbTab & "* Active thrust multiplied times M: Fx = " & Math.Round(SumF, 3) & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & vbCrLf
        '
        MyXML.Add_SimpleEqual("Excavation depth H", "exc", Math.Round(Hexc, 3), DS.ProjectInfo.UnitL)
        MyXML.Add_TwoParameterMultiply("User is assuming triangular portion at top H", "top", Math.Round(Hptr, 2) & "%", " ", "H", "exc", Math.Round(Htrap, 3), DS.ProjectInfo.UnitL)
        MyXML.Add_TwoParameterMultiply("User is assuming triangular portion at bottom H", "bot", Math.Round(HptrB, 2) & "%", " ", "H", "exc", Math.Round(HtrapB, 3), DS.ProjectInfo.UnitL)
        If MyST.Drive_KaTrap_UseHdefinition = True And MyST.Drive_PressureMethod = PressureMethod.HazenMethod Then
            ' In the Hazen method the peak pressure is RM1 x Hexc directly, so the thrust-based
            ' Pbot and its report lines are skipped.
            Pbot = MyST.Drive_TwoStep_RM1 * Hexc
            tempECHO = tempECHO & MySpaceS & vbTab & "* Pressure ordinate defined from factor RM1 x Hexcavation = " & MyST.Drive_TwoStep_RM1 & " x " & Math.Round(Hexc, 3) & "= " & Math.Round(Pbot, 3) & DS.ProjectInfo.UnitS & vbCrLf
            MyXML.Add_TwoParameterMultiply("Max. apparent earth pressure " & GREEK_Sigma, "h.Trap", Math.Round(MyST.Drive_TwoStep_RM1, 6), "", "H", "exc", Math.Round(Pbot, 3), DS.ProjectInfo.UnitS)
            GoTo LABEL_AT_PLACE_TRAPEZOID_PRESSURES
        End If
        ' 
        ' Step #3c: Set PBottom/Hexc(net) Ratio To Ensure Fx=0 And Pbottom > 0.05 Ksi
        ' Compute Fx assuming PressureBottom=PressureTop at elev iExc
        MyXML.Add_SimpleEqual("Active thrust to excavation level F", "x.Active", Math.Round(Fexc, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL)
        MyXML.Add_TwoParameterMultiply("Total trapezoidal thrust F", "x.Trapezoid", "M", "", "F", "x.Active", Math.Round(SumF, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL)
        Try
            ' Trapezoid area = Pbot * (Hexc - Htop/2 - Hbot/2) = Fx. Example: Fx = 100, Hexc = 10,
            ' Htop = Hbot = 2 gives 200 / 16 = 12.5.
            Pbot = (2 * SumF / ((2 * Hexc) - Htrap - HtrapB))
            tempECHO = tempECHO & MySpaceS & vbTab & "* Maximum apparent pressure: Pbot = 2 Fx / (2 x Hexcavation - Htr - HtrB) =" & Math.Round(Pbot, 3) & DS.ProjectInfo.UnitS & vbCrLf
            MyXML.Add_TwoParameterFraction("Max. apparent earth pressure " & GREEK_Sigma, "h.Trap", "2 F", "x.Trapezoid", "2 Hexc - Htop - Hbot", "", Math.Round(Pbot, 3), DS.ProjectInfo.UnitS)
            If Htrap > 0 Then
                PLinkRat = Pbot / Htrap
            End If
            If HtrapB > 0 Then
                PLinkRatB = Pbot / HtrapB
            End If
        Catch ex As Exception
            ' Leaving here skips placement, so R keeps the active and minimum pressures set above.
            Pbot = 0
            tempECHO = tempECHO & MySpaceS & " Pressure at Bottom of Trapezoidal Diagram: Pbot = " & Math.Round(Pbot, 3) & vbCrLf
            Exit Sub
        End Try
        ' 
LABEL_AT_PLACE_TRAPEZOID_PRESSURES:
        '
        ' Step #4a: Assign Trapezoidal Pressures On Active Bar Pressure Springs
        '
        Call Drive_PlaceTrapezoidalPressures(MyN, MySide, MyW, MyW.iSur(MyN), MyW.iExc(MyN), Hexc, Htrap, HtrapB, Pbot)
        '
    End Sub
    '
    Public Sub Drive_PlaceTrapezoidalPressures(ByRef MyN As Integer, ByRef MySide As Integer, ByRef MyW As WallResults,
                                               ByRef iSur As Integer, ByRef iExc As Integer,
                                               ByRef Hexc As Double, ByRef Htr As Double, ByRef HtrB As Double,
                                               ByRef Pbot As Double)
        ' PURPOSE: Assign Trapezoidal Pressures On Active Bar Pressure Springs Above iExc for wall node N
        ' Consider upward trapezoid & downward reverse trapezoid
        ' V3.0 Jan 2017
        Dim I As Integer
        Dim dZ As Double
        '
        If MySide = -1 Then
            ' ASSIGN ZERO ACTIVE pressureS ABOVE TOP
            For I = 0 To MyW.iSur(MyN)
                MyW.SpLI(I).R(MyN) = 0
                MyW.SpLJ(I).R(MyN) = 0
            Next I
            ' Assign Trapezoid Below iExc
            ' IF Htr and HtrB = 0, assume a Trapezoidal Free Bar from Sur-to-Exc, it excludes area <0.05ksi)
            If Htr > 0 Or HtrB > 0 Then
                For I = iSur To iExc
                    ' dZ is the depth below the surface node. EL decreases downward, so dZ runs
                    ' from 0 at iSur to Hexc at iExc.
                    dZ = MyW.EL(iSur) - MyW.EL(I)
                    ' Assign TOP Trapezoid Triangle
                    If dZ <= Htr And Htr > 0 Then
                        ' The top triangle rises linearly from 0 at the surface to Pbot at depth
                        ' Htr.
                        MyW.SpLI(I).R(MyN) = Pbot * dZ / Htr
                        ' Assign TOP Trapezoid Triangle Bottom Reverse Trapezoid
                    ElseIf dZ >= (Hexc - HtrB) And HtrB > 0 Then
                        ' This equals Pbot * (Hexc - dZ) / HtrB, tapering to 0 at the excavation
                        ' level. Example: Hexc = 10, HtrB = 2, dZ = 9 gives 0.5 Pbot. Where the
                        ' two zones overlap, the top-triangle branch wins because it is tested
                        ' first.
                        MyW.SpLI(I).R(MyN) = Pbot * (HtrB + (Hexc - HtrB - dZ)) / HtrB
                        ' Assign Bottom Trapezoid
                    Else
                        MyW.SpLI(I).R(MyN) = Pbot
                    End If
                    ' Copying the node value to the J end keeps the diagram continuous across node
                    ' I. The J end at iExc is left for the below-excavation step.
                    If I < iExc Then MyW.SpLJ(I).R(MyN) = MyW.SpLI(I).R(MyN)
                Next I
                ' Above Excavation Level, pressures are Zero-PbotExc
                MyW.SpLI(MyW.iSur(MyN)).R(MyN) = 0
            Else
                ' Assign uniform pressure below iSur
                ' Rectangular Free Bar
                For I = MyW.iSur(MyN) To iExc
                    ' With no triangles, Pbot is applied uniformly from the surface to the
                    ' excavation level.
                    MyW.SpLI(I).R(MyN) = Pbot
                    MyW.SpLJ(I).R(MyN) = MyW.SpLI(I).R(MyN)
                Next
                ' Above Excavation Level, pressures are Zero-PbotExc
                MyW.SpLI(MyW.iSur(MyN)).R(MyN) = 0
            End If
            ' Assign Pbot at exc level and below
            'Assign Active Pressure Below iExc
            If iExc + 1 < MyW.Nd Then
                ' Below the excavation, pressures are floored at Pbot, keeping any larger existing
                ' value. This happens only when iExc + 1 < Nd.
                If MyW.iExc(MyN) > 0 Then MyW.SpLJ(iExc).R(MyN) = Math.Max(Pbot, MyW.SpLJ(iExc).R(MyN))
                For I = iExc + 1 To MyW.Nd
                    MyW.SpLI(I).R(MyN) = Math.Max(Pbot, MyW.SpLI(I).R(MyN))
                    MyW.SpLJ(I).R(MyN) = Math.Max(Pbot, MyW.SpLJ(I).R(MyN))
                Next I
            End If
            ' The J end of the last element is the wall tip and is always zero.
            MyW.SpLJ(MyW.Nd).R(MyN) = 0
        End If
        If MySide = 1 Then
            ' ASSIGN ZERO ACTIVE pressureS ABOVE TOP
            For I = 0 To iSur
                MyW.SpRI(I).R(MyN) = 0
                MyW.SpRJ(I).R(MyN) = 0
            Next
            ' Assign Trapezoid Below iExc
            ' IF Htr and HtrB = 0, assume a Trapezoidal Free Bar from Sur-to-Exc, it excludes area <0.05ksi)
            If Htr > 0 Or HtrB > 0 Then
                ' This mirrors the left-side placement on the SpR springs.
                For I = iSur To iExc
                    dZ = MyW.EL(iSur) - MyW.EL(I)
                    ' Assign TOP Trapezoid Triangle
                    If dZ <= Htr And Htr > 0 Then
                        MyW.SpRI(I).R(MyN) = Pbot * dZ / Htr
                        ' Assign TOP Trapezoid Triangle Bottom Reverse Trapezoid
                    ElseIf dZ >= (Hexc - HtrB) And HtrB > 0 Then
                        MyW.SpRI(I).R(MyN) = Pbot * (HtrB + (Hexc - HtrB - dZ)) / HtrB
                        ' Assign Bottom Trapezoid
                    Else
                        MyW.SpRI(I).R(MyN) = Pbot
                    End If
                    If I < iExc Then MyW.SpRJ(I).R(MyN) = MyW.SpRI(I).R(MyN)
                Next
                ' Above Excavation Level, pressures are Zero-PbotExc
                MyW.SpRI(iSur).R(MyN) = 0
                If HtrB > 0 Then MyW.SpRI(iExc).R(MyN) = 0
            Else
                ' Assign uniform pressure below iSur
                ' Rectangular Free Bar
                For I = iSur To iExc
                    MyW.SpRI(I).R(MyN) = Pbot
                    MyW.SpRJ(I).R(MyN) = MyW.SpRI(I).R(MyN)
                Next
                ' Above Excavation Level, pressures are Zero-PbotExc
                MyW.SpRI(iSur).R(MyN) = 0
            End If
            ' Assign Pbot at exc level and below
            'Assign Active Pressure Below iExc
            If iExc + 1 < MyW.Nd Then
                If iExc > 0 Then MyW.SpRJ(iExc).R(MyN) = Math.Max(Pbot, MyW.SpRJ(iExc).R(MyN))
                For I = iExc To MyW.Nd
                    If I > iExc Then MyW.SpRI(I).R(MyN) = Math.Max(Pbot, MyW.SpRI(I).R(MyN))
                    MyW.SpRJ(I).R(MyN) = Math.Max(Pbot, MyW.SpRJ(I).R(MyN))
                Next I
                MyW.SpRJ(MyW.Nd).R(MyN) = 0
            End If
        End If
    End Sub

End Module
