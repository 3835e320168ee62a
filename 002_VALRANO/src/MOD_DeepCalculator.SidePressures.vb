' Builds the two end values wi and wj of the side pressure on a wall, node by node. Each value
' scales the spring reaction, surcharge, seismic and water pressure terms held in a WallResults at
' index MyN by factors that depend on each node's elevation relative to ELpass. All four routines
' follow one pattern: pick WF/WFo from DR_Side, loop ii from 0 to Nd, choose the left or right
' formula from My_Side, select factors by elevation, write the base load and then add water. The
' RES pair uses Spass for the spring reaction below ELpass, leaves out the seismic terms and
' treats only My_Side = -1 as left. The Total pair sets the water factor to zero at ends whose
' spring is active with the Effective soil type, and Place_SidePresRES dispatches between the RES
' pair.
Imports VALRANO.MOD_WallTemplate.stagebydeepWallLink

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Fills wi(ii) and wj(ii) for every node 0..MyW.Nd, so both arrays need at least Nd+1 slots.
    ''' Each slot is assigned first and then added to, so earlier contents are discarded. My_Side
    ''' &lt;= 0 (including 0) takes the left formula with SpLI/SpLJ and WpresL; any positive value
    ''' takes the right formula with SpRI/SpRJ and WpresR.
    ''' </summary>
    Public Sub Place_SidePres_Effective(MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef wi() As Double, ByRef wj() As Double, ELpass As Double, My_Side As Integer, DR_Side As Integer, WaterFDR As Double, WaterFRES As Double, UseNetWaterPressureMethodB As Boolean)

        Dim Sdir As Double, SdirO As Double
        Dim Spres As Double, SpresO As Double
        Dim Swater As Double, SwaterO As Double
        Dim Spasdir As Double, Sactdir As Double
        Dim Spas As Double, Sact As Double, Qp As Double, ii As Integer, WF As Double, WFo As Double

        ii = ii
        ' In the gross water method WF scales left water and WFo scales right water, so DR_Side =
        ' 1 gives left WaterFRES and right WaterFDR, while 0 or -1 gives left WaterFDR and right
        ' WaterFRES. The net method below picks the same factor for each side.
        If DR_Side > 0 Then
            WF = WaterFRES
            WFo = WaterFDR
        Else
            WF = WaterFDR
            WFo = WaterFRES
        End If
        Dim wp As Double
        ' Every Select case assigns all eight factors, so nothing set for one node carries into
        ' the next.
        For ii = 0 To MyW.Nd
            'Inside Side
            If My_Side <= 0 Then 'Left
                ' Above ELpass every factor is S, and below it the spring, surcharge and seismic
                ' terms take Sact and water takes Swater; the equality case sits between them.
                Select Case MyW.EL(ii)
                    Case Is > ELpass
                        Sdir = MyW.S 'TOTAL
                        SdirO = MyW.S 'TOTAL
                        Spres = MyW.S ' TOTAL
                        SpresO = MyW.S ' TOTAL
                        Swater = MyW.S ' TOTAL
                        SwaterO = MyW.S 'TOTAL
                        Spas = MyW.S 'TOTAL
                        Sact = MyW.S 'TOTAL
                    Case ELpass
                        Sdir = MyW.S 'TOTAL
                        SdirO = MyW.Sact 'ACTIVE
                        Spres = MyW.S 'TOTAL
                        SpresO = MyW.Spass 'PASSIVE
                        Swater = MyW.S 'TOTAL
                        SwaterO = MyW.Swater ' WATER
                        Spas = MyW.S 'TOTAL
                        Sact = MyW.Sact 'ACTIVE
                    Case Is < ELpass
                        Sdir = MyW.Sact 'ACTIVE
                        SdirO = MyW.Sact 'ACTIVE
                        Spres = MyW.Spass 'PASSIVE
                        SpresO = MyW.Spass 'PASSIVE
                        Swater = MyW.Swater 'WATER
                        SwaterO = MyW.Swater 'WATER
                        Spas = MyW.Sact 'ACTIVE
                        Sact = MyW.Sact 'ACTIVE
                End Select

                ' On the left the I-end spring reaction R(MyN) enters with its sign, while
                ' surcharge and seismic pressures count only where positive. For example, QpresI =
                ' 4, EQI = -3 and Spas = 1.35 add 1.35 * (4 + 0) = 5.4; the negative seismic part
                ' is handled only by the right-side formula.
                wi(ii) = Sdir * MyW.SpLI(ii).R(MyN) + Spas * (Math.Max(MyW.QpresI(ii, MyN), 0) + Math.Max(MyW.EQI(ii, MyN), 0))
                wj(ii) = SdirO * MyW.SpLJ(ii).R(MyN) + Sact * (Math.Max(MyW.QpresJ(ii, MyN), 0) + Math.Max(MyW.EQJ(ii, MyN), 0))

                If UseNetWaterPressureMethodB = False Then
                    wi(ii) += Swater * (WF * MyW.WpresL(ii, MyN))
                    wj(ii) += SwaterO * (WF * MyW.WpresL(ii, MyN))
                Else
                    ' Net method: only the excess of left over right water pressure acts. A
                    ' negative net becomes 0, and a positive one is scaled by WaterFDR when
                    ' DR_Side <= 0 or by WaterFRES otherwise. For example, WpresL = 30, WpresR =
                    ' 10 and WaterFDR = 1.2 give wp = 24, while WpresL = 10 and WpresR = 30 give
                    ' 0. The two If orderings behave the same, since only one of wp > 0 and wp < 0
                    ' can hold.
                    wp = MyW.WpresL(ii, MyN) - MyW.WpresR(ii, MyN)
                    If DR_Side <= 0 Then 'check outside boundry 
                        If wp > 0 Then wp *= WaterFDR Else If wp < 0 Then wp = 0
                    Else
                        If wp < 0 Then wp = 0 Else If wp > 0 Then wp *= WaterFRES
                    End If
                    wi(ii) += Swater * (wp)
                    wj(ii) += SwaterO * (wp)
                End If

                'Outside Side
            Else 'RIGHT
                Select Case MyW.EL(ii)
                    Case Is > ELpass
                        Sdir = MyW.S 'TOTAL
                        SdirO = MyW.S 'TOTAL
                        Spres = MyW.S 'TOTAL
                        SpresO = MyW.S 'TOTAL
                        Swater = MyW.S 'TOTAL
                        SwaterO = MyW.S 'TOTAL
                        Spas = MyW.S 'TOTAL
                        Sact = MyW.S 'TOTAL
                    Case ELpass
                        Sdir = MyW.S 'TOTAL
                        SdirO = MyW.Spass 'PASSIVE
                        Spres = MyW.S 'TOTAL
                        SpresO = MyW.Sact 'ACTIVE
                        Swater = MyW.S 'TOTAL
                        SwaterO = MyW.Swater 'WATER
                        Spas = MyW.S 'TOTAL
                        Sact = MyW.Sact 'ACTIVE
                    Case Is < ELpass
                        Sdir = MyW.Spass 'PASSIVE
                        SdirO = MyW.Spass 'PASSIVE
                        Spres = MyW.Sact ' ACTIVE
                        SpresO = MyW.Sact ' ACTIVE
                        Swater = MyW.Swater 'WATER
                        SwaterO = MyW.Swater 'WATER
                        Spas = MyW.Sact 'ACTIVE
                        Sact = MyW.Sact 'ACTIVE
                End Select

                ' On the right the spring reaction enters as its magnitude, and surcharge and
                ' seismic enter only as the magnitudes of their negative parts, the complement of
                ' the left formula. For example, QpresI = -5, EQI = -2 and Spas = 1.35 give 1.35 *
                ' (5 + 2) = 9.45, while QpresI = 5 and EQI = 2 add nothing here.
                wi(ii) = Spas * (Math.Abs(Math.Min(MyW.QpresI(ii, MyN), 0)) + Math.Max(-MyW.EQI(ii, MyN), 0)) + Math.Abs(MyW.SpRI(ii).R(MyN)) * Spres
                wj(ii) = Sact * (Math.Abs(Math.Min(MyW.QpresJ(ii, MyN), 0)) + Math.Max(-MyW.EQJ(ii, MyN), 0)) + Math.Abs(MyW.SpRJ(ii).R(MyN)) * SpresO

                ' Gross method on the right scales the whole WpresR by WFo.
                If UseNetWaterPressureMethodB = False Then
                    wi(ii) += Swater * (WFo * MyW.WpresR(ii, MyN))
                    wj(ii) += SwaterO * (WFo * MyW.WpresR(ii, MyN))
                Else
                    ' Net method on the right: the excess of right over left water pressure, with
                    ' negatives dropped and positives scaled by WaterFDR when DR_Side > 0 or by
                    ' WaterFRES otherwise, which is the reverse of the left-side test. For
                    ' example, WpresR = 25, WpresL = 5, DR_Side = 1 and WaterFDR = 1.1 give wp =
                    ' 22.
                    wp = MyW.WpresR(ii, MyN) - MyW.WpresL(ii, MyN)
                    If DR_Side > 0 Then 'check outside boundry 
                        If wp > 0 Then wp *= WaterFDR Else If wp < 0 Then wp = 0
                    Else
                        If wp < 0 Then wp = 0 Else If wp > 0 Then wp *= WaterFRES
                    End If
                    wi(ii) += Swater * (wp)
                    wj(ii) += SwaterO * (wp)
                End If

            End If ''FINISH DR SIDE
        Next
    End Sub
    ''' <summary>
    ''' Sends every other argument unchanged to the Total variant when UseTotal is True and to the
    ''' Effective variant otherwise; UseTotal is only read.
    ''' </summary>
    Public Sub Place_SidePresRES(MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef wi() As Double, ByRef wj() As Double, ELpass As Double, My_Side As Integer, DR_Side As Integer, WaterFDR As Double, WaterFRES As Double, UseNetWaterPressureMethodB As Boolean, ByRef UseTotal As Boolean)
        If UseTotal Then
            Place_SidePresRES_TOTAL(MyN, MyW, wi, wj, ELpass, My_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterPressureMethodB)
        Else
            Place_SidePresRES_Effective(MyN, MyW, wi, wj, ELpass, My_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterPressureMethodB)
        End If
    End Sub
    ''' <summary>
    ''' Uses the same node loop and water handling as Place_SidePres_Effective, but below ELpass the
    ''' spring reaction is scaled by Spass instead of Sact and no EQI/EQJ seismic terms are added.
    ''' Only My_Side = -1 selects the left formula, so My_Side = 0 falls to the right formula here,
    ''' although Place_SidePres_* treats it as left.
    ''' </summary>
    Public Sub Place_SidePresRES_Effective(MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef wi() As Double, ByRef wj() As Double, ELpass As Double, My_Side As Integer, DR_Side As Integer, WaterFDR As Double, WaterFRES As Double, UseNetWaterPressureMethodB As Boolean)

        Dim Sdir As Double, SdirO As Double
        Dim Spres As Double, SpresO As Double
        Dim Swater As Double, SwaterO As Double
        Dim Spas As Double, Sact As Double, ii As Integer, WF As Double, WFo As Double
        ' Same WF/WFo choice as the other routines: the left side gets WaterFDR unless DR_Side >
        ' 0.
        If DR_Side > 0 Then
            WF = WaterFRES
            WFo = WaterFDR
        Else
            WF = WaterFDR
            WFo = WaterFRES
        End If

        Dim wp As Double
        For ii = 0 To MyW.Nd
            If ii = MyW.Nd Then ii = ii
            ' Any My_Side other than -1, including 0 and 1, runs the right-side branch.
            If My_Side = -1 Then 'Left
                Select Case MyW.EL(ii)
                    Case Is > ELpass
                        Sdir = MyW.S 'TOTAL
                        SdirO = MyW.S 'TOTAL
                        Spres = MyW.S ' TOTAL
                        SpresO = MyW.S ' TOTAL
                        Swater = MyW.S ' TOTAL
                        SwaterO = MyW.S 'TOTAL
                        Spas = MyW.S 'TOTAL
                        Sact = MyW.S 'TOTAL
                    Case ELpass
                        Sdir = MyW.S 'TOTAL
                        SdirO = MyW.Spass 'PASSIVE
                        Spres = MyW.S 'TOTAL
                        SpresO = MyW.Sact 'ACTIVE
                        Swater = MyW.S 'TOTAL
                        SwaterO = MyW.Swater ' WATER
                        Spas = MyW.S 'TOTAL
                        Sact = MyW.Sact 'ACTIVE
                    Case Is < ELpass
                        Sdir = MyW.Spass 'PASSIVE
                        SdirO = MyW.Spass 'PASSIVE
                        Spres = MyW.Sact 'ACTIVE
                        SpresO = MyW.Sact 'ACTIVE
                        Swater = MyW.Swater 'WATER
                        SwaterO = MyW.Swater 'WATER
                        Spas = MyW.Sact 'ACTIVE
                        Sact = MyW.Sact 'ACTIVE
                End Select

                ' Only positive surcharge adds on the left. For example, QpresI = 6 and Spas =
                ' 1.35 add 8.1, and a negative surcharge adds nothing.
                wi(ii) = Sdir * MyW.SpLI(ii).R(MyN) + Spas * Math.Max(MyW.QpresI(ii, MyN), 0)
                wj(ii) = SdirO * MyW.SpLJ(ii).R(MyN) + Sact * Math.Max(MyW.QpresJ(ii, MyN), 0)

                If UseNetWaterPressureMethodB = False Then
                    wi(ii) += Swater * (WF * MyW.WpresL(ii, MyN))
                    wj(ii) += SwaterO * (WF * MyW.WpresL(ii, MyN))
                Else
                    wp = MyW.WpresL(ii, MyN) - MyW.WpresR(ii, MyN)
                    If DR_Side <= 0 Then 'check outside boundry 
                        If wp > 0 Then wp *= WaterFDR Else If wp < 0 Then wp = 0
                    Else
                        If wp < 0 Then wp = 0 Else If wp > 0 Then wp *= WaterFRES
                    End If
                    wi(ii) += Swater * (wp)
                    wj(ii) += SwaterO * (wp)
                End If

            Else 'RIGHT
                Select Case MyW.EL(ii)
                    Case Is > ELpass
                        Sdir = MyW.S 'TOTAL
                        SdirO = MyW.S 'TOTAL
                        Spres = MyW.S 'TOTAL
                        SpresO = MyW.S 'TOTAL
                        Swater = MyW.S 'TOTAL
                        SwaterO = MyW.S 'TOTAL
                        Spas = MyW.S 'TOTAL
                        Sact = MyW.S 'TOTAL
                    Case ELpass
                        Sdir = MyW.S 'TOTAL
                        SdirO = MyW.Sact 'ACTIVE
                        Spres = MyW.S 'TOTAL
                        SpresO = MyW.Spass 'PASSIVE
                        Swater = MyW.S 'TOTAL
                        SwaterO = MyW.Swater 'WATER
                        Spas = MyW.S 'TOTAL
                        Sact = MyW.Sact 'ACTIVE
                    Case Is < ELpass
                        Sdir = MyW.Sact 'ACTIVE
                        SdirO = MyW.Sact 'ACTIVE
                        Spres = MyW.Spass ' PASSIVE
                        SpresO = MyW.Spass ' PASSIVE
                        Swater = MyW.Swater 'WATER
                        SwaterO = MyW.Swater 'WATER
                        Spas = MyW.Sact 'ACTIVE
                        Sact = MyW.Sact 'ACTIVE
                End Select

                ' Here the absolute value covers the product R * factor, so the spring term is
                ' never negative, and a negative surcharge enters as its magnitude.
                wi(ii) = Spas * Math.Abs(Math.Min(MyW.QpresI(ii, MyN), 0)) + Math.Abs(MyW.SpRI(ii).R(MyN) * Spres)
                wj(ii) = Sact * Math.Abs(Math.Min(MyW.QpresJ(ii, MyN), 0)) + Math.Abs(MyW.SpRJ(ii).R(MyN) * SpresO)

                If UseNetWaterPressureMethodB = False Then
                    wi(ii) += Swater * (WFo * MyW.WpresR(ii, MyN))
                    wj(ii) += SwaterO * (WFo * MyW.WpresR(ii, MyN))
                Else
                    wp = MyW.WpresR(ii, MyN) - MyW.WpresL(ii, MyN)
                    If DR_Side > 0 Then 'check outside boundry 
                        If wp > 0 Then wp *= WaterFDR Else If wp < 0 Then wp = 0
                    Else
                        If wp < 0 Then wp = 0 Else If wp > 0 Then wp *= WaterFRES
                    End If
                    wi(ii) += Swater * (wp)
                    wj(ii) += SwaterO * (wp)
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Uses the same factors and formulas as Place_SidePres_Effective, plus one check for each end.
    ''' Where that end's spring is active at MyN and its soil type is SoilTypeNum.Effective, the
    ''' end's water factor becomes 0, so no water pressure is added there. The spring, surcharge and
    ''' seismic terms are left as they are.
    ''' </summary>
    Public Sub Place_SidePres_Total(MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef wi() As Double, ByRef wj() As Double, ELpass As Double, My_Side As Integer, DR_Side As Integer, WaterFDR As Double, WaterFRES As Double, UseNetWaterPressureMethodB As Boolean)

        Dim Sdir As Double, SdirO As Double
        Dim Spres As Double, SpresO As Double
        Dim Swater As Double, SwaterO As Double
        Dim Spasdir As Double, Sactdir As Double
        Dim Spas As Double, Sact As Double, Qp As Double, ii As Integer, WF As Double, WFo As Double

        ii = ii
        If DR_Side > 0 Then
            WF = WaterFRES
            WFo = WaterFDR
        Else
            WF = WaterFDR
            WFo = WaterFRES
        End If
        Dim wp As Double
        For ii = 0 To MyW.Nd
            'Inside Side
            If My_Side <= 0 Then 'Left
                Select Case MyW.EL(ii)
                    Case Is > ELpass
                        Sdir = MyW.S 'TOTAL
                        SdirO = MyW.S 'TOTAL
                        Spres = MyW.S ' TOTAL
                        SpresO = MyW.S ' TOTAL
                        Swater = MyW.S ' TOTAL
                        SwaterO = MyW.S 'TOTAL
                        Spas = MyW.S 'TOTAL
                        Sact = MyW.S 'TOTAL
                    Case ELpass
                        Sdir = MyW.S 'TOTAL
                        SdirO = MyW.Sact 'ACTIVE
                        Spres = MyW.S 'TOTAL
                        SpresO = MyW.Spass 'PASSIVE
                        Swater = MyW.S 'TOTAL
                        SwaterO = MyW.Swater ' WATER
                        Spas = MyW.S 'TOTAL
                        Sact = MyW.Sact 'ACTIVE
                    Case Is < ELpass
                        Sdir = MyW.Sact 'ACTIVE
                        SdirO = MyW.Sact 'ACTIVE
                        Spres = MyW.Spass 'PASSIVE
                        SpresO = MyW.Spass 'PASSIVE
                        Swater = MyW.Swater 'WATER
                        SwaterO = MyW.Swater 'WATER
                        Spas = MyW.Sact 'ACTIVE
                        Sact = MyW.Sact 'ACTIVE
                End Select
                'EFFECTIVE STRESS  ONLY 
                If (MyW.SpLI(ii).IsActive(MyN)) Then
                    If (MyW.SpLI(ii).SoilType(MyN) = SoilTypeNum.Effective) Then 'if the soil is effective stress type then remove the stresses from the water and supress profiles
                        Swater = 0
                    End If
                End If
                If (MyW.SpLJ(ii).IsActive(MyN)) Then
                    If (MyW.SpLJ(ii).SoilType(MyN) = SoilTypeNum.Effective) Then 'if the soil is effective stress type then remove the stresses from the water and supress profiles
                        SwaterO = 0
                    End If
                End If
                ' The zeroing above changes only Swater and SwaterO, which this base term does not
                ' read; it must stay ahead of the water addition below.
                wi(ii) = Sdir * MyW.SpLI(ii).R(MyN) + Spas * (Math.Max(MyW.QpresI(ii, MyN), 0) + Math.Max(MyW.EQI(ii, MyN), 0))
                wj(ii) = SdirO * MyW.SpLJ(ii).R(MyN) + Sact * (Math.Max(MyW.QpresJ(ii, MyN), 0) + Math.Max(MyW.EQJ(ii, MyN), 0))

                If UseNetWaterPressureMethodB = False Then
                    wi(ii) += Swater * (WF * MyW.WpresL(ii, MyN))
                    wj(ii) += SwaterO * (WF * MyW.WpresL(ii, MyN))
                Else
                    wp = MyW.WpresL(ii, MyN) - MyW.WpresR(ii, MyN)
                    If DR_Side <= 0 Then 'check outside boundry 
                        If wp > 0 Then wp *= WaterFDR Else If wp < 0 Then wp = 0
                    Else
                        If wp < 0 Then wp = 0 Else If wp > 0 Then wp *= WaterFRES
                    End If
                    wi(ii) += Swater * (wp)
                    wj(ii) += SwaterO * (wp)
                End If

                'Outside Side
            Else 'RIGHT
                Select Case MyW.EL(ii)
                    Case Is > ELpass
                        Sdir = MyW.S 'TOTAL
                        SdirO = MyW.S 'TOTAL
                        Spres = MyW.S 'TOTAL
                        SpresO = MyW.S 'TOTAL
                        Swater = MyW.S 'TOTAL
                        SwaterO = MyW.S 'TOTAL
                        Spas = MyW.S 'TOTAL
                        Sact = MyW.S 'TOTAL
                    Case ELpass
                        Sdir = MyW.S 'TOTAL
                        SdirO = MyW.Spass 'PASSIVE
                        Spres = MyW.S 'TOTAL
                        SpresO = MyW.Sact 'ACTIVE
                        Swater = MyW.S 'TOTAL
                        SwaterO = MyW.Swater 'WATER
                        Spas = MyW.S 'TOTAL
                        Sact = MyW.Sact 'ACTIVE
                    Case Is < ELpass
                        Sdir = MyW.Spass 'PASSIVE
                        SdirO = MyW.Spass 'PASSIVE
                        Spres = MyW.Sact ' ACTIVE
                        SpresO = MyW.Sact ' ACTIVE
                        Swater = MyW.Swater 'WATER
                        SwaterO = MyW.Swater 'WATER
                        Spas = MyW.Sact 'ACTIVE
                        Sact = MyW.Sact 'ACTIVE
                End Select

                wi(ii) = Spas * (Math.Abs(Math.Min(MyW.QpresI(ii, MyN), 0)) + Math.Max(-MyW.EQI(ii, MyN), 0)) + Math.Abs(MyW.SpRI(ii).R(MyN)) * Spres
                wj(ii) = Sact * (Math.Abs(Math.Min(MyW.QpresJ(ii, MyN), 0)) + Math.Max(-MyW.EQJ(ii, MyN), 0)) + Math.Abs(MyW.SpRJ(ii).R(MyN)) * SpresO
                'EFFECTIVE STRESS  ONLY 
                If (MyW.SpRI(ii).IsActive(MyN)) Then
                    ' Here the check comes after the base term, which gives the same result,
                    ' because only the water addition reads Swater and SwaterO; the right-side
                    ' springs SpRI and SpRJ are the ones tested.
                    If (MyW.SpRI(ii).SoilType(MyN) = SoilTypeNum.Effective) Then 'if the soil is effective stress type then remove the stresses from the water and supress profiles
                        Swater = 0
                    End If
                End If
                If (MyW.SpRJ(ii).IsActive(MyN)) Then
                    If (MyW.SpRJ(ii).SoilType(MyN) = SoilTypeNum.Effective) Then 'if the soil is effective stress type then remove the stresses from the water and supress profiles
                        SwaterO = 0
                    End If
                End If

                ' Whichever water method runs, a zeroed Swater or SwaterO removes the whole water
                ' term at that end.
                If UseNetWaterPressureMethodB = False Then
                    wi(ii) += Swater * (WFo * MyW.WpresR(ii, MyN))
                    wj(ii) += SwaterO * (WFo * MyW.WpresR(ii, MyN))
                Else
                    wp = MyW.WpresR(ii, MyN) - MyW.WpresL(ii, MyN)
                    If DR_Side > 0 Then 'check outside boundry 
                        If wp > 0 Then wp *= WaterFDR Else If wp < 0 Then wp = 0
                    Else
                        If wp < 0 Then wp = 0 Else If wp > 0 Then wp *= WaterFRES
                    End If
                    wi(ii) += Swater * (wp)
                    wj(ii) += SwaterO * (wp)
                End If

            End If ''FINISH DR SIDE
        Next
    End Sub
    ''' <summary>
    ''' Combines the RES factor choice (Spass for the spring reaction below ELpass, no seismic
    ''' terms, left only for My_Side = -1) with the Total rule that drops water at ends whose active
    ''' spring has the Effective soil type.
    ''' </summary>
    Public Sub Place_SidePresRES_TOTAL(MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef wi() As Double, ByRef wj() As Double, ELpass As Double, My_Side As Integer, DR_Side As Integer, WaterFDR As Double, WaterFRES As Double, UseNetWaterPressureMethodB As Boolean)

        Dim Sdir As Double, SdirO As Double
        Dim Spres As Double, SpresO As Double
        Dim Swater As Double, SwaterO As Double
        Dim Spas As Double, Sact As Double, ii As Integer, WF As Double, WFo As Double
        If DR_Side > 0 Then
            WF = WaterFRES
            WFo = WaterFDR
        Else
            WF = WaterFDR
            WFo = WaterFRES
        End If

        Dim wp As Double
        For ii = 0 To MyW.Nd
            If ii = MyW.Nd Then ii = ii
            If My_Side = -1 Then 'Left
                Select Case MyW.EL(ii)
                    Case Is > ELpass
                        Sdir = MyW.S 'TOTAL
                        SdirO = MyW.S 'TOTAL
                        Spres = MyW.S ' TOTAL
                        SpresO = MyW.S ' TOTAL
                        Swater = MyW.S ' TOTAL
                        SwaterO = MyW.S 'TOTAL
                        Spas = MyW.S 'TOTAL
                        Sact = MyW.S 'TOTAL
                    Case ELpass
                        Sdir = MyW.S 'TOTAL
                        SdirO = MyW.Spass 'PASSIVE
                        Spres = MyW.S 'TOTAL
                        SpresO = MyW.Sact 'ACTIVE
                        Swater = MyW.S 'TOTAL
                        SwaterO = MyW.Swater ' WATER
                        Spas = MyW.S 'TOTAL
                        Sact = MyW.Sact 'ACTIVE
                    Case Is < ELpass
                        Sdir = MyW.Spass 'PASSIVE
                        SdirO = MyW.Spass 'PASSIVE
                        Spres = MyW.Sact 'ACTIVE
                        SpresO = MyW.Sact 'ACTIVE
                        Swater = MyW.Swater 'WATER
                        SwaterO = MyW.Swater 'WATER
                        Spas = MyW.Sact 'ACTIVE
                        Sact = MyW.Sact 'ACTIVE
                End Select

                ' No seismic term on the left here; the positive surcharge is the only addition to
                ' the signed spring reaction.
                wi(ii) = Sdir * MyW.SpLI(ii).R(MyN) + Spas * Math.Max(MyW.QpresI(ii, MyN), 0)
                wj(ii) = SdirO * MyW.SpLJ(ii).R(MyN) + Sact * Math.Max(MyW.QpresJ(ii, MyN), 0)
                'EFFECTIVE STRESS  ONLY 
                If (MyW.SpLI(ii).IsActive(MyN)) Then
                    If (MyW.SpLI(ii).SoilType(MyN) = SoilTypeNum.Effective) Then 'if the soil is effective stress type then remove the stresses from the water and supress profiles
                        Swater = 0
                    End If
                End If
                If (MyW.SpLJ(ii).IsActive(MyN)) Then
                    If (MyW.SpLJ(ii).SoilType(MyN) = SoilTypeNum.Effective) Then 'if the soil is effective stress type then remove the stresses from the water and supress profiles
                        SwaterO = 0
                    End If
                End If
                ' Swater and SwaterO were possibly zeroed just above, so an Effective-type active
                ' spring leaves the base load with no water added.
                If UseNetWaterPressureMethodB = False Then
                    wi(ii) += Swater * (WF * MyW.WpresL(ii, MyN))
                    wj(ii) += SwaterO * (WF * MyW.WpresL(ii, MyN))
                Else
                    wp = MyW.WpresL(ii, MyN) - MyW.WpresR(ii, MyN)
                    If DR_Side <= 0 Then 'check outside boundry 
                        If wp > 0 Then wp *= WaterFDR Else If wp < 0 Then wp = 0
                    Else
                        If wp < 0 Then wp = 0 Else If wp > 0 Then wp *= WaterFRES
                    End If
                    wi(ii) += Swater * (wp)
                    wj(ii) += SwaterO * (wp)
                End If

            Else 'RIGHT
                Select Case MyW.EL(ii)
                    Case Is > ELpass
                        Sdir = MyW.S 'TOTAL
                        SdirO = MyW.S 'TOTAL
                        Spres = MyW.S 'TOTAL
                        SpresO = MyW.S 'TOTAL
                        Swater = MyW.S 'TOTAL
                        SwaterO = MyW.S 'TOTAL
                        Spas = MyW.S 'TOTAL
                        Sact = MyW.S 'TOTAL
                    Case ELpass
                        Sdir = MyW.S 'TOTAL
                        SdirO = MyW.Sact 'ACTIVE
                        Spres = MyW.S 'TOTAL
                        SpresO = MyW.Spass 'PASSIVE
                        Swater = MyW.S 'TOTAL
                        SwaterO = MyW.Swater 'WATER
                        Spas = MyW.S 'TOTAL
                        Sact = MyW.Sact 'ACTIVE
                    Case Is < ELpass
                        Sdir = MyW.Sact 'ACTIVE
                        SdirO = MyW.Sact 'ACTIVE
                        Spres = MyW.Spass ' PASSIVE
                        SpresO = MyW.Spass ' PASSIVE
                        Swater = MyW.Swater 'WATER
                        SwaterO = MyW.Swater 'WATER
                        Spas = MyW.Sact 'ACTIVE
                        Sact = MyW.Sact 'ACTIVE
                End Select

                ' The right spring term is the magnitude of R * factor, and only the negative part
                ' of the surcharge adds, with no seismic term.
                wi(ii) = Spas * Math.Abs(Math.Min(MyW.QpresI(ii, MyN), 0)) + Math.Abs(MyW.SpRI(ii).R(MyN) * Spres)
                wj(ii) = Sact * Math.Abs(Math.Min(MyW.QpresJ(ii, MyN), 0)) + Math.Abs(MyW.SpRJ(ii).R(MyN) * SpresO)
                ' These right-end checks run after the base load and before water, so they affect
                ' only the water addition.
                If (MyW.SpRI(ii).IsActive(MyN)) Then
                    If (MyW.SpRI(ii).SoilType(MyN) = SoilTypeNum.Effective) Then 'if the soil is effective stress type then remove the stresses from the water and supress profiles
                        Swater = 0
                    End If
                End If
                If (MyW.SpRJ(ii).IsActive(MyN)) Then
                    If (MyW.SpRJ(ii).SoilType(MyN) = SoilTypeNum.Effective) Then 'if the soil is effective stress type then remove the stresses from the water and supress profiles
                        SwaterO = 0
                    End If
                End If
                If UseNetWaterPressureMethodB = False Then
                    'EFFECTIVE STRESS  ONLY 
                    wi(ii) += Swater * (WFo * MyW.WpresR(ii, MyN))
                    wj(ii) += SwaterO * (WFo * MyW.WpresR(ii, MyN))
                Else
                    ' Same net rule as the other right branches: WaterFDR on a positive excess
                    ' when DR_Side > 0, WaterFRES otherwise, and zero for a negative excess.
                    wp = MyW.WpresR(ii, MyN) - MyW.WpresL(ii, MyN)
                    If DR_Side > 0 Then 'check outside boundry 
                        If wp > 0 Then wp *= WaterFDR Else If wp < 0 Then wp = 0
                    Else
                        If wp < 0 Then wp = 0 Else If wp > 0 Then wp *= WaterFRES
                    End If
                    wi(ii) += Swater * (wp)
                    wj(ii) += SwaterO * (wp)
                End If
            End If
        Next

    End Sub

End Module
