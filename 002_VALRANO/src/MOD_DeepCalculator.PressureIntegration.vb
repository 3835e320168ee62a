Option Strict Off
Option Explicit On

Imports VALRANO.MODsoils
Imports VALRANO.MOD_UnitConversions
Imports VALRANO.MOD_Supports
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_ValidationTools
Imports VALRANO.MODcross
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MODprojectInfo
Imports VALRANO.MODwater
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_BoringClass
Imports VALRANO.TMainModule
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_ScratchWriter
Imports VALRANO.MOD_3D_Project

Partial Module MOD_DeepCalculator
    '7777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777
    '    GENERAL METHODS OF CALCULATION FOR APPARENT AND RANKINE APPROACHES including FHWA Gravity wall
    '    and cantilever wall rules.
    '7777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777

    Public Function Integrate_ActivePressures(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer,
                                              ByRef DR_Side As Integer) As Double

        '777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777
        ' This function will integrate the soil pressures between two node points and return the area of the
        '   irregular figure.
        '777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777
        Dim L1 As Integer
        Dim Area As Double

        ' Any runtime error jumps to the return, so the caller gets the partial sum built up so
        ' far and not an error.
        On Error GoTo Error_Found

        Area = 0
        If DR_Side <= 0 Then
            For L1 = i1 To i2 - 1 Step 1
                ' This is a trapezoid rule over the segments i1..i2-1. It pairs SpLJ(L1) with
                ' SpLI(L1+1). The area is positive only while EL decreases with index. When i2 <=
                ' i1 the loop is skipped and the result is 0.
                Area = Area + (MyW.EL(L1) - MyW.EL(L1 + 1)) * (MyW.SpLJ(L1).Sa(MyN) + MyW.SpLI(L1 + 1).Sa(MyN)) * 0.5
            Next
        Else
            For L1 = i1 To i2 - 1 Step 1
                Area = Area + (MyW.EL(L1) - MyW.EL(L1 + 1)) * (MyW.SpRJ(L1).Sa(MyN) + MyW.SpRI(L1 + 1).Sa(MyN)) * 0.5
            Next
        End If

Error_Found:
        Integrate_ActivePressures = Area

    End Function

    Public Function Integrate_PressuresR(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer,
                                         ByRef DR_Side As Integer) As Double

        '777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777
        ' This function will integrate the soil pressures between two node points and return the area of the
        '   irregular figure.
        '777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777

        Dim L1 As Integer
        Dim Area As Double

        On Error GoTo Error_Found

        Area = 0
        If DR_Side <= 0 Then
            For L1 = i1 To i2 - 1 Step 1
                ' This uses the same trapezoid rule as the active integration but reads R, the
                ' distributed pressure, in place of Sa.
                Area = Area + (MyW.EL(L1) - MyW.EL(L1 + 1)) * (MyW.SpLJ(L1).R(MyN) + MyW.SpLI(L1 + 1).R(MyN)) * 0.5
            Next
        Else
            For L1 = i1 To i2 - 1 Step 1
                Area = Area + (MyW.EL(L1) - MyW.EL(L1 + 1)) * (MyW.SpRJ(L1).R(MyN) + MyW.SpRI(L1 + 1).R(MyN)) * 0.5
            Next
        End If

Error_Found:
        Integrate_PressuresR = Area

    End Function


    Public Function IntegrateCalculate_ActiveRankinePressures(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer,
                                                              ByRef i2 As Integer, ByRef DR_Side As Integer) As Double
        '777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777
        ' This function will integrate the soil pressures between two node points and return the area of the
        '   irregular figure.
        '777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777

        Dim L1 As Integer
        Dim Area As Double
        Dim Ka1, Ka2 As Double

        On Error GoTo Error_Found

        Area = 0
        If DR_Side <= 0 Then
            For L1 = i1 To i2 - 1 Step 1
                ' The Rankine active pressure Ka*Sv - 2c*sqrt(Ka) is floored at zero, so cohesion
                ' tension never reduces the area. For example, Ka = 0.333, Sv = 1200 and c = 100
                ' give 400 - 115.5 = 284.5.
                Ka1 = Math.Max(
                    Rankine_Ka(MyW.SpLJ(L1).Fr(MyN), True) * MyW.SvL(L1, MyN) - 2.0# * MyW.SpLJ(L1).c(MyN) _
            * Math.Sqrt(Rankine_Ka(MyW.SpLJ(L1).Fr(MyN), True)), 0)
                Ka2 = Math.Max(Rankine_Ka(MyW.SpLI(L1 + 1).Fr(MyN), True) * MyW.SvL(L1 + 1, MyN) - 2.0# * MyW.SpLI(L1 + 1).c(MyN) _
            * Math.Sqrt(Rankine_Ka(MyW.SpLI(L1 + 1).Fr(MyN), True)), 0)
                Area = Area + (MyW.EL(L1) - MyW.EL(L1 + 1)) * (Ka1 + Ka2) * 0.5
            Next
        Else
            For L1 = i1 To i2 - 1 Step 1    ' Find Ka at the Nodes
                Ka1 = Math.Max(Rankine_Ka(MyW.SpRJ(L1).Fr(MyN), True) * MyW.SvR(L1, MyN) - 2.0# * MyW.SpRJ(L1).c(MyN) _
            * Math.Sqrt(Rankine_Ka(MyW.SpRJ(L1).Fr(MyN), True)), 0)
                Ka2 = Math.Max(Rankine_Ka(MyW.SpRI(L1 + 1).Fr(MyN), True) * MyW.SvR(L1 + 1, MyN) - 2.0# * MyW.SpRI(L1 + 1).c(MyN) _
            * Math.Sqrt(Rankine_Ka(MyW.SpRI(L1 + 1).Fr(MyN), True)), 0)
                Area = Area + (MyW.EL(L1) - MyW.EL(L1 + 1)) * (Ka1 + Ka2) * 0.5
            Next
        End If

Error_Found:
        IntegrateCalculate_ActiveRankinePressures = Area

    End Function

    Public Function Integrate_mClayPressures(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer,
                                             ByRef DR_Side As Integer, ByRef mCLAY As Double) As Double

        '777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777
        ' This function will integrate the soil pressures for clays between two node points and return the area of the
        '   irregular figure.
        '777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777

        Dim L1 As Integer
        Dim Area As Double
        Dim PA1 As Double
        Dim PA2 As Double

        On Error GoTo Error_Found

        Area = 0.0#
        If DR_Side <= 0 Then
            For L1 = i1 To i2 - 1 Step 1    ' Find Cohesion Pressure at the Nodes
                PA1 = 0.0#
                PA2 = 0.0#
                ' A node counts only when it has soil type 1, zero friction, is active and has a
                ' zero Sa. Then its pressure is Sv*mCLAY, for example 1000 * 0.4 = 400. All other
                ' nodes add nothing.
                If MyW.SpLJ(L1).SoilType(MyN) = 1 And MyW.SpLJ(L1).Fr(MyN) = 0.0# And MyW.SpLJ(L1).IsActive(MyN) = True Then
                    If MyW.SpLJ(L1).Sa(MyN) = 0.0# Then PA1 = MyW.SvL(L1, MyN) * mCLAY
                End If
                If MyW.SpLI(L1 + 1).SoilType(MyN) = 1 And MyW.SpLI(L1 + 1).Fr(MyN) = 0.0# And MyW.SpLI(L1 + 1).IsActive(MyN) = True Then
                    If MyW.SpLI(L1 + 1).Sa(MyN) = 0.0# Then PA2 = MyW.SvL(L1 + 1, MyN) * mCLAY
                End If
                Area = Area + (MyW.EL(L1) - MyW.EL(L1 + 1)) * (PA1 + PA2) * 0.5
            Next
        Else
            For L1 = i1 To i2 - 1 Step 1    ' Find Cohesion Pressure at the Nodes
                PA1 = 0.0#
                PA2 = 0.0#
                If MyW.SpRJ(L1).SoilType(MyN) = 1 And MyW.SpRJ(L1).Fr(MyN) = 0.0# And MyW.SpRJ(L1).IsActive(MyN) = True Then
                    If MyW.SpRJ(L1).Sa(MyN) = 0.0# Then PA1 = MyW.SvR(L1, MyN) * mCLAY
                End If
                If MyW.SpRI(L1 + 1).SoilType(MyN) = 1 And MyW.SpRI(L1 + 1).Fr(MyN) = 0.0# And MyW.SpRI(L1 + 1).IsActive(MyN) = True Then
                    If MyW.SpRI(L1 + 1).Sa(MyN) = 0.0# Then PA2 = MyW.SvR(L1 + 1, MyN) * mCLAY
                End If
                Area = Area + (MyW.EL(L1) - MyW.EL(L1 + 1)) * (PA1 + PA2) * 0.5
            Next
        End If

Error_Found:
        Integrate_mClayPressures = Area

    End Function


    Public Sub FHWA_DistributePressures(ByRef nSP As Integer, ByRef MyW As WallResults, ByRef MyN As Integer,
                                        ByRef qMax As Double, ByRef DRside As Integer, ByRef iTop As Integer, ByRef iExc As Integer,
                                        ByRef H1 As Double, ByRef H As Double, ByRef Hn As Double,
                                        ByRef Use50PerCentLimitStiffProfilesB As Boolean)

        ' This routine will draw the public law 91-254 distribution of pressure from ELsurface to ELexc for the side requested.
        ' Since this part of the wall uses only single stage supports (at the ELsurface), then the excavation level would be
        '  the same for both sides.
        ' Assume that temporary Triangular diagrams are drawn from ELsupport to the ELexc on each side until the calcs are done.

        Dim QT As Double
        Dim depthBelowTop As Double
        Dim L1 As Integer

        ' A negative nSP matches neither branch and leaves the pressures unchanged.
        If nSP = 0 Then
            If DRside <= 0 Then
                For L1 = iTop To iExc    ' SUB from first stage to excavation
                    ' Depth is measured down from the iTop node. FHWA_PER_SINGLE or FHWA_PER_MULT
                    ' gives the fraction of qMax at that depth.
                    depthBelowTop = MyW.EL(iTop) - MyW.EL(L1)
                    QT = FHWA_PER_SINGLE(H1, H, depthBelowTop, Use50PerCentLimitStiffProfilesB)
                    MyW.SpLI(L1).R(MyN) = QT * qMax
                    If L1 < iExc Then MyW.SpLJ(L1).R(MyN) = MyW.SpLI(L1).R(MyN)
                Next
            Else
                For L1 = iTop To iExc    ' SUB from first stage to excavation
                    depthBelowTop = MyW.EL(iTop) - MyW.EL(L1)
                    QT = FHWA_PER_SINGLE(H1, H, depthBelowTop, Use50PerCentLimitStiffProfilesB)
                    MyW.SpRI(L1).R(MyN) = QT * qMax
                    If L1 < iExc Then MyW.SpRJ(L1).R(MyN) = MyW.SpRI(L1).R(MyN)
                Next
            End If
        ElseIf nSP > 0 Then
            If DRside <= 0 Then
                For L1 = iTop To iExc    ' SUB from first stage to excavation
                    depthBelowTop = MyW.EL(iTop) - MyW.EL(L1)
                    QT = FHWA_PER_MULT(H1, H, Hn, depthBelowTop, Use50PerCentLimitStiffProfilesB)
                    MyW.SpLI(L1).R(MyN) = QT * qMax
                    If L1 < iExc Then MyW.SpLJ(L1).R(MyN) = MyW.SpLI(L1).R(MyN)
                Next
            Else
                For L1 = iTop To iExc    ' SUB from first stage to excavation
                    depthBelowTop = MyW.EL(iTop) - MyW.EL(L1)
                    QT = FHWA_PER_MULT(H1, H, Hn, depthBelowTop, Use50PerCentLimitStiffProfilesB)
                    MyW.SpRI(L1).R(MyN) = QT * qMax
                    If L1 < iExc Then MyW.SpRJ(L1).R(MyN) = MyW.SpRI(L1).R(MyN)
                Next
            End If
        End If
        Exit Sub

        '777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777
        '    GENERAL METHODS OF CALCULATION FOR APPARENT AND RANKINE APPROACHES including FHWA Gravity wall
        '    and cantilever wall rules.
        '777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777777

    End Sub

    Public Sub Drive_Schabel1982(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyI As ProjectInformation, ByRef MyW As WallResults,
                                 ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef SP As List(Of Support), ByVal MyB As Boring,
                                 ByRef SL() As Soil, ByRef tempUserCode As General_SoilCode, ByRef Windex As Integer,
                                 ByVal SkipKaCalcs As Boolean, ByRef UseCustomLineMode As Boolean, ByRef MyXML As MyXML_Result,
                                 ByRef UseSingleAlpha As Boolean, ByRef AlphaSur As Double, ByRef Winst As WallInstance,
                                 ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)

        ' This option to drive apparent pressures only, based on Schnabel 1982  (Fig 3.24)
        '     Diagram is trapezoidal, with triangular portions for the top and bottom 20 percent of the height.
        '      Sloped ground is handled approximately, by adding q=(1 + sin(angle))q for a single angle, or by the
        '       ratio of active to Rankine pressures for irregular ground.

        Dim MyM As Double
        Dim TWk1, TWk2 As Double
        Dim EL, ELtop As Double
        Dim Dumy As Double
        Dim i As Integer
        Dim Ba, Bap, Hb, Htrap, Rapp As Double
        Dim iExc, iTop, DRside As Integer
        Dim tE1, tE2 As Double
        Dim TheUnit1 As Integer
        Dim Rx As Double

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(" ")

        ' These values are set before the calls below, which return the excavation levels and
        ' indexes by reference.
        i = -1
        iExc = 0
        iTop = 0
        DRside = 0

        ' AlphaSur goes to Math.Sin, so it must be in radians. This value only survives in the
        ' multiple-angle branch when the Rankine integral is not positive.
        MyM = 1.0# + Math.Sin(AlphaSur)

        MyXML.Add_SimpleText(" ")

        Call SetExcavationLevelsAndIndexes(ST, MyW, EL, ELtop, Hb, DRside, iTop,
                                   iExc)
        ' A zero height exits before any diagram is written. Only the blank report lines have been
        ' added at that point.
        If Hb = 0.0# Then Exit Sub  ' We cannot compute this option for a zero height wall.

        ' Because of new complex wall logic. we need to find the top and bottom support in order.

Step_1a:
        Call GetTopBottomSupportElevations(SP, MyN, Windex, tE1, tE2, EL,
                                   ELtop, i)

        ' The top and bottom triangles each span 20 percent of the height. For example, Hb = 30
        ' gives 6 at each end, which leaves a constant 18 in the middle.
        Ba = Hb * 0.2       ' 20 percent of the height
        Bap = Hb * 0.2
        Rapp = 0.025
        ' Rapp is a stress per unit height, so it takes the stress conversion and also the 0.3048
        ' length factor. For UnitSystem 1 or less it stays 0.025.
        If MyI.UnitSystem > 1 Then
            TheUnit1 = 1
            Dumy = DetermineUnitConvertorStress(TheUnit1, MyI.UnitSystem)
            Dumy = Dumy / 0.3048
            Rapp = Rapp * Dumy
        End If

        If ST.Drive_KaTrap_UseHdefinition = False Then
            MyXML.Add_SimpleText _
                ("Schnabel 1982 diagram for apparent pressures 25H in psf, 20 percent top and bottom triangular portions.")
            MyXML.Add_SimpleEqual("m", "app", Math.Round(Rapp, 5), " in consistent units")
            MyXML.Add_SimpleEqual("H", "exc", Math.Round(Hb, 3), MyI.UnitL)
            If UseSingleAlpha = True Then
                ' For example, Rapp = 0.025 and Hb = 30 give q max = 0.75.
                Rx = Rapp * Hb
                MyXML.Add_TwoParameterMultiply("q", "max", "m", "app", "H", "exc", Math.Round(Rx, MyI.RoundF + 1), MyI.UnitS)
                If AlphaSur <> 0.0# Then
                    MyXML.Add_SimpleText _
                        ("25H applicable for level ground, approximate adjustment for sloped ground with single angle")
                    ' The single slope angle raises q max by 1 + sin(angle). For example, 0.349
                    ' rad gives a factor of 1.342. Level ground skips this step.
                    Rx = Rx * (1.0# + Math.Sin(AlphaSur))
                    MyXML.Add_TwoParameterMultiply _
                        ("q", "max", "(1+sin(angle))", "", "q", "max", Math.Round(Rx, MyI.RoundF + 1), MyI.UnitS)
                End If


            Else        ' Use multiple angles........
                If ST.Drive_UseHfromBrokenSlope = True Then
                    'This allows user to reduce height of wall for broken slopes - or user can choose another diagram. 
                    MyXML.Add_SimpleText _
                        ("For broken slope user is assuming maximum surface height from excavation.")
                    ' A DRside of 0 or less selects the left side, the same convention the
                    ' integrators use for DR_Side.
                    If DRside <= 0 Then
                        TWk2 = ST.GetMaxSurfaceELleft()
                    Else
                        TWk2 = ST.GetMaxSurfaceELright()
                    End If
                    MyXML.Add_SimpleEqual("Max. surface elevation at retained ground EL", "max", Math.Round(TWk2, 3), MyI.UnitL)
                    MyXML.Add_SimpleEqual("Excavation subgrade EL", "exc", Math.Round(EL, 3), MyI.UnitL)
                    ' Only q max takes Htrap. The triangle heights Ba and Bap and the placement
                    ' call below still use Hb.
                    Htrap = TWk2 - EL  'This may be different than the "Hb" - so a new definition is created "Htrap"
                    MyXML.Add_SimpleEqual("Max. excavation H", "exc2", Math.Round(Htrap, 3), MyI.UnitL)
                    Rx = Rapp * Htrap
                    MyXML.Add_TwoParameterMultiply("q", "max", "m", "app", "H", "exc2", Math.Round(Rx, MyI.RoundF + 1), MyI.UnitS)
                Else
                    Rx = Rapp * Hb
                    MyXML.Add_TwoParameterMultiply("q", "max", "m", "app", "H", "exc", Math.Round(Rx, MyI.RoundF + 1), MyI.UnitS)
                    MyXML.Add_SimpleText _
                        ("25H applicable for level ground, approximate adjustment for irregular sloped ground")
                    ' Both integrals run from node 0 down to iExc on the side chosen by DRside, with
                    ' the same clay term added to each. For example, 8 active over 10 Rankine
                    ' gives MyM = 0.8, which lowers q max.
                    TWk1 = Integrate_ActivePressures(MyW, MyN, 0, iExc, DRside)
                    TWk2 = IntegrateCalculate_ActiveRankinePressures(MyW, MyN, 0, iExc, DRside)
                    Dumy = Integrate_mClayPressures(MyW, MyN, 0, iExc, DRside, ST.mClay)
                    TWk1 = TWk1 + Dumy
                    TWk2 = TWk2 + Dumy
                    ' When the Rankine integral is zero or negative, MyM keeps its starting value
                    ' 1 + sin(AlphaSur) instead of an integrated ratio.
                    If TWk2 > 0.0# Then MyM = TWk1 / TWk2
                    MyXML.Add_FractionSimple("m", "ang", "", "F", "h.active", "", "", "F", "h.Rankine", "", "", Math.Round(MyM, 3), _
                     " adjustment for apparent pressures")
                    Rx = Rx * MyM        ' Reduce q for stepped ground..
                    MyXML.Add_TwoParameterMultiply("q", "max", "m", "ang", "q", "max", Math.Round(Rx, MyI.RoundF + 1), MyI.UnitS)
                End If
            End If
        Else
            ' Switch is checked, so we will use the user m modifier ST.Drive_TwoStep_RM1
            MyXML.Add_SimpleText _
                ("Schnabel 1982 diagram for apparent pressures with user factor, 20 percent top and bottom triangular portions.")
            ' The user factor overwrites Rapp after the unit conversion above, so
            ' Drive_TwoStep_RM1 is used exactly as entered and gets no slope adjustment.
            Rapp = ST.Drive_TwoStep_RM1
            MyXML.Add_SimpleEqual("m", "app", Math.Round(Rapp, 5), " in consistent units")
            MyXML.Add_SimpleEqual("H", "exc", Math.Round(Hb, 3), MyI.UnitL)
            Rx = Rapp * Hb
            MyXML.Add_TwoParameterMultiply("q", "max", "m", "app", "H", "exc", Math.Round(Rx, MyI.RoundF + 1), MyI.UnitS)
        End If
        ' Define the pressures here, this will be all we do for this driving mode
        Call Drive_PlaceTrapezoidalPressures _
            (MyN, DRside, MyW, iTop, iExc, Hb, Ba, Bap, Rx)

    End Sub

End Module
