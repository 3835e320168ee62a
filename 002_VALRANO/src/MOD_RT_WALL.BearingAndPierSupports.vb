' Supports the design of a retaining-wall base that sits on soil or on a pile group.
' RT_Wall_BearingCapacity_qU samples stresses and soil strength next to and below the base and
' passes them to the footing bearing-capacity equation. RT_WAll_FindAverageBaseAngleRad gives the
' base tilt used with it. For a pier-type base, Calculate_PierType_SupportReactions picks the
' active near-vertical piles and splits the net moment and axial load among them. It then calls
' Calculate_PierType_LateralPileLoads, which uses GetPileSizeFromSupport, for lateral forces,
' moments and capacity, before computing geotechnical axial capacities. SupportIsPile and
' SupportIsTiedown repeat its selection filter for single supports.
Option Explicit On
Imports VALRANO.MOD_Footings
Imports VALRANO.MOD_WallTemplate
Imports System.Math
Imports VALRANO.MODwater
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.MOD_DesignSectionClass

Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Surcharge, its vertical gradient and averaged strength are taken at a probe point one width
    ''' B from X in the LookDIR direction, or at X itself for strength. They feed either default or
    ''' stored RT_Wall bearing factors. Returns 0 when Z lies above the ground surface at the probe.
    ''' </summary>
    Public Function RT_Wall_BearingCapacity_qU(MyN As Integer, ByRef X As Double, ByRef B As Double, ByRef Z As Double, LookDIR As Double, ByRef MyW As WallInstance, ByRef R As RT_Wall, BetaDeg As Double, IsStrip As Boolean, IsCircle As Boolean, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MySoils() As Soil, ByRef MyB1 As Boring, ByRef tempUsercode As General_SoilCode, ByRef DS As DesignSection, ByRef MyU As Integer, ByRef OptionPassBearingCapFactorsToRTwall As Boolean, ByRef UseCustomLineMode As Boolean, ByRef Beff_bear As Double, ByRef baseTiltRad As Double, ByRef Wres As WallResults, ByRef FX As Double, ByRef Nres As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        ' this is similar to qult in the Retaining Wall

        Dim qS, Points, cACotPHIB, qGrad, Uw As Double
        Dim i As Integer
        Dim Z1 As Double
        Dim MyS As Soil
        Dim Tempx0, D, Temp4 As Double
        Dim MyF As Footing
        Dim MyB As Boring = New Boring(False)
        Dim MyB2 As Boring = MyB1
        Dim qT As Double
        Dim returnasnoload As Boolean = False
        MyB2.CopyTo(MyB, False, False)
        ' Passed to the bearing equation as the second dimension, ten times the width, so the
        ' footing behaves close to a strip.
        Tempx0 = 10 * B
        ' The probe X sits one width past X on the LookDIR side. For X=5, B=2 and LookDIR=-1 it is
        ' 3.
        Temp4 = X + B * LookDIR
        ' For an inclined wall the probe is pushed just outside the wall outline, 0.01 beyond its
        ' extreme x. This keeps the stress and surface lookups from landing inside the wall body.
        If MyW.WallIsInclined Then
            If LookDIR > 0 Then
                If MyW.BetaWall < 0 Then Temp4 = System.Math.Max((Temp4), ST.SurfaceR(0).X + 0.01)
                Temp4 = System.Math.Max(Temp4, Array_FindMax(R.x))
                Temp4 = Temp4 + 0.01
            Else
                Temp4 = System.Math.Min(Temp4, Array_FindMin(R.x))
                Temp4 += -0.01
            End If
        End If
        Z1 = Y_water(MyN, ST.Water, Temp4, MyW.X)
        Uw = Water_UatXYZ(MyN, GWT, MyW, ST, ST, Temp4, Z, 0, MyU, DS.ProjectInfo, DS, Wres, P3)
        If UseCustomLineMode Then
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, Temp4, DS, MyB, MySoils, P3)
        End If
        ' qS is the vertical effective stress at base level beside the footing, used as the
        ' surcharge term.
        qS = SVE(P3.Slabs, MyN, Temp4, Z, Z1, Uw, ST, MyB, MyW, False, MyU, MySoils, DS, R, False, tempUsercode, False, P3)
        Points = Y_Surface(MyN, Temp4, ST, MyW, R, P3) - Z

        ' A negative value means the base is above the surface at the probe, so there is no
        ' bearing and the function ends early.
        If Points < 0 Then Return 0.0
        ' A negative effective stress with positive pore pressure is offset by adding that
        ' pressure back.
        If qS < 0 And Uw > 0 Then qS = Uw + qS
        Uw = Water_UatXYZ(MyN, GWT, MyW, ST, ST, Temp4, Z - B, 0, MyU, DS.ProjectInfo, DS, Wres, P3)
        qT = SVE(P3.Slabs, MyN, Temp4, Z - B, Z1, Uw, ST, MyB, MyW, True, MyU, MySoils, DS, True, False, tempUsercode, False, P3)
        ' Stress gradient over one width below the base. For example, qS=40 and qT=76 with B=2
        ' give 18 per unit depth.
        qGrad = (qT - qS) / B

        D = 20
        Dim FRt, CuT As Double
        If UseCustomLineMode Then
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyB, MySoils, P3)
        End If
        ' Friction and cohesion are sampled 21 times at X: once just under the base, then at 20
        ' equal steps down to Z-B. Each sum is divided by 21 below.
        Z1 = Z - 0.001
        MyS = SoilAt_XYZ(MyN, X, Z1, ST, MyB, MyW, MySoils, tempUsercode, False, DS, False, False, False, P3.Slabs, P3)
        FRt += MyS.FR
        CuT += MyS.c
        For i = 1 To D
            Z1 = Z - (B * i / D)
            MyS = SoilAt_XYZ(MyN, X, Z1, ST, MyB, MyW, MySoils, tempUsercode, False, DS, False, False, False, P3.Slabs, P3)
            FRt += MyS.FR
            CuT += MyS.c
        Next

        ' Cohesion is converted for the unit system before averaging. MyU=1 divides by 1000, MyU
        ' of 2 or more multiplies by ConvC, and other values leave it as read.
        Select Case MyU
            Case 1
                CuT /= 1000
            Case Is >= 2
                CuT *= DS.ProjectInfo.ConvC
        End Select
        CuT /= D + 1
        FRt /= D + 1

        MyF = New Footing(False)
        ' Feeds the cohesion term of the bearing equation; returnasnoload starts False and is
        ' passed by reference.
        cACotPHIB = Calc_RT_Wall_cACotPHI(MyN, R, ST, returnasnoload, MyW)
        'Bearing Capacity
        If Not OptionPassBearingCapFactorsToRTwall Then
            ' Default path: the footing routine derives its own bearing, shape, depth and
            ' inclination factors.
            qT = MyF.BearingCapacityEquation_qU(MyScratch, Beff_bear, Tempx0, True, False, Points, BetaDeg, qGrad, CuT, FRt, qS, baseTiltRad, cACotPHIB, FX, Nres, ST.Bearing_Capacity_Equation)
        Else
            ' The factors stored on R for this stage are used instead, with the two trailing
            ' arguments set to 1.
            qT = MyF.BearingCapacityEquation_qU(
                                       MyScratch,
                                       Beff_bear, Tempx0,
                                       True, False, Points, BetaDeg, qGrad, CuT, FRt, qS, R.Nc(MyN), R.Nq(MyN), R.Ng(MyN), R.Fcs(MyN), R.Fqs(MyN), R.Fgs(MyN), R.Fcd(MyN), R.Fqd(MyN), R.Fgd(MyN), R.Fci(MyN), R.Fqi(MyN), R.Fgi(MyN), cACotPHIB, FX, Nres, ST.Bearing_Capacity_Equation, 1, 1)
        End If
        Return qT
    End Function

    ''' <summary>
    ''' Returns a length-weighted mean angle of the base segments flagged IsAtBot(0), mapped to a
    ''' side-dependent form. On side 0 or less the result is the mean minus Pi; otherwise it is Pi
    ''' minus the mean. Two flagged segments with angles 0.1 and 0.3 and lengths 3 and 1 average
    ''' (0.3+0.3)/4 = 0.15.
    ''' </summary>
    Public Function RT_WAll_FindAverageBaseAngleRad(ByRef R As RT_Wall, ByRef DR_SIDE As Integer) As Double
        Dim BetaDeg, X1 As Double
        Dim SumXA, SumA, SideLength As Double
        If R.RL Is Nothing Then Return 0
        Dim i As Integer
        BetaDeg = 0
        ' Segment i runs from point i to point i+1 of the wall outline, so x and y need one more
        ' entry than RL.
        For i = 0 To R.RL.GetUpperBound(0)
            If R.RL(i).IsAtBot IsNot Nothing Then
                If R.RL(i).IsAtBot(0) = True Then
                    X1 = FindAnglefromX(R.x(i + 1), R.y(i + 1), R.x(i), R.y(i))
                    SideLength = Sqrt((R.x(i + 1) - R.x(i)) ^ 2 + (R.y(i + 1) - R.y(i)) ^ 2)
                    SumXA += X1 * SideLength
                    SumA += SideLength
                End If
            End If
        Next
        If SideLength > 0 Then BetaDeg = SumXA / SumA
        ' With no flagged segments the mean stays 0, so the result is -Pi or Pi.
        If DR_SIDE <= 0 Then
            BetaDeg -= Pi
        Else
            BetaDeg = Pi - BetaDeg
        End If
        Return BetaDeg
    End Function

    ''' <summary>
    ''' True only for a support on wall Windex, no higher than the base top R.y(0)+R.Th, and active
    ''' in stage MyN. It must also be Type 2 and set between 60 and 120 degrees inclusive. When
    ''' CheckPrestressB is set, it must also be unprestressed. Any exception leaves the answer
    ''' False.
    ''' </summary>
    Public Function SupportIsPile(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef Windex As Integer, ByRef SP As Support, ByRef CheckPrestressB As Boolean) As Boolean
        'This function adds a filter to determine if Support is a pile
        Dim BaseZ As Double
        Dim Answer As Boolean = False

        Try
            BaseZ = R.y(0) + R.Th
            If SP.WallIndex = Windex Then
                If Not SP.Z > BaseZ Then
                    If SP.IsActive(MyN) Then
                        If CheckPrestressB Then If SP.IsPrestressed(MyN) Then GoTo baily
                        ' Any failed test jumps to baily with Answer still False.
                        If SP.Angle < 60 Or SP.Angle > 120 Then GoTo baily
                        If SP.Type <> 2 Then GoTo baily
                        Answer = True
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
baily:
        Return Answer

    End Function

    ''' <summary>
    ''' Applies the same filters as SupportIsPile, except that types 1 to 4 are rejected and every
    ''' other type passes.
    ''' </summary>
    Public Function SupportIsTiedown(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef Windex As Integer, ByRef SP As Support, ByRef CheckPrestressB As Boolean) As Boolean
        'This function adds a filter to determine if Support is a tiedown
        Dim BaseZ As Double
        Dim Answer As Boolean = False

        Try
            BaseZ = R.y(0) + R.Th
            If SP.WallIndex = Windex Then
                If Not SP.Z > BaseZ Then
                    If SP.IsActive(MyN) Then
                        If CheckPrestressB Then If SP.IsPrestressed(MyN) Then GoTo baily
                        If SP.Angle < 60 Or SP.Angle > 120 Then GoTo baily
                        If SP.Type = 1 Or SP.Type = 2 Or SP.Type = 3 Or SP.Type = 4 Then GoTo baily
                        Answer = True
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
baily:
        Return Answer

    End Function

    ''' <summary>
    ''' Finds the piles that meet the SupportIsPile tests, always with the prestress check. It
    ''' shares Mnet and Nres among them by axial stiffness and stores axial and lateral results on
    ''' each support for stage MyN. It then adds the group lateral shift to the wall displacements.
    ''' Every ByRef argument except Mnet and Nres may be written back, including a DR_Side of 0,
    ''' which becomes -1.
    ''' </summary>
    Public Sub Calculate_PierType_SupportReactions(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef DS As DesignSection, ByRef ST As Stage, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef SP As List(Of Support), ByRef Mnet As Double, ByRef Nres As Double, ByRef FXgroup As Double, ByRef DXgroup As Double, ByRef DR_Side As Integer, ByRef Windex As Integer, ByRef MyU As Integer, ByRef GWT As GroundWaterStageData, ByRef FX_PerM_Capacity As Double, ByRef UseCustomLineMode As Boolean, ByRef Wres As WallResults, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        Dim BaseZ As Double
        Dim NpLList() As Integer
        Dim NpL As Integer = -1
        Dim L As Integer
        Dim sp1 As Integer
        Dim SPx() As Double
        Dim SP_Lfree() As Double
        Dim SP_Ipile() As Double
        Dim SP_Epile() As Double
        Dim SP_Angle() As Double
        Dim SP_A() As Double
        Dim SP_S() As Double
        Dim A_Angle0() As Double
        Dim X0 As Double
        Dim A_Total As Double
        Dim A_Sum As Double
        Dim Fx() As Double
        Dim i As Integer
        Dim j As Integer

        Try
            BaseZ = R.y(0) + R.Th
            For L = 0 To SP.Count - 1
                Dim SP_L As Support = SP(L)
                If SP_L.WallIndex = Windex Then
                    If Not SP_L.Z > BaseZ Then
                        If SP_L.IsActive(MyN) Then
                            If SP_L.IsPrestressed(MyN) = False Then
                                If SP_L.Angle < 60 Or SP_L.Angle > 120 Then GoTo Nye
                                If SP_L.Type <> 2 Then GoTo Nye
                                NpL += 1
                                ReDim Preserve NpLList(NpL)
                                NpLList(NpL) = L

                            End If
                        End If
                    End If
                End If
Nye:
            Next
        Catch ex As Exception

        End Try

        ' NpL is the last index, so NpL=0 means one pile and the routine leaves with nothing
        ' changed.
        If NpL < 1 Then Exit Sub  'less than two piles

        ReDim SPx(NpL)
        ReDim SP_S(NpL)
        ReDim SP_Lfree(NpL)

        ReDim SP_Ipile(NpL)
        ReDim SP_Epile(NpL)

        ReDim SP_Angle(NpL)
        ReDim A_Angle0(NpL)
        ReDim SP_A(NpL)
        ReDim Fx(NpL)

        For i = 0 To NpL
            sp1 = NpLList(i)
            SPx(i) = SP(sp1).X
            SP_S(i) = SP(sp1).S
            SP_Lfree(i) = SP(sp1).Lfree

            ' Despite its name, SP_Ipile holds the section area A.
            SP_Ipile(i) = P3.Struts(SP(sp1).Index).BM.A
            SP_Epile(i) = P3.Struts(SP(sp1).Index).BM.E

            ' Angle away from vertical in radians. A support at 90 degrees gives 0, and one at 75
            ' gives 15 degrees.
            SP_Angle(i) = (90 - SP(sp1).Angle) * Pi / 180
            ' Weight of each pile is its A·E·cos(tilt) divided by free length and spacing. A
            ' stiffer or more closely spaced pile takes a bigger share.
            A_Angle0(i) = SP_Ipile(i) * SP_Epile(i) * Cos(SP_Angle(i)) / (SP_Lfree(i) * SP_S(i))
        Next

        ' X0 is the weighted centroid of pile positions; the routine stops if AverageXA fails.
        If Not AverageXA(A_Angle0, SPx, X0) Then Exit Sub
        A_Total = MomentInertia_Agroup(A_Angle0, SPx, X0)
        If DR_Side = 0 Then DR_Side = -1
        L = DR_Side
        ' Moment share about X0, signed by the side. The sign of L flips the tension and
        ' compression piles.
        For i = 0 To NpL
            Fx(i) = (-L) * Mnet * A_Angle0(i) * (SPx(i) - X0) / A_Total
            A_Sum += A_Angle0(i)
        Next

        ' The axial load Nres is split in proportion to weight. Two equal piles with Nres=100 get
        ' 50 each.
        For i = 0 To NpL
            Fx(i) += Nres * A_Angle0(i) / A_Sum
        Next

        ' Per-unit-length values become force along each pile axis. With S=2 and a vertical pile,
        ' 50 becomes 100.
        For i = 0 To NpL
            Fx(i) *= SP_S(i) / Cos(SP_Angle(i))
        Next

        For i = 0 To NpL

            SP(NpLList(i)).Fx(MyN) = Fx(i)
            SP(NpLList(i)).FxST(MyN) = Fx(i)
            SP(NpLList(i)).ResultsExist(MyN) = True
        Next

        Dim FXlateral As Double
        ' Returns the lateral capacity per unit length. It also sets each pile's lateral force and
        ' moment, FXgroup, and the group shift DXgroup.
        FXlateral = Calculate_PierType_LateralPileLoads(MyN:=MyN, DR_Side:=DR_Side, R:=R, MyW:=MyW, SP:=SP, DS:=DS, ST:=ST, iSP:=NpLList, Angle:=SP_Angle, Paxial:=Fx, MyB:=MyB, MySoils:=MySoils, tempUserCode:=tempUserCode, FXgroup:=FXgroup, DX:=DXgroup, MyU:=MyU, GWT:=GWT, UseCustomLineMode:=UseCustomLineMode, Wres:=Wres, P3:=P3)
        FX_PerM_Capacity = FXlateral

        ' DXgroup is scaled by 12 when MyU=1 or by ConvLD when MyU is 2 or more. The same shift is
        ' then added to every row of Wres.dx for this stage.
        If MyU = 1 Then
            DXgroup = DXgroup * 12
        ElseIf Not MyU < 2 Then
            DXgroup = DXgroup * DS.ProjectInfo.ConvLD
        End If
        For i = 0 To Wres.dx.GetUpperBound(0)
            Wres.dx(i, MyN) += DXgroup
        Next

        'Now calculate the geotechnical axial capacities of the piles
        Dim mSkin As Double = PileSettings(0).mSkin
        Dim LimitSkin As Boolean = PileSettings(0).LimitSkinFriction
        Dim FSall As Double = PileSettings(0).FSallow
        Dim IsTension, IsCompression As Boolean
        Dim Pult As Double
        ' The seismic safety factor replaces the static one only when a vertical seismic
        ' coefficient is set and seismic use is on.
        If ST.EQ_ax <> 0 And ST.EQ_Use Then FSall = PileSettings(0).FSeq
        For i = 0 To NpL
            ' Negative axial force is tension; zero counts as compression.
            If Fx(i) < 0 Then
                IsTension = True
                IsCompression = False
            Else
                IsTension = False
                IsCompression = True
            End If
            Pult = PILE_FindAxialCapacity(MyN, SP(NpLList(i)), R.y(0), MyB, MyW, ST, GWT, MySoils, tempUserCode, 40, DS, LimitSkin, mSkin, IsCompression, MyU, R, PileSettings(0), UseCustomLineMode, Wres, MyScratch, P3)
            ' Tension capacity is cut to the TensionRP share (a fraction, as in MOD_Piles). For
            ' example, 500 with 0.7 gives 350.
            If IsTension Then Pult *= PileSettings(0).TensionRP
            SP(NpLList(i)).PultGEO(MyN) = Pult
            ' Allowable geotechnical load is the ultimate, reduced first for tension, divided by
            ' FSall.
            SP(NpLList(i)).PallGEO(MyN) = SP(NpLList(i)).PultGEO(MyN) / FSall
        Next

        ' Clears the soil reaction sy on each base-flagged segment for this stage, so the piles
        ' alone carry the base.
        For j = 0 To R.RL.GetUpperBound(0)
            If R.RL(j).IsAtBot IsNot Nothing Then
                If R.RL(j).IsAtBot(0) Then
                    For i = 0 To R.RL(j).xp.GetUpperBound(0)
                        R.RL(j).sy(i, MyN) = 0
                    Next
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' For each selected pile it gets section size, load height above the base and embedded length,
    ''' then a subgrade modulus. DM7_LateralPileAnalysis returns each pile's lateral force F01 and
    ''' moment plus the group shift DX. The result is a lateral capacity per unit length. It is
    ''' found by scaling each pile's force per spacing by the allowable-to-acting moment ratio of
    ''' the most stressed pile.
    ''' </summary>
    Public Function Calculate_PierType_LateralPileLoads(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef SP As List(Of Support), ByRef DS As DesignSection, ByRef ST As Stage, ByRef iSP() As Integer, ByRef Angle() As Double, ByRef Paxial() As Double, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef FXgroup As Double, ByRef DX As Double, ByRef MyU As Integer, ByRef GWT As GroundWaterStageData, ByRef UseCustomLineMode As Boolean, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep) As Double

        ' This uses R.y(0) alone as the base level, without adding R.Th.
        Dim BaseZ As Double = R.y(0)
        Dim NP As Integer = iSP.GetUpperBound(0)
        Dim Epile(NP), Zload(NP), Dpile(NP), DYpile(NP), Lfree(NP), Ipile(NP), Spile(NP), Xpile(NP), F01(NP), Mpile(NP), MomentArm(NP), Subgrade(NP) As Double
        Dim DXlateral As Double
        Dim i, DR_Sidetemp As Integer
        Dim Mmax, iMmax, TotalS As Double
        Dim WpctMmax() As Double

        For i = 0 To NP
            GetPileSizeFromSupport(SP(iSP(i)), Ipile(i), Dpile(i), DYpile(i), Epile(i), MyU, P3)
            Zload(i) = SP(iSP(i)).Z - BaseZ
            ' Embedded length is BaseZ minus the tip elevation, Z minus Lfree·cos(tilt), kept at
            ' least 0.1.
            Lfree(i) = BaseZ - (SP(iSP(i)).Z - SP(iSP(i)).Lfree * Cos(Angle(i)))
            Lfree(i) = Max(Lfree(i), 0.1)
            Xpile(i) = SP(iSP(i)).X
            Spile(i) = SP(iSP(i)).S
            ' The subgrade modulus is sought from just below the base down to the lesser of the
            ' embedded length and twelve pile widths. A 1.5 wide pile embedded 30 stops 18 below
            ' BaseZ.
            MomentArm(i) = BaseZ - System.Math.Min((Lfree(i)), 12 * Dpile(i)) * 1
        Next
        For i = 0 To NP
            Subgrade(i) = Find_SubgradeModulusAlongVerticalLine(MyN, DS, MySoils, MyB, ST, GWT, Xpile(i), BaseZ - 0.01, MomentArm(i), MyW, tempUserCode, 19, Dpile(i), MyU, UseCustomLineMode, Wres, P3)
        Next
        DM7_LateralPileAnalysis(DR_Side, Xpile, Lfree, Spile, Subgrade, FXgroup, Zload, Dpile, DYpile, Ipile, Epile, MyU, F01, Mpile, DXlateral)
        DX = DXlateral

        DR_Sidetemp = DR_Side
        ' Side 0 is handled like side -1 when signing the stored lateral forces.
        If DR_Side = 0 Then DR_Sidetemp = -1
        For i = 0 To NP
            SP(iSP(i)).Flat(MyN) = -DR_Sidetemp * F01(i)
            SP(iSP(i)).M(MyN) = Mpile(i)
        Next

        Dim MyStress() As Double
        Dim Ns As Integer = NP
        ReDim MyStress(Ns)

        ' iMmax keeps the pile with the largest positive stress check; if none is positive it
        ' stays at pile 0.
        For i = 0 To Ns
            MyStress(i) = PileStressCheck_STR(MyN, SP(iSP(i)), Mpile(i), Paxial(i), DS, MyU, True, iSP(i), P3)
            If MyStress(i) > Mmax Then Mmax = MyStress(i) : iMmax = i
        Next

        Dim MmaxU As Double = PileStressCheck_FindMallow(MyN, SP(iSP(iMmax)), P3.Struts, Mpile(iMmax), Paxial(iMmax), DS, MyU, iSP(iMmax), P3)

        ReDim WpctMmax(NP)
        Dim Fsafety As Double
        ' Fsafety stays 0 when that pile has no moment, so the returned capacity is then 0.
        If Mpile(iMmax) <> 0 Then Fsafety = Abs(MmaxU / Mpile(iMmax))
        ' Each pile adds its force per spacing scaled by Fsafety. Fsafety=2, F01=10 and S=2 add
        ' 10.
        For i = 0 To NP
            WpctMmax(i) = Fsafety * F01(i) / Spile(i)
            TotalS += WpctMmax(i)
        Next

        Return TotalS
    End Function

    ''' <summary>
    ''' Fills pile width in two directions, moment of inertia and modulus only for Type 2 supports.
    ''' It reads the strut's beam section and scales dimensions by convLD and inertia by convLD to
    ''' the fourth power. Other types leave the ByRef values untouched.
    ''' </summary>
    Public Sub GetPileSizeFromSupport(ByRef SP As Support, ByRef Ipile As Double, ByRef DX As Double, ByRef DY As Double, ByRef Epile As Double, ByRef MyU As Integer, ByRef P3 As Project3D_Deep)

        ' convLD defaults to 12 when MyU is below 2. A 12 wide pipe then gives DX=1, and an Ixx of
        ' 20736 gives 1.
        Dim convLD As Double = 12
        If Not MyU < 2 Then convLD = P3.GeneralInfo.ConvLD

        Dim ISP As Integer = SP.Index
        Dim xp As Double = Pow(convLD, 4)

        If SP.Type = 2 Then
            ' For a W section the IsFlat flag swaps the flange and depth directions and chooses
            ' Iyy over Ixx.
            If P3.Struts(ISP).BM.Type = BeamType.WSection Then
                'H-Pile case
                If P3.Struts(ISP).BM.IsFlat Then
                    DX = P3.Struts(ISP).BM.bf / convLD
                    DY = P3.Struts(ISP).BM.D / convLD
                    Ipile = P3.Struts(ISP).BM.Iyy / xp
                Else
                    DX = P3.Struts(ISP).BM.D / convLD
                    DY = P3.Struts(ISP).BM.bf / convLD
                    Ipile = P3.Struts(ISP).BM.Ixx / xp
                End If
            End If
            ' Tubes and pipes are treated as equal in both directions, using depth D and Ixx.
            If P3.Struts(ISP).BM.Type = BeamType.RectangularTube Or P3.Struts(ISP).BM.Type = BeamType.CircularPipe Then
                DX = P3.Struts(ISP).BM.D / convLD
                DY = DX
                Ipile = P3.Struts(ISP).BM.Ixx / xp
            End If
            ' MyU=1 multiplies E by 144; MyU of 2 or more applies ConvE and ConvEA and divides by
            ' convLD squared. Lower MyU leaves Epile as passed in.
            If MyU = 1 Then
                Epile = P3.Struts(ISP).BM.E * Pow(convLD, 2)
            ElseIf Not MyU < 2 Then
                Epile = P3.Struts(ISP).BM.E * P3.GeneralInfo.ConvE * P3.GeneralInfo.ConvEA / Pow(convLD, 2)
            End If

        End If

    End Sub

End Module
