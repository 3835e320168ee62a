' Builds the net horizontal load on each wall node for one stage from spring reactions, surcharge,
' EQ and water terms. It then integrates that load from node 0 into shear and moment, and from
' node Nd back into slope and deflection, measuring lengths along the wall when it is inclined.
' Index i arrays (Wi, Vi) belong to the end of the segment arriving from node i-1, and j arrays to
' the start of the segment leaving toward node i+1. Segment lengths are EL(i-1) - EL(i), so they
' are positive only when elevation falls as the index rises. The routines pass results through
' shared arrays: loads feed Place_Shear, Vj feeds Place_Moment, Vi and M1 feed Place_CantSlope,
' and TH feeds Place_CantDeflections, so they must run in that order.
Option Strict Off
Option Explicit On

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Fills Wi(i) and Wj(i) for nodes 0..Nd of stage MyN. Each value is the left reaction times a
    ''' factor, plus QpresI/QpresJ, minus the right reaction times a factor, minus EQI/EQJ, plus
    ''' water. The factors are MyW.S, Sact, Spass or Swater, chosen by whether the node is above, at
    ''' or below ELpass. Dr_Side decides whether the left or the right spring takes Sact below
    ''' ELpass.
    ''' </summary>
    Sub Place_TotalPres_Base(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef wi() As Double,
                             ByRef wj() As Double, ByVal ELpass As Double, ByVal Dr_Side As Integer,
                             ByVal WaterFDR As Double, ByVal WaterFRES As Double, ByVal UseNetWaterPressureMethodB As Boolean)
        Dim i As Integer
        Dim L As Double
        Dim R1 As Double
        Dim cL As Double
        Dim cR As Double
        Dim Activi As Double
        Dim Activj As Double
        Dim WaterActi As Double
        Dim WaterActj As Double
        ' These are Object, so arithmetic with them is resolved at run time under Option Strict
        ' Off; they are only assigned the Double factors below.
        Dim Wfaci As Object
        Dim Wfacj As Object
        Dim tmp As Double

        ' L scales left water and R1 right water. With Dr_Side <= 0 the left side takes WaterFDR
        ' and the right WaterFRES; otherwise the two swap.
        If Dr_Side <= 0 Then
            L = WaterFDR
            R1 = WaterFRES
        Else
            L = WaterFRES
            R1 = WaterFDR
        End If

        For i = 0 To MyW.Nd
            If (Dr_Side <= 0) Then
                Select Case MyW.EL(i)
                    Case Is > ELpass
                        Activi = MyW.S : Activj = MyW.S : cL = MyW.S : cR = MyW.S : WaterActi = MyW.S : WaterActj = MyW.S : Wfaci = MyW.S : Wfacj = MyW.S
                    ' This case matches only exact equality. When a node sits on ELpass, its i
                    ' face keeps S and its j face takes the below-ELpass factors, so the load
                    ' steps at that node.
                    Case ELpass
                        Activi = MyW.S : Activj = MyW.Sact : cL = MyW.S : cR = MyW.Spass : WaterActi = MyW.S : WaterActj = MyW.Swater : Wfaci = MyW.S : Wfacj = MyW.Sact
                    Case Is < ELpass
                        Activi = MyW.Sact : Activj = MyW.Sact : cL = MyW.Spass : cR = MyW.Spass : WaterActi = MyW.Swater : WaterActj = MyW.Swater : Wfaci = MyW.Sact : Wfacj = MyW.Sact
                End Select
            Else
                Select Case MyW.EL(i)
                    Case Is > ELpass
                        Activi = MyW.S : Activj = MyW.S : cL = MyW.S : cR = MyW.S : WaterActi = MyW.S : WaterActj = MyW.S : Wfaci = MyW.S : Wfacj = MyW.S
                    Case ELpass
                        Activi = MyW.S : Activj = MyW.Spass : cL = MyW.S : cR = MyW.Sact : WaterActi = MyW.S : WaterActj = MyW.Swater : Wfaci = MyW.S : Wfacj = MyW.Sact
                    Case Is < ELpass
                        Activi = MyW.Spass : Activj = MyW.Spass : cL = MyW.Sact : cR = MyW.Sact : WaterActi = MyW.Swater : WaterActj = MyW.Swater : Wfaci = MyW.Sact : Wfacj = MyW.Sact
                End Select
            End If

            Wi(i) = Activi * MyW.SpLI(i).R(MyN) + Wfaci * MyW.QpresI(i, MyN) - MyW.SpRI(i).R(MyN) * cL - Wfaci * MyW.EQI(i, MyN)
            Wj(i) = Activj * MyW.SpLJ(i).R(MyN) + Wfacj * MyW.QpresJ(i, MyN) - MyW.SpRJ(i).R(MyN) * cR - Wfacj * MyW.EQJ(i, MyN)

            If Double.IsNaN(Wi(i)) Then
                i = i
                If (i > 0 And i < MyW.Nd) Then
                    If Double.IsNaN(MyW.SpLI(i).R(MyN)) Then MyW.SpLI(i).R(MyN) = 0.5 * (MyW.SpLI(i - 1).R(MyN) + MyW.SpLI(i + 1).R(MyN))
                    If Double.IsNaN(MyW.SpLJ(i).R(MyN)) Then MyW.SpLJ(i).R(MyN) = 0.5 * (MyW.SpLJ(i - 1).R(MyN) + MyW.SpLJ(i + 1).R(MyN))
                    Wi(i) = Activi * MyW.SpLI(i).R(MyN) + Wfaci * MyW.QpresI(i, MyN) - MyW.SpRI(i).R(MyN) * cL - Wfaci * MyW.EQI(i, MyN)
                    Wj(i) = Activj * MyW.SpLJ(i).R(MyN) + Wfacj * MyW.QpresJ(i, MyN) - MyW.SpRJ(i).R(MyN) * cR - Wfacj * MyW.EQJ(i, MyN)
                End If
            End If

            ' Method A scales each side's static and wave pressure by its own factor before the
            ' difference, then weights it with WaterActi/WaterActj.
            If Not UseNetWaterPressureMethodB Then
                Wi(i) += WaterActi * (L * MyW.WpresL(i, MyN) - R1 * MyW.WpresR(i, MyN))
                Wj(i) += WaterActj * (L * MyW.WpresL(i, MyN) - R1 * MyW.WpresR(i, MyN))
                Wi(i) += WaterActi * (L * MyW.uWaveL(i, MyN) - R1 * MyW.uWaveR(i, MyN))
                Wj(i) += WaterActj * (L * MyW.uWaveL(i, MyN) - R1 * MyW.uWaveR(i, MyN))
            Else
                ' Method B nets left minus right water and wave pressure first, then picks the
                ' factor by sign. With Dr_Side <= 0, a positive net uses WaterFDR and a negative
                ' one WaterFRES; for Dr_Side > 0 this is reversed, and zero stays zero. Example:
                ' WpresL 30, WpresR 10, no waves, Dr_Side 0 and WaterFDR 1.2 give 20 × 1.2 = 24.
                tmp = (MyW.WpresL(i, MyN) - MyW.WpresR(i, MyN))
                tmp += MyW.uWaveL(i, MyN) - MyW.uWaveR(i, MyN)
                If (Dr_Side <= 0) Then
                    If tmp > 0.0 Then
                        tmp = tmp * WaterFDR
                    ElseIf tmp < 0 Then
                        tmp = tmp * WaterFRES
                    End If
                Else
                    If (tmp < 0) Then
                        tmp = tmp * WaterFDR
                    ElseIf tmp > 0 Then
                        tmp = tmp * WaterFRES
                    End If
                End If
                ' Method B weights the net water by Wfaci/Wfacj, not by WaterActi/WaterActj.
                Wi(i) += Wfaci * tmp
                Wj(i) += Wfacj * tmp
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Add water pressures to soil total horizontal pressures
    ''' </summary>
    Sub Place_TotalPres_TotalStress(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef wi() As Double,
                                    ByRef wj() As Double, ByVal ELpass As Double, ByVal Dr_Side As Integer,
                                    ByVal WaterFDR As Double, ByVal WaterFRES As Double, ByVal UseNetWaterPressureMethodB As Boolean)
        Dim i As Integer
        Dim L As Double
        Dim R1 As Double
        Dim cL As Double
        Dim cR As Double
        Dim Activi As Double
        Dim Activj As Double
        Dim WaterActi As Double
        Dim WaterActj As Double
        Dim Wfaci As Object
        Dim Wfacj As Object
        Dim tmp As Double
        Dim facW1 As Double
        Dim facW2 As Double
        Dim facW3 As Double
        Dim facW4 As Double
        If Dr_Side <= 0 Then
            L = WaterFDR
            R1 = WaterFRES
        Else
            L = WaterFRES
            R1 = WaterFDR
        End If

        For i = 0 To MyW.Nd

            ' Water counts fully on all four faces at each node unless the SoilType checks below
            ' clear it.
            facW1 = 1.0 : facW2 = 1.0 : facW3 = 1.0 : facW4 = 1.0
            If (Dr_Side <= 0) Then
                Select Case MyW.EL(i)
                    Case Is > ELpass
                        Activi = MyW.S : Activj = MyW.S : cL = MyW.S : cR = MyW.S : WaterActi = MyW.S : WaterActj = MyW.S : Wfaci = MyW.S : Wfacj = MyW.S
                    Case ELpass
                        Activi = MyW.S : Activj = MyW.Sact : cL = MyW.S : cR = MyW.Spass : WaterActi = MyW.S : WaterActj = MyW.Swater : Wfaci = MyW.S : Wfacj = MyW.Sact
                    Case Is < ELpass
                        Activi = MyW.Sact : Activj = MyW.Sact : cL = MyW.Spass : cR = MyW.Spass : WaterActi = MyW.Swater : WaterActj = MyW.Swater : Wfaci = MyW.Sact : Wfacj = MyW.Sact
                End Select
            Else
                Select Case MyW.EL(i)
                    Case Is > ELpass
                        Activi = MyW.S : Activj = MyW.S : cL = MyW.S : cR = MyW.S : WaterActi = MyW.S : WaterActj = MyW.S : Wfaci = MyW.S : Wfacj = MyW.S
                    Case ELpass
                        Activi = MyW.S : Activj = MyW.Spass : cL = MyW.S : cR = MyW.Sact : WaterActi = MyW.S : WaterActj = MyW.Swater : Wfaci = MyW.S : Wfacj = MyW.Sact
                    Case Is < ELpass
                        Activi = MyW.Spass : Activj = MyW.Spass : cL = MyW.Sact : cR = MyW.Sact : WaterActi = MyW.Swater : WaterActj = MyW.Swater : Wfaci = MyW.Sact : Wfacj = MyW.Sact
                End Select
            End If

            ' An active spring with SoilType 1 drops the static water on its face. facW1/facW2
            ' remove WpresL from the left faces and facW3/facW4 remove WpresR from the right
            ' faces. Wave pressures are never cleared, and no NaN repair is done in this routine.
            If MyW.SpLI(i).SoilType(MyN) = 1 And MyW.SpLI(i).IsActive(MyN) Then facW1 = 0.0
            If MyW.SpLJ(i).SoilType(MyN) = 1 And MyW.SpLJ(i).IsActive(MyN) Then facW2 = 0.0
            If MyW.SpRI(i).SoilType(MyN) = 1 And MyW.SpRI(i).IsActive(MyN) Then facW3 = 0.0
            If MyW.SpRJ(i).SoilType(MyN) = 1 And MyW.SpRJ(i).IsActive(MyN) Then facW4 = 0.0

            Wi(i) = Activi * MyW.SpLI(i).R(MyN) + Wfaci * MyW.QpresI(i, MyN) - MyW.SpRI(i).R(MyN) * cL - Wfaci * MyW.EQI(i, MyN)
            Wj(i) = Activj * MyW.SpLJ(i).R(MyN) + Wfacj * MyW.QpresJ(i, MyN) - MyW.SpRJ(i).R(MyN) * cR - Wfacj * MyW.EQJ(i, MyN)

            If Not UseNetWaterPressureMethodB Then
                Wi(i) += WaterActi * (L * facW1 * MyW.WpresL(i, MyN) - R1 * facW3 * MyW.WpresR(i, MyN))
                Wj(i) += WaterActj * (L * facW2 * MyW.WpresL(i, MyN) - R1 * facW4 * MyW.WpresR(i, MyN))
                Wi(i) += WaterActi * (L * MyW.uWaveL(i, MyN) - R1 * MyW.uWaveR(i, MyN))
                Wj(i) += WaterActj * (L * MyW.uWaveL(i, MyN) - R1 * MyW.uWaveR(i, MyN))
            Else
                ' Method B is worked out separately for the i and j faces because their facW
                ' factors can differ; the sign rule for WaterFDR and WaterFRES is the same as in
                ' Place_TotalPres_Base.
                tmp = facW1 * MyW.WpresL(i, MyN) - facW3 * MyW.WpresR(i, MyN) + MyW.uWaveL(i, MyN) - MyW.uWaveR(i, MyN)
                If (Dr_Side <= 0) Then
                    If tmp > 0.0 Then
                        tmp = tmp * WaterFDR
                    ElseIf tmp < 0 Then
                        tmp = tmp * WaterFRES
                    End If
                Else
                    If (tmp < 0) Then
                        tmp = tmp * WaterFDR
                    ElseIf tmp > 0 Then
                        tmp = tmp * WaterFRES
                    End If
                End If
                Wi(i) += Wfaci * tmp
                tmp = facW2 * MyW.WpresL(i, MyN) - facW4 * MyW.WpresR(i, MyN) + MyW.uWaveL(i, MyN) - MyW.uWaveR(i, MyN)
                If (Dr_Side <= 0) Then
                    If tmp > 0.0 Then
                        tmp = tmp * WaterFDR
                    ElseIf tmp < 0 Then
                        tmp = tmp * WaterFRES
                    End If
                Else
                    If (tmp < 0) Then
                        tmp = tmp * WaterFDR
                    ElseIf tmp > 0 Then
                        tmp = tmp * WaterFRES
                    End If
                End If
                Wj(i) += Wfacj * tmp
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Runs the per-stage zeroing for wall indices 0 through GetNumberOfWalls() inclusive. Any
    ''' exception ends the loop silently, so the remaining walls keep their springs.
    ''' </summary>
    Sub SetExcavationSpringsToZero(ByRef DS As MOD_DesignSectionClass.DesignSection)
        Try

            For iW As Integer = 0 To DS.GetNumberOfWalls()
                SetExcavationSpringsToZero(DS.Staging(iW).S, DS.Staging(iW).Wres)
            Next
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Each stage's position in the list is passed as the stage index MyN into the spring arrays,
    ''' so the list order must match that indexing.
    ''' </summary>
    Sub SetExcavationSpringsToZero(ByRef ST As List(Of MOD_StageClass.Stage), ByRef MyW As MOD_WallTemplate.WallResults)
        Dim [iS] As Integer
        For [iS] = 0 To ST.Count - 1
            SetExcavationSpringToZero(ST([iS]), MyW, [iS])
        Next [iS]
    End Sub
    ''' <summary>
    ''' Find_iExc supplies a node index; a negative value leaves everything unchanged. Only the
    ''' i-face spring at that node is cleared, the right one when DR_Side &lt;= 0 and the left one
    ''' otherwise. It is marked inactive and given zero reaction.
    ''' </summary>
    Sub SetExcavationSpringToZero(ByRef ST As MOD_StageClass.Stage, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer)
        Dim i As Integer
        i = Find_iExc(MyW, ST)
        If i < 0 Then Exit Sub

        If ST.DR_Side <= 0 Then
            MyW.SpRI(i).IsActive(MyN) = False
            MyW.SpRI(i).R(MyN) = 0.0
        Else
            MyW.SpLI(i).IsActive(MyN) = False
            MyW.SpLI(i).R(MyN) = 0.0
        End If
    End Sub
    ''' <summary>
    ''' Debug, control tool for soil total horizontal pressure
    ''' </summary>
    Sub Place_TotalSoilHorPress(ByRef DS As MOD_DesignSectionClass.DesignSection)
        ' Both loops use inclusive upper bounds from GetNumberOfWalls() and GetNumberOfStages(),
        ' with the stage index passed as MyN.
        Dim i As Integer
        Dim j As Integer
        For j = 0 To DS.GetNumberOfWalls()
            For i = 0 To DS.GetNumberOfStages()
                Place_TotalSoilHorPress(DS.Staging(j).Wres, DS.Staging(j).S(i), i)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Debug, Control tool for soil total horizontal pressure
    ''' </summary>
    Sub Place_TotalSoilHorPress(ByRef MyW As MOD_WallTemplate.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef MyN As Integer)
        Dim i As Integer
        Dim UseTotalyClay As Boolean
        UseTotalyClay = False
        ' UndrainedAnalysis 3 selects the variant that leaves water out of SoilType 1 springs; any
        ' other value adds water to every active spring.
        If ST.UndrainedAnalysis = 3 Then UseTotalyClay = True

        If Not UseTotalyClay Then
            For i = 0 To MyW.EL.GetUpperBound(0)
                ' Left springs on both faces take WpresL and right springs take WpresR at the same
                ' node.
                Place_TotalSoilHorPressSoilSpring(MyW.SpLI(i), MyW.WpresL(i, MyN), MyN)
                Place_TotalSoilHorPressSoilSpring(MyW.SpLJ(i), MyW.WpresL(i, MyN), MyN)
                Place_TotalSoilHorPressSoilSpring(MyW.SpRI(i), MyW.WpresR(i, MyN), MyN)
                Place_TotalSoilHorPressSoilSpring(MyW.SpRJ(i), MyW.WpresR(i, MyN), MyN)
            Next i
        Else
            For i = 0 To MyW.EL.GetUpperBound(0)
                Place_TotalSoilHorPressSoilSpring_TotalClays(MyW.SpLI(i), MyW.WpresL(i, MyN), MyN)
                Place_TotalSoilHorPressSoilSpring_TotalClays(MyW.SpLJ(i), MyW.WpresL(i, MyN), MyN)
                Place_TotalSoilHorPressSoilSpring_TotalClays(MyW.SpRI(i), MyW.WpresR(i, MyN), MyN)
                Place_TotalSoilHorPressSoilSpring_TotalClays(MyW.SpRJ(i), MyW.WpresR(i, MyN), MyN)
            Next i
        End If

        ' The j faces of the last node are cleared after the loops, so no total is reported on the
        ' face leaving the bottom node.
        MyW.SpRJ(MyW.EL.GetUpperBound(0)).Sht(MyN) = 0.0
        MyW.SpLJ(MyW.EL.GetUpperBound(0)).Sht(MyN) = 0.0
    End Sub
    ''' <summary>
    ''' Debug, Control tool for soil total horizontal pressure
    ''' </summary>
    Sub Place_TotalSoilHorPressSoilSpring(ByRef S As ModMain.SoilSpring, ByRef Uwat As Double, ByRef MyN As Integer)
        ' Sht is cleared first so that an inactive spring reports zero. An active spring reports
        ' reaction plus water, e.g. R 40 and Uwat 15 give 55.
        S.Sht(MyN) = 0.0
        If S.IsActive(MyN) Then S.Sht(MyN) = S.R(MyN) + Uwat
    End Sub
    ''' <summary>
    ''' Debug, Control tool for soil total horizontal pressure
    ''' </summary>
    Sub Place_TotalSoilHorPressSoilSpring_TotalClays(ByRef S As ModMain.SoilSpring, ByRef Uwat As Double, ByRef MyN As Integer)
        ' Same as Place_TotalSoilHorPressSoilSpring, except that an active SoilType 1 spring
        ' reports its reaction alone.
        S.Sht(MyN) = 0.0
        If S.IsActive(MyN) Then
            If S.SoilType(MyN) = 1 Then
                S.Sht(MyN) = S.R(MyN)
            Else
                S.Sht(MyN) = S.R(MyN) + Uwat
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns cos(BetaWall) with BetaWall in degrees, or 1 when WallIsInclined is false. Callers
    ''' divide elevation steps by it to get length along the wall: BetaWall 30 gives 0.866, so a 2.0
    ''' step becomes 2.309.
    ''' </summary>
    Function ReturnWallInclinedCosSine(ByRef W As MOD_WallTemplate.WallInstance) As Double
        ReturnWallInclinedCosSine = 1.0
        If W.WallIsInclined Then ReturnWallInclinedCosSine = Math.Cos(W.BetaWall * Math.PI / 180.0)
    End Function


    ''' <summary>
    ''' Integrates the face loads from node 0 downward by the trapezoid rule on each segment,
    ''' starting from Vi(0) = 0. At each node the point loads QL and FX carry Vi over to Vj. Example
    ''' for a vertical wall: EL 0 and -2, Wj(0) 10 and Wi(1) 20 give Vi(1) = Vj(0) + 30. Returns Vj
    ''' at the last node.
    ''' </summary>
    Function Place_Shear(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef Vi() As Double, ByRef Vj() As Double, ByRef wi() As Double, ByRef wj() As Double, ByRef QL() As Double, ByRef FX() As Double, ByRef Winst As MOD_WallTemplate.WallInstance) As Double
        Dim i As Integer
        Dim fact2 As Double
        Vi(0) = 0.0
        Vj(0) = FX(0) + QL(0)
        ' 0.5 is the trapezoid half; dividing by the cosine turns the elevation step into length
        ' along the wall.
        fact2 = 0.5 / ReturnWallInclinedCosSine(Winst)
        For i = 1 To MyW.Nd
            Vi(i) = Vj(i - 1) + (Wi(i) + Wj(i - 1)) * (MyW.EL(i - 1) - MyW.EL(i)) * fact2
            Vj(i) = Vi(i) + QL(i) + FX(i)
        Next i
        Place_Shear = Vj(MyW.Nd)
    End Function

    ''' <summary>
    ''' Integrates moment from M1(0) = 0 using Vj from Place_Shear and a load varying linearly from
    ''' wj(i-1) to Wi(i). Each step subtracts Vj·d, wj·d²/2 and the load rise·d²/6. Example: d 2, wj
    ''' 10, Wi 20 and Vj 0 give -20 - 6.667 = -26.667.
    ''' </summary>
    Function Place_Moment(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef M1() As Double, ByRef Vi() As Double, ByRef Vj() As Double, ByRef wi() As Double, ByRef wj() As Double, ByRef QL() As Double, ByRef Winst As MOD_WallTemplate.WallInstance)
        Dim i As Integer
        Dim dEl As Double
        Dim fact1 As Double
        M1(0) = 0.0
        fact1 = 1.0 / ReturnWallInclinedCosSine(Winst)
        For i = 1 To MyW.Nd
            dEl = (MyW.EL(i - 1) - MyW.EL(i)) * fact1
            M1(i) = M1(i - 1) - 0.5 * wj(i - 1) * dEl ^ 2 - (Wi(i) - Wj(i - 1)) * dEl ^ 2 / 6 - Vj(i - 1) * dEl
        Next i
        ' The whole diagram is negated to set the sign convention, so the example above is stored
        ' as 26.667, and the negated last value is returned.
        For i = 0 To MyW.Nd
            M1(i) = -M1(i)
        Next i
        Place_Moment = M1(MyW.Nd)
    End Function
    ''' <summary>
    ''' Uses the same step rule, starting from whatever M1(i1) already holds and running to i2
    ''' downward, or upward when i2 &lt; i1. No negation is applied. M1(0) is reset first, so a
    ''' start at node 0 begins from zero, and i1 = i2 returns M1(i1) unchanged.
    ''' </summary>
    Function Place_MomentFromNodeToNode(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef M1() As Double, ByRef Vi() As Double, ByRef Vj() As Double, ByRef wi() As Double, ByRef wj() As Double, ByRef QL() As Double, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyWinst As MOD_WallTemplate.WallInstance)
        Dim i As Integer
        Dim dEl As Double
        Dim fact1 As Double
        M1(0) = 0.0
        fact1 = 1.0 / ReturnWallInclinedCosSine(MyWinst)
        If i2 >= i1 Then
            For i = i1 + 1 To i2
                dEl = (MyW.EL(i - 1) - MyW.EL(i)) * fact1
                M1(i) = M1(i - 1) - 0.5 * wj(i - 1) * dEl ^ 2 - (Wi(i) - Wj(i - 1)) * dEl ^ 2 / 6 - Vj(i - 1) * dEl
            Next i
            Place_MomentFromNodeToNode = M1(i2)
        Else
            For i = i1 - 1 To i2 Step -1
                dEl = (MyW.EL(i) - MyW.EL(i + 1)) * fact1
                ' Stepping upward, the shear term uses Vi(i+1) with the opposite sign, and the
                ' load terms are taken from the segment between i and i+1.
                M1(i) = M1(i + 1) - 0.5 * wj(i) * dEl ^ 2 - (Wi(i + 1) - Wj(i)) * dEl ^ 2 / 6 + Vi(i + 1) * dEl
            Next i
            Place_MomentFromNodeToNode = M1(i2)
        End If
    End Function
    ''' <summary>
    ''' Returns the first index in i1..i2 where the moment sign differs from that of M1(i1), or
    ''' where the moment is exactly zero after i1; otherwise it returns -1. A zero M1(i1) has sign
    ''' 0, so the first nonzero moment counts as a change. Example: moments 5, 3, -2 over 0..2
    ''' return 2.
    ''' </summary>
    Function I_ZeroMoment(ByVal MyN As Integer, ByVal i1 As Integer, ByVal i2 As Integer, ByRef M1() As Double, ByVal DR_Side As Integer) As Integer
        Dim i As Integer
        Dim SignofPrevMoment As Integer
        Dim SignofCurrentMoment As Integer
        I_ZeroMoment = -1
        SignofPrevMoment = 0
        If M1(i1) <> 0.0# Then SignofPrevMoment = M1(i1) / Math.Abs(M1(i1))
        For i = i1 To i2
            If M1(i) <> 0.0# Then
                If M1(i) <> 0.0# Then SignofCurrentMoment = M1(i) / Math.Abs(M1(i)) Else I_ZeroMoment = i : Exit For
                If SignofCurrentMoment <> SignofPrevMoment Then I_ZeroMoment = i : Exit For
            Else
                If i > i1 Then
                    I_ZeroMoment = i : Exit For
                End If
            End If
        Next i
    End Function

    ''' <summary>
    ''' Fills Array1(i1..i2) with Val, and does nothing when i2 &lt; i1. An index outside the array
    ''' stops the fill silently, leaving the earlier entries written.
    ''' </summary>
    Sub Set_Value(ByVal Val As Double, ByVal i1 As Integer, ByVal i2 As Integer, ByRef Array1() As Double)
        Dim i As Integer
        Try
            For i = i1 To i2
                Array1(i) = Val
            Next i
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Integrates slope upward from node Nd, so TH(Nd) must already hold the bottom rotation. Each
    ''' segment adds (Wls·d³/6 + dW·d⁴/24 + FB·d²/2 + Mi·d)/EI, with FB from -Vi(i+1) and Mi from
    ''' M1(i+1). It therefore needs Place_Shear and Place_Moment to have run first.
    ''' </summary>
    Function Place_CantSlope(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef TH() As Double, ByRef M1() As Double, ByRef Vi() As Double, ByRef Vj() As Double, ByRef wi() As Double, ByRef wj() As Double, ByRef QL() As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Winst As MOD_WallTemplate.WallInstance)
        Dim i As Integer
        Dim dEl As Double
        Dim dW As Double
        Dim Wrs As Double
        Dim Wls As Double
        Dim Mi As Double
        Dim FB As Double
        Dim dTH As Double
        Dim n_EI As Double
        Dim fact1 As Double
        Dim multiplierDEl As Double = 12.0
        Dim Multier_FB As Double = 12.0
        Dim multiplier_FF As Double = 1.0
        Dim convFF As Double = 1.0 / 12.0

        ' By default lengths are multiplied by 12 and loads by 1/12. For every UnitSystem of 2 or
        ' more, the following block sets the final factors from ConvLD and leaves EI unscaled.
        If MyI.UnitSystem = 2 Then
            multiplierDEl = 100.0
            Multier_FB = 100.0
            convFF = 1.0 / 100.0
            multiplier_FF = 100.0 ^ 2
        End If

        If MyI.UnitSystem >= 2 Then
            multiplierDEl = MyI.ConvLD
            Multier_FB = MyI.ConvLD
            convFF = 1.0 / MyI.ConvLD
            multiplier_FF = 1.0
        End If

        ' M1(0) is reset to zero before the integration reads it.
        M1(0) = 0.0
        fact1 = 1.0 / ReturnWallInclinedCosSine(Winst)
        For i = MyW.Nd - 1 To 0 Step -1
            dEl = multiplierDEl * (MyW.EL(i) - MyW.EL(i + 1)) * fact1
            Wls = wj(i) * convFF
            Wrs = wi(i + 1) * convFF
            FB = -Vi(i + 1)
            Mi = M1(i + 1) * Multier_FB
            ' A zero-length segment or zero EI makes this step infinite or NaN, and it then
            ' spreads to every node above through TH.
            dW = (Wls - Wrs) / dEl
            n_EI = MyW.EI(i, MyN) * multiplier_FF
            dTH = (1 / n_EI) * (Wls * dEl ^ 3 / 6 + dW * dEl ^ 4 / 24 + FB * dEl ^ 2 / 2 + Mi * dEl)
            If dTH <> 0.0 Then i = i
            ' TH(i) builds on TH(i+1), so the loop must run from node Nd toward node 0.
            TH(i) = TH(i + 1) + dTH
        Next i
    End Function


    ''' <summary>
    ''' Integrates deflection upward from DX1(Nd) = DX0(Nd). Each segment adds (Wrs·d⁴/24 +
    ''' dW·d⁵/120 + FB·d³/6 + Mi·d²/2)/EI plus TH(i+1)·d, so Place_CantSlope must fill TH first.
    ''' With default units EI is scaled by 144 and the finished deflections by 12. For UnitSystem 2
    ''' and above, ConvLD scales lengths and neither extra factor applies.
    ''' </summary>
    Function Place_CantDeflections(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef DX1() As Double, ByRef DX0() As Double, ByRef TH() As Double, ByRef M1() As Double, ByRef Vi() As Double, ByRef Vj() As Double, ByRef wi() As Double, ByRef wj() As Double, ByRef QL() As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Winst As MOD_WallTemplate.WallInstance) As Double
        Dim i As Integer
        Dim dEl As Double
        Dim dW As Double
        Dim Delta0 As Double
        Dim Wrs As Double
        Dim Wls As Double
        Dim Mi As Double
        Dim FB As Double
        Dim fact2 As Double
        Dim EIN As Double
        Dim convFF As Double = 1.0

        Dim multiplierDEl As Double = 1.0
        Dim Multiplier_xx_0 As Double = 1.0
        Dim multiplier_EI As Double = 144.0
        Dim Multiplierxi As Double = 1.0
        Dim Multiplierxi_0 As Double = 12.0

        If MyI.UnitSystem = 2 Then
            multiplierDEl = 100.0
            Multiplier_xx_0 = 100.0
            Multiplierxi = 1.0
            multiplier_EI = 100.0 ^ 2
            Multiplierxi_0 = 1.0
        End If

        If MyI.UnitSystem >= 2 Then
            multiplierDEl = MyI.ConvLD
            Multiplier_xx_0 = MyI.ConvLD
            convFF = 1.0 / MyI.ConvLD
            Multiplierxi = 1.0
            multiplier_EI = 1.0
            Multiplierxi_0 = 1.0
        End If

        M1(0) = 0.0
        DX1(MyW.Nd) = DX0(MyW.Nd)
        fact2 = 1.0 / ReturnWallInclinedCosSine(Winst)
        For i = MyW.Nd - 1 To 0 Step -1
            dEl = multiplierDEl * (MyW.EL(i) - MyW.EL(i + 1)) * fact2
            Wls = wj(i) * convFF
            Wrs = wi(i + 1) * convFF
            FB = -Vi(i + 1) * Multiplierxi
            Mi = M1(i + 1) * Multiplier_xx_0
            dW = (Wls - Wrs) / dEl
            EIN = MyW.EI(i, MyN) * multiplier_EI
            Delta0 = (Wrs * dEl ^ 4 / 24 + dW * dEl ^ 5 / 120 + FB * dEl ^ 3 / 6 + Mi * dEl ^ 2 / 2)
            DX1(i) = DX1(i + 1) + 1 / EIN * Delta0 + TH(i + 1) * dEl
        Next i
        ' The output scaling runs after the whole integration, so the sums stay in working units;
        ' the bottom value copied from DX0 is scaled too.
        For i = 0 To MyW.Nd
            DX1(i) = DX1(i) * Multiplierxi_0
        Next i
    End Function

End Module
