' Computes apparent earth pressures for deep excavation walls: a peak apparent pressure derived
' from a total lateral load, and Peck pressures for undrained clay points on one side of the wall
' for one stage. Each calculation fills a ByRef text echo and adds report entries to the supplied
' XML result alongside the numeric result. The clay routine first settles a pressure increase
' factor, then walks wall nodes from the stage's surface index to its excavation index. For each
' clay point it calls PpeckFHWA twice: once to get the pressure and, at selected points, again to
' write a sample calculation.
Option Strict Off
Option Explicit On
Imports VALRANO.MODsoils
Imports ModMain
Imports VALRANO.MODprojectInfo

Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' Returns the peak of a trapezoidal apparent pressure diagram that carries twice TotalLoad
    ''' over the derived length, also writing the equation to tempECHO and MyXML; any exception
    ''' returns 0.
    ''' </summary>
    Public Function FHWA_TotalMaxPressure(ByRef TotalLoad As Double, ByRef HasOneSupport As Boolean, ByRef H As Double, ByRef H1 As Double, ByRef HN1 As Double, ByRef tempECHO As String, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As ProjectInformation) As Double
        Dim qMax As Double = 0
        Try
            If HasOneSupport Then
                ' H + H/3 is 4H/3, so qMax = 1.5 TotalLoad / H; e.g. TotalLoad 120 and H 9 give
                ' 240 / 12 = 20.
                qMax = 2 * TotalLoad / (H + H / 3)
                tempECHO = "qMax (one support) = 2 x Total load / (H + H/3) = 2 x " & Math.Round(TotalLoad, 3) & "/(" & Math.Round(H, 3) & " + " & Math.Round(H, 3) & "/3)= " & Math.Round(qMax, 3) & MyI.UnitS
                MyXML.Add_TwoParameterFractionExtended("Max. apparent pressure q", "max", "2 F", "h.total", "", "H + 0.333 H", "", "",
                                                       Math.Round(qMax, 3), MyI.UnitF & " equation for one support level.",
                                                       Math.Round(2 * TotalLoad, 3), 1, 1, Math.Round(H + H / 3, 3))
            Else
                ' H1 and HN1 shorten the denominator; e.g. TotalLoad 120, H 9, H1 = HN1 = 1.5 give
                ' 240 / (18 - 2) = 15.
                qMax = 2 * TotalLoad / (2 * H - 2 * (H1 + HN1) / 3)
                tempECHO = "qMax (mult. support) = 2 x Total load / (2 H -2 (H1+HN1)/3) = 2 x " & Math.Round(TotalLoad, 3) & "/(2 x " & Math.Round(H, 3) & " + 2(" & Math.Round(H1, 3) & " + " & Math.Round(HN1, 3) & ")/3)= " & Math.Round(qMax, 3) & MyI.UnitS
                MyXML.Add_TwoParameterFractionExtended("Max. apparent pressure q", "max", "2 F", "h.total", "", "2H - 0.667 (H1 + Hn)", "", "",
                                                       Math.Round(qMax, 3), MyI.UnitF & " equation for multiple support levels.",
                                                       Math.Round(2 * TotalLoad, 3), 1, 1, Math.Round(2 * H - 2 * (H1 + HN1) / 3, 3))
            End If
        Catch ex As Exception
            qMax = 0
        End Try
        Return qMax
    End Function
    ''' <summary>
    ''' Stores Peck pressures in R(MyN) of every clay point (zero friction, positive cohesion)
    ''' between the stage's surface and excavation indices on the side chosen by MySide (-1 left, 1
    ''' right). Any other MySide only writes the header text and the factor report.
    ''' </summary>
    Public Sub FHWA_SetUndrainedClaysPeck(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer, ByRef mClay As Double,
                                               ByRef Use50PercentLimit As Boolean, ByRef tempECHO As String,
                                               ByRef MySpaceS As String, ByRef UseSingleAlpha As Boolean, ByRef AlphaSurDR As Double,
                                               ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef HtriangleTop As Double, ByRef HtriangleBot As Double, ByRef NsIndex As Double, ByRef Soils() As Soil, ByRef MyI As ProjectInformation, ByRef OptGHMethodSoftClays As Integer)
        ' K210 is the pressure increase factor m. It stays 1 unless a slope angle or a force ratio
        ' below changes it. PrevIndexSoil starts at -1, so the first clay point always gets a
        ' sample calculation.
        Dim i As Integer, H As Double, EffvSur As Double, EffvExc As Double, EffVerticalAtStage As Double, PeckBoundary As Double, PeckPressure As Double, K210 As Double = 1, PrevIndexSoil As Integer = -1, Msg As String
        tempECHO = tempECHO & MySpaceS & "* Peck pressures: 1st calculate active pressures " & vbCrLf
        ' Math.Sin takes radians, so AlphaSurDR is an angle in radians; e.g. 0.5 gives m = 1 +
        ' 0.479 = 1.479.
        If UseSingleAlpha And AlphaSurDR <> 0 Then K210 = 1 + Math.Sin(AlphaSurDR)
        Dim activeForce As Double = 0, RankineEarthAndSurchargeForce As Double = 0
        Dim IndexOfExcavation As Integer = MyW.iExc(MyN), iEnd As Integer
        If Not UseSingleAlpha Then
            ' m is the ratio of the active force to the Rankine earth and surcharge force, both
            ' integrated from index 0 to the excavation. The same clay term is added to both
            ' before dividing; e.g. 150 and 120 plus 30 give 180 / 150 = 1.2.
            activeForce = Integrate_ActivePressures(MyW, MyN, 0, IndexOfExcavation, MySide)
            RankineEarthAndSurchargeForce = IntegrateCalculate_ActiveRankinePressures(MyW, MyN, 0, IndexOfExcavation, MySide)
            Dim ClayAdd As Double = Integrate_mClayPressures(MyW, MyN, 0, IndexOfExcavation, MySide, mClay)
            activeForce = activeForce + ClayAdd
            RankineEarthAndSurchargeForce = RankineEarthAndSurchargeForce + ClayAdd
            ' A non-positive Rankine force leaves m at 1, which avoids a divide by zero or a sign
            ' flip.
            If RankineEarthAndSurchargeForce > 0 Then K210 = activeForce / RankineEarthAndSurchargeForce
        End If
        ' H is the excavation depth for this stage, from the elevation difference between the
        ' surface and excavation nodes.
        H = MyW.EL(MyW.iSur(MyN)) - MyW.EL(MyW.iExc(MyN))
        Dim PeckBoundaryAdd As Double = H * 25 / 100
        MyXML.Add_SimpleText("Peck (1969) pressure calculations for stage for undrained clays in FHWA approach: " & MyN)
        ' The factor is reported only when it differs from 1; the wording depends on whether it
        ' came from the slope angle or the force ratio.
        If K210 <> 1 And UseSingleAlpha Then
            MyXML.Add_TwoParameterAdd("Pressure factor for slopped ground m", "slope", "1", "", "sin(" & GREEK_ALPHA & ")", "", Math.Round(K210, 3), " (approximate factor)")
        ElseIf Not UseSingleAlpha And K210 <> 1 Then
            MyXML.Add_TwoParameterFractionExtended("Approximate pressure increase factor m", "slope", "F", "h.WedgeAnalysis", "", "F", "h.ActiveRankine", "", Math.Round(K210, 3),
                                                   " (approximation)", Math.Round(activeForce, 3), 1,
                                                   1, Math.Round(RankineEarthAndSurchargeForce, 3))
            MyXML.Add_SimpleText("Note: m factor calculated from top of wall to excavation subgrade.")
        End If
        tempECHO = tempECHO & MySpaceS & "* Peck pressures calculations follow " & vbCrLf
        '--- left side
        If MySide = -1 Then
            EffvExc = MyW.SvL(MyW.iExc(MyN), MyN)
            ' Total vertical stress gained between the surface and excavation nodes for this
            ' stage.
            EffVerticalAtStage = (MyW.SvTL(MyW.iExc(MyN), MyN) - MyW.SvTL(MyW.iSur(MyN), MyN))
            tempECHO = tempECHO & MySpaceS & "*     Effective stress at subgrade: gH = " & EffvExc & vbCrLf
            ' Assigning the Double quotient to an Integer rounds to the nearest even value at .5;
            ' e.g. surface 10 and excavation 25 give 17.5, so the midpoint is 18.
            iEnd = MyW.iSur(MyN) + (MyW.iExc(MyN) - MyW.iSur(MyN)) / 2
            For i = MyW.iSur(MyN) To MyW.iExc(MyN)
                Msg = ""
                ' Despite its name, EffvSur holds the depth of node i below the stage surface
                ' elevation, not a stress.
                EffvSur = MyW.EL(MyW.iSur(MyN)) - MyW.EL(i)
                If MyW.SpLI(i).Fr(MyN) = 0 And MyW.SpLI(i).c(MyN) > 0 Then
                    ' The first call, with False, only computes the pressure. A second call with
                    ' True, made only at sample points, writes the worked calculation to MyXML,
                    ' and its return value is discarded.
                    PeckPressure = PpeckFHWA(MyW.SpLI(i), MyN, EffvExc, EffvSur, H, PeckBoundary, mClay, Use50PercentLimit, Msg, MySpaceS & vbTab, K210, AlphaSurDR, False, MyXML, HtriangleTop, HtriangleBot, NsIndex, Soils, MyI, EffVerticalAtStage,
                                                   OptGHMethodSoftClays)
                    MyW.SpLI(i).R(MyN) = PeckPressure
                    ' A sample is written where the soil changes, at the excavation node and at
                    ' the midpoint node.
                    If PrevIndexSoil <> MyW.SpLI(i).SoilIndex(MyN) Or i = MyW.iExc(MyN) Or i = iEnd Then
                        tempECHO = tempECHO & MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.EL(i), 3) & vbCrLf & Msg : PrevIndexSoil = MyW.SpLI(i).SoilIndex(MyN)
                        MyXML.Add_SimpleText("Sample calculation at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitS & ", soil type: " & Soils(MyW.SpLI(i).SoilIndex(MyN)).Name)
                        PpeckFHWA(MyW.SpLI(i), MyN, EffvExc, EffvSur, H, PeckBoundary, mClay, Use50PercentLimit, Msg, MySpaceS & vbTab, K210, AlphaSurDR, True, MyXML, HtriangleTop, HtriangleBot, NsIndex, Soils, MyI, EffVerticalAtStage, OptGHMethodSoftClays)
                    End If
                    Msg = ""
                End If
                If i < MyW.iExc(MyN) AndAlso MyW.SpLJ(i).Fr(MyN) = 0 And MyW.SpLJ(i).c(MyN) > 0 Then
                    PeckPressure = PpeckFHWA(MyW.SpLJ(i), MyN, EffvExc, EffvSur, H, PeckBoundary, mClay, Use50PercentLimit, Msg, MySpaceS & vbTab, K210, AlphaSurDR, False, MyXML, HtriangleTop, HtriangleBot, NsIndex, Soils, MyI, EffVerticalAtStage, OptGHMethodSoftClays)
                    MyW.SpLJ(i).R(MyN) = PeckPressure
                    If PrevIndexSoil <> MyW.SpLJ(i).SoilIndex(MyN) Then
                        tempECHO = tempECHO & MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.EL(i), 3) & vbCrLf & Msg : PrevIndexSoil = MyW.SpLJ(i).SoilIndex(MyN)
                        MyXML.Add_SimpleText("Sample calculation at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitS & ", soil type: " & Soils(MyW.SpLJ(i).SoilIndex(MyN)).Name)
                        PpeckFHWA(MyW.SpLJ(i), MyN, EffvExc, EffvSur, H, PeckBoundary, mClay, Use50PercentLimit, Msg, MySpaceS & vbTab, K210, AlphaSurDR, True, MyXML, HtriangleTop, HtriangleBot, NsIndex, Soils, MyI, EffVerticalAtStage, OptGHMethodSoftClays)
                    End If
                End If
                Msg = ""
            Next
        End If
        '------- Right side
        If MySide = 1 Then
            ' The right side mirrors the left, using the right-side stress arrays SvR/SvTR and
            ' points SpRI/SpRJ.
            EffvExc = MyW.SvR(MyW.iExc(MyN), MyN)
            EffVerticalAtStage = (MyW.SvTR(MyW.iExc(MyN), MyN) - MyW.SvTR(MyW.iSur(MyN), MyN))
            tempECHO = tempECHO & MySpaceS & "*     Effective stress at subgrade: gH = " & EffvExc & vbCrLf
            iEnd = MyW.iSur(MyN) + (MyW.iExc(MyN) - MyW.iSur(MyN)) / 2
            For i = MyW.iSur(MyN) To MyW.iExc(MyN)
                EffvSur = MyW.EL(MyW.iSur(MyN)) - MyW.EL(i)
                Msg = ""
                If MyW.SpRI(i).Fr(MyN) = 0 And MyW.SpRI(i).c(MyN) > 0 Then
                    ' The computed pressure is stored directly in R(MyN); sample points are chosen
                    ' by the same rules as on the left side.
                    MyW.SpRI(i).R(MyN) = PpeckFHWA(MyW.SpRI(i), MyN, EffvExc, EffvSur, H, PeckBoundary, mClay, Use50PercentLimit, Msg, MySpaceS & vbTab, K210, AlphaSurDR, False, MyXML, HtriangleTop, HtriangleBot, NsIndex, Soils, MyI, EffVerticalAtStage, OptGHMethodSoftClays)
                    If PrevIndexSoil <> MyW.SpRI(i).SoilIndex(MyN) Or i = MyW.iExc(MyN) Or i = iEnd Then
                        tempECHO = tempECHO & MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.EL(i), 3) & vbCrLf & Msg : PrevIndexSoil = MyW.SpRI(i).SoilIndex(MyN)
                        MyXML.Add_SimpleText("Sample calculation at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitS & ", soil type: " & Soils(MyW.SpRI(i).SoilIndex(MyN)).Name)
                        PpeckFHWA(MyW.SpRI(i), MyN, EffvExc, EffvSur, H, PeckBoundary, mClay, Use50PercentLimit, Msg, MySpaceS & vbTab, K210, AlphaSurDR, True, MyXML, HtriangleTop, HtriangleBot, NsIndex, Soils, MyI, EffVerticalAtStage, OptGHMethodSoftClays)
                    End If
                    Msg = ""
                End If
                ' As on the left, J points stop one node above the excavation and sample only on a
                ' soil change.
                If i < MyW.iExc(MyN) AndAlso MyW.SpRJ(i).Fr(MyN) = 0 And MyW.SpRJ(i).c(MyN) > 0 Then
                    MyW.SpRJ(i).R(MyN) = PpeckFHWA(MyW.SpRJ(i), MyN, EffvExc, EffvSur, H, PeckBoundary, mClay, Use50PercentLimit, Msg, MySpaceS & vbTab, K210, AlphaSurDR, False, MyXML, HtriangleTop, HtriangleBot, NsIndex, Soils, MyI, EffVerticalAtStage, OptGHMethodSoftClays)
                    If PrevIndexSoil <> MyW.SpRJ(i).SoilIndex(MyN) Then
                        tempECHO = tempECHO & MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.EL(i), 3) & vbCrLf & Msg : PrevIndexSoil = MyW.SpRJ(i).SoilIndex(MyN)
                        MyXML.Add_SimpleText("Sample calculation at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitS & ", soil type: " & Soils(MyW.SpRJ(i).SoilIndex(MyN)).Name)
                        PpeckFHWA(MyW.SpRJ(i), MyN, EffvExc, EffvSur, H, PeckBoundary, mClay, Use50PercentLimit, Msg, MySpaceS & vbTab, K210, AlphaSurDR, True, MyXML, HtriangleTop, HtriangleBot, NsIndex, Soils, MyI, EffVerticalAtStage, OptGHMethodSoftClays)
                    End If
                    Msg = ""
                End If
            Next
        End If

        '----- End of subroutine
    End Sub

End Module
