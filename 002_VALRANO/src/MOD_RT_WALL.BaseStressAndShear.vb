' Works out the base pressure, base shear, seismic forces and retained-load centroid for an
' RT_Wall at stage index MyN, plus a per-block run that reuses the full factor calculation.
' Calc_RT_Wall_BaseStresses turns the resultant (Nres, Mres, Mdr) into a trapezoidal or triangular
' contact pressure and writes it into the st and sy arrays of the wall's bottom lines in R.RL.
' Calc_RT_Wall_BaseShear then reads those st or sy values to sum adhesion and friction, so the
' base stresses for MyN must be in place first. Calc_RT_Wall_RETmass and Calc_RT_wall_EQFX
' integrate stored stress profiles into a resultant and its location or moment. When MyScratch is
' set, the steps are logged to it as text.
Partial Module MOD_RT_WALL
    Public Sub Calc_RT_Wall_AllBlocks(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef MyW As MOD_WallTemplate.WallInstance,
                                      ByRef Xwall As Double, ByRef Ywall As Double, ByRef ST As MOD_StageClass.Stage,
                                      ByRef GWT As MODwater.GroundWaterStageData, ByRef MyB As MOD_BoringClass.Boring,
                                      ByRef MyU As Integer, ByRef MySoils() As MODsoils.Soil,
                                      ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef DR_Side As Integer,
                                      ByRef Windex As Integer, ByRef TempUserCode As MOD_SoilCodes.General_SoilCode,
                                      ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean,
                                      ByRef StandardFactor As Double,
                                      ByRef CC As MOD_Concrete.ConcreteCode, ByRef UseCustomLineMode As Boolean, ByRef ImpactWindex As Integer, ByRef Wres As MOD_WallTemplate.WallResults, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim LAS As RT_Wall
        Dim Blk As Integer
        Dim RETi As Double
        ' Blocks are processed from index 1 to Count - 1, so block 0 never gets a run of its own
        ' here.
        For Blk = 1 To R.Blocks.Count - 1
            LAS = New RT_Wall
            ' Builds a reduced wall from block Blk and every block above it, for the same stage
            ' MyN.
            LAS = R.GenerateFromBlockNumberAndAbove(Blk, DS.ProjectInfo, MyN, MyW, DS.GetNumberOfStages)
            ' Lowest y of the reduced wall, passed to Calc_RT_Wall_Factors as its RETi argument.
            RETi = Mod_Math.Array_FindMin(LAS.y)
            Dim STX As New MOD_StageClass.Stage
            ' The block run works on a copy, so ST keeps its whole-wall results except for the toe
            ' factors merged below.
            ST.Copy(STX, True, True, True, True)

            Calc_RT_Wall_Factors(MyN, LAS, MyW, Xwall, Ywall, STX, GWT, MyB, MyU, MySoils, DS, DR_Side, Windex, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, CC, UseCustomLineMode, ImpactWindex, Wres, True, MyScratch, True, RETi, P3)

            ' Stores the block's stage results in R.MyBlockResults(Blk), using the reduced wall
            ' and the copied stage.
            R.MyBlockResults(Blk).PassFromStage(STX, LAS, MyN)

            ' Keeps the smallest toe factor found so far, so ST ends with the governing value over
            ' the whole wall and every block.
            ST.ToeFSpas = Math.Min(ST.ToeFSpas, STX.ToeFSpas)
            ST.ToeFSrot = Math.Min(ST.ToeFSrot, STX.ToeFSrot)
            ' Built from the minimums just updated on ST, so it is the lowest of the two governing
            ' toe factors.
            ST.ToeFSembed = Math.Min(ST.ToeFSpas, ST.ToeFSrot)

        Next Blk
    End Sub
    Public Function Calc_RT_Wall_BaseStresses(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef ST As MOD_StageClass.Stage,
                                              ByRef DR_Side As Integer, ByRef Mdr As Double, ByRef Mres As Double,
                                              ByRef Nres As Double, ByRef Xres As Double,
                                              ByRef Xc As Double, ByRef Yc As Double, ByRef Xmin As Double, ByRef Xmax As Double,
                                              ByRef MyQmin As Double, ByRef LBASE As Double, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
        ' Loads are per unit width (s = 1) unless GeneralType is 2 or 3, where they are spread
        ' over AbutmentWidth; every q below is divided by s.
        Dim sRES As Double = 1.0#
        If R.GeneralType = 2 Or R.GeneralType = 3 Then
            sRES = R.AbutmentWidth
        End If

        Dim qMax As Double
        Dim qMin As Double
        Dim B1 As Double
        Dim B2 As Double
        Dim B As Double
        Dim qRight As Double
        Dim qLeft As Double
        Dim Xright As Double
        Dim Xleft As Double
        Dim i As Integer
        Dim j As Integer
        Dim jend As Integer
        Dim Lat As Double
        Dim MyAngle As Double
        Dim COS_TetaOposij As Double
        Dim iend As Integer
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    G. Calculation of the load under the base of the wall")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The base point coordinates of the stress are: Xmin = " & Xmin & " and Xmax = " & Xmax)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Loads are distributed over s= " & Math.Round(sRES, 3) & MyI.UnitL & " into the page.")

        ' The base width comes from LBASE; Xmin and Xmax only fix where the pressure is placed.
        B = LBASE
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    B = Xmax - Xmin = " & B)
        Xright = Xmax
        Xleft = Xmin

        ' Eccentricity of the resultant from mid-base: (Mres - Mdr)/Nres is the resultant's lever
        ' arm. Example: B = 6, Mres - Mdr = 240, Nres = 120 gives eXX = 3 - 2 = 1.
        B1 = (B / 2) - ((Mres - Mdr) / Nres)
        ' Eccentricities below -B/6 are clamped to -B/6, so only the middle-third and the B1 > B/6
        ' cases can follow.
        If B1 < -B / 6 Then
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Eccentricity from wall centroid X is smaller than -B/6 due to large resisting forces. Set to -B/6 to permit computations, eXX.init = " & Math.Round(B1, 3))
            B1 = -B / 6
        End If
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Eccentricity from wall centroid X: eXX = B / 2 - (Mres - Mdr) / Nres = " & Math.Round(B1, 3))
        ' DR_Side picks the edge that carries qMax: the right edge when it is zero or negative,
        ' the left edge otherwise.
        If DR_Side <= 0 Then
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Left side is driving so right side base stress is greatest")
            ' Middle-third case, full contact. Example: Nres = 120, B = 6, eXX = 0.5, s = 1 gives
            ' 20 * (1 ± 0.5), so qMax = 30 and qMin = 10.
            If B1 <= B / 6 And B1 >= -B / 6 Then
                qMax = ((Nres / B) * (1 + ((6 * B1) / B))) / sRES
                qMin = ((Nres / B) * (1 - ((6 * B1) / B))) / sRES
                qRight = qMax
                qLeft = qMin
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The reaction under the base of the wall is a trapezoidal distributed load. The base point coordinates are: Xleft = " & Xleft & " and Xright = " & Xright)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMax = (Nres / B) * (1 + 6 * eXX / B)/S = " & Math.Round(qMax, 3))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMin = (Nres / B) * (1 - 6 * eXX / B)/S = " & Math.Round(qMin, 3))
            ElseIf B1 > B / 6 Then
                ' Resultant outside the middle third, so part of the base has no contact. Example:
                ' Nres = 120, B = 6, eXX = 1.5, s = 1 gives qMax = 480 / 9 ≈ 53.33.
                qMax = ((4 * Nres) / (3 * (B - (2 * B1)))) / sRES
                qMin = 0.0#
                ' Contact length. Because qMax already holds 1/s, s cancels and B2 = 1.5 * (B - 2
                ' * eXX); in the example this is 4.5.
                B2 = (2 * Nres) / qMax / sRES
                Xright = Xmax
                ' The contact zone runs back from the right edge, and Xleft moves inward to where
                ' the pressure reaches zero.
                Xleft = Xright - B2
                qRight = qMax
                qLeft = qMin
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The reaction under the base of the wall is a triangular distributed load. The base point coordinates are: Xleft = " & Xleft & " and Xright = " & Xright)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMax = (4 * Nres / (3 * (B - 2 * eXX)))/S = " & Math.Round(qMax, 3))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMin = " & qMin)
            Else
                qMax = ((4 * Nres) / (3 * (B - (2 * Math.Abs(B1))))) / sRES
                qMin = 0.0#
                Xleft = Xmin
                B2 = (Nres / (2 * qMax)) / sRES
                Xright = Xleft + B2
                qLeft = qMax
                qRight = qMin
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The reaction under the base of the wall is a triangular distributed load. The base point coordinates are: Xleft = " & Xleft & " and Xright = " & Xright)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMax = (4 * Nres / (3 * (B - 2 * Abs(eXX))))/S = " & Math.Round(qMax, 3))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMin = " & qMin)
            End If
        Else
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Right side is driving so left side base stress is greatest")
            If B1 <= B / 6 And B1 >= -B / 6 Then
                qMax = ((Nres / B) * (1 + ((6 * B1) / B))) / sRES
                qMin = ((Nres / B) * (1 - ((6 * B1) / B))) / sRES
                qRight = qMin
                qLeft = qMax
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The reaction under the base of the wall is a trapezoidal distributed load. The base point coordinates are: Xleft = " & Xleft & " and Xright = " & Xright)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMax = (Nres / B) * (1 + 6 * eXX / B)/S = " & Math.Round(qMax, 3))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMin = (Nres / B) * (1 - 6 * eXX / B)/S = " & Math.Round(qMin, 3))
            ElseIf B1 > B / 6 Then
                qMax = ((4 * Nres) / (3 * (B - (2 * B1)))) / sRES
                qMin = 0.0#
                Xleft = Xmin
                B2 = ((2 * Nres) / qMax) / sRES
                ' With the left side loaded, the contact zone runs from Xmin forward by B2.
                Xright = Xleft + B2
                qRight = qMin
                qLeft = qMax
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The reaction under the base of the wall is a triangular distributed load. The base point coordinates are: Xleft = " & Xleft & " and Xright = " & Xright)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMax = (4 * Nres / (3 * (B - 2 * eXX)))/S = " & Math.Round(qMax, 3))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMin = " & qMin)
            Else
                qMax = ((4 * Nres) / (3 * (B - (2 * Math.Abs(B1))))) / sRES
                qMin = 0.0#
                Xright = Xmax
                B2 = ((2 * Nres) / qMax) / sRES
                Xleft = Xmax - B2
                qRight = qMax
                qLeft = qMin
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The reaction under the base of the wall is a triangular distributed load. The base point coordinates are: Xleft = " & Xleft & " and Xright = " & Xright)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMax = (4 * Nres / (3 * (B - 2 * eXX)))/S = " & Math.Round(qMax, 3))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    qMin = " & qMin)
            End If

        End If
        ' Stresses are written only to lines whose first point is flagged IsAtBot or IsKey, and
        ' only in column MyN.
        iend = R.RL.GetUpperBound(0)
        ' With user points, st holds the pressure divided by |cos| of the line's inclination and
        ' sy holds the pressure as computed.
        If R.useUserPTS Then
            Try
                For i = 0 To iend
                    If R.RL(i).xp Is Nothing Then Continue For
                    If R.RL(i).IsAtBot Is Nothing Then Continue For
                    If R.RL(i).IsAtBot(0) Or R.RL(i).IsKey(0) Then
                        jend = R.RL(i).xp.GetUpperBound(0)
                        ' Lines whose first and last x are equal are skipped, so their stored
                        ' stresses for MyN stay as they were.
                        If R.RL(i).xp(0) = R.RL(i).xp(jend) Then
                        Else


                            ' Inclination runs from the last point to the first, and cos is taken
                            ' as an absolute value so the sign of the slope does not matter.
                            MyAngle = FindAnglefromX(R.RL(i).xp(jend), R.RL(i).yp(jend), R.RL(i).xp(0), R.RL(i).yp(0))
                            COS_TetaOposij = Math.Abs(Math.Cos(MyAngle))
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The current RT wall line " & CStr(i) & " at base is inclined at " & Math.Round(MyAngle * 180 / Math.PI, 3) & " deg")
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Base stresses adjusted by cos of above angle.")
                            For j = 0 To jend
                                ' Points outside [Xleft, Xright] get zero, so the lifted-off part
                                ' of a triangular base carries no stress. Points inside take the
                                ' value Find_VALinBetweenX gives from (Xleft, qLeft) and (Xright,
                                ' qRight).
                                If R.RL(i).xp(j) >= Xleft And R.RL(i).xp(j) <= Xright Then
                                    Lat = Find_VALinBetweenX(R.RL(i).xp(j), Xleft, qLeft, Xright, qRight)
                                    R.RL(i).st(j, MyN) = Lat / COS_TetaOposij
                                    R.RL(i).sy(j, MyN) = Lat
                                Else
                                    R.RL(i).sy(j, MyN) = 0.0#
                                    R.RL(i).st(j, MyN) = 0.0#
                                End If

                            Next j
                        End If
                    End If
                Next i
            Catch ex As Exception
                'PROBLEM
            End Try
        Else
            Try


                ' Type 14 stores the two components the other way round: st gets the plain
                ' pressure and sy gets it divided by |cos|.
                If R.Type = 14 Then
                    For i = 0 To iend
                        If R.RL(i).xp Is Nothing Then Continue For
                        If R.RL(i).IsAtBot Is Nothing Then Continue For
                        If R.RL(i).IsAtBot(0) Or R.RL(i).IsKey(0) Then
                            jend = R.RL(i).xp.GetUpperBound(0)
                            If R.RL(i).xp(0) = R.RL(i).xp(jend) Then
                            Else
                                MyAngle = FindAnglefromX(R.RL(i).xp(jend), R.RL(i).yp(jend), R.RL(i).xp(0), R.RL(i).yp(0))
                                COS_TetaOposij = Math.Abs(Math.Cos(MyAngle))
                                For j = 0 To jend
                                    If R.RL(i).xp(j) >= Xleft And R.RL(i).xp(j) <= Xright Then
                                        Lat = Find_VALinBetweenX(R.RL(i).xp(j), Xleft, qLeft, Xright, qRight)
                                        R.RL(i).st(j, MyN) = Lat
                                        R.RL(i).sy(j, MyN) = Lat / COS_TetaOposij
                                    Else
                                        R.RL(i).sy(j, MyN) = 0.0#
                                        R.RL(i).st(j, MyN) = 0.0#
                                    End If

                                Next j
                            End If
                        End If
                    Next i
                Else
                    ' All other types ignore inclination and store the same pressure in sy and st.
                    For i = 0 To iend
                        If R.RL(i).xp Is Nothing Then Continue For
                        If R.RL(i).IsAtBot Is Nothing Then Continue For
                        If R.RL(i).IsAtBot(0) Or R.RL(i).IsKey(0) Then
                            jend = R.RL(i).xp.GetUpperBound(0)
                            If R.RL(i).xp(0) = R.RL(i).xp(jend) Then
                            Else
                                For j = 0 To jend
                                    If R.RL(i).xp(j) >= Xleft And R.RL(i).xp(j) <= Xright Then
                                        Lat = Find_VALinBetweenX(R.RL(i).xp(j), Xleft, qLeft, Xright, qRight)
                                        R.RL(i).sy(j, MyN) = Lat
                                        R.RL(i).st(j, MyN) = Lat
                                    Else
                                        R.RL(i).sy(j, MyN) = 0.0#
                                        R.RL(i).st(j, MyN) = 0.0#
                                    End If

                                Next j
                            End If
                        End If
                    Next i
                End If
            Catch ex As Exception
                'PROBLEM
            End Try

        End If


        ' The ByRef Xmin and Xmax are overwritten with the contact zone edges, which are narrower
        ' than the base in the triangular cases.
        Xmin = Xleft
        Xmax = Xright
        MyQmin = qMin
        ' Returns the peak pressure; qMin goes out through MyQmin, and it is 0 in the triangular
        ' cases.
        Return Math.Max(qLeft, qRight)
    End Function

    Public Function Calc_RT_Wall_BaseShear(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef ST As MOD_StageClass.Stage, ByVal FromNormalStress As Boolean, ByRef MyW As MOD_WallTemplate.WallInstance) As Double
        Dim TotalShear As Double
        Dim Shear As Double
        Dim Cbi As Double
        Dim Fri As Double
        Dim Tstress As Double
        Dim Li As Double
        Dim I As Integer
        Dim BaseAdhesion As Double
        Dim BaseDeltaPercent As Double
        Dim iend As Integer
        ' Both inputs are percentages and are turned into fractions here.
        BaseAdhesion = MyW.adhesionPer / 100.0#
        BaseDeltaPercent = (MyW.BaseDeltaPercent / 100)


        Dim COS_TETA As Double
        Dim TetaI As Double
        ' For GeneralType 1 both factors are scaled by WidthH / SpaceH, so adhesion and friction
        ' act on that fraction of the spacing.
        If R.GeneralType = 1 Then
            BaseAdhesion = BaseAdhesion * (R.WidthH / R.SpaceH)
            BaseDeltaPercent = BaseDeltaPercent * (R.WidthH / R.SpaceH)
        End If


        ' The user-points branch uses true segment lengths and st. The other branch uses
        ' horizontal lengths and sy.
        If R.useUserPTS Then
            Try


                Dim iLine As Integer
                Dim tb As Integer
                Dim Imin As Integer
                iend = R.RL.GetUpperBound(0)
                For iLine = 0 To iend
                    If R.RL(iLine).xp Is Nothing Then Continue For
                    If R.RL(iLine).IsAtBot Is Nothing Then Continue For
                    ' The base inclination is taken from point 0 to the second-last point of the
                    ' line, or to the last point when the line has a single segment.
                    Imin = Math.Max(1, R.RL(iLine).xp.GetUpperBound(0) - 1)
                    TetaI = FindAnglefromX(R.RL(iLine).xp(Imin), R.RL(iLine).yp(Imin), R.RL(iLine).xp(0), R.RL(iLine).yp(0))
                    ' One inclination is used for every segment of the line; the sliding
                    ' resistance is projected onto the horizontal with |cos|.
                    COS_TETA = Math.Abs(Math.Cos(TetaI))
                    tb = R.RL(iLine).xp.GetUpperBound(0) - 1
                    For I = 0 To tb
                        If R.RL(iLine).IsAtBot(I) = True Then
                            ' Segment cohesion and friction are averages of the values at the
                            ' start point (ci, fri) and the end point (cj, frj).
                            Cbi = 0.5 * (R.RL(iLine).ci(I) + R.RL(iLine).cj(I + 1))
                            Fri = 0.5 * (R.RL(iLine).fri(I) + R.RL(iLine).frj(I + 1))
                            ' The friction angle is reduced by the base delta fraction before Tan
                            ' is applied.
                            Fri = Fri * BaseDeltaPercent
                            Li = Math.Abs(Math.Sqrt((R.RL(iLine).xp(I) - R.RL(iLine).xp(I + 1)) ^ 2 + (R.RL(iLine).yp(I) - R.RL(iLine).yp(I + 1)) ^ 2))
                            Shear = 0.0#
                            ' When FromNormalStress is set, adhesion counts only if both ends are
                            ' in compression, so segments with lift-off add no cohesion.
                            If FromNormalStress = True Then
                                If (R.RL(iLine).st(I, MyN) > 0 And R.RL(iLine).st(I + 1, MyN) > 0) Then
                                    Shear = Li * Cbi * BaseAdhesion
                                End If
                            Else
                                Shear = Li * Cbi * BaseAdhesion
                            End If
                            ' Friction stress is mean normal stress times tan(delta). Example: Li
                            ' = 2, Cbi = 10, adhesion 0.5, mean st = 50, tan = 0.5 gives 10 + 2 *
                            ' 25 = 60.
                            Tstress = 0.5 * (R.RL(iLine).st(I, MyN) + R.RL(iLine).st(I + 1, MyN)) * Math.Tan(Fri)
                            If Tstress > 0 Then Shear = Shear + Li * Tstress
                            TotalShear = TotalShear + Shear * COS_TETA

                            ' On an inclined base, the horizontal component of the normal stress
                            ' (st times sin) is added. Its sign follows ST.DR_Side.
                            If COS_TETA <> 1 Then
                                Tstress = 0.5 * (R.RL(iLine).st(I, MyN) + R.RL(iLine).st(I + 1, MyN)) * Math.Sin(TetaI)
                                Shear = Li * Tstress * ST.DR_Side
                                TotalShear = TotalShear + Shear
                            End If



                        End If
                    Next I
                Next iLine
                ' The result is set only inside Try, so any exception makes the function return 0
                ' rather than a partial sum.
                Calc_RT_Wall_BaseShear = TotalShear
            Catch ex As Exception

            End Try
        Else
            Try


                Dim iLine As Integer
                Dim tb As Integer
                iend = R.RL.GetUpperBound(0)
                For iLine = 0 To iend
                    If R.RL(iLine).xp Is Nothing Then Continue For
                    If R.RL(iLine).IsAtBot Is Nothing Then Continue For
                    tb = R.RL(iLine).xp.GetUpperBound(0) - 1
                    For I = 0 To tb
                        If R.RL(iLine).IsAtBot(I) = True Then
                            Cbi = 0.5 * (R.RL(iLine).ci(I) + R.RL(iLine).cj(I + 1))
                            Fri = 0.5 * (R.RL(iLine).fri(I) + R.RL(iLine).frj(I + 1))
                            Fri = Fri * BaseDeltaPercent
                            ' This branch uses horizontal projected length, with no inclination
                            ' correction.
                            Li = Math.Abs(R.RL(iLine).xp(I) - R.RL(iLine).xp(I + 1))
                            Shear = 0.0#
                            If FromNormalStress = True Then
                                If (R.RL(iLine).sy(I, MyN) > 0 And R.RL(iLine).sy(I + 1, MyN) > 0) Then
                                    Shear = Li * Cbi * BaseAdhesion
                                End If
                            Else
                                Shear = Li * Cbi * BaseAdhesion
                            End If
                            Tstress = 0.5 * (R.RL(iLine).sy(I, MyN) + R.RL(iLine).sy(I + 1, MyN)) * Math.Tan(Fri)
                            If Tstress > 0 Then Shear = Shear + Li * Tstress
                            TotalShear = TotalShear + Shear

                        End If
                    Next I
                Next iLine
                Calc_RT_Wall_BaseShear = TotalShear
            Catch ex As Exception

            End Try
        End If

    End Function

    Public Sub Calc_RT_Wall_EQ(ByRef ST As MOD_StageClass.Stage, ByRef Xc As Double, ByRef Yc As Double,
                                             ByRef W As Double, ByRef XcWall As Double, ByRef YcWall As Double,
                                             ByRef DR_SIDE As Integer, ByVal Ax As Double, ByVal Az As Double,
                                             ByRef FX_DReq As Double, ByRef FY_EQ As Double, ByRef MDR_EQ As Double)
        Dim AHOR As Double
        If ST.EQ_Use = True Then
            ' The horizontal acceleration is given the sign opposite to DR_SIDE. The outputs are
            ' left untouched when EQ_Use is off.
            AHOR = Ax * -DR_SIDE
            FX_DReq = W * AHOR
            FY_EQ = W * Az

            ' Moment about (Xc, Yc). Example: W = 100, Ax = 0.2, DR_SIDE = 1, Az = 0.1, YcWall -
            ' Yc = 3, Xc - XcWall = 2 gives -20 * 3 + 10 * 2 = -40.
            MDR_EQ = FX_DReq * (YcWall - Yc)
            MDR_EQ = MDR_EQ + FY_EQ * (Xc - XcWall)
        End If
    End Sub

    Public Sub Calc_RT_Wall_RETmass(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef MyW As MOD_WallTemplate.WallInstance, ByRef ST As MOD_StageClass.Stage,
                                    ByRef M As Double, ByRef Xm As Double, ByRef Ym As Double, ByRef Zratio As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim i As Integer
        Dim iend As Integer
        Dim jend As Integer
        Dim j As Integer
        Dim Y1 As Double
        Dim Y2 As Double
        Dim X1 As Double
        Dim X2 As Double
        Dim Area As Double
        Dim Xcm As Double
        Dim Ycm As Double
        Dim totalM As Double
        Dim totalMX As Double
        Dim totalMY As Double
        Dim Y1C As Double
        Dim Y2C As Double
        Dim Sy1 As Double
        Dim Sy2 As Double
        Dim M2 As Double


        Try
            iend = R.RL.GetUpperBound(0)
            For i = 0 To iend
                ' Bottom lines are skipped, since their stresses are base reactions rather than
                ' retained soil. A line with no IsAtBot flags is treated as retained soil.
                If R.RL(i).IsAtBot IsNot Nothing AndAlso R.RL(i).IsAtBot(0) Then Continue For
                If R.RL(i).xp Is Nothing Then Continue For
                jend = R.RL(i).xp.GetUpperBound(0)
                For j = 0 To jend - 1
                    ' The load intensity at each point is sy plus up for stage MyN.
                    Sy1 = R.RL(i).sy(j, MyN) + R.RL(i).up(j, MyN)
                    Sy2 = R.RL(i).sy(j + 1, MyN) + R.RL(i).up(j + 1, MyN)
                    X1 = R.RL(i).xp(j)
                    X2 = R.RL(i).xp(j + 1)
                    ' Segments with no positive end are skipped.
                    If Sy1 <= 0 And Sy2 <= 0 Then Continue For

                    ' Vertical segments have no width in x and add nothing.
                    If X1 <> X2 Then
                        M2 = TrapezoidRight_Center(X2 - X1, Sy1, Sy2)
                        Xcm = X1 + M2
                        Y1 = R.RL(i).yp(j)
                        Y2 = R.RL(i).yp(j + 1)
                        Y1C = Y_Surface(MyN, X1, ST, MyW, P3, False)
                        Y2C = Y_Surface(MyN, X2, ST, MyW, P3, False)
                        ' Height of the load centroid is the Sy-weighted mean of the two end
                        ' heights, each raised by the fraction Zratio toward the ground surface.
                        ' Zratio = 0 keeps the line itself and 1 uses the surface. Example: line
                        ' at 0, surface at 4, Zratio 0.5 gives 2.
                        Ycm = ((Sy1 * (Y1 + Zratio * (Y1C - Y1))) + (Sy2 * (Y2 + Zratio * (Y2C - Y2)))) / (Sy1 + Sy2)

                        ' Trapezoid area over the horizontal span. Example: width 2 with Sy 10 and
                        ' 30 gives 40, whose centroid lies toward the larger end.
                        Area = Math.Abs(X2 - X1) * (Sy2 + Sy1) * 0.5
                        totalM = totalM + Area
                        totalMX = totalMX + Area * Xcm
                        totalMY = totalMY + Ycm * Area

                    End If
                Next j
            Next i
            ' M, Xm and Ym are written only when some load was found; otherwise the caller's
            ' values are kept.
            If totalM > 0 Then
                M = totalM
                Xm = totalMX / M
                Ym = totalMY / M
            End If
        Catch ex As Exception
            'PROBLEM
        End Try

    End Sub

    Public Function Calc_RT_wall_EQFX(ByRef MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef Yc As Double, ByRef MdrEQ As Double, ByVal OptUseCustomBaseEL As Boolean, ByRef ELbase As Double) As Double
        Dim i As Integer
        Dim j As Integer
        Dim DEQ As Double
        Dim MEQ As Double

        Dim HEQI As Double
        Dim HEQJ As Double
        Dim Area As Double
        Dim C As Double
        Dim Moment As Double
        Dim Yi As Double, iend As Integer

        ' The last interval is either the index that Find_iAtEL returns for ELbase, or the
        ' second-last elevation of EQI.
        If OptUseCustomBaseEL Then iend = Find_iAtEL(MyW.EL, ELbase) Else iend = MyW.EQI.GetUpperBound(0) - 1

        For i = 0 To iend
            j = i + 1


            ' Interval height, positive when EL falls as i rises.
            Yi = MyW.EL(i) - MyW.EL(j)
            HEQJ = MyW.EQJ(i, MyN)
            HEQI = MyW.EQI(j, MyN)

            ' Elevation of the interval's resultant: EL(i) minus the offset that
            ' TrapezoidRight_Center gives for ends HEQJ and HEQI.
            C = MyW.EL(i) - Mod_Math.TrapezoidRight_Center(Yi, HEQJ, HEQI)

            ' Trapezoid area is the force of the interval. Example: height 2 with end values 5 and
            ' 15 gives 20.
            Area = 0.5 * ((HEQJ + HEQI) * Yi)

            DEQ = DEQ + Area
            ' Each force is taken about Yc, so a force above Yc adds a positive moment.
            Moment = Area * (C - Yc)
            MEQ = MEQ + Moment
        Next i
        ' The total moment goes out through MdrEQ and the summed force is returned.
        MdrEQ = MEQ
        Return DEQ
    End Function
End Module
