' Computes the horizontal earth force on a vertical slice of soil at xs, where that force acts,
' and the wall friction it brings. Fhorizontal_VSliceSoil builds a vertical line of levels in RB.
' When SingleStageSurfaceAlpha accepts the ground at xs, it integrates lateral pressure down the
' slice by the trapezoid rule, using per-level K, vertical stress, cohesion, pore water and
' surcharge. Otherwise it takes a wedge result from GenerateEquivalentKa_wedge and adds the
' surcharge resultant to it. Fhorizontal_VsliceSoilWedgeAnalysis sweeps trial wedge base angles
' built from the friction angle and returns the extreme horizontal force. Both report water force
' through FwaterX/ZwaterX.
Option Strict Off
Option Explicit On
Partial Module MOD_RT_WALL


    ''' <summary>
    ''' Returns the total horizontal force on the slice from ys to yt. Ycenter receives the
    ''' elevation of the resultant, FZfriction the vertical wall friction, RB the slice levels and
    ''' surcharges, and FwaterX/ZwaterX the water force between ys and ys + R.H.
    ''' </summary>
    Function Fhorizontal_VSliceSoil(ByRef TYPP As Integer, ByRef ST As VALRANO.Stage, MyN As Integer, ByRef xs As Double, ByRef ys As Double, ByRef yt As Double, ByRef VER_Ndiv As Integer, ByRef GWT As GroundWaterStageData, MyB As Boring, ByRef MyW As WallInstance, ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef R As RT_Wall, AddWaterB As Boolean, ByRef Ycenter As Double, DR_Side As Integer, ByRef FZfriction As Double, ByRef THETArad As Double, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseCustomLineMode As Boolean, ByRef FwaterX As Double, ByRef ZwaterX As Double, ByRef RB As RT_Line, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep) As Double
        Dim DirB As Integer
        Dim Ftotal, FZfriction1 As Double
        Dim ProblemB As Boolean
        Dim VER_ANG, VER_Ycenter_acumm, VER_qs2, Fwedge As Double
        Dim string1 As String
        Dim WedgeP(), WedgeX(), WedgeY() As Double
        Dim MomWedge As Double

        ' In custom line mode MyB is first replaced by an equivalent boring at xs, and SliceB
        ' stays False, so the wedge branch is always taken.
        If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, xs, DS, MyB, MySoils, P3)

        Dim Ylev(VER_Ndiv), PhiRad(VER_Ndiv), Coh(VER_Ndiv), SigV(VER_Ndiv) As Double
        Dim i, i2 As Integer
        Dim DY, YW, Q0, DpX As Double
        Dim Ka(VER_Ndiv), DeltaRad(VER_Ndiv) As Double
        Dim LayerIdx As Integer
        Dim Uw(VER_Ndiv), Nu(VER_Ndiv) As Double
        Dim VER_Ps, VER_Pe As Double
        Dim DELTAR_RAD As Double = 0
        Dim CohDiv As Double = 1000
        Dim SignK As Integer
        Dim FSDRIVEACT, FLPFAVOR As Double
        Dim TSOIL As Soil
        Dim VER_Y, VER_qs1, VER_DQS, VER_DP As Double
        Dim KafTOTAL As Double
        Dim BmWedging As Boolean
        Dim SUMA, SUMB As Double
        Dim VER_DqsNew() As Double
        Dim YcenterX, Y2 As Double
        Dim SliceB As Boolean

        ' Cohesion is divided by 1000 when MyU is 1 and by 1/ConvC when MyU is 2 or more; any
        ' other MyU keeps the default 1000.
        Select Case MyU
            Case 1
                CohDiv = 1000
            Case Is >= 2
                CohDiv = 1 / DS.ProjectInfo.ConvC
        End Select

        ' Levels run from top to bottom: yt=10, ys=0, VER_Ndiv=5 gives DY=2 and Ylev 10, 8, 6, 4,
        ' 2, 0, that is VER_Ndiv+1 points.
        DY = (yt - ys) / VER_Ndiv
        YW = Water_EL(MyN, GWT, xs, MyW.X)
        ' RB is sized to the same VER_Ndiv+1 points; xDir points away from the driving side.
        RB.np = VER_Ndiv
        Redim_RT_Line(RB, 0)
        ReDim RB.xDir(VER_Ndiv)
        ReDim RB.yDir(VER_Ndiv)
        ReDim RB.xp(VER_Ndiv)
        ReDim RB.yp(VER_Ndiv)
        ReDim RB.an(VER_Ndiv)
        Ylev(0) = yt
        For i = 0 To VER_Ndiv
            Ylev(i) = yt - DY * i
            RB.xDir(i) = -DR_Side
            RB.xp(i) = xs
            RB.yp(i) = Ylev(i)
        Next

        ' SignK -1 subtracts the cohesion term and keeps surcharge stresses that push; TYPP 2 sets
        ' it to +1, which flips both signs.
        SignK = -1
        FSDRIVEACT = 1
        FLPFAVOR = 1
        ' The drive factor applies only to soil and water pressure, never to the surcharge part of
        ' VER_DP. A custom value replaces it when UseCustomFS_DriveActive is set.
        FSDRIVEACT = tempUserCode.S(0).F_DriveEarth
        FLPFAVOR = tempUserCode.S(0).F_LPfavor
        If tempUserCode.S(0).UseCustomFS_DriveActive Then FSDRIVEACT = tempUserCode.S(0).FS_DriveActive

        SliceB = False
        ' The final Boolean argument is True for DR_Side <= 0, so the surface check looks toward
        ' the driving side.
        If Not UseCustomLineMode Then
            If DR_Side > 0 Then
                SliceB = SingleStageSurfaceAlpha(VER_ANG, ST, False, xs)
            Else
                SliceB = SingleStageSurfaceAlpha(VER_ANG, ST, True, xs)
            End If
        End If

        If SliceB Then
            For i = 0 To VER_Ndiv
                ' Soil properties are sampled at each level; the friction angle is converted from
                ' degrees to radians.
                TSOIL = SoilAt_XYZ(MyN, xs, Ylev(i), ST, MyB, MyW, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3)
                PhiRad(i) = TSOIL.FR * Math.PI / 180
                Coh(i) = TSOIL.c / CohDiv
                Nu(i) = TSOIL.v
                Uw(i) = Water_UatXYZ(MyN, GWT, MyW, ST, ST, xs, Ylev(i), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
                SigV(i) = SVE(P3.Slabs, MyN, xs, Ylev(i), YW, Uw(i), ST, MyB, MyW, True, MyU, MySoils, DS, R, False, tempUserCode, False, P3)
                DELTAR_RAD = 0
                ' Wall friction is zero unless the stage enables it, so FZfriction1 then stays 0.
                If ST.UseWallFRA Then DELTAR_RAD = Return_ActiveWallFrictionDeltaRAD(MyW, PhiRad(i))
                DeltaRad(i) = DELTAR_RAD
                VER_ANG = 0
                If DR_Side > 0 Then
                    ' Surface slope is averaged from xs over a run of one third of the depth below
                    ' yt on the driving side. At the top level that run is zero.
                    VER_ANG = SurfaceAngle_X1X2(MyN, xs, xs + (yt - Ylev(i)) / 3, ST, MyW, P3)
                    DirB = -1
                Else
                    VER_ANG = SurfaceAngle_X1X2(MyN, xs, xs - (yt - Ylev(i)) / 3, ST, MyW, P3)
                    DirB = 1
                End If
                ' Infinite or NaN slopes, for example from a zero-length run, are treated as flat
                ' ground.
                If Double.IsNegativeInfinity(VER_ANG) Or Double.IsPositiveInfinity(VER_ANG) Then VER_ANG = 0
                If Double.IsNaN(VER_ANG) Then VER_ANG = 0
                ' TYPP 0 uses the layer's Ko times (1 + sin slope) and drops cohesion, and a layer
                ' index of 0 or less leaves K at 0. TYPP 1 uses Coulomb with a vertical wall
                ' (pi/2). TYPP 2 uses the passive Rankine ratio. Other values leave K at 0.
                Select Case TYPP
                    Case 0
                        LayerIdx = LayerAt_XYZ(MyN, xs, Ylev(i), ST, MyB, MyW, DS, False, P3.Soils, P3)
                        If LayerIdx > 0 Then Ka(i) = MyB.MyLayers(LayerIdx).Ko * (1 + Math.Sin(VER_ANG))
                        Coh(i) = 0
                    Case 1
                        Ka(i) = Coulomb_Ka(PhiRad(i), Math.PI / 2, VER_ANG, DELTAR_RAD, True, True)
                    Case 2
                        Ka(i) = (1 + Math.Sin(PhiRad(i))) / (1 - Math.Sin(PhiRad(i)))
                        SignK = 1
                End Select
            Next

            Q0 = 0
            i = 0
            VER_qs1 = Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, xs, MyW.Y, Ylev(i), Nu(i), ST, MyW, DS, DirB, THETArad, tempUserCode, DR_Side, SoilCase1, UseStandardFactorB, StandardFactor, False, ProblemB, P3)
            ' Surcharge stress is sign-adjusted and clamped, so surcharge acting against the drive
            ' direction adds nothing.
            VER_qs1 = Math.Max(-VER_qs1 * SignK, 0)
            For i = 0 To VER_Ndiv - 1
                i2 = i + 1
                ' Pressure at the edge is K*sigma - 2c*sqrt(K), clamped to zero so tension zones
                ' give no force. Example: K=0.333, sigma=30, c=5 gives 10 - 5.77 = 4.23.
                VER_Ps = Math.Max(Ka(i) * SigV(i) + SignK * 2 * Coh(i) * Math.Sqrt(Ka(i)), 0)
                VER_Pe = Math.Max(Ka(i2) * SigV(i2) + SignK * 2 * Coh(i2) * Math.Sqrt(Ka(i2)), 0)
                If AddWaterB Then
                    VER_Ps += Uw(i)
                    VER_Pe += Uw(i2)
                End If
                ' Trapezoid area of soil and water pressure over one segment of height DY.
                DpX = DY * (VER_Ps + VER_Pe) / 2
                VER_qs2 = Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, xs, MyW.Y, Ylev(i + 1), Nu(i + 1), ST, MyW, DS, DirB, THETArad, tempUserCode, DR_Side, SoilCase1, UseStandardFactorB, StandardFactor, False, ProblemB, P3)
                VER_qs2 = Math.Max(-VER_qs2 * SignK, 0)
                RB.qx(i, 0) = VER_qs1
                RB.qx(i2, 0) = VER_qs2
                ' Friction uses the edge pressures before surcharge is added, so surcharge never
                ' contributes to FZfriction.
                FZfriction1 += (VER_Ps * Math.Tan(DeltaRad(i)) + VER_Pe * Math.Tan(DeltaRad(i2))) * DY / 2
                VER_DQS = DY * (VER_qs1 + VER_qs2) / 2
                ' Factored soil/water force plus unfactored surcharge force for the segment.
                VER_DP = DpX * FSDRIVEACT + VER_DQS
                ' Surcharge is added to the edge pressures only to place the centroid of the
                ' combined trapezoid.
                VER_Ps += VER_qs1
                VER_Pe += VER_qs2
                VER_Y = 0
                If VER_DP <> 0 Then
                    ' The centroid offset is taken below Ylev(i), so force times absolute
                    ' elevation builds a moment about the datum.
                    VER_Y = TrapezoidRight_Center(DY, VER_Ps, VER_Pe)
                    VER_Ycenter_acumm += VER_DP * (Ylev(i) - VER_Y)
                End If
                Ftotal += VER_DP
                VER_qs1 = VER_qs2
            Next
            ' Ycenter is the force-weighted mean elevation; with zero total force it falls back to
            ' mid-height of the slice.
            If Ftotal <> 0 Then
                Ycenter = VER_Ycenter_acumm / Ftotal
            Else
                Ycenter = ys + (yt - ys) / 2
            End If
            FZfriction = FZfriction1
        Else
            BmWedging = True
            KafTOTAL = 0
            Try
                ' Any exception inside this block is swallowed. Fwedge and MomWedge then keep
                ' their zero defaults and only the surcharge sum below counts.
                Fwedge = GenerateEquivalentKa_wedge(MyN, DS, KafTOTAL, WedgeP, WedgeX, WedgeY, xs, ys, VER_Ndiv, MyB, MySoils, tempUserCode, DR_Side, FZfriction, SoilCase1, UseStandardFactorB, StandardFactor, UseCustomLineMode, FwaterX, ZwaterX, BmWedging, string1, vbTab, P3)
                MomWedge = RT_FxCalculateMoments(ys, WedgeX, WedgeY)
                Ycenter = ys
                ' MomWedge is taken about ys, so its lever arm is MomWedge / Fwedge above ys.
                If MomWedge > 0 And Fwedge > 0 Then Ycenter = ys + MomWedge / Fwedge
            Catch ex As Exception
            End Try
            Ftotal = Fwedge
            SUMA = 0
            SUMB = 0
            ReDim VER_DqsNew(VER_Ndiv)
            i = 0
            VER_qs1 = Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, xs, MyW.Y, Ylev(i), Nu(i), ST, MyW, DS, DirB, THETArad, tempUserCode, DR_Side, SoilCase1, UseStandardFactorB, StandardFactor, False, ProblemB, P3)
            VER_qs1 = Math.Max(-VER_qs1 * SignK, 0)
            RB.qx(i, 0) = VER_qs1
            ' In this branch only surcharge is integrated; SUMB is its moment about ys.
            For i = 0 To VER_Ndiv - 1
                i2 = i + 1
                VER_qs2 = Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, xs, MyW.Y, Ylev(i + 1), Nu(i + 1), ST, MyW, DS, DirB, THETArad, tempUserCode, DR_Side, SoilCase1, UseStandardFactorB, StandardFactor, False, ProblemB, P3)
                VER_qs2 = Math.Max(-VER_qs2 * SignK, 0)
                VER_DqsNew(i2) = VER_qs2
                RB.qx(i2, 0) = VER_qs2
                VER_DQS = DY * (VER_qs1 + VER_qs2) / 2
                VER_DP = VER_DQS
                VER_Y = 0
                If VER_DQS <> 0 Then
                    VER_Y = TrapezoidRight_Center(DY, VER_qs1, VER_qs2)
                    SUMB += VER_DP * (Ylev(i) - VER_Y - ys)
                End If
                SUMA += VER_DP
                VER_qs1 = VER_qs2
            Next
            If SUMA <> 0 Then
                YcenterX = SUMB / SUMA + ys
                ' Wedge and surcharge moments are combined. Example: Fwedge=100, MomWedge=300,
                ' SUMA=20, SUMB=100 gives 400/120 = 3.33 above ys. With SUMA 0 the wedge-only
                ' Ycenter stands.
                Ycenter = (MomWedge + SUMB) / (Ftotal + SUMA) + ys
                Ftotal += SUMA
            End If
        End If

        ' Water force is computed in both branches here and overwrites any FwaterX left by the
        ' wedge call.
        Y2 = ys + R.H
        FwaterX = Water_between_two_points(DS, MyN, xs, ys, Y2, ZwaterX, P3)
        Return Ftotal
    End Function


    ''' <summary>
    ''' Tries a fan of planar wedge bases from the base point (xs, ys), gets the horizontal force on
    ''' each from the sliding-surface routine, and returns the extreme value.
    ''' </summary>
    Function Fhorizontal_VsliceSoilWedgeAnalysis(ByRef TYPP As Integer, ByRef tanD As Double, MyN As Integer, ByRef xs As Double, ByRef ys As Double, ByRef VER_Ndiv As Integer, MyB As Boring, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, DR_Side As Integer, ByRef FZfriction As Double, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseCustomLineMode As Boolean, ByRef FwaterX As Double, ByRef ZwaterX As Double, ByRef OptionIncludeWaterOnSidesB As Boolean, ByRef P3 As Project3D_Deep) As Double

        Dim notusedA(), notusedB() As Double
        Dim SSURF As New SurfaceLine
        Dim TSOIL As Soil
        Dim GSS As New SlidingSurface
        Dim Gs As SlopePoint
        Dim BmWedging As Boolean = True
        Dim ArmWedgeAn As Double
        Dim VER_Twedge, VER_Twedge_min, VER_Twedge_max As Double
        Dim i, n As Integer
        Dim VER_NDIVw As Integer
        Dim VER_Twedge_div As Double
        Dim VER_Path1() As Double
        Dim VER_WEDGE_BASES() As Double
        Dim IsLeftGs As Boolean
        Dim HorizontalWedge As Double
        ' The base soil is sampled 0.001 toward the driving side and above ys, so the lookup lands
        ' in the soil next to the base.
        Dim xx As Double = xs + 0.001 * DR_Side
        Dim yy As Double = ys + 0.001
        TSOIL = SoilAt_XYZ_BASE(MyN, xx, yy, DS, MyB, MySoils, tempUserCode, True, False, False, P3)
        Dim FrRad As Double = TSOIL.FR * Math.PI / 180
        IsLeftGs = False

        ' Base angles are measured from vertical (pi/2), adding the offset for DR_Side <= 0 and
        ' subtracting it for positive sides. Example: phi=30 degrees gives VER_Twedge=30 degrees,
        ' and Wedge_ACTmin=0.5 gives atan(0.5*tan30)=16.1 degrees. The base is then 106.1 degrees
        ' on the left or 73.9 degrees on the right.
        If DR_Side <= 0 Then
            If BmWedging Then
                ArmWedgeAn = 3 * Math.PI / 4 - FrRad / 2
                VER_Twedge = Math.PI / 4 - FrRad / 2
                VER_Twedge_min = Math.Atan(DS.Staging(0).S(MyN).WedgeSettings.Wedge_ACTmin * Math.Tan(VER_Twedge))
                VER_Twedge_max = Math.Atan(DS.Staging(0).S(MyN).WedgeSettings.Wedge_ACTmax * Math.Tan(VER_Twedge))
                VER_Twedge_min = Math.PI * 0.5 + VER_Twedge_min
                VER_Twedge_max = Math.PI * 0.5 + VER_Twedge_max
            Else
                ArmWedgeAn = 3 * Math.PI / 4 + FrRad / 2
                VER_Twedge = Math.PI / 4 + FrRad / 2
                VER_Twedge_min = Math.Atan(DS.Staging(0).S(MyN).WedgeSettings.Wedge_ACTmin * Math.Tan(VER_Twedge))
                VER_Twedge_max = Math.Atan(DS.Staging(0).S(MyN).WedgeSettings.Wedge_ACTmax * Math.Tan(VER_Twedge))
                VER_Twedge_min = Math.PI * 0.5 + VER_Twedge_min
                VER_Twedge_max = Math.PI * 0.5 + VER_Twedge_max
            End If
        Else
            If BmWedging Then
                ArmWedgeAn = Math.PI / 4 + FrRad / 2
                VER_Twedge = Math.PI / 4 - FrRad / 2
                VER_Twedge_min = Math.Atan(DS.Staging(0).S(MyN).WedgeSettings.Wedge_ACTmin * Math.Tan(VER_Twedge))
                VER_Twedge_max = Math.Atan(DS.Staging(0).S(MyN).WedgeSettings.Wedge_ACTmax * Math.Tan(VER_Twedge))
                VER_Twedge_min = Math.PI * 0.5 - VER_Twedge_min
                VER_Twedge_max = Math.PI * 0.5 - VER_Twedge_max
            Else
                ArmWedgeAn = Math.PI / 4 - FrRad / 2
                VER_Twedge = Math.PI / 4 + FrRad / 2
                IsLeftGs = True
                VER_Twedge_min = Math.Atan(DS.Staging(0).S(MyN).WedgeSettings.Wedge_ACTmin * Math.Tan(VER_Twedge))
                VER_Twedge_max = Math.Atan(DS.Staging(0).S(MyN).WedgeSettings.Wedge_ACTmax * Math.Tan(VER_Twedge))
                VER_Twedge_min = Math.PI * 0.5 - VER_Twedge_min
                VER_Twedge_max = Math.PI * 0.5 - VER_Twedge_max
            End If
        End If

        ' One trial per half degree of the angle range, with at least 5 divisions; a 20 degree
        ' range gives 40 divisions.
        VER_NDIVw = CInt(Math.Abs(VER_Twedge_min - VER_Twedge_max) / (Math.PI / 180 * 0.5))
        VER_NDIVw = Math.Max(VER_NDIVw, 5)

        VER_Twedge_div = (VER_Twedge_max - VER_Twedge_min) / VER_NDIVw 'division)
        ' When min equals max the step would be zero, so a half-degree step is used instead.
        If VER_Twedge_div = 0.0 Then
            VER_Twedge_div = Math.PI / 180 * 0.5 'for just horizontal intersection with slabs
        End If
        ReDim VER_WEDGE_BASES(VER_NDIVw)
        ReDim VER_Path1(VER_NDIVw)

        ' The ground surface is set up once and reused by every trial surface.
        GSS.SetGroundSurfaceArray(MyN, DS, notusedA, notusedB, True)
        For i = 0 To VER_NDIVw
            VER_WEDGE_BASES(i) = VER_Twedge_min + VER_Twedge_div * i

        Next
        ' The last base is pinned to the exact maximum so rounding in the step cannot shift it.
        VER_WEDGE_BASES(VER_NDIVw) = VER_Twedge_max
        Path_Insert_Xintersect(VER_WEDGE_BASES, VER_Path1, ArmWedgeAn)
        ' The upper bound is read after Path_Insert_Xintersect, so the loop follows the arrays as
        ' that call leaves them.
        n = VER_WEDGE_BASES.GetUpperBound(0)
        For i = 0 To n
            ' Each trial line passes through the base point, nudged 0.001 toward DR_Side.
            SSURF.Generate_SurfaceFromAngleAndPoint(SSURF, VER_WEDGE_BASES(i), xs + 0.001 * DR_Side, ys, notusedA, notusedB) 'DR_Side adjusts if it's left or right (with 0.001 offset)
            GSS.DR_Side = DR_Side
            BmWedging = True

            ' BmWedging is reset before each call and passed in, so its value after the loop is
            ' whatever the last call left.
            VER_Path1(i) = GSS.CustomSurface_HorizontalForce(IsLeftGs, BmWedging, tanD, MyN, DS, tempUserCode, MyB, MySoils, DS.SlopeSR(0), Gs, 1.0, 0, SoilCase1, notusedA, notusedB, UseCustomLineMode, SSURF, False, 0.0, 0.0, False, False, True, FZfriction, FwaterX, ZwaterX, OptionIncludeWaterOnSidesB, False, False, 1.0, False, 0.0, 1.0, False, P3)
        Next

        ' The maximum is taken while BmWedging is still True after the sweep; otherwise the
        ' minimum is taken.
        If BmWedging = True Then
            HorizontalWedge = Array_FindMax(VER_Path1)
        Else
            HorizontalWedge = Array_FindMin(VER_Path1)
        End If
        Return HorizontalWedge
    End Function

End Module
