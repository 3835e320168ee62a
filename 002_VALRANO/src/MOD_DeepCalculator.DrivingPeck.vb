Option Strict Off
Option Explicit On

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' MySide selects the left (-1) or right (1) springs; any other value leaves all pressures
    ''' untouched after Ka and the multiplier are computed.
    ''' </summary>
    Public Sub Drive_Peck(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByVal MySide As Integer, ByRef mClay As Double, ByRef Use50PercentLimit As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef UseSingleAlpha As Boolean, ByRef AlphaSurDR As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Soils() As MODsoils.Soil, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef OptSoftClayMethod As Integer)
        Dim i As Integer
        Dim dH As Double
        Dim dHs As Double
        Dim dA As Double
        Dim dZ As Double
        Dim pst As Double
        Dim qZ As Double
        Dim qi As Double
        Dim qj As Double
        ' Starts at -1 so the first node in the loop always prints a sample calculation.
        Dim Hprev As Integer = -1
        Dim TempS As String
        ' Stays 1 when there is no slope correction.
        Dim IntegrationMultiplier As Double = 1.0#

        tempECHO = tempECHO + MySpaceS + "* Peck pressures: 1st calculate active pressures " & vbCrLf


        'INTEGRATE ACTIVE PRESSURES (NOT SURCHARGE)
        'calculate Ka, but no integration.
        Drive_Ka(MyN, MyW, MySide)

        ' With a single slope angle the factor is 1 + sin(alpha); for example, alpha = 0.5 rad
        ' gives about 1.479.
        If UseSingleAlpha And AlphaSurDR <> 0.0# Then
            IntegrationMultiplier = 1.0# + Math.Sin(AlphaSurDR)
        End If

        Dim activeforce As Double
        Dim rankineforce As Double
        Dim iexc = MyW.iExc(MyN)
        Dim halfway As Integer

        ' Without a single angle, the factor is the integrated active force from node 0 to the
        ' excavation divided by the Rankine force over the same range; for example, 120 / 100
        ' gives 1.2. A zero or negative Rankine force leaves the factor at 1.
        If UseSingleAlpha = False Then

            activeforce = Integrate_ActivePressures(MyW, MyN, 0, iexc, MySide)
            rankineforce = IntegrateCalculate_ActiveRankinePressures(MyW, MyN, 0, iexc, MySide)

            If rankineforce > 0.0# Then
                IntegrationMultiplier = activeforce / rankineforce
            End If

        End If

        ' Excavation depth H, measured from the surface node to the excavation node; Ppeck uses it
        ' to shape the pressure diagram.
        dH = (MyW.EL(MyW.iSur(MyN)) - MyW.EL(MyW.iExc(MyN)))

        dHs = dH * 25.0# / 100.0#

        MyXML.Add_SimpleText("Peck (1969) pressure calculations for stage: " & MyN)

        ' The multiplier is reported only when it differs from 1, in a form that matches how it
        ' was derived.
        If IntegrationMultiplier <> 1.0# And UseSingleAlpha Then
            MyXML.Add_TwoParameterAdd("Pressure factor for slopped ground m", "slope", "1", "", "sin(" & Mod_Math.GREEK_ALPHA & ")", "", Math.Round(IntegrationMultiplier, 3), " (approximate factor)")
        Else
            If (Not UseSingleAlpha) And IntegrationMultiplier <> 1.0# Then
                MyXML.Add_TwoParameterFractionExtended("Approximate pressure increase factor m", "slope", "F", "h.WedgeAnalysis", "", "F", "h.ActiveRankine", "", Math.Round(IntegrationMultiplier, 3), " (approximation)", Math.Round(activeforce, 3), 1.0#, 1.0#, Math.Round(rankineforce, 3))
                MyXML.Add_SimpleText("Note: m factor calculated from top of wall to excavation subgrade.")
            End If
        End If


        tempECHO = tempECHO + MySpaceS & "* Peck pressures calculations follow " & vbCrLf
        If MySide = -1 Then

            'L DIRECTION
            qZ = MyW.SvL(MyW.iExc(MyN), MyN)
            ' Total vertical stress gained between the surface and subgrade, passed to Ppeck next
            ' to the effective stress qZ.
            pst = (MyW.SvTL(MyW.iExc(MyN), MyN) - MyW.SvTL(MyW.iSur(MyN), MyN))

            tempECHO = tempECHO & MySpaceS & "*     Effective stress at subgrade: gH = " & qZ & vbCrLf
            ' Nodes at or above the surface node carry no Peck pressure.
            For i = 0 To MyW.iSur(MyN)
                MyW.SpLI(i).R(MyN) = 0.0#
                MyW.SpLJ(i).R(MyN) = 0.0#
            Next i
            ' Middle node between surface and subgrade, used to trigger a sample calculation; CInt
            ' rounds halves to even, so surface 2 and excavation 11 give 6.
            halfway = CInt(MyW.iSur(MyN) + (MyW.iExc(MyN) - MyW.iSur(MyN)) / 2.0#)
            For i = MyW.iSur(MyN) To MyW.iExc(MyN)

                TempS = ""
                dZ = (MyW.EL(MyW.iSur(MyN)) - MyW.EL(i))
                ' dZ is the depth of node i below the surface; the False flag computes the
                ' pressure without writing report output.
                qj = Ppeck(MyW.SpLI(i), MyN, qZ, dZ, dH, dA, mClay, Use50PercentLimit, TempS, MySpaceS & vbTab, IntegrationMultiplier, AlphaSurDR, False, MyXML, MyI, pst, OptSoftClayMethod)
                MyW.SpLI(i).R(MyN) = qj

                ' A sample is written when the soil changes, at subgrade, and at the halfway node.
                ' The second Ppeck call repeats the same inputs with True to add the steps to the
                ' XML, and its return value is ignored.
                If Hprev <> MyW.SpLI(i).SoilIndex(MyN) Or i = MyW.iExc(MyN) Or i = halfway Then
                    tempECHO = tempECHO + MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.EL(i), 3) & vbCrLf
                    tempECHO = tempECHO + TempS
                    Hprev = MyW.SpLI(i).SoilIndex(MyN)
                    MyXML.Add_SimpleText("Sample calculation at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitS & ", soil type: " & Soils(MyW.SpLI(i).SoilIndex(MyN)).Name)
                    Ppeck(MyW.SpLI(i), MyN, qZ, dZ, dH, dA, mClay, Use50PercentLimit, TempS, MySpaceS & vbTab, IntegrationMultiplier, AlphaSurDR, True, MyXML, MyI, pst, OptSoftClayMethod)
                End If

                TempS = ""

                ' The J entry is computed only above subgrade; below it, the J entries are filled
                ' by the reserve scheme.
                If i < MyW.iExc(MyN) Then
                    qj = Ppeck(MyW.SpLJ(i), MyN, qZ, dZ, dH, dA, mClay, Use50PercentLimit, TempS, MySpaceS & vbTab, IntegrationMultiplier, AlphaSurDR, False, MyXML, MyI, pst, OptSoftClayMethod)
                    MyW.SpLJ(i).R(MyN) = qj
                    If Hprev <> MyW.SpLJ(i).SoilIndex(MyN) Then
                        tempECHO = tempECHO + MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.EL(i), 3) & vbCrLf
                        tempECHO = tempECHO + TempS
                        Hprev = MyW.SpLJ(i).SoilIndex(MyN)

                        MyXML.Add_SimpleText("Sample calculation at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitS & ", soil type: " & Soils(MyW.SpLJ(i).SoilIndex(MyN)).Name)

                        Ppeck(MyW.SpLJ(i), MyN, qZ, dZ, dH, dA, mClay, Use50PercentLimit, TempS, MySpaceS & vbTab, IntegrationMultiplier, AlphaSurDR, True, MyXML, MyI, pst, OptSoftClayMethod)

                    End If 'end hprev
                End If
                TempS = ""
            Next i 'end i of L loop

            'connect j to i 
            i = MyW.iSur(MyN)
            ' Forces zero pressure at the surface node, whatever Ppeck returned there.
            MyW.SpLI(i).R(MyN) = 0

            'have reserve qi be above exc
            qi = MyW.SpLI(MyW.iExc(MyN)).R(MyN)

            'reserve scheme
            If MyW.iExc(MyN) < MyW.Nd Then
                ' Nodes from subgrade to the bottom node Nd keep their stored value or the
                ' subgrade pressure qi, whichever is larger, so the pressure never drops below the
                ' subgrade value.
                For i = MyW.iExc(MyN) To MyW.Nd
                    MyW.SpLI(i).R(MyN) = System.Math.Max(qi, MyW.SpLI(i).R(MyN))
                    If i > MyW.iExc(MyN) Then 'fixed mar 7, 2010
                        ' At the subgrade node the J entry is skipped, because there it belongs to
                        ' the element below and keeps its own value.
                        MyW.SpLJ(i).R(MyN) = MyW.SpLI(i).R(MyN)
                    End If
                Next

                MyW.SpLI(MyW.iExc(MyN)).R(MyN) = qi
                ' The J entry of the last node is zeroed.
                MyW.SpLJ(MyW.Nd).R(MyN) = 0.0#

            End If
        End If

        ' Mirrors the left-side steps using the right-side stresses and springs.
        If MySide = 1 Then

            'R

            qZ = MyW.SvR(MyW.iExc(MyN), MyN)
            ' Total vertical stress difference on the right side between subgrade and surface.
            pst = (MyW.SvTR(MyW.iExc(MyN), MyN) - MyW.SvTR(MyW.iSur(MyN), MyN))
            tempECHO = tempECHO & MySpaceS & "*     Effective stress at subgrade: gH = " & qZ & vbCrLf
            For i = 0 To MyW.iSur(MyN)
                MyW.SpRI(i).R(MyN) = 0.0#
                MyW.SpRJ(i).R(MyN) = 0.0#
            Next i
            halfway = CInt(MyW.iSur(MyN) + (MyW.iExc(MyN) - MyW.iSur(MyN)) / 2.0#)
            For i = MyW.iSur(MyN) To MyW.iExc(MyN)                        '100 'now apply shoring load to all nodes
                dZ = (MyW.EL(MyW.iSur(MyN)) - MyW.EL(i))
                TempS = ""
                MyW.SpRI(i).R(MyN) = Ppeck(MyW.SpRI(i), MyN, qZ, dZ, dH, dA, mClay, Use50PercentLimit, TempS, MySpaceS & vbTab, IntegrationMultiplier, AlphaSurDR, False, MyXML, MyI, pst, OptSoftClayMethod)
                ' Same sample triggers as the left side; Hprev is not reset because only one side
                ' runs per call.
                If Hprev <> MyW.SpRI(i).SoilIndex(MyN) Or i = MyW.iExc(MyN) Or i = halfway Then
                    tempECHO = tempECHO + MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.EL(i), 3) & vbCrLf
                    tempECHO = tempECHO + TempS
                    Hprev = MyW.SpRI(i).SoilIndex(MyN)

                    MyXML.Add_SimpleText("Sample calculation at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitS & ", soil type: " & Soils(MyW.SpRI(i).SoilIndex(MyN)).Name)
                    Ppeck(MyW.SpRI(i), MyN, qZ, dZ, dH, dA, mClay, Use50PercentLimit, TempS, MySpaceS & vbTab, IntegrationMultiplier, AlphaSurDR, True, MyXML, MyI, pst, OptSoftClayMethod)

                End If
                TempS = ""
                ' The right J entry is filled only above subgrade, as on the left.
                If i < MyW.iExc(MyN) Then


                    MyW.SpRJ(i).R(MyN) = Ppeck(MyW.SpRJ(i), MyN, qZ, dZ, dH, dA, mClay, Use50PercentLimit, TempS, MySpaceS & vbTab, IntegrationMultiplier, AlphaSurDR, False, MyXML, MyI, pst, OptSoftClayMethod)

                    If Hprev <> MyW.SpRJ(i).SoilIndex(MyN) Then
                        tempECHO = tempECHO + MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.EL(i), 3) & vbCrLf
                        tempECHO = tempECHO + TempS
                        Hprev = MyW.SpRJ(i).SoilIndex(MyN)

                        MyXML.Add_SimpleText("Sample calculation at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitS & ", soil type: " & Soils(MyW.SpRJ(i).SoilIndex(MyN)).Name)
                        Ppeck(MyW.SpRJ(i), MyN, qZ, dZ, dH, dA, mClay, Use50PercentLimit, TempS, MySpaceS & vbTab, IntegrationMultiplier, AlphaSurDR, True, MyXML, MyI, pst, OptSoftClayMethod)

                    End If
                    TempS = ""
                End If
            Next i
            i = MyW.iSur(MyN)
            ' Surface pressure on the right is forced to zero, as on the left.
            MyW.SpRI(i).R(MyN) = 0

            'have reserve qi be above exc
            qi = MyW.SpRI(MyW.iExc(MyN)).R(MyN)

            ' The reserve scheme is skipped when the excavation node is already the bottom node.
            If MyW.iExc(MyN) < MyW.Nd Then
                For i = MyW.iExc(MyN) To MyW.Nd
                    'mar 4, 2010 fix
                    MyW.SpRI(i).R(MyN) = System.Math.Max(qi, MyW.SpRI(i).R(MyN))
                    If i > MyW.iExc(MyN) Then 'fixed mar 7, 2010
                        MyW.SpRJ(i).R(MyN) = MyW.SpRI(i).R(MyN)
                    End If
                Next

                MyW.SpRI(MyW.iExc(MyN)).R(MyN) = qi
                ' The bottom J entry on the right is zeroed, matching the left side.
                MyW.SpRJ(MyW.Nd).R(MyN) = 0.0#

            End If
        End If

    End Sub

End Module
