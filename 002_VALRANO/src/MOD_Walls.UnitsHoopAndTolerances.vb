' Writes and reads user beam records and tolerance limits as delimiter-separated text, with fields
' that depend on the file version. It also converts wall inputs and wall results between unit
' systems by multiplying each quantity in place by the matching factor of a UnitConversion, with
' optional rounding. For axisymmetric design sections it computes hoop buckling safety factors per
' stage. CalculateBucklingHoop_DesignSection resets the stage results, then calls
' Calculate_MinFShoop (which uses HOOP_Buckling_Load) for the base wall and ComputeHoopStresses
' for each active wall element. It then passes the stresses on through
' HoopCheck_PassStressToCombinedRatios. Each writer and its reader must keep the same field order
' and version thresholds.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math

Partial Module MOD_Walls
    ''' <summary>
    ''' Appends one record to e: Ztop, Zbot, E, then UserMatIndex and t only for version 8.148 or
    ''' later, then I, ERC1 and ERC2, ending with CRLF; StringToUserBeam reads the fields back in
    ''' this exact order.
    ''' </summary>
    Sub UserBeamToString(ByRef e As String, ByRef B As UserBeam, ByRef DIVS As String, ByRef MyVER As Double)
        e = e & B.Ztop & DIVS & B.Zbot & DIVS & B.E & DIVS

        If MyVER >= 8.148 Then
            e = e & B.UserMatIndex & DIVS & B.t & DIVS
        End If
        e = e & B.I & DIVS & B.ERC1 & DIVS & B.ERC2 & VB.vbCrLf
    End Sub


    ''' <summary>
    ''' Parses one record starting at index nST and returns the index just past its CRLF, so calls
    ''' can be chained over a multi-record string; each field advance of MS.Length + 1 matches a
    ''' one-character DIVS.
    ''' </summary>
    Function StringToUserBeam(ByRef e As String, ByVal nST As Integer, ByRef B As UserBeam, ByVal MyVer As Double, ByRef DIVS As String) As Integer
        Dim nc As Integer, k As Integer
        Dim MS As String

        ' nc is the last valid index of e, passed as the search bound for every field.
        nc = e.Length - 1
        k = nST
        MS = GetTextToChar(e, k, nc, DIVS, True)
        B.Ztop = MS
        k = k + MS.Length + 1
        MS = GetTextToChar(e, k, nc, DIVS, True)
        B.Zbot = MS
        k = k + MS.Length + 1
        MS = GetTextToChar(e, k, nc, DIVS, True)
        B.E = MS
        k = k + MS.Length + 1

        If MyVer <= 8.081 Then
            B.UserMatIndex = 0
        End If

        ' Files older than 8.148 have no material index or t field, so both are zeroed and the
        ' cursor skips straight to I.
        If MyVer >= 8.148 Then
            MS = GetTextToChar(e, k, nc, DIVS, True)
            B.UserMatIndex = MS
            ' With Option Strict Off the text converts implicitly, and a negative index such as
            ' "-3" is clamped to 0.
            B.UserMatIndex = Max(B.UserMatIndex, 0)
            k = k + MS.Length + 1
            MS = GetTextToChar(e, k, nc, DIVS, True)
            B.t = MS
            k = k + MS.Length + 1
        Else
            B.UserMatIndex = 0
            B.t = 0
        End If

        MS = GetTextToChar(e, k, nc, DIVS, True)
        B.I = MS
        k = k + MS.Length + 1
        MS = GetTextToChar(e, k, nc, DIVS, True)
        B.ERC1 = MS
        k = k + MS.Length + 1
        ' The last field ends at CRLF, so the cursor moves past two characters. Example for an
        ' old-version record "1,2,3,4,5,6" + CRLF at 0: five fields move k to 10, then "6" adds 3,
        ' giving 13, the record length.
        MS = GetTextToChar(e, k, nc, VB.vbCrLf, True)
        B.ERC2 = MS
        k = k + MS.Length + 2

        StringToUserBeam = k
    End Function


    ''' <summary>
    ''' Converts every wall from index 0 to the array's upper bound, one wall at a time.
    ''' </summary>
    Sub ModifyUnits_Wall(ByRef MyW() As Wall, ByRef U As UnitConversion, DoRound As Boolean, ByRef DS As DesignSection)
        Dim K, Kmax As Integer
        Kmax = MyW.GetUpperBound(0)

        For K = 0 To Kmax
            ModifyUnits_OneWall(MyW(K), U, DoRound)
        Next

    End Sub

    ''' <summary>
    ''' Scales each wall field in place: lengths by U.L, strengths by U.fc and moduli by U.E.
    ''' Rounding happens only after scaling, and nested beam, sheet and diaphragm data are converted
    ''' without rounding.
    ''' </summary>
    Sub ModifyUnits_OneWall(ByRef MyW As Wall, ByRef U As UnitConversion, DoRound As Boolean)
        Dim Kmax, i As Integer
        MyW.Lb *= U.L
        MyW.S *= U.L
        MyW.Sact *= U.L
        MyW.Spass *= U.L
        MyW.Swater *= U.L
        MyW.W *= U.L
        MyW.Fc *= U.fc
        MyW.FyRebar *= U.fc
        MyW.FySteel *= U.fc
        MyW.Esteel *= U.E
        MyW.Econc *= U.E
        MyW.PileOffset *= U.L
        MyW.ChannelOffset *= U.Dx
        ' Unit weights are force per volume, so they are scaled by the stress factor divided by
        ' the length factor.
        MyW.gConc *= (U.S / U.L)
        MyW.gSteel *= (U.S / U.L)
        MyW.Secant_EmptyPile_Size *= U.L
        Try

            ' GetUpperBound throws when the array is Nothing, and the catch skips conversion for
            ' walls without slab sections.
            Kmax = MyW.Lslabsection.GetUpperBound(0)
            For i = 0 To Kmax
                MyW.Lslabsection(i) *= U.L
                If DoRound Then
                    MyW.Lslabsection(i) = Math.Round(MyW.Lslabsection(i), U.rL)
                End If
            Next
        Catch ex As Exception

        End Try

        If DoRound = True Then
            MyW.Fc = Math.Round(MyW.Fc, U.rfc)

            MyW.Lb = Math.Round(MyW.Lb, U.rL)
            MyW.S = Math.Round(MyW.S, U.rL)
            MyW.Sact = Math.Round(MyW.Sact, U.rL)
            MyW.Spass = Math.Round(MyW.Spass, U.rL)
            MyW.Swater = Math.Round(MyW.Swater, U.rL)
            MyW.W = Math.Round(MyW.W, U.rL)

            MyW.FyRebar = Math.Round(MyW.FyRebar, U.rfc)
            MyW.FySteel = Math.Round(MyW.FySteel, U.rfc)

            MyW.Esteel = Math.Round(MyW.Esteel, U.rE)
            MyW.Econc = Math.Round(MyW.Econc, U.rE)
            ' Unit weights are rounded to a fixed 4 decimals, not to a digit count from U.
            MyW.gSteel = Math.Round(MyW.gSteel, 4)
            MyW.gConc = Math.Round(MyW.gConc, 4)
            MyW.PileOffset = Math.Round(MyW.PileOffset, U.rL)
            MyW.ChannelOffset = Math.Round(MyW.ChannelOffset, U.rDx)
            MyW.Secant_EmptyPile_Size = Math.Round(MyW.Secant_EmptyPile_Size, U.rL)
        End If


        Try
            ' Same pattern as the slab sections: a missing diaphragm array raises an exception,
            ' which is caught and ignored.
            Kmax = MyW.Diaphragm.GetUpperBound(0)
            For i = 0 To Kmax
                MyW.Diaphragm(i).ModifyUnits(U, False)
            Next
        Catch ex As Exception

        End Try

        ModifyUnits_SteelBeam(MyW.Beam, U, False)
        ModifyUnits_SheetPile(MyW.Sheet, U, False)
        ModifyUnits_SheetPile(MyW.CombinedSheet, U, False)
        CombinedSheetPileAddData_ModifyUnits(U, MyW.CombinedSheetData, False)
        ' The vinyl sheet and lagging settings are the only nested data that receive the caller's
        ' DoRound flag.
        MyW.MyVinylSheet.ModifyUnits(U, DoRound)
        Try
            MyW.Lag_Settings.ModifyUnits(U, DoRound)
        Catch ex As Exception

        End Try

        ' User beam properties are scaled without rounding; an empty or missing array lands in the
        ' catch.
        Try
            Kmax = MyW.UserBeams.GetUpperBound(0)
            For i = 0 To Kmax
                MyW.UserBeams(i).E *= U.fc
                MyW.UserBeams(i).Zbot *= U.L
                MyW.UserBeams(i).Ztop *= U.L
                MyW.UserBeams(i).I *= U.I
                MyW.UserBeams(i).t *= U.L
            Next
        Catch ex As Exception
            'No user beams
        End Try


        ' For micro piles with equal spacings, all four spacings are reset to 1 after conversion.
        ' Example: S = Sact = Spass = 1 with U.L = 0.3048 would become 0.3048 each, but they
        ' return to 1.
        If MyW.WallType = E_WallType.MicroPile Then
            If MyW.S = MyW.Sact And MyW.S = MyW.Spass Then
                MyW.S = 1
                MyW.Sact = 1
                MyW.Spass = 1
                MyW.Swater = 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scales results for stages 0 to nST and nodes 0 to W.Nd(): displacements by Dx, heights by L,
    ''' moments by M, pressures and spring stresses by S, and shears by F.
    ''' </summary>
    Sub ModifyUnits_WallResults(ByRef W As WallResults, ByVal nST As Integer, ByVal U As UnitConversion, DoRound As Boolean)
        Dim K, i As Integer

        For i = 0 To nST

            For K = 0 To W.Nd()
                W.dx(K, i) *= U.Dx
                W.HTL(K, i) *= U.L
                W.HTR(K, i) *= U.L
                W.M(K, i) *= U.M
                W.MultL(K, i) *= U.M
                W.MultR(K, i) *= U.M
                W.QpresI(K, i) *= U.S
                W.QpresJ(K, i) *= U.S

                W.SpLI(K).Sa(i) *= U.S
                W.SpLI(K).So(i) *= U.S
                W.SpLI(K).Sp(i) *= U.S
                W.SpLI(K).Sv(i) *= U.S
                W.SpLI(K).R(i) *= U.S

                W.SpLJ(K).Sa(i) *= U.S
                W.SpLJ(K).So(i) *= U.S
                W.SpLJ(K).Sp(i) *= U.S
                W.SpLJ(K).Sv(i) *= U.S
                W.SpLJ(K).R(i) *= U.S

                W.SpRI(K).Sa(i) *= U.S
                W.SpRI(K).So(i) *= U.S
                W.SpRI(K).Sp(i) *= U.S
                W.SpRI(K).Sv(i) *= U.S
                W.SpRI(K).R(i) *= U.S

                W.SpRJ(K).Sa(i) *= U.S
                W.SpRJ(K).So(i) *= U.S
                W.SpRJ(K).Sp(i) *= U.S
                W.SpRJ(K).Sv(i) *= U.S
                W.SpRJ(K).R(i) *= U.S

                W.SvL(K, i) *= U.S
                W.SvR(K, i) *= U.S

                W.SvTL(K, i) *= U.S
                W.SvTR(K, i) *= U.S
                W.TpresI(K, i) *= U.S
                W.TpresJ(K, i) *= U.S
                W.EQI(K, i) *= U.S
                W.EQJ(K, i) *= U.S


                W.VI(K, i) *= U.F
                W.VJ(K, i) *= U.F
                W.VultL(K, i) *= U.F
                W.VultR(K, i) *= U.F
                W.WpresL(K, i) *= U.S
                W.WpresR(K, i) *= U.S

            Next

        Next


    End Sub

    Sub CalculateBucklingHoop_DesignSection(ByRef DS As DesignSection, ByRef S As ScratchWriter, ByRef P3 As Project3D_Deep)

        ' The hoop check runs only for axisymmetric sections with springs; any other section goes
        ' to the Else branch, which just clears the results.
        If DS.ShapeType = ShapeType.Axisymmetric And DS.UseSprings = True Then

            With DS
                ' Envelopes start at 0, so HoopMaxALL never ends below 0 and HoopMinAll never ends
                ' above 0.
                .Staging(0).Wres.HoopMaxALL = 0
                .Staging(0).Wres.HoopMinAll = 0
                .Staging(0).Wres.HoopMaxSigmaALL = 0
                .Staging(0).Wres.HoopMinSigmaAll = 0
                For i = 0 To .GetNumberOfStages()

                    .Staging(0).S(i).HasFS_Buckling_Hoop = False
                    .Staging(0).Wres.HoopMinSigma(i) = 0
                    .Staging(0).Wres.HoopMaxSigma(i) = 0
                    ' Each stage starts with FS 100 and the flag off, the values left when nothing
                    ' governs.
                    .Staging(0).S(i).FS_BucklingHoop = 100
                    If .Staging(0).S(i).SpringIsCalculated = True Then
                        If .Staging(0).S(i).BaseWallIsActive = True Then
                            Dim W As Wall = DS.GetWallSection(0, P3)
                            ' Calculate_MinFShoop may set the stage FS and flag from the base wall
                            ' before the wall elements are examined below.
                            Calculate_MinFShoop(W, S, i, .Staging(0).S(i), .Staging(0).Wres.HoopMax(i),
                                                .Staging(0).Wres.HoopMin(i), .Staging(0).Wres.L, .Staging(0).Wres,
                                                .Staging(0).MyWall, P3)
                            .Staging(0).Wres.HoopMaxALL = Max(.Staging(0).Wres.HoopMaxALL,
                                .Staging(0).Wres.HoopMax(i))
                            .Staging(0).Wres.HoopMinAll = Min(.Staging(0).Wres.HoopMinAll,
                                .Staging(0).Wres.HoopMin(i))
                            .Staging(0).Wres.HoopMaxSigmaALL = Max(.Staging(0).Wres.HoopMaxSigmaALL,
                                .Staging(0).Wres.HoopMaxSigma(i))
                            .Staging(0).Wres.HoopMinSigmaAll = Min(.Staging(0).Wres.HoopMinSigmaAll,
                                .Staging(0).Wres.HoopMinSigma(i))
                        End If

                        ' For each active element, hoop stresses are computed, and the stage FS
                        ' becomes the minimum over the base wall and all elements that report one.
                        ' Example: base 3.2, elements 2.5 and 4, giving 2.5.
                        If .WallElements.Count <> 0 Then
                            For j As Integer = 0 To .WallElements.Count - 1
                                If .WallElements(j).IsActive(i) Then
                                    Dim DZ = .WallElements(j).Top - .WallElements(j).Bottom
                                    .WallElements(j).ComputeHoopStresses(i, P3.WallSections, S, .Staging(0).S(i),
                                                                        .Staging(0).MyWall, P3)
                                    If .WallElements(j).HasFS_Buckling_Hoop(i) Then
                                        If .Staging(0).S(i).HasFS_Buckling_Hoop Then
                                            .Staging(0).S(i).FS_BucklingHoop = Min(.Staging(0).S(i).FS_BucklingHoop,
                                                .WallElements(j).FS_HoopBuck(i))
                                        Else
                                            .Staging(0).S(i).HasFS_Buckling_Hoop = True
                                            .Staging(0).S(i).FS_BucklingHoop = .WallElements(j).FS_HoopBuck(i)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next

                ' Runs once, after every stage has its hoop stresses.
                HoopCheck_PassStressToCombinedRatios(DS, P3)
            End With
        Else 'NOT CIRCULAR

            'PASS TO CUMULATIVELY SECOND CHECK(FS Recap Table has different buckling codes)
            With DS
                .Staging(0).Wres.HoopMaxALL = 0
                .Staging(0).Wres.HoopMinAll = 0
                .Staging(0).Wres.HoopMaxSigmaALL = 0
                .Staging(0).Wres.HoopMinSigmaAll = 0
                For j = 0 To .GetNumberOfStages
                    .Staging(0).S(j).HasFS_Buckling_Hoop = False
                    .Staging(0).S(j).FS_BucklingHoop = 100
                    .Staging(0).Wres.HoopMinSigma(j) = 0
                    .Staging(0).Wres.HoopMaxSigma(j) = 0
                Next
            End With
        End If

    End Sub

    ''' <summary>
    ''' Defaults are absolute tolerance type 0, a minimum of 3 and a percent of 0.5. For UnitSystem
    ''' above 1, the minimum becomes 10 times the ratio of the Dx factors of entries 1 and
    ''' UnitSystem - 1 of UnitConvert.
    ''' </summary>
    Sub SetDefaultWallTolerances(ByRef C As ToleranceLimits, ByRef MyI As ProjectInformation)

        C.TOL_TYPE = 0 'Absoute is Default

        C.TOL_MIN = 3 'Our absolute minimum 3 inches
        C.TOL_PERCENT = 0.5 '50% of 3 inches allowed 
        If MyI.UnitSystem > 1 Then
            C.TOL_MIN = 10 * UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
        End If

    End Sub

    ''' <summary>
    ''' Only TOL_MIN carries a length unit; TOL_TYPE is a code and TOL_PERCENT a ratio, so both stay
    ''' as they are.
    ''' </summary>
    Sub ModifyUnits_ToleranceLimits(ByRef C As ToleranceLimits, ByRef Utemp As UnitConversion, ByRef DoRound As Boolean)
        C.TOL_MIN *= Utemp.Dx
        If DoRound Then
            C.TOL_MIN = Math.Round(C.TOL_MIN, Utemp.rDx)
        End If
    End Sub

    ''' <summary>
    ''' Uses the per-unit-width moment of inertia T^3/12 and 95·E·I/r^2. In US units, E is
    ''' multiplied by 144 to go from per square inch to per square foot. Example: E = 100, T = 1, r
    ''' = 10 gives 95·14400·(1/12)/100 = 1140.
    ''' </summary>
    Function HOOP_Buckling_Load(ByVal E As Double, ByVal T As Double, ByVal r As Double,
                                 ByRef MyI As ProjectInformation) As Double
        Dim I As Double
        I = 1 / 12 * T ^ 3

        If MyI.UnitSystem = eUNIT_SYSTEM.US Then
            E *= 144
        Else
            E *= MyI.ConvE
        End If
        HOOP_Buckling_Load = 95 * E * I / r ^ 2
    End Function

    ''' <summary>
    ''' Emod is filled by ReturnEffectiveWallAxisymThick through its ByRef argument, together with
    ''' the effective thickness. The FS is set only when HoopMin is negative, meaning the hoop force
    ''' is compressive.
    ''' </summary>
    Sub Calculate_MinFShoop(ByRef W As Wall, ByRef S As ScratchWriter, ByRef MyN As Integer,
                                       ByRef ST As Stage, HoopMax As Double, ByRef HoopMin As Double, ByRef MyL As Double,
                                       ByRef Wres As WallResults, ByRef Wi As WallInstance, ByRef P3 As Project3D_Deep)

        'Case 2 special
        Dim Emod As Double, MyT As Double, PCR As Double, FS_PCR As Double
        Dim X As String, ravg As Double
        Dim W1, W2 As Double

        If Not S Is Nothing Then
            S.WriteMSG("*Examine hoop buckling")
        End If

        MyT = ReturnEffectiveWallAxisymThick(W, Emod, True, MyL, X, Wi, P3.GeneralInfo) 'Set the Max Possible Over every thing to be Just Concrete
        If Not S Is Nothing Then
            S.WriteStageNumber(MyN, P3)
        End If
        If Not S Is Nothing Then S.WriteMSG("Effective hoop thickness with tolerances T= " & Math.Round(MyT, 3) & P3.GeneralInfo.UnitL)

        ' Radius is the midpoint of the wall X and the first right surface X, minus the first left
        ' surface X. Example: 20 and 22 give 21, and left X 1 gives ravg = 20.
        W1 = (Wi.X + ST.SurfaceR(0).X) / 2
        W2 = ST.SurfaceL(0).X
        ravg = W1 - W2


        ' A negative thickness is clamped to 0, which makes PCR 0 and so gives an FS of 0 below.
        MyT = Max(MyT, 0)


        PCR = HOOP_Buckling_Load(Emod, MyT, ravg, P3.GeneralInfo)

        ' Micro piles exit after PCR is computed, with the flag cleared and FS_BucklingHoop left
        ' as the caller set it.
        If W.WallType = E_WallType.MicroPile Then ST.HasFS_Buckling_Hoop = False : Exit Sub

        If HoopMin < 0 Then
            If PCR > 0 Then
                ' Example: PCR 1140 and HoopMin -380 give FS 3.
                FS_PCR = PCR / Abs(HoopMin)
            Else
                FS_PCR = 0
            End If

            ST.FS_BucklingHoop = FS_PCR
            ST.HasFS_Buckling_Hoop = True


            Dim unFAC As Double = 1

            If P3.GeneralInfo.UnitSystem = eUNIT_SYSTEM.US Then
                unFAC = 1 / (P3.GeneralInfo.ConvLD) ^ 2 'we multiply by this to go perm2 to ksf
            Else
                unFAC = 1 / P3.GeneralInfo.ConvE
            End If

            ' Stresses are the ring forces divided by the thickness and scaled to output units;
            ' the MyT > 0 guard avoids dividing by zero.
            If MyT > 0 Then
                Wres.HoopMaxSigma(MyN) = unFAC * HoopMax / MyT ' this is not really units free... 
                Wres.HoopMinSigma(MyN) = unFAC * HoopMin / MyT ' this is not really units free... 

            End If

        Else
            ST.FS_BucklingHoop = 100
            ST.HasFS_Buckling_Hoop = False
        End If




    End Sub

#Region "TOLERANCE STRING"
    ''' <summary>
    ''' Writes type, minimum and percent separated by D, ending with CRLF, in the order
    ''' StringToToleranceLimits reads them.
    ''' </summary>
    Function ToleranceLimitsToString(ByRef C As ToleranceLimits, ByRef D As String, ByRef MyVER As Double) As String
        Dim e As String
        e = C.TOL_TYPE & D & C.TOL_MIN & D & C.TOL_PERCENT & vbCrLf
        ToleranceLimitsToString = e

    End Function

    Sub StringToToleranceLimits(ByRef e As String, ByRef C As ToleranceLimits, ByRef DIVS As String, ByRef MyVER As Double, ByRef n As Integer, ByRef MyI As ProjectInformation)

        ' Files at version 10.013 or older hold no tolerance record, so defaults are applied and
        ' nothing is read from e.
        If MyVER <= 10.013 Then
            SetDefaultWallTolerances(C, MyI)
            Exit Sub
        End If

        C.TOL_TYPE = GetTextToCharNew(e, n, DIVS)
        C.TOL_MIN = GetTextToCharNew(e, n, DIVS)
        C.TOL_PERCENT = GetTextToCharNew(e, n, vbCrLf)

    End Sub
#End Region

    ''' <summary>
    ''' For each stage, the wall factor X starts at 1. The stage wall FS replaces it when UseWallFS
    ''' is set, and stage 0's SoilCode_Use flag then lets the user soil code's wall factor replace
    ''' it, so that factor wins when both apply.
    ''' </summary>
    Sub HoopCheck_PassStressToCombinedRatios(ByRef DS As DesignSection, ByRef p3 As Project3D_Deep)
        Dim NewCode_HoopBukling As Integer
        Dim UserSoilCode As General_SoilCode
        Dim X As Double = 1
        Reset_SoilCode(UserSoilCode)
        NewCode_HoopBukling = DS.Return_CurrentUserSoilCode()

        For r = 0 To DS.GetNumberOfStages
            DS.Return_TempUserCode(r, NewCode_HoopBukling, UserSoilCode)
            X = 1
            If DS.Staging(0).S(r).UseWallFS = True Then X = DS.Staging(0).S(r).FS_STR_Wall
            If DS.Staging(0).S(0).SoilCode_Use = True Then X = UserSoilCode.S(0).F_Wall
            ' Only walls active in stage r have their hoop stresses passed to the overload that
            ' takes the wall results, code, factor and section.
            For k = 0 To DS.GetNumberOfWalls()
                If DS.BaseWallIsActive(k, r) Then

                    HoopCheck_PassStressToCombinedRatios(DS.Staging(k).Wres, r,
                               ConcreteCodes(DS.ConcCodeIndex), X, DS.ProjectInfo, DS.Staging(k).MyWall.L, DS.GetWallSection(k, p3), DS.Staging(k).MyWall)

                End If
            Next
        Next

    End Sub

End Module
