' Builds adaptive apparent earth pressures on the driving side of a wall for one stage and writes
' them into the wall's left or right soil springs as R values. The entry routine finds the ground
' and excavation levels, the driving side, the node range, the highest and lowest supports, and
' the heights of the top and bottom ramps of a trapezoidal diagram. It then picks one of four
' methods from a stage setting. The adaptive method weights a peak pressure node by node with
' inverse soil resistance factors, trims the weighted values to the trapezoid, and rescales them
' so their integral matches the active thrust times a stage ratio. The other methods take peaks
' from per-soil apparent coefficients, from a user thrust of m H^2, or from a blend of active and
' at-rest pressures, and each step is also reported to the XML result.
Option Strict Off
Option Explicit On
Imports System.Math
Imports VALRANO.Mod_Math
Imports VALRANO.MODwater
Imports VALRANO.ModMain
Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' Order matters here: levels and node indexes come first, then supports, then ramp heights,
    ''' because every pressure method reads H, iTop, iExc and the two ramp elevations set above it.
    ''' Results are written into the driving-side springs for stage MyN, not returned.
    ''' </summary>
    Public Sub Drive_AdaptiveAparent(ByRef MyN As Integer, ByRef DS As DesignSection, _
    ByRef MyI As ProjectInformation, ByRef MyW As WallResults, ByRef ST As Stage, _
    ByRef GWT As GroundWaterStageData, ByRef SP As List(Of Support), MyB As Boring, _
    ByRef SL() As Soil, ByRef tempUserCode As General_SoilCode, ByRef Windex As Integer, _
    SkipKaCalcs As Boolean, ByRef UseCustomLineMode As Boolean, _
    ByRef MyXML As MyXML_Result, ByRef UseSingleAlpha As Boolean, _
    ByRef AlphaSur As Double, ByRef Winst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)

        Dim Scomm As String = ""
        If Not MyScratch Is Nothing Then
            MyScratch.WriteMSG(" ")
        End If
        Dim nSP As Integer = -1
        Dim iEXC As Integer = 0
        Dim iTOP As Integer = 0
        Dim DRside As Integer = 0
        Dim Tab As String = vbTab & vbTab
        Dim SinAlphaFactor As Double = 1.0# + Sin(AlphaSur)
        Dim ELEXC As Double
        Dim ELTOP As Double
        Dim H As Double
        Dim n As Integer
        Dim sveEXC As Double, svtEXC As Double
        Dim Hexc_sup As Double, Htop_sup As Double, Hexc_top As Double, Htop_top As Double
        Dim supELTOP As Double, supELEXC As Double
        'sup el top, bottom
        Dim Utop As Double
        Dim Uexc As Double
        Dim q As Double
        Dim FACT As Double 'this is now the avg direct active pressure coef.
        Dim FSbasal As Double
        Dim dbase As Double
        Dim Su_Base As Double
        Dim BasalComm As String

        MyXML.Add_SimpleText(" ")

        'get excavation levels and node indexes
        '
        SetExcavationLevelsAndIndexes(ST, MyW, ELEXC, ELTOP, H, DRside, iTOP, iEXC)
        ' Equal surface levels on both sides give H = 0 and no driving side, so the stage is left
        ' untouched.
        If H = 0 Then Exit Sub
        ' Effective and total vertical stress at the excavation node are read from the driving
        ' side; a DRside of zero falls to the left side in both lookups.
        If DRside > 0 Then
            sveEXC = MyW.SvR(iEXC, MyN)
        Else
            sveEXC = MyW.SvL(iEXC, MyN)
        End If
        Select Case DRside
            Case Is <= 0
                svtEXC = MyW.SvTL(iEXC, MyN)
            Case Is > 0
                svtEXC = MyW.SvTR(iEXC, MyN)
        End Select
        MyXML.Add_SimpleText("Adaptive apparent driving earth pressures, stage: " & ST.Name)
        MyXML.Add_SimpleText("Excavation height H= " & Round(H, 3) & ", Surface ELtop: = " & Round(ELTOP, 3) & ", Excavation ELexc: " & Round(ELEXC, 3))
        MyXML.Add_SimpleEqual("Total vertical stress " & GREEK_Sigma, "vt.Bot", Round(svtEXC, 3), MyI.UnitS & " at excavation level.")
        MyXML.Add_SimpleEqual("Effective vertical stress " & GREEK_Sigma, "ve.Bot", Round(sveEXC, 3), MyI.UnitS & " at excavation level.")
        'get support info
        '
        GetTopBottomSupportElevations(SP, MyN, Windex, supELTOP, supELEXC, ELEXC, ELTOP, nSP)

        Dim rightTtoSkip As Boolean = True

        'heights of the top and bottom triangular parts of the trapezoid
        '
        Select Case ST.Drive_AdaptiveApparent_HtriangType
            ' Case 0 sets the ramp heights as fractions of the full height, e.g. H = 10 with
            ' fractions 0.2 and 0.3 gives a top ramp of 2 and a bottom ramp of 3.
            Case 0
                Hexc_top = H * ST.Drive_AdaptiveApparent_HsupTop
                Hexc_sup = H * ST.Drive_AdaptiveApparent_HsupBot
            ' Case 1 uses fractions of the span from the ground to the highest support and from
            ' the lowest support to the excavation; with no qualifying support both spans equal H.
            Case 1
                Hexc_top = (ELTOP - supELTOP) * ST.Drive_AdaptiveApparent_HsupTop
                Hexc_sup = (supELEXC - ELEXC) * ST.Drive_AdaptiveApparent_HsupBot
        End Select
        ' Despite the names, these two are elevations: the level where the top ramp ends and the
        ' level where the bottom ramp starts. They feed the ELtrT and ELtrB arguments of
        ' Drive_SetApparentPressures.
        Htop_sup = ELTOP - Hexc_top
        Htop_top = ELEXC + Hexc_sup

        Select Case ST.Drive_AdaptiveApparent_PressureMethod


            Case 0 'm coefficient adaptive apparent
                'set min active
                ST.MinPressureOpts.SetMinActivePressures(MyW, MyN, DRside, ST, DS, Windex, -1)
                ST.MinPressureOpts.SetSpringMinR(MyW, MyN, DRside, ST, DS, Windex)
                ' Active thrust is integrated from node 0 to the excavation after the minimum
                ' pressure rules are applied, and the target Utop is that thrust times the stage
                ' ratio mKa.
                Uexc = Integrate_ActivePressures(MyW, MyN, 0, iEXC, DRside)
                Utop = Uexc * ST.Drive_AdaptiveApparent_mKa

                ' q is the trapezoid height whose area equals Uexc: area = q (H - Htop/2 -
                ' Hbot/2). Example H = 10, ramps 2 and 3, Uexc = 85 gives q = 170 / 15 = 11.33,
                ' and 11.33 x 7.5 = 85.
                q = 2.0# * Uexc / (2 * H - Hexc_top - Hexc_sup) '
                FACT = q / H

                Drive_PlaceTrapezoidalPressures(MyN, DRside, MyW, iTOP, iEXC, H, Hexc_top, Hexc_sup, q)
                'now get adaptive pressure at various EL of H.
                '
                n = MyW.EL.GetUpperBound(0)
                Dim Tfin_i(n) As Double '''

                Dim Tfin_j(n) As Double '''

                ' Per-node factors are normalized so their average over H is 1, letting q x factor
                ' keep q as the mean peak while shifting pressure toward weaker soil.
                Drive_AdaptiveApparent_SetContributionFactors(MyW, DRside, ST, MyN, iTOP, iEXC, DS, Tfin_i, Tfin_j, sveEXC, H, P3.Soils)
                Dim qMaxI(n) As Double  'actual max pressures at node
                Dim qMAXj(n) As Double  'actual max pressures at node B

                Drive_Adaptive_SetMaxVals(q, qMaxI, qMAXj, iTOP, iEXC, Tfin_i, Tfin_j)
                Dim qi(n) As Double
                Dim qj(n) As Double
                ' The weighted peaks are trimmed to the trapezoid shape, written to the driving
                ' side, and then integrated back so they can be scaled.
                Drive_SetApparentPressures(qi, qj, qMaxI, qMAXj, MyW, iTOP, iEXC, _
                                    Hexc_top, Hexc_sup, Htop_sup, Htop_top, ELTOP, ELEXC)
                PassArrayPressuresToSide(DRside, qi, qj, iTOP, iEXC, MyW, MyN)

                'Integrate the pressures on the driving side and scale them to the target thrust.

                Dim USOIL As Double = Integrate_PressuresR(MyW, MyN, iTOP, iEXC, DRside)
                ' The weighting changes the area, so the pressures are scaled to Utop; e.g. USOIL
                ' = 120 and Utop = 90 give a factor of 0.75. If Utop is not positive, the trimmed
                ' pressures stay as first placed.
                If Utop > 0 Then
                    Dim FACTOR As Double = Utop / USOIL
                    Array_Multiply(qi, FACTOR)
                    Array_Multiply(qj, FACTOR)
                    'place these pressures to left or right wall.
                    PassArrayPressuresToSide(DRside, qi, qj, iTOP, iEXC, MyW, MyN)
                End If

                'use peck for undrained clays.
                If ST.Drive_AdaptiveApparent_UsePeckForSu Then
                    ' NsIndex starts at -1 and is overwritten either from the basal safety factor
                    ' or by the fallback value of 5 in the Catch block before the Peck routine
                    ' uses it.
                    Dim NsIndex As Double = -1.0#
                    Try
                        FSbasal = Calculate_BasalFSIndex_Basic(MyN, MyW, MyB, ST, ST, GWT, MyI, SL, tempUserCode, DS, dbase, UseCustomLineMode, BasalComm, Tab, True, MyXML, Winst, P3)
                        MyXML.Add_SimpleEqual("FS", "basal", Round(FSbasal, 3), " basal stability safety factor")

                        BasalComm = Tab & "Depth to base rock layer (or other firm layer ot bottom of model) dBase = " & Round(dbase, 3) & MyI.UnitL & vbCrLf
                        MyXML.Add_SimpleEqual("d", "base", Round(dbase, 3), MyI.UnitL & " depth to base rock or other firm layer to bottom of model.")

                        'compute su base
                        '
                        Su_Base = FSbasal * svtEXC / (5.7)
                        ' Because Su_Base is FS x svt / 5.7, NsIndex reduces to 5.7 / FS; e.g. FS
                        ' = 1.5 and svt = 200 give Su_Base = 52.6 and NsIndex = 3.8.
                        NsIndex = svtEXC / Su_Base
                        BasalComm = BasalComm & Tab & "FS basal = " & Round(FSbasal, 3) & ", SuBase(average)= FS Basal x svtBot/ 5.7 = " & Round(Su_Base, 3) & MyI.UnitS & vbCrLf
                        BasalComm = BasalComm & Tab & "NsIndex = svtBOT / SuBase = " & Round(NsIndex)
                        MyXML.Add_FractionTwoByOne("Average base undrained shear strength S", "u.Base", "FS", "basal", "", GREEK_Sigma, "vt.Bot", "", "5.7", "", "", Round(Su_Base, 3), MyI.UnitS)
                        MyXML.Add_TwoParameterFraction("Stability number (index) N", "sIndex", GREEK_Sigma, "vt.Bot", "S", "u.Base", Round(NsIndex, 3), " per FHWA.")

                    Catch ex As Exception
                        ' Any exception from the basal calculation is absorbed, and a stability
                        ' index of 5 is used so the Peck step still runs.
                        BasalComm = Tab & "Error in FSbasal or FSbasal not applicable, use NsIndex = 5 "
                        NsIndex = 5.0#
                        MyXML.Add_SimpleEqual("Assumed stability index N", "sIndex", "5", " error in FSbasal or FSbasal not applicable.")
                    End Try
                    'peck method.
                    Call FHWA_SetUndrainedClaysPeck(MyN, MyW, DRside, ST.mClay, ST.Use50PerCentLimitStiffProfiles, _
                        Scomm, vbTab, UseSingleAlpha, AlphaSur, MyXML, Hexc_top, Hexc_sup, _
                        NsIndex, P3.Soils, P3.GeneralInfo, ST.FHWA_PECK_SOFT_CLAY_METHOD)
                End If

                ' These two calls run after all adaptive and Peck pressures are placed, so they
                ' act on the final driving-side values of method 0.
                MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, ST, DS.ProjectInfo.UnitSystem, SL, DS.ProjectInfo, False, Winst, 1.0#)
                Drive_Ka_BelowSubgrade(MyN, DRside, MyW)
            Case 1 'apparent from M pressures (adaptive - mostly for secant piles, tieback displacement estimates.
                ' Case 1 takes each node's peak as its soil's apparent coefficient times H, wet or
                ' dry by water level, then trims the peaks to the same trapezoid; no thrust
                ' matching is done.
                n = MyW.EL.GetUpperBound(0)
                Dim qlocal(n) As Double
                Dim qjlocal(n) As Double
                Drive_AdaptivePass_SoilPressFromM(MyW, DRside, ST, MyN, iTOP, iEXC, DS, qlocal, qjlocal, H, P3.Soils)
                Dim qLapp(n) As Double, qJapp(n) As Double
                Drive_SetApparentPressures(qLapp, qJapp, qlocal, qjlocal, MyW, iTOP, iEXC, Hexc_top, Hexc_sup, Htop_sup, Htop_top, ELTOP, ELEXC)
                PassArrayPressuresToSide(DRside, qLapp, qJapp, iTOP, iEXC, MyW, MyN)
            Case 2
                'user thrust force.
                'user defined maximum
                '  therefore we'll have trapezoidal pressures.
                '
                Dim mTotalThrust As Double = ST.Drive_AdaptiveApparent_mHthrust * H ^ 2
                ' The user thrust is m H^2, spread over the trapezoid; e.g. m = 0.65, H = 10 and
                ' ramps 2 and 3 give 65 / 7.5 = 8.67 as the peak.
                q = mTotalThrust / (H - 0.5 * Hexc_top - 0.5 * Hexc_sup)
                MyXML.Add_SimpleText("Adaptive pressures defined by user with total thrust method m H^2:")
                Drive_PlaceTrapezoidalPressures(MyN, DRside, MyW, iTOP, iEXC, H, Hexc_top, Hexc_sup, q)
            Case 3
                'pressures between active and at-rest.
                MyXML.Add_SimpleText("Adaptive pressures defined from values between active and at-rest:")
                MyXML.Add_TwoParameterAdd(GREEK_Sigma, "h.drive", Round(1 - ST.Drive_KaKoRat, 2) & GREEK_Sigma, "h.Ka", Round(ST.Drive_KaKoRat, 2) & GREEK_Sigma, "h.Ko", " total driving thrust", " ")
                ' Case 3 first sets active springs, blends them toward at-rest by Drive_KaKoRat,
                ' applies the minimum pressure rules, and only then integrates, so the thrust
                ' reflects the blended pressures.
                MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, ST, DS.ProjectInfo.UnitSystem, SL, DS.ProjectInfo, False, Winst, 1.0#)
                Drive_KaKo(MyN, MyW, DRside, ST.Drive_KaKoRat)
                'get active total thrust.
                ST.MinPressureOpts.SetMinActivePressures(MyW, MyN, DRside, ST, DS, Windex, -1)
                ST.MinPressureOpts.SetSpringMinR(MyW, MyN, DRside, ST, DS, Windex)
                Uexc = Integrate_PressuresR(MyW, MyN, 0, iEXC, DRside)
                MyXML.Add_SimpleEqual("Total thrust above excavation F", "h", Round(Uexc, P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)
                q = 2.0# * Uexc / (2 * H - Hexc_top - Hexc_sup)
                MyXML.Add_FractionOneByTwo("Max. apparent pressure q", "max.app", "2 F", "h", "", "2H - H", "tr.Top", "", " + H", "tr.Bot", "", Round(q, 3), P3.GeneralInfo.UnitS)
                FACT = q / H
                Drive_PlaceTrapezoidalPressures(MyN, DRside, MyW, iTOP, iEXC, H, Hexc_top, Hexc_sup, q)
        End Select
    End Sub
    Sub Drive_AdaptiveApparent_SetContributionFactors(ByRef MyW As WallResults, ByRef DRside As Integer, ByRef ST As Stage, ByRef MyN As Integer, ByRef iTop As Integer, ByRef iExc As Integer, _
                                                      ByRef DS As DesignSection, ByRef TFinI() As Double, ByRef TFinJ() As Double, ByRef sveBOT As Double, ByRef H As Double, ByRef Soils() As Soil)
        '
        Dim n As Integer = MyW.EL.GetUpperBound(0)
        Dim TFin_sum As Double = 0.0#

        Dim ELWATER As Double, ELW As Integer
        Dim GAMWAT As Double = DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
        '
        ReDim TFinI(n)
        ReDim TFinJ(n)
        Dim Tin_top(n) As Double
        Dim Tin_Bot(n) As Double

        Dim Tin_dum_I(n) As Double
        Dim Tin_dum_J(n) As Double

        If DRside <= 0 Then
            ' For a left driving side the water level is taken at the wall x; for a right one, at
            ' the first point of the right surface.
            ELWATER = Water_EL(MyN, MyW.x, DS, ELW)
        Else
            ELWATER = Water_EL(MyN, ST.SurfaceR(0).X, DS, ELW)
        End If
        '
        Dim CalcType As Boolean = True
        ' The saturated form of the factor is used when water mode is 1 or when the water table is
        ' at or below the excavation node.
        If ST.Water.Mode <> 1 Then CalcType = False
        'water table below excavation level.
        If Round(ELWATER, 3) <= Round(MyW.EL(iExc), 3) Then CalcType = True
        If DRside <= 0 Then
            For i As Integer = iTop To iExc
                Tin_top(i) = Drive_Adaptive_ReturnInitialContributionFactor_Tin(MyW.SpLI(i), sveBOT, MyN, GAMWAT, ELWATER, MyW.EL(i), Tin_dum_I(i), CalcType, MyW.SvTL(i, MyN), MyW.WpresL(i, MyN), Soils)
                Tin_Bot(i) = Drive_Adaptive_ReturnInitialContributionFactor_Tin(MyW.SpLJ(i), sveBOT, MyN, GAMWAT, ELWATER, MyW.EL(i), Tin_dum_J(i), CalcType, MyW.SvTL(i, MyN), MyW.WpresL(i, MyN), Soils)
            Next
        Else
            For i As Integer = iTop To iExc
                Tin_top(i) = Drive_Adaptive_ReturnInitialContributionFactor_Tin(MyW.SpRI(i), sveBOT, MyN, GAMWAT, ELWATER, MyW.EL(i), Tin_dum_I(i), CalcType, MyW.SvTR(i, MyN), MyW.WpresR(i, MyN), Soils)
                Tin_Bot(i) = Drive_Adaptive_ReturnInitialContributionFactor_Tin(MyW.SpRJ(i), sveBOT, MyN, GAMWAT, ELWATER, MyW.EL(i), Tin_dum_J(i), CalcType, MyW.SvTR(i, MyN), MyW.WpresR(i, MyN), Soils)
            Next
        End If
        For i As Integer = iTop To iExc - 1
            TFin_sum += (Tin_Bot(i) + Tin_top(i + 1)) * (MyW.EL(i) - MyW.EL(i + 1)) / 2.0#
        Next
        TFin_sum = TFin_sum / H
        For i As Integer = iTop To iExc
            TFinI(i) = Tin_top(i) / TFin_sum
            TFinJ(i) = Tin_Bot(i) / TFin_sum

        Next
    End Sub
    '
    Function Drive_Adaptive_ReturnInitialContributionFactor_Tin(ByRef S As SoilSpring, ByRef sveBOT As Double, ByRef MyN As Integer, _
                                                                ByRef gw As Double, ByRef ELW As Double, ByRef MyEL As Double, ByRef PTFin As Double, _
                                                                ByRef UseHydrostaticDef As Boolean, ByRef MySVT As Double, ByRef Uwat As Double, _
                                                                ByRef Soils() As Soil) As Double
        ' Dry unit weight is the default; below the water level the buoyant weight, total minus
        ' water, is used instead.
        Dim CRS As Double = S.gD(MyN)
        Dim c1 As Double = 1.0#  'effective base for saturated soil.
        If MyEL < ELW Then
            CRS = S.gT(MyN) - gw
        End If
        'default.

        Dim sh As Double = 1.0#
        ' Clay with a zero friction angle counts only half its cohesion.
        If Soils(S.SoilIndex(MyN)).SoilType = SoilType.CLAY Then
            If S.Fr(MyN) = 0.0# Then
                sh = 0.5
            End If
        End If
        ' Fr is passed straight to Tan and Sin, so it is in radians. Example c = 0, Fr = 30
        ' degrees, sveBOT = 100, factor 1: 0.577 x 0.5 x 100 x 0.5 = 14.4. The last factor is gw /
        ' CRS in the saturated form, else total over effective vertical stress.
        If UseHydrostaticDef Or MySVT - Uwat <= 0.0# Then
            PTFin = sh * S.c(MyN) + Tan(S.Fr(MyN)) * 0.5 * sveBOT * Sin(PI / 4.0# - S.Fr(MyN) / 2.0#) * c1 * gw / CRS
        Else
            PTFin = sh * S.c(MyN) + Tan(S.Fr(MyN)) * 0.5 * sveBOT * Sin(PI / 4.0# - S.Fr(MyN) / 2.0#) * (MySVT / (MySVT - Uwat))
        End If
        ' A non-positive resistance leaves the function at zero, so that node receives no weighted
        ' pressure.
        If PTFin > 0.0# Then
            Drive_Adaptive_ReturnInitialContributionFactor_Tin = 1.0# / PTFin

        End If
    End Function
    Sub Drive_Adaptive_SetMaxVals(ByRef qMAXo As Double, ByRef qMaxI() As Double, ByRef qMaxJ() As Double, _
                                  ByRef iTop As Integer, ByRef iExc As Integer, ByRef TFinI() As Double, ByRef TFinJ() As Double)
        '
        Dim i As Integer
        For i = iTop To iExc
            qMaxI(i) = qMAXo * TFinI(i)
            qMaxJ(i) = qMAXo * TFinJ(i)
        Next
    End Sub

    ''' <summary>
    ''' ELsp1 ends as the highest qualifying support and ELspN as the lowest, with nSP equal to
    ''' their count minus one.
    ''' </summary>
    Sub GetTopBottomSupportElevations(ByRef SP As List(Of Support), ByRef MyN As Integer, ByRef Windex As Integer, _
    ByRef ELsp1 As Double, ByRef ELspN As Double, ByRef ELexc As Double, ByRef ELtop As Double, ByRef nSP As Integer)
        'supports.
        ' Defaults are the opposite levels. When no support qualifies, both support spans in the
        ' caller equal H.
        ELsp1 = ELexc
        ELspN = ELtop
        nSP = -1
        If SP.Count = 0 Then Exit Sub
        Try

            Dim i As Integer
            For i = 0 To SP.Count - 1
                ' A support counts only if it is active in this stage, is attached to this wall at
                ' either end, and lies strictly between the excavation and ground levels.
                If SP(i).IsActive(MyN) Then
                    If SP(i).WallIndex = Windex Or SP(i).WallIndexEnd = Windex Then
                        If SP(i).Z < ELtop And SP(i).Z > ELexc Then
                            nSP = nSP + 1
                            ' The first hit sets both levels, and later hits widen the range.
                            If nSP = 0 Then
                                ELsp1 = SP(i).Z
                                ELspN = SP(i).Z
                            Else
                                ELsp1 = Max(ELsp1, SP(i).Z)
                                ELspN = Min(ELspN, SP(i).Z)
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            'do nothing.
        End Try

    End Sub
    ''' <summary>
    ''' The ground level and the excavation level come from the last left surface point and the
    ''' first right surface point; whichever is higher is the top.
    ''' </summary>
    Sub SetExcavationLevelsAndIndexes(ByRef ST As Stage, ByRef MyW As WallResults, ByRef ELexc As Double, ByRef ELtop As Double, _
                                     ByRef H As Double, ByRef DRside As Integer, ByRef iTop As Integer, ByRef iExc As Integer)
        Dim i As Integer
        'at a specific location.
        Dim n As Integer = ST.SurfaceL.GetUpperBound(0)
        ELexc = Min(ST.SurfaceL(n).Y, ST.SurfaceR(0).Y)
        ELtop = Max(ST.SurfaceL(n).Y, ST.SurfaceR(0).Y)

        H = ELtop - ELexc
        'get the driving side.
        If ST.SurfaceL(n).Y > ST.SurfaceR(0).Y Then
            ' A higher left side drives from the left (-1), a higher right side from the right
            ' (+1); equal levels leave DRside as passed in.
            DRside = -1
        ElseIf ST.SurfaceL(n).Y < ST.SurfaceR(0).Y Then
            DRside = 1
        End If
        'loop through nodes...
        For i = 0 To MyW.Nd()
            ' iExc is the first node at or below the excavation level, which assumes nodes run
            ' from the top down; if none qualifies, iExc keeps its input value.
            If MyW.EL(i) <= ELexc Then
                iExc = i
                Exit For
            End If
        Next
        ' The top search stops at iExc, so iTop never passes it.
        For i = 0 To iExc
            If MyW.EL(i) <= ELtop Then
                iTop = i
                Exit For
            End If
        Next
    End Sub

    '
    Sub Drive_SetApparentPressures(ByRef qI() As Double, ByRef qJ() As Double, ByRef qMaxI() As Double, ByRef qMaxJ() As Double, _
                ByRef MyW As WallResults, ByRef iTop As Integer, ByRef iBot As Integer, ByRef HtrT As Double, ByRef HtrB As Double, _
                ByRef ELtrT As Double, ByRef ELtrB As Double, ByRef ELtop As Double, ByRef ELexc As Double)
        Dim i As Integer
        For i = iTop To iBot
            qI(i) = Drive_SetApparentPressure(qMaxI(i), MyW.EL(i), False, HtrT, HtrB, ELtrT, ELtrB, ELtop, ELexc)
            ' The J value is skipped at the bottom node, matching PassArrayPressuresToSide, which
            ' by default does not write the last J spring.
            If i < iBot Then
                qJ(i) = Drive_SetApparentPressure(qMaxJ(i), MyW.EL(i), False, HtrT, HtrB, ELtrT, ELtrB, ELtop, ELexc)
            End If
        Next
        'top bottom
        i = iTop
        qI(i) = Drive_SetApparentPressure(qMaxI(i), MyW.EL(i), True, HtrT, HtrB, ELtrT, ELtrB, ELtop, ELexc)
        i = iBot
        qI(i) = Drive_SetApparentPressure(qMaxI(i), MyW.EL(i), True, HtrT, HtrB, ELtrT, ELtrB, ELtop, ELexc)

    End Sub
    ''' <summary>
    ''' Returns zero outside the ground-to-excavation range. Inside it, values ramp linearly from
    ''' zero within the top and bottom ramps and take qMax between them.
    ''' </summary>
    Function Drive_SetApparentPressure(ByRef qMax As Double, ByRef MyEL As Double, ByRef isTopNodeB As Boolean, _
    ByRef HtrT As Double, ByRef HtrB As Double, ByRef ELtrT As Double, ByRef ELtrB As Double, _
    ByRef ELtop As Double, ByRef ELexc As Double) As Double
        'first case part of surcharge at the surface use the surcharge ratio
        'less than surcharge at the surface use the user defined ratio.
        '
        If MyEL > ELtop Then
        ElseIf MyEL < ELexc Then
        ElseIf MyEL = ELtop Then
            If isTopNodeB Then
            ElseIf HtrT = 0.0# Then
                Drive_SetApparentPressure = qMax
            End If
        ElseIf MyEL = ELexc Then
            If isTopNodeB Then
                If HtrB = 0.0# Then Drive_SetApparentPressure = qMax
            End If
        ElseIf MyEL < ELtop And MyEL > ELtrT Then
            'top
            Drive_SetApparentPressure = qMax * Max(Min((ELtop - MyEL) / HtrT, 1.0#), 0.0#)
        ElseIf MyEL < ELtrB And MyEL > ELexc Then
            ' Example: ELexc = 0, HtrB = 3 and EL = 1 give qMax x 1/3; the clamp keeps the ratio
            ' between 0 and 1.
            Drive_SetApparentPressure = qMax * Max(Min((MyEL - ELexc) / HtrB, 1.0#), 0.0#)
        Else
            Drive_SetApparentPressure = qMax
        End If
    End Function

    ''' <summary>
    ''' The values overwrite the R of the driving-side springs for stage MyN; a DRside of zero
    ''' writes to the left.
    ''' </summary>
    Sub PassArrayPressuresToSide(ByRef DRside As Integer, ByRef qi() As Double, _
                        ByRef qj() As Double, ByRef iTop As Integer, ByRef iBot As Integer, _
                        ByRef MyW As WallResults, ByRef MyN As Integer, Optional ByVal OptExcludeLastJ As Boolean = True)
        Dim i As Integer
        ' With OptExcludeLastJ left at True, the J spring at the bottom node keeps its previous
        ' value.
        If OptExcludeLastJ = False Then
            If DRside <= 0 Then
                For i = iTop To iBot
                    MyW.SpLI(i).R(MyN) = qi(i)
                    MyW.SpLJ(i).R(MyN) = qj(i)
                Next
            Else
                For i = iTop To iBot
                    MyW.SpRI(i).R(MyN) = qi(i)
                    MyW.SpRJ(i).R(MyN) = qj(i)
                Next
            End If
        Else
            'do not asign spring at node lJ
            If DRside <= 0 Then
                For i = iTop To iBot - 1
                    MyW.SpLI(i).R(MyN) = qi(i)
                    MyW.SpLJ(i).R(MyN) = qj(i)

                Next
                i = iBot
                MyW.SpLI(i).R(MyN) = qi(i)
            Else
                For i = iTop To iBot - 1
                    MyW.SpRI(i).R(MyN) = qi(i)
                    MyW.SpRJ(i).R(MyN) = qj(i)
                Next
                i = iBot
                MyW.SpRI(i).R(MyN) = qi(i)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills the peak arrays with each spring's soil apparent pressure coefficient times H,
    ''' choosing the wet coefficient at or below the water level and the dry one above it.
    ''' </summary>
    Sub Drive_AdaptivePass_SoilPressFromM(ByRef MyW As WallResults, ByRef DRside As Integer, ByRef ST As Stage, _
                                          ByRef MyN As Integer, ByRef iTop As Integer, ByRef iExc As Integer, ByRef DS As DesignSection, _
                                          ByRef QmaxI() As Double, ByRef QmaxJ() As Double, ByRef H As Double, ByRef Soils() As Soil)
        Dim n As Integer = MyW.EL.GetUpperBound(0)
        Dim i As Integer

        Dim ELWATER As Double
        Dim ELW As Integer
        Dim GAMWAT As Double = DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
        If DRside <= 0 Then
            ELWATER = Water_EL(MyN, MyW.x, DS, ELW)
        Else
            ELWATER = Water_EL(MyN, ST.SurfaceR(0).X, DS, ELW)
        End If
        If DRside <= 0 Then
            For i = iTop To iExc
                If MyW.EL(i) <= ELWATER Then
                    QmaxI(i) = Soils(MyW.SpLI(i).SoilIndex(MyN)).pPRES_WET * H
                    QmaxJ(i) = Soils(MyW.SpLJ(i).SoilIndex(MyN)).pPRES_WET * H
                Else
                    QmaxI(i) = Soils(MyW.SpLI(i).SoilIndex(MyN)).pPRES_DRY * H
                    QmaxJ(i) = Soils(MyW.SpLJ(i).SoilIndex(MyN)).pPRES_DRY * H
                End If
            Next
        Else
            For i = iTop To iExc
                If MyW.EL(i) <= ELWATER Then
                    QmaxI(i) = Soils(MyW.SpRI(i).SoilIndex(MyN)).pPRES_WET * H
                    QmaxJ(i) = Soils(MyW.SpRJ(i).SoilIndex(MyN)).pPRES_WET * H
                Else
                    QmaxI(i) = Soils(MyW.SpRI(i).SoilIndex(MyN)).pPRES_DRY * H
                    QmaxJ(i) = Soils(MyW.SpRJ(i).SoilIndex(MyN)).pPRES_DRY * H
                End If
            Next
        End If
    End Sub
    '
End Module
