Option Strict Off
Option Explicit On

Imports System.Globalization.CultureInfo

Partial Module MOD_DeepCalculator


#Region "Passive Earth Pressure Calculation > Re-check At Rest Earth pressure (if wedge found for passive side)"


    ''' <summary>
    ''' Recalculate at rest earth pressures from wedge analysis
    ''' </summary>
    ''' <param name="MyN"></param>
    ''' <param name="MySide"></param>
    ''' <remarks></remarks>
    Public Sub RecheckSKo_ForWedgeSolution(ByVal MyN As Integer, ByVal MySide As Integer,
                                        ByRef MyW As WallResults, ByRef MyST As Stage,
                                        ByRef tempECHO As String,
                                        ByRef MySpaceS As String)
        ' For every active spring on the chosen side, So is rescaled by the ratio of Sa to a
        ' Rankine active pressure built from Fr, c and the vertical stress at that node. When that
        ' Rankine value is zero or negative, So is left as it was.
        Dim i As Integer
        Dim MyRatioSad As Double
        Dim MySkoToUse As Double
        Dim MyA As Double
        Dim MyKa As Double
        Dim MySoilIndex As Integer = -1
        ' All log text is appended to tempECHO, indented by MySpaceS.
        tempECHO = tempECHO + MySpaceS + "* Examine if at-rest earth pressures have to be readjusted for wedge solution" & ControlChars.NewLine
        '***********************************************************************************************************
        'Active Pressures - Left Side
        If MySide = -1 Then
            For i = 0 To MyW.Nd
                If MyW.SpLI(i).IsActive(MyN) Then
                    MyA = MyW.SpLI(i).Fr(MyN)
                    ' Fr is used as an angle in radians. For example, Fr = 0.5236 gives sin = 0.5
                    ' and Ka = 0.5 / 1.5 = 0.333.
                    MyKa = (1 - Math.Sin(MyA)) / (1 + Math.Sin(MyA))
                    ' With Sv = 90, c = 0 and Ka = 0.333 this gives 30. With c = 5 it gives 30 - 2
                    ' * 5 * 0.577 = 24.23.
                    MySkoToUse = (MyW.SvL(i, MyN) * MyKa) - (2 * MyW.SpLI(i).c(MyN) * Math.Sqrt(MyKa))
                    ' The positive test also keeps the division below from dividing by zero.
                    If MySkoToUse > 0 Then
                        ' With So = 10, Sa = 24 and a Rankine value of 30, So becomes 10 * 24 / 30
                        ' = 8.
                        MyW.SpLI(i).So(MyN) = MyW.SpLI(i).So(MyN) * MyW.SpLI(i).Sa(MyN) / MySkoToUse
                        If MyW.SpLI(i).SoilIndex(MyN) <> MySoilIndex Then
                            ' The ratio is rounded to three decimals, and a ratio that rounds to
                            ' exactly 1.000 writes no message. The soil index is still recorded
                            ' below, so later springs of that soil are not reported.
                            MyRatioSad = Math.Round(MyW.SpLI(i).Sa(MyN) / MySkoToUse, 3)
                            If MyRatioSad <> 1.0 Then tempECHO = tempECHO + MySpaceS + "* El. " & Math.Round(MyW.EL(i), 3) & ", sh.ko adjusted by factor " & Math.Round(MyRatioSad, 3) & ControlChars.NewLine
                            MySoilIndex = MyW.SpLI(i).SoilIndex(MyN)
                        End If
                    Else
                        'NO TREATMENT OF NEGATIVE LATERAL EARTH PRESSURES
                        '20150127
                    End If
                End If
                ' The J spring at the same node goes through the same steps, with the same
                ' vertical stress and the same soil index tracker.
                If MyW.SpLJ(i).IsActive(MyN) Then
                    MyA = MyW.SpLJ(i).Fr(MyN)
                    MyKa = (1 - Math.Sin(MyA)) / (1 + Math.Sin(MyA))
                    MySkoToUse = (MyW.SvL(i, MyN) * MyKa) - (2 * MyW.SpLJ(i).c(MyN) * Math.Sqrt(MyKa))
                    If MySkoToUse > 0 Then
                        MyW.SpLJ(i).So(MyN) = MyW.SpLJ(i).So(MyN) * MyW.SpLJ(i).Sa(MyN) / MySkoToUse
                        If MyW.SpLJ(i).SoilIndex(MyN) <> MySoilIndex Then
                            MyRatioSad = Math.Round(MyW.SpLJ(i).Sa(MyN) / MySkoToUse, 3)
                            If MyRatioSad <> 1.0 Then tempECHO = tempECHO + MySpaceS + "* El. " & Math.Round(MyW.EL(i), 3) & ", sh.ko adjusted by factor " & Math.Round(MyRatioSad, 3) & ControlChars.NewLine
                            MySoilIndex = MyW.SpLJ(i).SoilIndex(MyN)
                        End If
                    Else
                        'NO TREATMENT OF NEGATIVE LATERAL EARTH PRESSURES
                        '20150127
                    End If
                End If
            Next
        End If
        '***********************************************************************************************************
        'Active Pressures - Right Side
        If MySide = 1 Then
            ' The right side mirrors the left, using the right spring arrays and SvR.
            For i = 0 To MyW.Nd
                If MyW.SpRI(i).IsActive(MyN) Then
                    MyA = MyW.SpRI(i).Fr(MyN)
                    MyKa = (1 - Math.Sin(MyA)) / (1 + Math.Sin(MyA))
                    MySkoToUse = (MyW.SvR(i, MyN) * MyKa) - (2 * MyW.SpRI(i).c(MyN) * Math.Sqrt(MyKa))
                    If MySkoToUse > 0 Then
                        MyW.SpRI(i).So(MyN) = MyW.SpRI(i).So(MyN) * MyW.SpRI(i).Sa(MyN) / MySkoToUse
                        If MyW.SpRI(i).SoilIndex(MyN) <> MySoilIndex Then
                            MyRatioSad = Math.Round(MyW.SpRI(i).Sa(MyN) / MySkoToUse, 3)
                            If MyRatioSad <> 1.0 Then tempECHO = tempECHO + MySpaceS + "* El. " & Math.Round(MyW.EL(i), 3) & ", sh.ko adjusted by factor " & Math.Round(MyRatioSad, 3) & ControlChars.NewLine
                            MySoilIndex = MyW.SpRI(i).SoilIndex(MyN)
                        End If
                    Else
                        'NO TREATMENT OF NEGATIVE LATERAL EARTH PRESSURES
                        '20150127
                    End If
                End If
                If MyW.SpRJ(i).IsActive(MyN) Then
                    MyA = MyW.SpRJ(i).Fr(MyN)
                    MyKa = (1 - Math.Sin(MyA)) / (1 + Math.Sin(MyA))
                    MySkoToUse = (MyW.SvR(i, MyN) * MyKa) - (2 * MyW.SpRJ(i).c(MyN) * Math.Sqrt(MyKa))
                    If MySkoToUse > 0 Then
                        MyW.SpRJ(i).So(MyN) = MyW.SpRJ(i).So(MyN) * MyW.SpRJ(i).Sa(MyN) / MySkoToUse
                        If MyW.SpRJ(i).SoilIndex(MyN) <> MySoilIndex Then
                            MyRatioSad = Math.Round(MyW.SpRJ(i).Sa(MyN) / MySkoToUse, 3)
                            If MyRatioSad <> 1.0 Then tempECHO = tempECHO + MySpaceS + "* El. " & Math.Round(MyW.EL(i), 3) & ", sh.ko adjusted by factor " & Math.Round(MyRatioSad, 3) & ControlChars.NewLine
                            MySoilIndex = MyW.SpRJ(i).SoilIndex(MyN)
                        End If
                    Else
                        'NO TREATMENT OF NEGATIVE LATERAL EARTH PRESSURES
                        '20150127
                    End If
                End If
            Next
        End If
    End Sub

#End Region

#Region "Passive Earth Pressure Calculation > Resistance Earth Pressures"
    ''' <summary>
    ''' Calculate Resisting Earth Pressures
    ''' </summary>
    ''' <param name="MyN"></param>
    ''' <param name="MyW"></param>
    ''' <param name="MySide"></param>
    ''' <remarks></remarks>
    Public Sub Resist_Kp(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer)
        ' R for each spring becomes the magnitude of its Sp value when the spring is active and
        ' zero when it is not.
        Dim j As Integer
        '*******************************************************************
        'left side
        If MySide = -1 Then
            For j = 0 To MyW.Nd
                ' Negating the Boolean activity flag gives 1 for True and 0 for False. Math.Abs
                ' then drops any sign, so the product is |Sp| or 0.
                MyW.SpLI(j).R(MyN) = Math.Abs(MyW.SpLI(j).Sp(MyN) * -MyW.SpLI(j).IsActive(MyN))
                MyW.SpLJ(j).R(MyN) = Math.Abs(MyW.SpLJ(j).Sp(MyN) * -MyW.SpLJ(j).IsActive(MyN))
            Next j
            ' This overwrites whatever the loop wrote for the J spring at the last node.
            MyW.SpLJ(MyW.Nd).R(MyN) = 0.0#
        End If
        '*******************************************************************
        'Right SIDE
        If MySide = 1 Then
            For j = 0 To MyW.Nd
                MyW.SpRI(j).R(MyN) = Math.Abs(MyW.SpRI(j).Sp(MyN) * -MyW.SpRI(j).IsActive(MyN))
                MyW.SpRJ(j).R(MyN) = Math.Abs(MyW.SpRJ(j).Sp(MyN) * -MyW.SpRJ(j).IsActive(MyN))
            Next j
            MyW.SpRJ(MyW.Nd).R(MyN) = 0.0#
        End If
    End Sub

    Public Sub Resist_Kp(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer, ByRef Itop As Integer, ByRef Ibot As Integer)
        Dim j As Integer
        '*******************************************************************
        'left side
        If MySide = -1 Then
            j = Itop
            MyW.SpLJ(j).R(MyN) = Math.Abs(MyW.SpLJ(j).Sp(MyN) * -MyW.SpLJ(j).IsActive(MyN))
            ' When Ibot is Itop + 1 or less, this loop does not run and only the two end springs
            ' are set.
            For j = Itop + 1 To Ibot - 1
                MyW.SpLI(j).R(MyN) = Math.Abs(MyW.SpLI(j).Sp(MyN) * -MyW.SpLI(j).IsActive(MyN))
                MyW.SpLJ(j).R(MyN) = Math.Abs(MyW.SpLJ(j).Sp(MyN) * -MyW.SpLJ(j).IsActive(MyN))
            Next j
            j = Ibot
            MyW.SpLI(j).R(MyN) = Math.Abs(MyW.SpLI(j).Sp(MyN) * -MyW.SpLI(j).IsActive(MyN))
            ' The J spring at node Nd is zeroed even when Nd lies outside the Itop to Ibot band.
            MyW.SpLJ(MyW.Nd).R(MyN) = 0.0#
        End If
        '*******************************************************************
        'Right SIDE
        If MySide = 1 Then
            j = Itop
            MyW.SpRJ(j).R(MyN) = Math.Abs(MyW.SpRJ(j).Sp(MyN) * -MyW.SpRJ(j).IsActive(MyN))
            For j = Itop + 1 To Ibot - 1
                MyW.SpRI(j).R(MyN) = Math.Abs(MyW.SpRI(j).Sp(MyN) * -MyW.SpRI(j).IsActive(MyN))
                MyW.SpRJ(j).R(MyN) = Math.Abs(MyW.SpRJ(j).Sp(MyN) * -MyW.SpRJ(j).IsActive(MyN))
            Next j
            j = Ibot
            MyW.SpRI(j).R(MyN) = Math.Abs(MyW.SpRI(j).Sp(MyN) * -MyW.SpRI(j).IsActive(MyN))
            MyW.SpRJ(MyW.Nd).R(MyN) = 0.0#
        End If
    End Sub


    ''' <summary>
    ''' Works like Resist_Kp but uses So scaled by MyMult. Because of Math.Abs, a negative MyMult
    ''' gives the same result as its positive value.
    ''' </summary>
    Public Sub Resist_Ko(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MyMult As Double, ByVal MySide As Integer)
        Dim j As Integer
        '*******************************************************************
        'left side
        If MySide = -1 Then
            For j = 0 To MyW.Nd
                ' For example, an active spring with So = 20 and MyMult = 1.5 gets R = 30, and an
                ' inactive spring gets 0.
                MyW.SpLI(j).R(MyN) = Math.Abs(MyW.SpLI(j).So(MyN) * -MyW.SpLI(j).IsActive(MyN) * MyMult)
                MyW.SpLJ(j).R(MyN) = Math.Abs(MyW.SpLJ(j).So(MyN) * -MyW.SpLJ(j).IsActive(MyN) * MyMult)
            Next j
            MyW.SpLJ(MyW.Nd).R(MyN) = 0.0#
        End If
        '*******************************************************************
        'Right SIDE
        If MySide = 1 Then
            For j = 0 To MyW.Nd
                MyW.SpRI(j).R(MyN) = Math.Abs(MyW.SpRI(j).So(MyN) * -MyW.SpRI(j).IsActive(MyN) * MyMult)
                MyW.SpRJ(j).R(MyN) = Math.Abs(MyW.SpRJ(j).So(MyN) * -MyW.SpRJ(j).IsActive(MyN) * MyMult)
            Next j
            MyW.SpRJ(MyW.Nd).R(MyN) = 0.0#
        End If

    End Sub

    ''' <summary>
    ''' Recalculate passive soil pressures from wedge analysis with wall friction
    ''' </summary>
    ''' <param name="MyN"></param>
    ''' <param name="RS_Side"></param>
    ''' <param name="MyW"></param>
    ''' <remarks></remarks>
    Public Sub Resist_ReCALC_WallFriction(ByVal MyN As Integer, ByVal RS_Side As Integer,
                                          ByRef MyW As WallResults, ByRef MyST As Stage,
                                          ByRef MySpaceS As String, ByRef tempECHO As String,
                                          ByRef tempUserCode As General_SoilCode,
                                          ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result,
                                          ByRef Winst As WallInstance, ByRef Soils() As Soil,
                                          ByRef MyI As ProjectInformation)
        ' For each active spring whose Fr is above zero, hands the recalculation to
        ' Resist_ReCALC_WallFriction_SoilSpring with the seismic accelerations, the side label and
        ' the vertical stress. Springs with Fr of zero or less are skipped and keep their earlier
        ' values.
        Dim i As Integer
        Dim MyAx As Double
        Dim MyAy As Double
        '*******************************************************************
        'seismic accelerations
        If MyST.EQ_Use Then
            ' Only a horizontal acceleration pointing toward the given side is kept. EQ_ax = 0.2
            ' gives 0.2 for side 1, and 0 for side -1 because -0.2 is clipped to 0.
            MyAx = Math.Max(MyST.EQ_ax * RS_Side, 0.0#)
            MyAy = MyST.EQ_ay
            ' Both accelerations are scaled by F_EQ of the first entry in tempUserCode.S. When
            ' EQ_Use is False, MyAx and MyAy stay at their Double default of 0.
            MyAx = MyAx * tempUserCode.S(0).F_EQ
            MyAy = MyAy * tempUserCode.S(0).F_EQ
        End If
        Dim MySoilIndex As Integer = -1
        ' The XML header is written once per call, before either side is processed.
        If OptRecordXML Then
            MyXML.Add_SimpleText(" ")
            MyXML.Add_SimpleText("Recalculate passive soil pressures from wedge analysis with wall friction (if applicable)")
        End If
        '*******************************************************************
        'left side
        If RS_Side = -1 Then
            For i = 0 To MyW.Nd
                If MyW.SpLI(i).IsActive(MyN) Then
                    If MyW.SpLI(i).Fr(MyN) > 0 Then
                        Resist_ReCALC_WallFriction_SoilSpring(MyW.SpLI(i), MyN, MyST, MyW, MySoilIndex, i, tempECHO, MySpaceS, MyAx, MyAy, OptRecordXML, MyXML, "left", MyW.SvL(i, MyN), -1, Winst, Soils, MyI)
                    End If
                End If
                If MyW.SpLJ(i).IsActive(MyN) Then
                    If MyW.SpLJ(i).Fr(MyN) > 0 Then
                        Resist_ReCALC_WallFriction_SoilSpring(MyW.SpLJ(i), MyN, MyST, MyW, MySoilIndex, i, tempECHO, MySpaceS, MyAx, MyAy, OptRecordXML, MyXML, "left", MyW.SvL(i, MyN), -1, Winst, Soils, MyI)
                    End If
                End If
            Next i
            ' Zeroed after the loop, so it overrides any value the helper set for the J spring at
            ' the last node.
            MyW.SpLJ(MyW.Nd).R(MyN) = 0.0#
        End If
        ' Reset so the right-side pass starts from the same tracker value as the left.
        MySoilIndex = -1
        '*******************************************************************
        'Right SIDE
        If RS_Side = 1 Then
            For i = 0 To MyW.Nd
                If MyW.SpRI(i).IsActive(MyN) Then
                    If MyW.SpRI(i).Fr(MyN) > 0 Then
                        Resist_ReCALC_WallFriction_SoilSpring(MyW.SpRI(i), MyN, MyST, MyW, MySoilIndex, i, tempECHO, MySpaceS, MyAx, MyAy, OptRecordXML, MyXML, "right", MyW.SvR(i, MyN), 1, Winst, Soils, MyI)
                    End If
                End If
                If MyW.SpRJ(i).IsActive(MyN) Then
                    If MyW.SpRJ(i).Fr(MyN) > 0 Then
                        Resist_ReCALC_WallFriction_SoilSpring(MyW.SpRJ(i), MyN, MyST, MyW, MySoilIndex, i, tempECHO, MySpaceS, MyAx, MyAy, OptRecordXML, MyXML, "right", MyW.SvR(i, MyN), 1, Winst, Soils, MyI)
                    End If
                End If
            Next i
            ' The same last-node override applies on the right side.
            MyW.SpRJ(MyW.Nd).R(MyN) = 0.0#
        End If
    End Sub
#End Region
End Module
