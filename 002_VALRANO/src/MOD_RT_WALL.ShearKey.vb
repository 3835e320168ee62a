' Computes the horizontal soil stresses on the vertical shear-key faces under a retaining-wall
' slab for one stage. It then turns those stresses into the key's net resisting force, capped by
' the slab's concrete shear capacity. Calculate_ShearKeyStresses writes a stress per node into sxi
' and sxj of each key line at column MyN. ShearKeyShearCapacity reads those values with the up
' values, so it must run after the stress pass for the same stage. In both routines DR_Side picks
' which key face resists and which one drives.
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MODsoils
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_Graphics
Partial Module MOD_RT_WALL
    ''' <summary>
    ''' Works in place on R: each vertical key line gets a stress at every node for stage MyN. With
    ''' DR_Side &lt;= 0 the face at x2 resists and the face at x1 drives; with a positive DR_Side
    ''' the roles swap. Any exception ends the pass silently, and lines already processed keep their
    ''' new stresses.
    ''' </summary>
    Public Sub Calculate_ShearKeyStresses(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef ST As Stage, ByRef MySoils As Soil(), ByRef GWT As GroundWaterStageData, ByRef MyW As MOD_WallTemplate.WallInstance, ByRef tempusercode As General_SoilCode, ByRef DR_Side As Integer, ByVal MyB As Boring, ByRef DS As DesignSection, ByRef MyU As Integer, ByRef UseCustomLineMode As Boolean, ByRef P3 As Project3D_Deep)
        Dim iEq As Integer, i As Integer, J As Integer
        Dim sxb As Double, h As Double, kP1 As Double, Sf As Double
        Dim Z As Double, Zmid As Double, Kae As Double
        Dim MysS As Soil
        ' cF2 multiplies each sampled soil's cohesion before the cohesion enters the pressure
        ' formulas.
        Dim cF2 As Double = DS.ProjectInfo.ConvC
        Dim AH_EQ As Double = 0.0 : Dim AV_EQ As Double = 0.0
        Dim alpha_m As Double
        Dim Aradians As Double
        Try
            ' The seismic accelerations stay zero unless the stage enables them, and only the
            ' horizontal one is made positive. They reach only the passive Kp_Base calls.
            If ST.EQ_Use = True Then
                AH_EQ = Math.Abs(ST.EQ_ax)
                AV_EQ = ST.EQ_ay
            End If
        Catch ex As Exception
        End Try
        Try
            ' These start at the slab's left and right ends. The resisting branches move them 0.01
            ' outside the slab so that stresses are sampled in the soil beyond it.
            Dim idxStart As Double = R.x(0)
            Dim idxEnd As Double = R.x(0) + R.B
            For iEq = 0 To (R.RL.GetUpperBound(0))
                If R.RL(iEq).IsKey Is Nothing Then Continue For
                If R.RL(iEq).IsKey(0) = False Then Continue For
                ' Only lines whose first and last x match, that is vertical key faces, are
                ' processed.
                If R.RL(iEq).xp(0) <> R.RL(iEq).xp(R.RL(iEq).xp.GetUpperBound(0)) Then
                    Continue For
                End If
                J = R.RL(iEq).yp.GetUpperBound(0)
                ' The face is classified against the outline limits x1 and x2 that
                ' Find_RT_Xlimits_AtEL returns at the line's mid elevation.
                Zmid = 0.5 * (R.RL(iEq).yp(0) + R.RL(iEq).yp(J))
                Dim x1 As Double, x2 As Double
                Find_RT_Xlimits_AtEL(R, Zmid, x1, x2)

                If DR_Side <= 0 Then
                    If R.RL(iEq).xp(0) = x2 Then
                        idxEnd = R.x(0) + R.B + 0.01

                        ' In custom line mode the equivalent boring is rebuilt at the sample x
                        ' before SVE and SoilAt_XYZ read soil data there.
                        If UseCustomLineMode = True Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, idxEnd, DS,
                                MyB, MySoils, P3)

                        For i = 0 To J
                            ' The node's up value for stage MyN goes to SVE as Z along with the
                            ' node elevation.
                            Z = R.RL(iEq).up(i, MyN)
                            ' Change: Use of passive stress defined at the end of the section.
                            sxb = SVE(P3.Slabs, MyN, idxEnd, R.RL(iEq).yp(i), GWT.Zexc, Z, ST, MyB, MyW, True, MyU,
                                      MySoils, DS, R, False, tempusercode, False, P3)
                            MysS = SoilAt_XYZ(MyN, idxEnd, R.RL(iEq).yp(i), ST, MyB, MyW, MySoils, tempusercode,
                                              False, DS, False, False, False, P3.Slabs, P3)
                            ' This default coefficient is 1 − sin φ, used as is by method 0 and
                            ' divided by Resist_Ko_M in method 2. For example, φ = 30° gives 0.5,
                            ' so sxb = 100 gives Sf = 50 under method 0.
                            alpha_m = 1.0 - Math.Sin(MysS.FR * Math.PI / 180)
                            '--------
                            MysS.c *= cF2

                            'Passive earth pressure coefficient.
                            If ST.Resist_PressureMethod = 1 Or ST.Resist_PressureMethod = 3 Then
                                kP1 = 0.0
                                ' Passive wall friction depends on DFrictionType: type 1 takes
                                ' DFRP percent of the soil angle, type 2 a fixed DFR in degrees,
                                ' and type 0 none. For example, φ = 30 with DFRP = 50 gives 15° in
                                ' radians.
                                If ST.UseWallFRP = True Then
                                    Select Case MyW.DFrictionType
                                        Case 0
                                            kP1 = 0.0
                                        Case 1
                                            kP1 = MysS.FR * MyW.DFRP / 100 * Math.PI / 180
                                        Case 2
                                            kP1 = MyW.DFR * Math.PI / 180
                                    End Select
                                End If

                                ' Kp_Base is called with a vertical wall (π/2), a zero slope term
                                ' and the stage's seismic accelerations.
                                alpha_m = Kp_Base(ST, MysS.FR * Math.PI / 180, kP1, 0, True, AH_EQ, AV_EQ, Math.PI / 2)

                                'Correction to compatibility with the active implementation.
                                Sf = Math.Max((sxb * alpha_m + 2 * MysS.c * Math.Sqrt(alpha_m)), 0)
                                ' Method 3 reduces the floored passive stress by Resist_KpDIV. For
                                ' example, Kp = 3, c = 10 and sxb = 100 give 300 + 2·10·1.732 ≈
                                ' 334.6, and a divisor of 2 leaves about 167.3.
                                If ST.Resist_PressureMethod = 3 Then Sf = Sf * (1.0 / ST.Resist_KpDIV)
                            End If
                            If ST.Resist_PressureMethod = 0 Then
                                Sf = sxb * alpha_m
                            End If
                            If ST.Resist_PressureMethod = 2 Then
                                Sf = sxb * alpha_m / ST.Resist_Ko_M
                            End If
                            ' The same value is stored in sxi and sxj, so both ends of node i
                            ' carry one stress.
                            R.RL(iEq).sxi(i, MyN) = Sf : R.RL(iEq).sxj(i, MyN) = Sf
                        Next

                    ElseIf (Math.Round(R.RL(iEq).xp(0), 3) = Math.Round(x1, 3)) Then
                        ' The key-top node is the one with the larger y; its up value and its
                        ' stress set the reference h.
                        If R.RL(iEq).yp(0) < R.RL(iEq).yp(J) Then
                            i = J
                        Else
                            i = 0
                        End If
                        Z = R.RL(iEq).up(i, MyN)

                        If UseCustomLineMode = True Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, x1, DS,
                                MyB, MySoils, P3)

                        ' This driving face passes GWT.Z and True as the second-to-last SVE flag,
                        ' unlike the resisting faces, which pass False.
                        sxb = SVE(P3.Slabs, MyN, x1, Math.Max(R.RL(iEq).yp(0), R.RL(iEq).yp(J)), GWT.Z,
                                  Z, ST, MyB, MyW, True, MyU, MySoils, DS, R, False, tempusercode, True, P3)
                        h = sxb 'P_he
                        For i = 0 To J
                            Z = R.RL(iEq).up(i, MyN)
                            sxb = SVE(P3.Slabs, MyN, x1, R.RL(iEq).yp(i), GWT.Z, Z, ST, MyB, MyW, True,
                                      MyU, MySoils, DS, R, False, tempusercode, True, P3)

                            ' Nodes at or right of x1 keep only the vertical stress in excess of the
                            ' key-top value h, so the driving pressure grows from the key top
                            ' downward.
                            If Math.Round(R.RL(iEq).xp(i), 3) >= Math.Round(x1, 3) Then
                                ' For example, h = 40 at the key top and 65 at a lower node leaves
                                ' 25, and the top node itself drops to zero before the coefficient
                                ' is applied.
                                sxb = sxb - h
                            End If
                            MysS = SoilAt_XYZ(MyN, x1, R.RL(iEq).yp(i), ST, MyB, MyW, MySoils, tempusercode,
                                              False, DS, False, False, False, P3.Slabs, P3)
                            MysS.c *= cF2
                            ' Stage Settings, Drive --------
                            If ST.Drive_PressureMethod = 1 Then
                                ' Drive method 1 uses 1 − sin φ with no cohesion term; any other
                                ' method uses Coulomb Ka.
                                Kae = 1.0 - Math.Sin(MysS.FR * Math.PI / 180)
                                Sf = sxb * Kae
                            Else
                                Aradians = 0.0
                                If ST.UseWallFRA = True Then Aradians = Return_ActiveWallFrictionDeltaRAD(MyW,
                                        MysS.FR)

                                ' Coulomb Ka is computed for a vertical wall with a flat slope and
                                ' optional active wall friction, then cohesion is subtracted and
                                ' the result floored. For example, Ka = 0.333, c = 10 and sxb = 60
                                ' give 20 − 11.5 ≈ 8.5.
                                Kae = Coulomb_Ka(MysS.FR * Math.PI / 180, Math.PI / 2, 0, Aradians, True, True)
                                Sf = Math.Max((sxb * Kae - 2 * MysS.c * Math.Sqrt(Kae)), 0)
                            End If
                            R.RL(iEq).sxi(i, MyN) = Sf : R.RL(iEq).sxj(i, MyN) = Sf
                        Next

                    End If
                ElseIf R.RL(iEq).xp(0) = x1 Then
                    ' This mirrors the right-end case: the resisting face at x1 is sampled 0.01
                    ' left of the slab start.
                    idxStart = R.x(0) - 0.01
                    If UseCustomLineMode = True Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, idxStart,
                                DS, MyB, MySoils, P3)

                    For i = 0 To J
                        Z = R.RL(iEq).up(i, MyN)
                        sxb = SVE(P3.Slabs, MyN, idxStart, R.RL(iEq).yp(i), GWT.Z, Z, ST, MyB, MyW, True, MyU,
                                  MySoils, DS, R, False, tempusercode, False, P3)
                        MysS = SoilAt_XYZ(MyN, idxStart, R.RL(iEq).yp(i), ST, MyB, MyW, MySoils, tempusercode,
                                          False, DS, False, False, False, P3.Slabs, P3)
                        alpha_m = 1.0 - Math.Sin(MysS.FR * Math.PI / 180)
                        MysS.c *= cF2

                        'Stage Settings, resist --------
                        If ST.Resist_PressureMethod = 1 Or ST.Resist_PressureMethod = 3 Then
                            kP1 = 0.0
                            If ST.UseWallFRP = True Then
                                Select Case MyW.DFrictionType
                                    Case 0
                                        kP1 = 0.0
                                    Case 1
                                        kP1 = MysS.FR * MyW.DFRP / 100 * Math.PI / 180
                                    Case 2
                                        kP1 = MyW.DFR * Math.PI / 180
                                End Select
                            End If

                            alpha_m = Kp_Base(ST, MysS.FR * Math.PI / 180, kP1, 0, True, AH_EQ, AV_EQ, Math.PI / 2)
                            'Correction to compatibility with the active implementation.
                            Sf = Math.Max((sxb * alpha_m + 2 * MysS.c * Math.Sqrt(alpha_m)), 0)
                            If ST.Resist_PressureMethod = 3 Then Sf = Sf * (1.0 / ST.Resist_KpDIV)
                        End If
                        If ST.Resist_PressureMethod = 0 Then
                            Sf = sxb * alpha_m
                        End If
                        If ST.Resist_PressureMethod = 2 Then
                            Sf = sxb * alpha_m / ST.Resist_Ko_M
                        End If
                        R.RL(iEq).sxi(i, MyN) = Sf : R.RL(iEq).sxj(i, MyN) = Sf
                    Next

                ElseIf (R.RL(iEq).xp(0) = x2) Then


                    ' The up value comes from the higher end node, matching the elevation used for
                    ' the key-top reference below.
                    Z = R.RL(iEq).up(If(R.RL(iEq).yp(0) < R.RL(iEq).yp(J), J, 0), MyN)

                    'This line only prepare boring for other calculations.
                    If UseCustomLineMode = True Then
                        idxEnd = idxEnd
                        DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, x2, DS, MyB, MySoils, P3)
                    End If

                    ' The key-top reference here is sampled at x2 with GWT.Zexc.
                    sxb = SVE(P3.Slabs, MyN, x2, Math.Max(R.RL(iEq).yp(0), R.RL(iEq).yp(J)), GWT.Zexc,
                              Z, ST, MyB, MyW, True, MyU, MySoils, DS, R, False, tempusercode, False, P3)
                    h = sxb

                    For i = 0 To J
                        Z = R.RL(iEq).up(i, MyN)
                        sxb = SVE(P3.Slabs, MyN, x2, R.RL(iEq).yp(i), GWT.Zexc, Z, ST, MyB, MyW, True, MyU,
                                  MySoils, DS, R, False, tempusercode, False, P3)
                        ' On this path idxEnd is still R.x(0) + R.B, so face nodes left of the
                        ' slab end lose h.
                        If R.RL(iEq).xp(i) < idxEnd Then
                            sxb = sxb - h
                        End If
                        MysS = SoilAt_XYZ(MyN, x2, R.RL(iEq).yp(i), ST, MyB, MyW, MySoils, tempusercode, False, DS, False, False, False, P3.Slabs, P3)
                        MysS.c *= cF2
                        ' Stage Settings, Drive --------
                        If ST.Drive_PressureMethod = 1 Then
                            Kae = 1.0 - Math.Sin(MysS.FR * Math.PI / 180)
                            Sf = sxb * Kae
                        Else
                            Aradians = 0.0
                            If ST.UseWallFRA = True Then Aradians = Return_ActiveWallFrictionDeltaRAD(MyW, MysS.FR)

                            Kae = Coulomb_Ka(MysS.FR * Math.PI / 180, Math.PI / 2, 0, Aradians, True, True)
                            Sf = Math.Max((sxb * Kae - 2 * MysS.c * Math.Sqrt(Kae)), 0)
                        End If
                        R.RL(iEq).sxi(i, MyN) = Sf : R.RL(iEq).sxj(i, MyN) = Sf
                    Next
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the net key force for stage MyN, meaning the resisting-face force minus the
    ''' driving-face force, capped by the concrete shear capacity. It reads sxi, sxj and up, which
    ''' Calculate_ShearKeyStresses and earlier steps must already have filled.
    ''' </summary>
    Public Function ShearKeyShearCapacity(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef DR_Side As Integer, ByRef MyU As Integer, ByRef CC As ConcreteCode, ByRef OptionIncludeAxial As Boolean, ByRef P3 As Project3D_Deep) As Double
        Dim iEq As Integer, i As Integer, J As Integer, Width2 As Double
        Dim Act As Double, Pass As Double, Ak As Double
        Dim idxStart As Double, idxEnd As Double, Width As Double, Zmid As Double
        Dim MP_ak As Double, MP_bk As Double
        Dim MySlab As New ConcreteSection(0)
        Dim myFv As Double = CC.Fv
        Dim myFc As Double
        Dim ZSlab As Double
        Dim vUNX As Double
        Dim vUNM As Double
        Dim vUNF As Double
        Dim myVRconc As Double
        Try
            SlabResetReinforcementLayers(MySlab, 0, 0)
            idxStart = R.x(0) : idxEnd = R.x(0) + R.B
            If R.GeneralType = 1 Then
                ' With GeneralType 1 the stresses are scaled by Spass/SpaceH or Sact/SpaceH and
                ' the up values by WidthH/SpaceH.
                Act = R.Sact / R.SpaceH : Pass = R.Spass / R.SpaceH : Width2 = R.WidthH / R.SpaceH
                For iEq = 0 To R.RL.GetUpperBound(0)
                    If R.RL(iEq).IsKey Is Nothing Then Continue For
                    If R.RL(iEq).IsKey(0) = False Then Continue For
                    J = R.RL(iEq).yp.GetUpperBound(0)
                    Zmid = (R.RL(iEq).yp(0) + R.RL(iEq).yp(J)) * 0.5
                    Dim x1 As Double, x2 As Double
                    Find_RT_Xlimits_AtEL(R, Zmid, x1, x2)
                    If R.RL(iEq).xp(0) = R.RL(iEq).xp(R.RL(iEq).xp.GetUpperBound(0)) Then
                        ' ZSlab keeps the mid elevation of the last vertical key line. Zmid is
                        ' then reused to hold each segment's force.
                        ZSlab = Zmid
                        For i = 0 To J - 1
                            Width = Math.Abs(R.RL(iEq).yp(i) - R.RL(iEq).yp(i + 1))
                            If DR_Side <= 0 Then
                                If R.RL(iEq).xp(0) = x2 Then
                                    ' Each segment force is 0.5 × Width × (scaled up sum + scaled
                                    ' stress sum). For example, Width 0.5, up values 10 and 14,
                                    ' sxi = sxj = 30 and all factors 1 give 0.5·0.5·(24 + 60) =
                                    ' 21.
                                    Zmid = 0.5 * Width * ((R.RL(iEq).up(i, MyN) + R.RL(iEq).up(i + 1, MyN)) * Width2 +
                                                          (R.RL(iEq).sxi(i, MyN) + R.RL(iEq).sxj(i, MyN)) * Pass)
                                    ' MP_ak collects the resisting face and MP_bk the driving
                                    ' face, chosen by DR_Side the same way as in the stress
                                    ' routine.
                                    MP_ak += Zmid
                                ElseIf R.RL(iEq).xp(0) = x1 Then
                                    Zmid = 0.5 * Width * ((R.RL(iEq).up(i, MyN) + R.RL(iEq).up(i + 1, MyN)) * Width2 +
                                                          (R.RL(iEq).sxi(i, MyN) + R.RL(iEq).sxj(i, MyN)) * Act)
                                    MP_bk += Zmid
                                End If
                            Else
                                If R.RL(iEq).xp(0) = x1 Then
                                    Zmid = 0.5 * Width * ((R.RL(iEq).up(i, MyN) + R.RL(iEq).up(i + 1, MyN)) * Width2 +
                                                          (R.RL(iEq).sxi(i, MyN) + R.RL(iEq).sxj(i, MyN)) * Pass)
                                    MP_ak += Zmid
                                ElseIf R.RL(iEq).xp(0) = x2 Then
                                    Zmid = 0.5 * Width * ((R.RL(iEq).up(i, MyN) + R.RL(iEq).up(i + 1, MyN)) * Width2 +
                                                          (R.RL(iEq).sxi(i, MyN) + R.RL(iEq).sxj(i, MyN)) * Act)
                                    MP_bk += Zmid
                                End If
                            End If
                        Next
                    End If
                Next
            Else

                For iEq = 0 To R.RL.GetUpperBound(0)
                    If R.RL(iEq).IsKey Is Nothing Then Continue For
                    If R.RL(iEq).IsKey(0) = False Then Continue For
                    J = R.RL(iEq).yp.GetUpperBound(0)
                    Zmid = (R.RL(iEq).yp(0) + R.RL(iEq).yp(J)) * 0.5
                    Dim x1 As Double, x2 As Double
                    Find_RT_Xlimits_AtEL(R, Zmid, x1, x2)
                    If R.RL(iEq).xp(0) = R.RL(iEq).xp(R.RL(iEq).xp.GetUpperBound(0)) Then
                        ZSlab = Zmid
                        For i = 0 To J - 1
                            Width = Math.Abs(R.RL(iEq).yp(i) - R.RL(iEq).yp(i + 1))
                            'Force on the key plane segment.
                            Zmid = 0.5 * Width * (R.RL(iEq).up(i, MyN) + R.RL(iEq).up(i + 1, MyN) + R.RL(iEq).sxi(i, MyN) + R.RL(iEq).sxj(i, MyN))

                            If DR_Side <= 0 Then
                                If R.RL(iEq).xp(0) = x2 Then
                                    MP_ak += Zmid
                                ElseIf R.RL(iEq).xp(0) = x1 Then
                                    MP_bk += Zmid
                                End If
                            Else
                                If R.RL(iEq).xp(0) = x1 Then
                                    MP_ak += Zmid
                                ElseIf R.RL(iEq).xp(0) = x2 Then
                                    MP_bk += Zmid
                                End If
                            End If
                        Next
                    End If
                Next

            End If
        Catch ex As Exception
        End Try
        'Calculates the Vuc for concrete key in the slab.
        Ak = MP_ak - MP_bk
        '--------------
        vUNX = 1.0
        ' The unit factors stay 1 unless MyU >= 2. If the first Try failed partway through, Ak
        ' holds only the sums reached before the failure.
        vUNM = 1.0
        vUNF = 1.0
        Try
            ' The slab section is built at ZSlab, which stays 0 when no vertical key line is
            ' found.
            RT_Wall_GetSlabAtZ(R, ZSlab, MySlab, MyU, P3.Concrete(R.ConcMatIndex).Fc, P3.RebarSteel(R.ConcSteelIndex).Fb, P3.Concrete(R.ConcMatIndex).E, P3.RebarSteel(R.ConcSteelIndex).E, P3.GeneralInfo)
            If MyU >= 2 Then
                ' For MyU >= 2 the section is converted from UnitConvert(MyU − 1) to
                ' UnitConvert(0). Fv is then divided by F and the demand multiplied by F.
                Dim mc As UnitConversion = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0))
                MySlab.ModifyUnits(mc, False)
                vUNX = 1.0 / mc.F
                vUNF = mc.F
                vUNM = mc.M
            End If
            myFc = vUNX * myFv
            Dim myHS As Double = 0.0
            Dim myCO As Double = 0.0
            Dim myCA As Double = 0.0
            ' The absolute net force is passed as the demand, and every other load input is zero.
            Dim myDC As Double = vUNF * Math.Abs(Ak)
            Dim myPR As Double = 0.0
            myVRconc = myFc * Vconc_Cap_Rect(MySlab, myHS, myCO, myCA, myDC, myPR, OptionIncludeAxial, False)
            If R.GeneralType = 1 Then
                ' For GeneralType 1 the capacity is scaled by WidthH/SpaceH, matching the force
                ' scaling above.
                myVRconc *= R.WidthH / R.SpaceH
            End If
            ' The result is the smaller of the capacity and the net force; for example, a net
            ' force of 120 against a capacity of 90 returns 90. If this Try fails, the uncapped
            ' net force is returned.
            Ak = Math.Min(myVRconc, Ak)
        Catch ex As Exception
        End Try
        Return Ak
    End Function
End Module
