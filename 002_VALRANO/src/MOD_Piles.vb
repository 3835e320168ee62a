' Computes pile capacities and loads for an excavation support model. It covers group lateral
' response from curve-fitted deflection and moment factors, a subgrade modulus averaged down a
' vertical line, strut stress checks and allowable moment, and axial skin-plus-tip capacity for
' one inclined support or for the whole wall. Wall axial capacity runs per stage in order: unit
' skin friction on each soil spring, tip bearing, integration down for compression and up for
' tension, bearing added below the base, then demand ratios. Axial demand is summed separately per
' node from supports, surcharges and line loads. PileSetting carries the parameters and their text
' and XML persistence.
Imports System.Math
Imports System.Xml

Module MOD_Piles
    ''' <summary>
    ''' Shared parameter sets. Reset_PileSettings leaves exactly one element, and
    ''' PileStressCheck_STR divides concrete-filled pipe capacity by element 0's FSallow, so the
    ''' array must be populated before a strut check runs.
    ''' </summary>
    Public PileSettings() As PileSetting
    Public EnablePiles As Boolean = True

    ''' <summary>
    ''' ReDim to upper bound 0 gives one slot, so the loop constructs exactly one PileSetting with
    ''' the defaults for unit system MyU. An error during construction exits without raising.
    ''' </summary>
    Public Sub Reset_PileSettings(ByVal MyU As Integer)
        ReDim PileSettings(0)
        On Error GoTo Error_Handle
        For i = 0 To PileSettings.GetUpperBound(0)
            PileSettings(i) = New PileSetting(MyU)
        Next
Error_Handle:
        Return
    End Sub

    ''' <summary>
    ''' Returns the fifth root of E·I/(f·R). Example: E·I = 32 with f = 1 and R = 1 gives 32^0.2 =
    ''' 2. DM7_LateralPileAnalysis passes R = 1 and the reduced yield as f, and the result becomes
    ''' the T that normalises pile length in the factor curves below. Any raised error jumps to the
    ''' exit and returns whatever was assigned so far, zero if nothing.
    ''' </summary>
    Public Function DM7_LatPile_RelativeStiffness(ByRef E As Double, ByRef I As Double, ByRef f As Double, ByRef R As Double) As Double
        On Error GoTo Error_Handle
        DM7_LatPile_RelativeStiffness = (E * I / (f * R)) ^ 0.2
Error_Handle:
        Return DM7_LatPile_RelativeStiffness
    End Function
    ''' <summary>
    ''' Fixed-head deflection factor as a function of a = Lpile/T. It is a linear fit below a = 5
    ''' and a constant 0.94 from 5 up. Example: a = 2 gives -0.13 + 1.2283 = 1.0983, and a = 6 gives
    ''' 0.94.
    ''' </summary>
    Function DM7_LatPile_Fd_Fixed(ByRef Lpile As Double, ByRef T As Double) As Double
        Dim a As Double
        On Error GoTo Error_Handle
        a = Lpile / T
        If a >= 5.0# Then
            DM7_LatPile_Fd_Fixed = 0.94
        Else
            DM7_LatPile_Fd_Fixed = -0.065 * a + 1.2283
        End If
Error_Handle:
        Return DM7_LatPile_Fd_Fixed
    End Function
    ''' <summary>
    ''' Fixed-head moment factor. Below a = 4 it is 1.0981 minus 0.1461 times the logarithm of a
    ''' taken in base 2.714; from 4 up it is held at 0.94. Example: a = 2 gives about 1.0981 -
    ''' 0.1014 = 0.9967.
    ''' </summary>
    Function DM7_LatPile_Fm_Fixed(ByRef Lpile As Double, ByRef T As Double) As Double
        Dim a As Double
        On Error GoTo Error_Handle
        a = Lpile / T
        If a >= 4.0# Then
            DM7_LatPile_Fm_Fixed = 0.94
        Else
            DM7_LatPile_Fm_Fixed = 1.0 - 0.1461 * Math.Log(a, 2.714) + 0.0981
        End If
Error_Handle:
        Return DM7_LatPile_Fm_Fixed
    End Function
    ''' <summary>
    ''' Lateral deflection Fd·P·T³/(E·I), with T from DM7_LatPile_RelativeStiffness and Fd from the
    ''' deflection factor curves. Example: Fd = 1, P = 2, T = 2 and E·I = 8 give 2·8/8 = 2.
    ''' </summary>
    Function DM7_LatPile_dx(ByRef Fd As Double, ByRef P As Double, ByRef T As Double, ByRef E As Double, ByRef I As Double) As Double
        On Error GoTo Error_Handle
        DM7_LatPile_dx = Fd * (P * (T ^ 3) / (E * I))
Error_Handle:
        Return DM7_LatPile_dx
    End Function
    ''' <summary>
    ''' Moment Fm·P·T. Example: Fm = 0.9, P = 10 and T = 2 give 18.
    ''' </summary>
    Function DM7_LatPile_M(ByRef Fm As Double, ByRef P As Double, ByRef T As Double) As Double
        On Error GoTo Error_Handle
        DM7_LatPile_M = Fm * P * T
Error_Handle:
        Return DM7_LatPile_M
    End Function
    ''' <summary>
    ''' Free-head deflection factor: a cubic in a = Lpile/T below 5, then held at 2.25. Example: a =
    ''' 4 gives -12.8 + 40.4 - 42.3 + 17.05 = 2.35.
    ''' </summary>
    Function DM7_LatPile_Fd_Free(ByRef Lpile As Double, ByRef T As Double) As Double
        Dim a As Double
        On Error GoTo Error_Handle
        a = Lpile / T
        If a >= 5.0# Then
            DM7_LatPile_Fd_Free = 2.25
        Else
            DM7_LatPile_Fd_Free = -0.2 * a ^ 3 + 2.525 * a ^ 2 - 10.575 * a + 17.05
        End If
Error_Handle:
        Return DM7_LatPile_Fd_Free
    End Function
    ''' <summary>
    ''' Free-head moment factor: the quadratic 0.7a² - 5a + 10.4 below a = 4, and the constant 1.6
    ''' from 4 up. The quadratic itself equals 1.6 at a = 4 (11.2 - 20 + 10.4), so the curve meets
    ''' the constant without a step.
    ''' </summary>
    Function DM7_LatPile_Fm_Free(ByRef Lpile As Double, ByRef T As Double) As Double
        Dim a As Double
        On Error GoTo Error_Handle
        a = Lpile / T
        If a >= 4.0# Then
            DM7_LatPile_Fm_Free = 1.6
        Else
            DM7_LatPile_Fm_Free = 0.7 * a ^ 2 - 5.0 * a + 10.4
        End If
Error_Handle:
        Return DM7_LatPile_Fm_Free
    End Function
    ''' <summary>
    ''' Picks the deflection factor from the ratio z = Dpile/Dembed. At or below 1 it uses the
    ''' free-head curve, at or above 2.5 the fixed-head curve, and in between a linear blend of both
    ''' evaluated at the same a = Lpile/T. There is no error handler, so exceptions reach the
    ''' caller, where DM7_LateralPileAnalysis turns them into a zero factor.
    ''' </summary>
    Function DM7_LatPile_fd(ByRef Dpile As Double, ByRef Dembed As Double, ByRef Lpile As Double, ByRef T As Double) As Double
        Dim a As Double
        Dim x As Double
        Dim y As Double
        Dim z As Double
        z = Dpile / Dembed
        If z <= 1.0 Then
            a = DM7_LatPile_Fd_Free(Lpile, T)
        ElseIf z >= 2.5# Then
            a = DM7_LatPile_Fd_Fixed(Lpile, T)
        Else
            x = DM7_LatPile_Fd_Free(Lpile, T)
            y = DM7_LatPile_Fd_Fixed(Lpile, T)
            ' The weight (z - 1)/1.5 runs from 0 at z = 1 to 1 at z = 2.5. Example: a = 4 gives
            ' free 2.35 and fixed 0.968, and z = 1.75 weights them half and half, giving 1.659.
            a = x + (y - x) * (z - 1.0) / (2.5 - 1.0)
        End If
        Return a
    End Function
    ''' <summary>
    ''' Same free/fixed selection and blending as DM7_LatPile_fd, applied to the moment curves with
    ''' the same 1.0 and 2.5 breakpoints, so for a given z both factors describe one head condition.
    ''' </summary>
    Function DM7_LatPile_fM(ByRef Dpile As Double, ByRef Dembed As Double, ByRef Lpile As Double, ByRef T As Double) As Double
        Dim a As Double
        Dim x As Double
        Dim y As Double
        Dim z As Double
        z = Dpile / Dembed
        If z <= 1.0 Then
            a = DM7_LatPile_Fm_Free(Lpile, T)
        ElseIf z >= 2.5# Then
            a = DM7_LatPile_Fm_Fixed(Lpile, T)
        Else
            x = DM7_LatPile_Fm_Free(Lpile, T)
            y = DM7_LatPile_Fm_Fixed(Lpile, T)
            a = x + (y - x) * (z - 1.0) / (2.5 - 1.0)
        End If
        Return a
    End Function
    ''' <summary>
    ''' Fills Rfactor with a spacing reduction for each pile. It is the product of an in-line factor
    ''' and a transverse factor. The in-line factor comes from the gaps to neighbouring piles along
    ''' X divided by DX; the transverse factor comes from the pile's own Spiles divided by DY. Piles
    ''' are sorted by X on working copies so neighbours are adjacent, and V carries each pile's
    ''' original index so results return in input order. The input arrays are only read. A runtime
    ''' error returns at once, before anything is written to Rfactor.
    ''' </summary>
    Sub DM7_SetReductionFactors(ByRef Xpiles() As Double, ByRef Spiles() As Double, ByRef Rfactor() As Double, ByRef DR_Side As Integer, ByRef DX() As Double, ByRef DY() As Double)
        On Error GoTo Error_Handle
        Dim i As Integer, j As Integer
        Dim N As Integer = Xpiles.GetUpperBound(0)
        Dim DEL(N - 1) As Double
        Dim XSU(N) As Double
        Dim SS(N) As Double
        Dim DXX(N) As Double, DYY(N) As Double
        Dim RT(N) As Double
        Dim V(N) As Double
        Dim TEMP As Double, SW As Double
        Dim Rl1 As Double, Rl2 As Double
        Dim RF(N) As Double
        Dim A(N) As Double
        Dim jj(N) As Double
        ' V starts as 0..N and is swapped along with the coordinates. After sorting, V(i) is the
        ' input index of the i-th pile from the left.
        For i = 0 To N
            XSU(i) = Xpiles(i)
            SS(i) = Spiles(i)
            DXX(i) = DX(i)
            DYY(i) = DY(i)
            V(i) = i
        Next
        ' Exchange sort on X: each pair i < j is compared and swapped when out of order, keeping
        ' all five working arrays aligned row by row.
        For i = 0 To N - 1
            For j = i + 1 To N
                If XSU(i) > XSU(j) Then
                    Call SwapValues(XSU(i), XSU(j))
                    Call SwapValues(SS(i), SS(j))
                    Call SwapValues(DXX(i), DXX(j))
                    Call SwapValues(DYY(i), DYY(j))
                    Call SwapValues(V(i), V(j))
                End If
            Next
        Next
        ' DEL(i) is the gap between sorted neighbours i and i+1, so there are N gaps for N+1
        ' piles, none negative after sorting. Example: X = 0, 3, 9 gives DEL = 3, 6.
        For i = 0 To N - 1
            DEL(i) = XSU(i + 1) - XSU(i)
        Next

        ' Transverse factor from each pile's own spacing divided by its DY. Example: spacing 3
        ' with DY 1 gives ratio 3 and a factor of about 0.493.
        For i = 0 To N
            A(i) = DM7_LatPile_RspaceOneDir(SS(i) / DYY(i))
        Next
        ' Interior piles average the in-line factors toward their left and right neighbours, with
        ' each gap divided by the pile's own DX. Example: gaps 3 and 6 with DX 1 give 0.4926 and
        ' 0.8456, averaging about 0.669.
        If N > 1 Then
            For i = 1 To N - 1
                Rl1 = DM7_LatPile_RspaceOneDir(DEL(i - 1) / DXX(i))
                Rl2 = DM7_LatPile_RspaceOneDir(DEL(i) / DXX(i))
                RF(i) = 0.5 * (Rl1 + Rl2)
            Next
        End If
        ' End piles have a neighbour on one side only. The missing side counts as 1 (no reduction)
        ' in the average, so an end pile with a 3-unit gap and DX 1 gets 0.5·(1 + 0.4926) = 0.746.
        i = 0
        Rl1 = 1
        Rl2 = DM7_LatPile_RspaceOneDir(DEL(i) / DXX(i))
        RF(i) = 0.5 * (Rl1 + Rl2)
        i = N
        Rl1 = DM7_LatPile_RspaceOneDir(DEL(i - 1) / DXX(i))
        Rl2 = 1
        RF(i) = 0.5 * (Rl1 + Rl2)

        ' The end on the side given by DR_Side loses a further 10%. That is the first sorted pile
        ' (smallest X) when DR_Side is zero or negative, and the last one otherwise.
        If DR_Side <= 0 Then
            If RF(0) <= 1.0 Then RF(0) *= 0.9
        Else
            If RF(N) <= 1.0 Then RF(N) *= 0.9
        End If


        For i = 0 To N
            jj(i) = RF(i) * A(i)
        Next
        ' Writes each product back through V, so Rfactor(k) belongs to input pile k. Rfactor must
        ' already span indices 0..N.
        For i = 0 To N
            Rfactor(V(i)) = jj(i)
        Next
        Exit Sub
Error_Handle:
        Return
    End Sub
    ''' <summary>
    ''' Maps a spacing ratio r to a reduction in [0, 1] using 0.5092·ln(r) - 0.0668. The raw value
    ''' passes 1 once r exceeds about 8.13 and is negative for r up to about 1.14, and the clamps
    ''' hold it inside the range. Examples: r = 3 gives 0.4926; r = 10 gives 1.1057, clipped to 1; r
    ''' = 0 gives minus infinity, floored to 0.
    ''' </summary>
    Function DM7_LatPile_RspaceOneDir(ByRef Rspace As Double) As Double '-----One Direction only
        Try
            DM7_LatPile_RspaceOneDir = 0.5092 * Math.Log(Rspace, Math.Exp(1.0)) - 0.0668
            DM7_LatPile_RspaceOneDir = Min(DM7_LatPile_RspaceOneDir, 1.0)
        Catch ex As Exception
            DM7_LatPile_RspaceOneDir = 0.0#
        End Try
        DM7_LatPile_RspaceOneDir = Max(DM7_LatPile_RspaceOneDir, 0.0#)
        Return DM7_LatPile_RspaceOneDir
    End Function
    ''' <summary>
    ''' Shares a group lateral load FXgroup among piles in proportion to a per-pile stiffness. It
    ''' returns each pile's share in FXreaction, its moment in Mreaction and the common deflection
    ''' in DX. Each pile's yield is first cut by the spacing factors, and the reduced yield sets the
    ''' relative stiffness T that feeds the deflection and moment factor curves. Any exception
    ''' leaves the outputs as they were. FXreaction and Mreaction must span 0..N, where N comes from
    ''' Xpile.
    ''' </summary>
    Sub DM7_LateralPileAnalysis(ByRef DR_Side As Integer, ByRef Xpile() As Double, ByRef Lpile() As Double, ByRef Spile() As Double, ByRef Fpile() As Double, ByRef FXgroup As Double, ByRef Dembed() As Double, ByRef DXpile() As Double, ByRef DYpile() As Double, ByRef Ipile() As Double, ByRef Epile() As Double, ByRef MyU As Integer, ByRef FXreaction() As Double, ByRef Mreaction() As Double, ByRef DX As Double)
        'Inputs: FXgroup
        '           SUM(FXi)
        'Outputs: FXx,Mx,DX
        Dim i As Integer
        Dim N As Integer
        Dim X As Double
        Dim Rspace() As Double
        Dim R() As Double
        Dim Fy() As Double
        Dim T() As Double
        Dim fd() As Double
        Dim fM() As Double
        Dim ksum As Double
        Dim Fxi() As Double
        Dim Mi() As Double

        Try
            N = Xpile.GetUpperBound(0)
            ReDim Rspace(N)
            ' Rspace receives the combined spacing reduction per pile in input order. DXpile
            ' serves as the in-line divisor and DYpile as the transverse divisor.
            DM7_SetReductionFactors(Xpile, Spile, Rspace, DR_Side, DXpile, DYpile)

            ReDim Fy(N)   'Reduced yield in direction of displacement for an individual pile
            For i = 0 To N
                Fy(i) = Fpile(i) * Rspace(i)
            Next
            ReDim T(N)     'Relative Stiffness Factor for each pile
            For i = 0 To N
                ' R is fixed at 1, so T = (E·I/Fy)^0.2 with Fy the reduced yield. Tighter spacing
                ' lowers Fy and so raises T.
                T(i) = DM7_LatPile_RelativeStiffness(Epile(i), Ipile(i), Fy(i), 1.0)
            Next

            ReDim fd(N)
            ReDim fM(N)
            For i = 0 To N
                ' Each factor has its own handler, so one failing curve zeroes only that factor.
                ' DXpile is passed where the curves expect Dpile, so the blend ratio is
                ' DXpile/Dembed.
                Try
                    fd(i) = DM7_LatPile_fd(DXpile(i), Dembed(i), Lpile(i), T(i))
                Catch ex As Exception
                    fd(i) = 0.0
                End Try
                Try
                    fM(i) = DM7_LatPile_fM(DXpile(i), Dembed(i), Lpile(i), T(i))
                Catch ex As Exception
                    fM(i) = 0.0
                End Try
            Next
            ReDim R(N)
            For i = 0 To N
                ' Lateral stiffness E·I/(fd·T³), then divided by Spile. Example: E·I = 1000, fd =
                ' 1, T = 10 and Spile = 2 give 1, then 0.5.
                R(i) = Epile(i) * Ipile(i) / (fd(i) * (T(i) ^ 3))
                R(i) = R(i) / Spile(i) '--------reduce for influence of more than one pile
            Next
            ksum = 0.0
            For i = 0 To N
                ksum = ksum + R(i)
            Next
            ' Deflection shared by the group: the load divided by the summed stiffness (already
            ' divided by Spile). Example: stiffnesses 1 and 3 with FXgroup 8 give ksum = 4 and X =
            ' 2.
            X = FXgroup / ksum

            ReDim Fxi(N)  'X-Diretion component of reaction in a particular pile
            For i = 0 To N
                ' Each share multiplies the pile's stiffness back by Spile before dividing by
                ' ksum, while ksum holds the divided values. With all Spile = 1 the shares are
                ' R(i)·X; in the example above they are 2 and 6.
                Fxi(i) = ((R(i) * Spile(i) * FXgroup)) / (ksum)
            Next

            ReDim Mi(N)
            For i = 0 To N
                ' The moment is the pile's shear share times its moment factor fM; T does not
                ' enter here.
                Mi(i) = Fxi(i) * fM(i)
            Next

            For i = 0 To N
                FXreaction(i) = Fxi(i)
                Mreaction(i) = Mi(i)
            Next

            DX = X
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns the mean of nDIV + 1 subgrade values sampled at equal steps from Z1 down to Z2 along
    ''' the vertical line at X. Each sample starts as the soil's f times rKur. Clay (Model 0)
    ''' replaces it with rEur·E divided by depth below Z1. Model 1 uses the same value scaled by
    ''' (SVE/Pref)^m. Depth is floored at 1, so the top sample is not divided by zero, and other
    ''' model codes keep f·rKur. With UseCustomLine, the equivalent boring at X is regenerated
    ''' first, so SoilAt_XYZ reads the custom layering.
    ''' </summary>
    Public Function Find_SubgradeModulusAlongVerticalLine(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MySoils() As Soil, ByVal MyB As Boring, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef X As Double, ByRef Z1 As Double, ByRef Z2 As Double, ByRef MyW As WallInstance, ByRef tempUserCode As General_SoilCode, ByVal nDIV As Double, ByRef BPILE As Double, ByVal MyU As Integer, ByRef UseCustomLine As Boolean, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep) As Double
        If UseCustomLine Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyB, MySoils, P3)
        Dim dZ As Double = Z1 - Z2
        ' Step between samples. Example: Z1 = 10, Z2 = 0 and nDIV = 4 give dZ = 2.5 and samples at
        ' 10, 7.5, 5, 2.5 and 0, at depths 0 to 10.
        dZ /= nDIV
        Dim MyEL As Double
        Dim i As Integer
        Dim t, t0 As Double
        Dim TempS As Soil
        Dim FR(nDIV) As Double
        Dim bg As Double = 0.001
        ' bg only scales gt for the t0 > 0 tests below, so just the sign of gt·bg matters. Samples
        ' that fail the test keep f·rKur.
        If MyU >= 2 Then bg = DS.ProjectInfo.ConvG
        Dim fv As Double
        Dim SVE As Double
        Dim UatXYZ As Double, EXCAV_EL As Double
        For i = 0 To nDIV
            MyEL = Z1 - dZ * i
            TempS = ModMain.SoilAt_XYZ(MyN, X, MyEL, ST, MyB, MyW, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3)
            FR(i) = TempS.f * TempS.rKur 'Kur;       'My Formula
            If TempS.Model = 0 Then 'CLAY --- use formula
                t0 = TempS.gt * bg
                ' Example: rEur·E = 5000 at depth 2.5 gives 2000. At the top sample the depth of 0
                ' is floored to 1, giving 5000.
                If t0 > 0 Then FR(i) = (TempS.rEur * TempS.E) / Max(1, dZ * i)  'Clay = E/x
            ElseIf TempS.Model = 1 Then  'NON-CLAY--may use formula based on SVE
                t0 = TempS.gt * bg
                UatXYZ = Water_UatXYZ(MyN, GWT, MyW, ST, ST, X, MyEL, 0.0#, MyU, DS.ProjectInfo, DS, Wres, P3)
                ' The water surface used for effective stress depends on the side of the wall. At
                ' or left of MyW.X it is GWT.Z, right of it GWT.Zexc, and a custom surface
                ' overrides both.
                If X <= MyW.X Then
                    EXCAV_EL = GWT.Z
                Else
                    EXCAV_EL = GWT.Zexc
                End If
                If GWT.UseCustomSurface Then EXCAV_EL = GWT.CustomSurface.Y_Surface(X)
                SVE = MOD_DeepCalculator.SVE(P3.Slabs, MyN, X, MyEL, EXCAV_EL, UatXYZ, ST, MyB, MyW, True, MyU, MySoils, DS, True, False, tempUserCode, True, P3)
                ' Negative effective stress is clamped to zero, so the power term becomes zero for
                ' positive m instead of a power of a negative base.
                SVE = Max(SVE, 0.0#)
                If t0 > 0 Then
                    ' Stress-dependent modulus: rEur·E scaled by (SVE/Pref)^m. Example: SVE =
                    ' 4·Pref with m = 0.5 doubles rEur·E before the depth division.
                    FR(i) = (TempS.rEur * TempS.E * (SVE / TempS.Pref) ^ TempS.m) / Max(1, dZ * i)
                End If
            End If
            t += FR(i)
        Next
        ' Plain average over the nDIV + 1 samples. t is a local Double starting at zero, so
        ' nothing carries over between calls.
        Find_SubgradeModulusAlongVerticalLine = t / (nDIV + 1.0)
    End Function
    ''' <summary>
    ''' Runs a structural check of the strut section for axial force P and bending M, and returns
    ''' the stress ratio. The moment is split into strong- and weak-axis parts by the strut
    ''' rotation. A concrete-filled pipe uses a circular interaction against capacities from
    ''' MOD_Concrete.Pipe_CIRCOL_Mult. Other sections go through Check_Steel_Strut with the ultimate
    ''' code and, when it differs, the allowable code. With PassStressChecksToPileB set, capacities
    ''' and ratio are stored in the support's per-stage arrays. Exceptions are swallowed, and the
    ''' ratio SS holds is returned.
    ''' </summary>
    Function PileStressCheck_STR(ByRef MyN As Integer, ByRef SP As Support, ByRef M As Double, ByRef P As Double, ByRef DS As DesignSection, ByVal MyU As Integer, ByRef PassStressChecksToPileB As Boolean, ByRef iSP As Integer, ByRef P3 As Project3D_Deep) As Double
        Dim SS As New Beam_Check
        SS.IncludeWeight = False
        SS.AnA = SP.Angle

        Dim B As New BeamLoad
        Dim LL As String
        Dim i As Integer
        Dim TS As Slab
        Dim Mnew As Double, Pnew As Double
        Try
            i = SP.Index

            B.P = P
            ' All the section-check coefficients and lengths are set to 1, so only the unbraced
            ' lengths assigned below vary between calls.
            SS.AnA = 0.0
            SS.AnB = 0.0
            SS.Cb = 1.0
            SS.CmX = 1.0
            SS.CmY = 1.0
            SS.Kx = 1.0
            SS.Ky = 1.0
            SS.Lb = 1.0
            SS.Lx = 1.0
            SS.Ly = 1.0

            SS.UseAngleA = True
            SS.AnB = P3.Struts(i).BM.Rotation
            SS.IncludeWeight = False  'as strut text section is entirely contained within strut steel section
            ' With custom unbraced lengths, LuV goes to Lx and LuH to Ly, swapped only at exactly
            ' 90° rotation. Lb is always the shorter of the two.
            If SP.UseCustomUnbraced Then
                If P3.Struts(i).BM.Rotation = 0.0# Then
                    SS.Lx = SP.LuV
                    SS.Ly = SP.LuH
                    SS.Lb = Min(SP.LuV, SP.LuH)
                    B.Mx = M
                    B.Myy = 0.0#
                ElseIf P3.Struts(i).BM.Rotation = 90.0# Then
                    SS.Lx = SP.LuH
                    SS.Ly = SP.LuV
                    SS.Lb = Min(SP.LuV, SP.LuH)
                    B.Mx = 0.0#
                    B.Myy = M
                Else
                    SS.Lx = SP.LuV
                    SS.Ly = SP.LuH
                    SS.Lb = Min(SP.LuV, SP.LuH)
                    ' Any rotation other than exactly 0 or 90 resolves M into absolute components.
                    ' Example: M = 100 at 30° gives Mx = 86.6 and My = 50.
                    B.Mx = Math.Abs(M * Math.Cos(P3.Struts(i).BM.Rotation * Math.PI / 180.0))
                    B.Myy = Math.Abs(M * Math.Sin(P3.Struts(i).BM.Rotation * Math.PI / 180.0))
                End If
            Else
                If P3.Struts(i).BM.Rotation = 0.0# Then
                    B.Mx = M
                    B.Myy = 0.0#
                ElseIf P3.Struts(i).BM.Rotation = 90.0# Then
                    B.Mx = 0.0#
                    B.Myy = M
                Else
                    B.Mx = Math.Abs(M * Math.Cos(P3.Struts(i).BM.Rotation * Math.PI / 180.0))
                    B.Myy = Math.Abs(M * Math.Sin(P3.Struts(i).BM.Rotation * Math.PI / 180.0))
                End If
            End If

            ' The concrete core diameter is the pipe's D minus one wall thickness tP. Pnew, filled
            ' by the call, serves as the axial capacity and the returned Mnew as the moment
            ' capacity.
            If P3.Struts(SP.Index).BM.Type = 1 And P3.Struts(SP.Index).FillWithConcrete Then  ' Pipe is concrete filled
                i = SP.Index
                TS.D = P3.Struts(i).BM.D - P3.Struts(i).BM.tP
                TS.Fc = P3.Struts(i).FcConc
                TS.Fy = P3.Struts(i).BM.Fy
                Mnew = MOD_Concrete.Pipe_CIRCOL_Mult(TS, MyU, P3.Struts(i).BM.tP, P3.Struts(i).BM.D, B.P, False, P3.Struts(i).BM.Fy, 0.0#, Pnew, DS.ProjectInfo)
                SP.Pult(MyN) = Pnew
                SP.PultSTR(MyN) = Pnew

                SS.Pa = Pnew / PileSettings(0).FSallow
                SP.PallSTR(MyN) = Pnew / PileSettings(0).FSallow
                ' Circular interaction of the axial and moment ratios. Example: P/Pnew = 0.6 and
                ' M/Mnew = 0.8 give exactly 1.0.
                SS.StressCheck = Math.Sqrt((B.P / Pnew) ^ 2.0 + (M / Mnew) ^ 2.0)
                SP.StressCheck(MyN) = Math.Round(SS.StressCheck, 3)
            Else
                ' The section is checked first against the ultimate steel code. When the allowable
                ' code differs, a second check runs with the allowable flag set; with one shared
                ' code, the allowable capacity is copied from the ultimate one.
                Check_Steel_Strut(MyN, SS, B, SP, P3.Struts(SP.Index), SteelCodes(DS.MySupportSteelCodeULT), False, False, LL, MyU, iSP, DS.ProjectInfo, False, DS, SP.MyXML(MyN), False, 1.0)
                If PassStressChecksToPileB Then
                    SP.ResultsExist(MyN) = True
                    SP.Pult(MyN) = SS.Pa   ' store compression capacity
                    SP.PultSTR(MyN) = SS.Pa   ' store compression capacity
                End If

                If Not DS.MySupportSteelCodeULT = DS.MySupportSteelCodeALL Then
                    Check_Steel_Strut(MyN, SS, B, SP, P3.Struts(SP.Index), SteelCodes(DS.MySupportSteelCodeALL), False, False, LL, MyU, iSP, DS.ProjectInfo, True, DS, SP.MyXML(MyN), False, 1.0)
                Else
                    SP.PallSTR(MyN) = SP.PultSTR(MyN)
                End If
            End If

            ' Runs for both section paths and writes what SS holds at this point. For the filled
            ' pipe, Pall becomes Pnew/FSallow and the ratio is the interaction value.
            If PassStressChecksToPileB Then   'Store the results of the check as an array in the active support
                SP.ResultsExist(MyN) = True
                SP.Pall(MyN) = SS.Pa   ' store compression capacity
                SP.PallSTR(MyN) = SS.Pa   ' store compression capacity
                SP.StressCheck(MyN) = Math.Round(SS.StressCheck, 3)
            End If
        Catch ex As Exception
        End Try

        ' With PassStressChecksToPileB False the storing block is skipped. The filled-pipe branch
        ' still writes Pult, PultSTR, PallSTR and StressCheck.
        Return SS.StressCheck
    End Function
    ''' <summary>
    ''' Finds the bending moment at which the strut check ratio first reaches 1.0 for a fixed axial
    ''' P. It steps M from zero to an upper bound Mo in Msteps equal steps, then passes the first
    ''' bracketing pair to Find_VALinBetweenX for the moment at ratio 1.0. It returns zero when P
    ''' alone already gives 1.0 or more, when the support is not a strut (Type 2), or when no step
    ''' reaches 1.0.
    ''' </summary>
    Function PileStressCheck_FindMallow(ByRef MyN As Integer, ByRef SP As Support, ByRef STR() As Strut, ByRef M As Double, ByRef P As Double, ByRef DS As DesignSection, ByVal MyU As Integer, ByRef iSP As Integer, ByRef P3 As Project3D_Deep) As Double
        ' Despite its name, FSallow here holds a length conversion (12 by default, ConvLD for unit
        ' systems 2 and up). Asteps is 144 by default, ConvE/ConvAE otherwise. Msteps sets the
        ' number of search steps.
        Dim FSallow As Double = 12.0#
        Dim Asteps As Double = 144.0#
        Dim Msteps As Double = 30.0#
        If MyU >= 2 Then
            FSallow = DS.ProjectInfo.ConvLD
            Asteps = DS.ProjectInfo.ConvE / DS.ProjectInfo.ConvAE
        End If
        Dim M0, M1, M2 As Double, jj As Integer

        Dim i As Integer = SP.Index
        Dim SecModS As Double, dM As Double
        Dim Mo As Double
        Dim P0 As Double
        Dim P1 As Double
        Dim P2 As Double
        Dim ii As Integer

        If SP.Type = 2 Then  'Strut
            ' Takes the largest of Zxx, Zyy, Sxx and Syy, so the search bound Mo comes from the
            ' biggest modulus the section lists.
            SecModS = Math.Max(STR(i).BM.Zxx, STR(i).BM.Zyy)      'cm3 or in3
            SecModS = Math.Max(STR(i).BM.Sxx, SecModS)
            SecModS = Math.Max(STR(i).BM.Syy, SecModS)

            ' Divides by the cube of the length conversion. Example: with the default 12, a
            ' modulus of 1728 becomes 1, and Mo = 1·Fy·144.
            SecModS *= 1.0 / (FSallow ^ 3)
            Mo = SecModS * (STR(i).BM.Fy * Asteps)  '--- Mq
            M0 = 0.0#
            ' Ratio with no moment. A value of 1.0 or more means axial load alone fails the
            ' section.
            P0 = PileStressCheck_STR(MyN, SP, M0, P, DS, MyU, False, iSP, P3)
            If P0 >= 1.0 Then
                PileStressCheck_FindMallow = 0.0#    'if too much compression
            Else
                ' Example: Mo = 300 in 30 steps gives dM = 10, trying 10, 20, … 300. M0 and P0
                ' trail one step behind, so the pair passed on always straddles the crossing.
                dM = Mo / Msteps
                For jj = 1 To Msteps
                    M1 = dM * jj
                    P1 = PileStressCheck_STR(MyN, SP, M1, P, DS, MyU, False, iSP, P3)
                    If P1 >= 1.0 Then
                        PileStressCheck_FindMallow = Find_VALinBetweenX(1.0#, P0, M0, P1, M1)
                        Exit For
                    Else
                        M0 = M1
                        P0 = P1
                    End If
                Next
            End If
        End If
        Return PileStressCheck_FindMallow
    End Function
    ''' <summary>
    ''' Estimates the axial geotechnical capacity of one inclined support by walking nF segments
    ''' down its axis from the base elevation. At each of the nF + 1 stations it finds effective
    ''' vertical stress, horizontal stress as vertical stress times the layer's Ko, unit friction
    ''' and adhesion. It then sums the trapezoidal segment forces times the perimeter DELxS.
    ''' Friction can be capped at its value mSkin widths below the start. A pressured tieback adds
    ''' grout pressure over its fixed length, and struts can add tip bearing. Only struts get a
    ''' perimeter, so other types return zero.
    ''' </summary>
    Public Function PILE_FindAxialCapacity(ByRef MyN As Integer, ByRef MySP As Support, ByRef BaseEl As Double, ByVal MyB As Boring, ByRef MyW As WallInstance, ByRef MyST As Stage, ByRef GWT As GroundWaterStageData, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef nF As Integer, ByRef DS As DesignSection, ByVal LimitSkinB As Boolean, ByVal mSkin As Double, ByRef IncludeEndBearingB As Boolean, ByRef MyU As Integer, ByRef R As RT_Wall, ByRef MyPS As PileSetting, ByRef UseCustomLineMode As Boolean, ByRef Wres As WallResults, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep) As Double
        Dim iSkin(nF) As Double, DELxS As Double
        Dim XP(nF) As Double, ZP(nF) As Double
        Dim Gamma(nF) As Double
        Dim Z(nF) As Double
        Dim R_skin(nF) As Double
        Dim SVGEO(nF) As Double, WatU As Double   'effective wall perimeter
        Dim SVE(nF) As Double   'surchage effects
        Dim TBstatic As Double, cU(nF) As Double
        Dim tempS As Soil, tempS2 As Soil
        Dim cs, FRs As Double
        Dim TB As Tieback, DFR_steel As Double
        ' DFRPsteel is stored as a percent (66 by default), so 0.66 multiplies the friction angle
        ' before its tangent. φ = 30° gives tan(19.8°) = 0.360.
        DFR_steel = MyPS.DFRPsteel / 100.0

        ' TB takes P3.Tiebacks(0), so at least one tieback must exist. Its adhesion and multiplier
        ' switches are overwritten from MyPS, so MOD_DeepCalculator.TB_Adhesion works from the
        ' pile settings. IsPressured and Pressure are read from the tieback as it stands.
        TB = P3.Tiebacks(0)

        TB.UseAdhesionFactors = MyPS.UseAdhesionFactors
        TB.UseDFR_mult = MyPS.UseDFR_mult
        TB.UseC_mult = MyPS.UseC_mult
        TB.UserGeoCap = False
        TB.Clim1 = MyPS.Clim1
        TB.Clim2 = MyPS.Clim2
        TB.aC1 = MyPS.aC1
        TB.aC2 = MyPS.aC2
        TB.Cmult = MyPS.Cmult
        TB.DFRmult = MyPS.DFRmult
        Dim convC As Double = 1000.0#  '[psf]
        convC = DS.ProjectInfo.ConvC
        Dim aR As Double   'Angle in [radians}
        Dim bc As Double
        Dim ConvG As Double = DS.ProjectInfo.ConvG
        Dim CONV_L As Double = DS.ProjectInfo.ConvLD
        ' Unit system 1 uses a length divisor of 12 and a cohesion divisor of 1000. Unit system 2
        ' uses 100 and 1. Other unit codes keep the ProjectInfo values read just above.
        Select Case MyU
            Case 1
                CONV_L = 12.0#   'inches
                convC = 1000.0#  '[psf]
                bc = 0.012
                ConvG = 0.001
            Case 2
                CONV_L = 100.0#   'meters
                convC = 1.0#  'kpa
                bc = 0.01
                ConvG = 1.0#
                bc = DS.ProjectInfo.ConvC
                If MyU = 5 Then bc *= 10000.0#
        End Select
        Dim j As Integer, jj As Integer, i As Integer
        aR = MySP.Angle * Math.PI / 180.0  'Pile or Tieback Angle
        ' DELxS is the perimeter divided by CONV_L: 2(D + bf) for BM.Type 0 and πD for a pipe
        ' (Type 1). Example: a pipe with D = 24 in unit system 1 gives 24π/12 = 6.28.
        If MySP.Type = 2 Then    'the support is a strut
            j = MySP.Index
            If P3.Struts(MySP.Index).BM.Type = 0 Then DELxS = (P3.Struts(j).BM.D + P3.Struts(j).BM.bf) * 2.0 / CONV_L   '[L/L]
            If P3.Struts(MySP.Index).BM.Type = 1 Then DELxS = P3.Struts(j).BM.D * Math.PI / CONV_L     '[L/L]
        End If
        ' When the support point lies above BaseEl, the first station slides down the support axis
        ' to BaseEl. ZP(0) becomes min(Z, BaseEl), and X moves back by the drop times tan(90° -
        ' angle), so a vertical support keeps its X.
        XP(0) = MySP.X - Max(MySP.Z - BaseEl, 0.0#) * Math.Tan(PI / 2.0 - aR)
        ZP(0) = MySP.Z - Max(MySP.Z - BaseEl, 0.0#)
        Dim EXCAV_EL As Double
        Dim UatXYZ As Double
        'calculate skin friction for a given interval---
        EXCAV_EL = Water_EL(MyN, GWT, XP(0), MyW.X)
        UatXYZ = Water_UatXYZ(MyN, GWT, MyW, MyST, MyST, XP(0), ZP(0), 0.0#, MyU, DS.ProjectInfo, DS, Wres, P3)
        SVGEO(0) = MOD_DeepCalculator.SVE(P3.Slabs, MyN, XP(0), ZP(0), EXCAV_EL, UatXYZ, MyST, MyB, MyW, True, MyU, MySoils, DS, R, UseCustomLineMode, tempUserCode, True, P3)
        ' Despite its name, SVE holds the perimeter DELxS at every station. The trapezoid in the
        ' loop multiplies unit resistance by it.
        SVE(0) = DELxS
        Dim DL As Double
        ' Segment length. A pressured tieback uses only its free length, since its fixed length is
        ' covered by the pressure term; otherwise free plus fixed. Example: Lfix 10, Lfree 20 and
        ' nF 30 give DL = 1.
        If TB.IsPressured Then
            DL = MySP.Lfree / nF
        Else
            DL = (MySP.Lfix + MySP.Lfree) / nF
        End If
        'static first value
        Dim MY_Yexc As Double = Y_Surface(MyN, MySP.X, MyST, MyW, P3, False)
        ' TBstatic is the cap depth. It lies mSkin·DELxS/π·sin(angle) below the lower of the first
        ' station and the level Y_Surface returns at the support's X. For a pipe, DELxS/π is the
        ' converted diameter, so mSkin = 20 and D = 0.5 on a vertical support give a cap 10 below.
        If LimitSkinB Then
            TBstatic = Min(ZP(0), MY_Yexc) - mSkin * DELxS * Math.Sin(aR) / PI
        End If
        Dim Tempstring As String
        If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, XP(0), DS, MyB, MySoils, P3)
        tempS = SoilAt_XYZ(MyN, XP(0), ZP(0), MyST, MyB, MyW, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3)
        Dim lay As Integer = LayerAt_XYZ(MyN, XP(0), ZP(0), MyST, MyB, MyW, DS, False, P3.Soils, P3)
        If lay >= 0 Then
            R_skin(0) = SVGEO(0) * MyB.MyLayers(lay).Ko
        Else
            R_skin(0) = 0.0#
        End If
        Dim RT, RL As Double
        RT = (Math.Abs(SVGEO(0) * Math.Cos(aR)) + Math.Abs(R_skin(0) * Math.Sin(aR)) + Math.Abs(R_skin(0) * Math.Sin(aR))) / 2.0
        iSkin(0) = RT * Math.Tan(DFR_steel * tempS.FR * PI / 180.0) + tempS.c / convC
        Dim Cmult, DFRmult As Double
        If TB.UseC_mult Then Cmult = TB.Cmult Else Cmult = 1.0
        If TB.UseDFR_mult Then DFRmult = TB.DFRmult Else DFRmult = 1.0
        Dim COHhs, H1, W1, W2, SVEstatic, cUstatic As Double
        ' cUstatic is the unit friction plus adhesion at TBstatic, computed with the same Ko, DFR
        ' and adhesion rules as the stations. It is only set when LimitSkinB is on.
        If LimitSkinB Then
            j = 0
            EXCAV_EL = Water_EL(MyN, GWT, XP(j), MyW.X)
            UatXYZ = Water_UatXYZ(MyN, GWT, MyW, MyST, MyST, XP(j), TBstatic, 0.0#, MyU, DS.ProjectInfo, DS, Wres, P3)
            If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, XP(j), DS, MyB, MySoils, P3)
            SVEstatic = MOD_DeepCalculator.SVE(P3.Slabs, MyN, XP(j), TBstatic, EXCAV_EL, UatXYZ, MyST, MyB, MyW, True, MyU, MySoils, DS, R, False, tempUserCode, True, P3)
            SVE(j) = SVE(0)
            tempS2 = SoilAt_XYZ(MyN, XP(j), TBstatic, MyST, MyB, MyW, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3)
            Dim layS As Integer = LayerAt_XYZ(MyN, XP(j), TBstatic, MyST, MyB, MyW, DS, False, P3.Soils, P3)
            If layS >= 0 Then
                RL = SVEstatic * MyB.MyLayers(layS).Ko
            Else
                RL = 0.0#
            End If
            COHhs = 1.0#
            If tempS2.c > 0 Then
                If TB.UseAdhesionFactors Then COHhs = MOD_DeepCalculator.TB_Adhesion(TB, tempS2.c / convC)
            End If
            H1 = RL
            W1 = DFRmult * H1 * Math.Tan(DFR_steel * tempS2.FR * PI / 180.0)  '[Geo Code]
            W2 = COHhs * Cmult * tempS2.c / convC   '[Geo Code]
            cUstatic = W1 + W2
        End If
        ' Station 0 uses the same friction and adhesion formulas as the loop stations and forms
        ' the upper end of the first trapezoid.
        j = 0
        EXCAV_EL = Water_EL(MyN, GWT, XP(j), MyW.X)
        UatXYZ = Water_UatXYZ(MyN, GWT, MyW, MyST, MyST, XP(j), ZP(j), 0.0#, MyU, DS.ProjectInfo, DS, Wres, P3)
        If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, XP(j), DS, MyB, MySoils, P3)
        SVGEO(j) = MOD_DeepCalculator.SVE(P3.Slabs, MyN, XP(j), ZP(j), EXCAV_EL, UatXYZ, MyST, MyB, MyW, True, MyU, MySoils, DS, R, False, tempUserCode, True, P3)
        SVE(j) = SVE(0)
        tempS2 = SoilAt_XYZ(MyN, XP(j), ZP(j), MyST, MyB, MyW, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3)
        lay = LayerAt_XYZ(MyN, XP(j), ZP(j), MyST, MyB, MyW, DS, False, P3.Soils, P3)
        If lay >= 0 Then
            R_skin(j) = SVGEO(j) * MyB.MyLayers(lay).Ko
        Else
            R_skin(j) = 0.0#
        End If
        COHhs = 1.0#
        If tempS2.c > 0 Then
            If TB.UseAdhesionFactors Then COHhs = MOD_DeepCalculator.TB_Adhesion(TB, tempS2.c / convC)
        End If
        RT = R_skin(j)
        iSkin(j) = DFRmult * RT * Math.Tan(DFR_steel * tempS2.FR * PI / 180.0)  '[Geo Code]
        cU(j) = COHhs * Cmult * tempS2.c / convC     '[Geo Code]
        For jj = 1 To nF
            ' this code is different from tension tiebacks
            XP(jj) = XP(0) - DL * Math.Cos(aR) * jj
            ZP(jj) = ZP(0) - DL * Math.Sin(aR) * jj
            EXCAV_EL = Water_EL(MyN, GWT, XP(jj), MyW.X)
            UatXYZ = Water_UatXYZ(MyN, GWT, MyW, MyST, MyST, XP(jj), ZP(jj), 0.0#, MyU, DS.ProjectInfo, DS, Wres, P3)
            If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, XP(jj), DS, MyB, MySoils, P3)
            SVGEO(jj) = MOD_DeepCalculator.SVE(P3.Slabs, MyN, XP(jj), ZP(jj), EXCAV_EL, UatXYZ, MyST, MyB, MyW, True, MyU, MySoils, DS, True, False, tempUserCode, True, P3)
            SVE(jj) = SVE(0)
            tempS2 = SoilAt_XYZ(MyN, XP(jj), ZP(jj), MyST, MyB, MyW, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3)

            lay = LayerAt_XYZ(MyN, XP(jj), ZP(jj), MyST, MyB, MyW, DS, False, P3.Soils, P3)
            ' A negative layer index gives zero horizontal stress, so that station contributes
            ' adhesion only.
            If lay >= 0 Then
                R_skin(jj) = SVGEO(jj) * MyB.MyLayers(lay).Ko
            Else
                R_skin(jj) = 0.0#
            End If
            COHhs = 1.0#
            ' Adhesion comes from TB_Adhesion with the limits copied from MyPS, applied to
            ' cohesion already divided by convC.
            If tempS2.c > 0 Then
                If TB.UseAdhesionFactors Then COHhs = MOD_DeepCalculator.TB_Adhesion(TB, tempS2.c / convC)
            End If
            RT = R_skin(jj)
            ' Unit friction is DFRmult·σh·tan(DFR_steel·φ), and adhesion is COHhs·Cmult·c/convC.
            ' COHhs stays 1 unless the soil has cohesion and adhesion factors are on. Example: σh
            ' = 10, φ = 30°, DFR 0.66, multipliers 1 and c = 0 give 3.60.
            iSkin(jj) = DFRmult * RT * Math.Tan(DFR_steel * tempS2.FR * PI / 180.0)  '[Geo Code]
            cU(jj) = COHhs * Cmult * tempS2.c / convC     '[Geo Code]

            ' Trapezoidal mean of unit resistance times perimeter at the two ends of segment jj,
            ' multiplied by DL.
            WatU = DL * ((iSkin(jj - 1) + cU(jj - 1)) * SVE(jj - 1) + (iSkin(jj) + cU(jj)) * SVE(jj)) / 2.0

            If LimitSkinB Then
                ' Each segment is capped at DL·perimeter·cUstatic, so deeper stations add no more
                ' per length than the cap depth allows.
                WatU = Min(WatU, DL * DELxS * cUstatic)
            End If
            PILE_FindAxialCapacity += WatU
        Next
        ' Pressured tiebacks add perimeter × pressure × fixed length × bc, with bc set by the unit
        ' system above.
        If TB.IsPressured Then
            PILE_FindAxialCapacity += DELxS * TB.Pressure * MySP.Lfix * bc
        End If
        Dim PileWidth As Double
        ' Tip width is perimeter/π, the converted diameter for a pipe, and it serves as both
        ' footing dimensions in the bearing equation.
        PileWidth = DELxS / PI
        Dim TIPbearing, TB_bearing, FpileAxial, bearing2 As Double
        If IncludeEndBearingB Then
            ' i is the last station, nF. The tip uses the last soil sampled (tempS2), its adhesion
            ' cU(nF), and the smaller of the cap-depth and tip vertical stresses.
            i = cU.GetUpperBound(0)
            TIPbearing = tempS2.gt * ConvG
            With New Footing(False)  ' needed to get access to bearing capacity equation
                TB_bearing = .BearingCapacityEquation_qU(MyScratch, PileWidth, PileWidth, False, True, (BaseEl - TBstatic), 0.0#, TIPbearing, cU(i), tempS2.FR, Min(SVEstatic, SVGEO(i)), 0.0#, 0.0#, 0.0#, 1.0#, MyST.Bearing_Capacity_Equation)
                If MySP.Type = 2 Then   'the support is a strut
                    j = MySP.Index
                    ' Tip area: the gross area A for an H-type strut. For a pipe it is the full
                    ' circle when plugged, otherwise the steel annulus between D and D - 2tP. All
                    ' are divided by CONV_L².
                    If P3.Struts(MySP.Index).BM.Type = 0 Then FpileAxial = P3.Struts(j).BM.A / (CONV_L ^ 2.0)
                    If P3.Struts(MySP.Index).BM.Type = 1 Then
                        If MyPS.PlugInPipes = True Then  '-----------plugged
                            FpileAxial = (P3.Struts(j).BM.D ^ 2.0) * PI / (4.0 * (CONV_L ^ 2.0))
                        Else    '-------------not plugged
                            FpileAxial = ((P3.Struts(j).BM.D ^ 2.0) - ((P3.Struts(j).BM.D - P3.Struts(j).BM.tP * 2.0) ^ 2.0)) * PI / (4.0 * (CONV_L ^ 2.0))
                        End If
                    End If
                    bearing2 = FpileAxial * TB_bearing ' actual area of tip
                End If
                PILE_FindAxialCapacity += bearing2
            End With
        End If
    End Function
    ''' <summary>
    ''' Bearing factor Nq for EQ = -1 in the form tan²(45° + φ/2)·e^(π·tanφ). Example: φ = 30° gives
    ''' 3 · 6.13 = 18.4.
    ''' </summary>
    Function PILE_Nq(ByRef FR As Double, ByRef EQ As Integer) As Double
        Dim RFR As Double
        RFR = FR * PI / 180.0#
        Select Case EQ
            Case -1 '----Vesic
                PILE_Nq = (Math.Tan(PI / 4.0# + RFR / 2.0#) ^ 2.0#) * Math.Exp(PI * Math.Tan(RFR))
            Case 0 '----OLD DEEPEX
            Case 1 '----ELM
        End Select
    End Function
    ''' <summary>
    ''' Nc for EQ = -1 is (Nq - 1)·cot φ, with Nq from Footing.FOOT_Nq. At φ = 0 the cotangent form
    ''' cannot be evaluated, and 5.14 is returned instead. Example: Nq = 18.4 at 30° gives 17.4 ·
    ''' 1.732 = 30.1.
    ''' </summary>
    Function PILE_Nc(ByRef FR As Double, ByRef EQ As Integer) As Double
        Dim RFR As Double
        Dim dCalc As Double
        Dim TempFoot As Footing
        RFR = FR * PI / 180.0#
        If FR = 0.0# Then PILE_Nc = 5.14
        Select Case EQ
            Case -1 '----Vesic
                TempFoot = New Footing(False)
                dCalc = TempFoot.FOOT_Nq(FR)
                If FR <> 0.0# Then PILE_Nc = (dCalc - 1.0#) * Math.Cos(RFR) / Math.Sin(RFR)
            Case 0 '----OLD DEEPEX
            Case 1 '----ELM
        End Select
        Return PILE_Nc
    End Function
    ''' <summary>
    ''' Fills the per-node design compression and tension axial loads for stage MyN on wall Windex.
    ''' The same summing routine runs once in compression mode and once in uplift mode. When wall
    ''' axial loading is off for the stage in staging 0, both rows are zeroed so no earlier values
    ''' remain.
    ''' </summary>
    Public Sub Calc_Pile_Axial_CompressionAndTension(ByRef DS As DesignSection, ByRef tempC As General_SoilCode, ByRef MyN As Integer, ByRef Windex As Integer, ByRef check_uplift As Boolean, ByRef P3 As Project3D_Deep)
        Dim A(), b() As Double
        Dim ii As Integer
        ' ReDim gives zero-filled arrays, which the accumulating routines use as their starting
        ' point.
        ReDim A(DS.Staging(Windex).Wres.Nd)
        ReDim b(DS.Staging(Windex).Wres.Nd)
        If DS.Staging(0).S(MyN).UseWallAxial Then
            calc_total_pile_axial(DS, A, tempC, MyN, Windex, False, P3)
            calc_total_pile_axial(DS, b, tempC, MyN, Windex, True, P3)

            For ii = 0 To DS.Staging(Windex).Wres.Nd
                DS.Staging(Windex).Wres.PdesignComp(ii, MyN) = A(ii)
                DS.Staging(Windex).Wres.PdesignTension(ii, MyN) = b(ii)
            Next
        Else
            For ii = 0 To DS.Staging(Windex).Wres.Nd
                DS.Staging(Windex).Wres.PdesignComp(ii, MyN) = 0.0
                DS.Staging(Windex).Wres.PdesignTension(ii, MyN) = 0.0
            Next
        End If
    End Sub
    ''' <summary>
    ''' Sums three sources into P in order: support reactions, distributed surcharges and vertical
    ''' line loads. Each runs in its own handler, so a failure in one leaves the others'
    ''' contributions in place. P is only added to, so it must start zeroed.
    ''' </summary>
    Public Sub calc_total_pile_axial(ByRef DS As DesignSection, ByRef P() As Double, ByRef tempC As General_SoilCode, ByRef MyN As Integer, ByRef Windex As Integer, ByRef check_uplift As Boolean, ByRef P3 As Project3D_Deep)
        ' find total force on pile (actually strut or tieback in DeepEx) ignoring axial capacity

        'first calculate the Pile_PAXIAL due to supports that are not slabs

        Try
            Calc_PileAxialSupports(MyN, DS.Staging(Windex).Wres, P, DS.Supports, Windex, tempC, check_uplift, P3)
        Catch ex As Exception
        End Try
        ' now consider surcharge loads
        'line loads
        Try
            Calc_Pile_PAXIAL_VerticalSurcharge(DS.Surcharges, P, MyN, DS.Staging(Windex).Wres, Windex, tempC, check_uplift)
        Catch ex As Exception
        End Try
        ' now consider vertical line loads
        Try
            Calc_Pile_PAXIAL_VerticalLineLoads(DS.LineLoads, P, DS.Staging(Windex).Wres, Windex, MyN, tempC, check_uplift)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Adds the vertical component of each support active in stage MyN and attached to wall Windex,
    ''' as start or end wall. The component goes to every node at or below the support's elevation,
    ''' scaled by wall spacing over support spacing. Tiebacks, struts and anchors share one rule,
    ''' slabs use their own vertical reaction, and Types 1 and 4 add nothing. Example: Fx = 100 at
    ''' 30° gives 50, and wall spacing 2 over support spacing 4 adds 25 at each node below.
    ''' </summary>
    Public Sub Calc_PileAxialSupports(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef P() As Double, ByRef MySP As List(Of Support), ByRef Windex As Integer, ByRef tempC As General_SoilCode, ByRef check_uplift As Boolean, ByRef P3 As Project3D_Deep)
        Dim i, j, jj As Integer, MySS As Double, A, MyGamma As Double
        Dim MyPP, MyQQ As Double
        jj = MySP.Count - 1
        Dim MyFLAG As Boolean
        Dim Fdwn As Double = tempC.S(0).F_DriveEarth
        Dim fup As Double
        ' Water factor for slab reactions: F_WaterDR when checking uplift, F_WaterRES otherwise.
        If check_uplift Then fup = tempC.S(0).F_WaterDR Else fup = tempC.S(0).F_WaterRES
        For j = 0 To jj
            If MySP(j).IsActive(MyN) Then
                If (Windex = MySP(j).WallIndex) Or (Windex = MySP(j).WallIndexEnd) Then
                    For i = 0 To MyW.Nd
                    If MyW.EL(i) <= MySP(j).Z Then
                        Select Case MySP(j).Type
                            Case 0 'tieback
                                ' Dividing by F_DriveEarth reduces only the component acting
                                ' against the checked direction. That means negative components in
                                ' the compression check and positive ones in the uplift check.
                                ' Example: with F_DriveEarth = 1.35, a -27 becomes -20.
                                If Not check_uplift Then   '    compression is down 
                                    A = MySP(j).Angle * Math.PI / 180.0
                                    MySS = MySP(j).Fx(MyN) * Math.Sin(A)
                                    If MySS < 0.0# Then MySS /= Fdwn
                                    P(i) += MySS * MyW.S / MySP(j).S
                                Else
                                    A = MySP(j).Angle * Math.PI / 180.0
                                    MySS = MySP(j).Fx(MyN) * Math.Sin(A)
                                    If MySS > 0.0# Then MySS /= Fdwn
                                    P(i) += MySS * MyW.S / MySP(j).S
                                End If
                            Case 1 'pile
                            Case 2 'strut
                                If Not check_uplift Then   '    compression is down 
                                    A = MySP(j).Angle * Math.PI / 180.0
                                    MySS = MySP(j).Fx(MyN) * Math.Sin(A)
                                    If MySS < 0.0# Then MySS /= Fdwn
                                    P(i) += MySS * MyW.S / MySP(j).S
                                Else
                                    A = MySP(j).Angle * Math.PI / 180.0
                                    MySS = MySP(j).Fx(MyN) * Math.Sin(A)
                                    If MySS > 0.0# Then MySS /= Fdwn
                                    P(i) += MySS * MyW.S / MySP(j).S
                                End If
                            Case 3 'Slab - vertical Component of reaction
                                MySS = SlabSupportVerticalReaction(MySP(j), MyN, MyPP, MyQQ, P3.DesignSections(0).ProjectInfo, fup, P3)
                                P(i) += MySS * MyW.S / MySP(j).S
                            Case 4 'WALLTOTAL--where to compute
                            Case 5 'anchor
                                If Not check_uplift Then   '    compression is down 
                                    A = MySP(j).Angle * Math.PI / 180.0
                                    MySS = MySP(j).Fx(MyN) * Math.Sin(A)
                                    If MySS < 0.0# Then MySS /= Fdwn
                                    P(i) += MySS * MyW.S / MySP(j).S
                                Else
                                    A = MySP(j).Angle * Math.PI / 180.0
                                    MySS = MySP(j).Fx(MyN) * Math.Sin(A)
                                    If MySS > 0.0# Then MySS /= Fdwn
                                    P(i) += MySS * MyW.S / MySP(j).S
                                End If
                        End Select
                    End If
                    Next
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds vertical surcharge strips on wall nWINDEX that are active in stage MyN. Top and bottom
    ''' elevations come from the strip's two ends in either order; V1 is the load times wall spacing
    ''' at the top, V2 at the bottom. Nodes inside the strip get a trapezoid-based increment, and
    ''' nodes below it get the full bottom value V2. Load factors come from SetSoilCaseLoadFactors
    ''' by surcharge type. Strips with equal end elevations add nothing, and an exception ends the
    ''' loop keeping what was added so far.
    ''' </summary>
    Public Sub Calc_Pile_PAXIAL_VerticalSurcharge(ByRef S As List(Of Surcharge), ByRef P() As Double, ByRef MyN As Integer, ByRef MyW As WallResults, ByRef nWINDEX As Integer, ByRef tempC As General_SoilCode, ByRef check_uplift As Boolean)
        If S.Count = 0 Then Exit Sub
        Dim i, j As Integer
        Dim dP1, V1, V2, Vavg, ELtop, ELbot, TempFactor As Double
        Dim F1, F2 As Double

        Try
            For i = 0 To S.Count - 1
                If S(i).WallIndex = nWINDEX And S(i).IsOnWall And S(i).IsActive(MyN) Then
                    ELtop = Max(S(i).Z(0, MyN), S(i).Z(1, MyN))
                    ELbot = Min(S(i).Z(0, MyN), S(i).Z(1, MyN))
                    If S(i).Z(0, MyN) > S(i).Z(1, MyN) Then
                        V1 = S(i).qZ(0, MyN) * MyW.S
                        V2 = S(i).qZ(1, MyN) * MyW.S
                        dP1 = (V2 - V1) / (ELbot - ELtop)
                    ElseIf S(i).Z(0, MyN) < S(i).Z(1, MyN) Then
                        V1 = S(i).qZ(1, MyN) * MyW.S
                        V2 = S(i).qZ(0, MyN) * MyW.S
                        dP1 = (V2 - V1) / (ELbot - ELtop)
                    End If
                    ' The sign of the average picks the factor. Under uplift, a negative average
                    ' takes F1 and a positive one F2; the compression check reverses this.
                    Vavg = (V1 + V2) / 2.0
                    SetSoilCaseLoadFactors(S(i).Type, tempC.S(0), F1, F2)
                    If check_uplift Then
                        If Vavg < 0.0# Then TempFactor = F1 Else TempFactor = F2
                    Else
                        If Vavg < 0.0# Then TempFactor = F2 Else TempFactor = F1
                    End If

                    If ELbot <> ELtop Then  'vertical strip
                        For j = 1 To MyW.Nd()
                            If MyW.EL(j) < ELtop And MyW.EL(j) >= ELbot Then
                                ' Increment per node: the node spacing EL(j+1) - EL(j) times (2·V1
                                ' + dP1·(ELtop - EL(j)))/2, where dP1 is the change in load per
                                ' unit elevation. Example: V1 = 10 and V2 = 20 from ELtop 10 to
                                ' ELbot 0 give dP1 = -1. A node at EL 5 then uses (20 - 5)/2 = 7.5
                                ' times the spacing.
                                P(j) += TempFactor * (MyW.EL(j + 1) - MyW.EL(j)) * (2.0 * V1 + dP1 * (ELtop - MyW.EL(j))) / 2.0
                            ElseIf MyW.EL(j) < ELbot Then
                                P(j) += V2 * TempFactor
                            End If
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Adds each active vertical line load on wall nWINDEX, Pz times wall spacing times a factor,
    ''' to every node at or below its elevation. As with surcharges, the factor depends on the
    ''' load's sign and on whether uplift is being checked.
    ''' </summary>
    Public Sub Calc_Pile_PAXIAL_VerticalLineLoads(ByRef L As List(Of LineLoad), ByRef P() As Double, ByRef MyW As WallResults, ByRef nWINDEX As Integer, ByRef MyN As Integer, ByRef tempC As General_SoilCode, ByRef check_uplift As Boolean)
        If L.Count = 0 Then Exit Sub
        Dim i, j As Integer
        Dim V1, TempF As Double
        Dim FZzP, FZzN As Double

        Try
            For j = 0 To L.Count - 1
                If L(j).WallIndex = nWINDEX And L(j).IsOnWall And L(j).IsActive(MyN) Then
                    SetSoilCaseLoadFactors(L(j).Type, tempC.S(0), FZzP, FZzN)
                    V1 = L(j).Pz(MyN)
                    If check_uplift Then
                        If V1 < 0.0# Then TempF = FZzP Else TempF = FZzN
                    Else
                        If V1 < 0.0# Then TempF = FZzN Else TempF = FZzP
                    End If
                    For i = 0 To MyW.Nd
                        If MyW.EL(i) <= L(j).Z(MyN) Then P(i) += (L(j).Pz(MyN) * MyW.S * TempF)
                    Next
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Parameters for pile axial and skin-friction calculations, plus the wall axial capacity
    ''' routines that read them. Friction ratios are percents, and TensionRP scales compression
    ''' friction for tension. Clim and aC define the adhesion curve, and the IgnoreResistance
    ''' constants select which skin is dropped near the excavation. Instances persist in a
    ''' line-based text format and as XML.
    ''' </summary>
    Public Class PileSetting
        ''' <summary>
        ''' Percent of the soil friction angle used at the interface for steel and concrete
        ''' surfaces; the routines divide by 100.
        ''' </summary>
        Public DFRPsteel As Double
        Public DFRPconc As Double
        Public LimitSkinFriction As Boolean
        Public mSkin As Double
        ''' <summary>
        ''' Fraction of compression friction used in tension (0.5 by default). It is also the
        ''' divisor of FSallow for the default tension factor.
        ''' </summary>
        Public TensionRP As Double

        Public UseDFR_mult As Boolean   'true for piles
        Public DFRmult As Double
        Public UseC_mult As Boolean    'true for piles
        Public Cmult As Double
        Public UseAdhesionFactors As Boolean    'true for piles
        ''' <summary>
        ''' Adhesion curve: factor aC1 for cohesion up to Clim1, aC2 from Clim2 up, and linear in
        ''' between (see AdhesionFactor).
        ''' </summary>
        Public Clim1, aC1, Clim2, aC2 As Double

        Public IncludeEndBearing As Boolean  'true for piles
        Public PlugInPipes As Boolean
        Public UseFullTip As Boolean    'usually false for piles
        Public FSallow As Double
        Public FSeq As Double  'equilibrium safety factor for piles
        Public FSbear As Double  'tip bearing safety factor
        Public UseBonds As Boolean
        ''' <summary>
        ''' Holds one of the four IgnoreResistance constants. DepthIgnoreRES is the depth below the
        ''' surface used by IgnoreResistance_ToDepthBelowEXC.
        ''' </summary>
        Public IgnoreResistanceAboveEXC_TYPE As Integer
        Public Const IgnoreResistance_FALSE As Integer = 0, IgnoreResistance_AboveEXC As Integer = 1, IgnoreResistance_CIRIA As Integer = 2, IgnoreResistance_ToDepthBelowEXC As Integer = 3
        Public AddLoadAboveEXC As Boolean
        Public DepthIgnoreRES As Double
        'Standard Pile Settings

        Public Sub New(ByVal MyU As Integer)
            ' Cohesion limits depend on MyU: 1000 and 2000 for unit system 1, 80 and 160 for
            ' systems 2 and up. Any other value leaves them at zero. UseBonds and DepthIgnoreRES
            ' keep their type defaults, False and 0.
            DFRPsteel = 66.0#
            DFRPconc = 80.0#
            LimitSkinFriction = True
            mSkin = 20.0#
            TensionRP = 0.5 '----------usually 50%

            UseC_mult = False
            UseDFR_mult = False
            Cmult = 1.0#
            DFRmult = 1.0#
            FSallow = 3.0
            FSeq = 2.0
            FSbear = 3.0
            UseAdhesionFactors = True
            Select Case MyU
                Case 1
                    aC1 = 0.8
                    aC2 = 0.5
                    Clim1 = 1000.0#
                    Clim2 = 2000.0#
                Case Is >= 2
                    aC1 = 0.8
                    aC2 = 0.5
                    Clim1 = 80.0#
                    Clim2 = 160.0#
            End Select

            UseAdhesionFactors = True
            IncludeEndBearing = True
            LimitSkinFriction = True
            PlugInPipes = True
            UseFullTip = False

            IgnoreResistanceAboveEXC_TYPE = IgnoreResistance_AboveEXC
            AddLoadAboveEXC = False
        End Sub
        ''' <summary>
        ''' Writes the settings as lines of DIVS-separated values, appending later lines only when
        ''' MyVER reaches their threshold. StringToPileSetting must read the same fields in the same
        ''' order under the same version gates.
        ''' </summary>
        Public Function PileSettingToString(ByRef DIVS As String, ByVal MyVER As Double) As String
            'note no longer using wall connection code from deepex now using from project settings
            PileSettingToString += UseAdhesionFactors & DIVS & aC1 & DIVS & aC2 & DIVS & Clim1 & DIVS & Clim2 & DIVS & UseC_mult & DIVS & Cmult & vbNewLine
            PileSettingToString += UseDFR_mult & DIVS & DFRmult & DIVS & DFRPconc & DIVS & DFRPsteel & vbNewLine 'conc added
            PileSettingToString += FSallow & DIVS & FSeq & vbNewLine
            PileSettingToString += IncludeEndBearing & DIVS & LimitSkinFriction & DIVS & mSkin & DIVS & TensionRP & DIVS & UseFullTip & DIVS & PlugInPipes & vbNewLine
            If MyVER >= 9.056 Then PileSettingToString += FSbear & vbNewLine
            If MyVER >= 10.008 Then PileSettingToString += UseBonds & vbNewLine
            If MyVER >= 12.63 Then
                Dim tempbool As Boolean
                ' From version 12.63 a boolean is stored that is True for any mode at or above
                ' IgnoreResistance_AboveEXC. The exact mode follows on the 17.05 line.
                If Me.IgnoreResistanceAboveEXC_TYPE >= IgnoreResistance_AboveEXC Then tempbool = True
                PileSettingToString += tempbool & DIVS & Me.AddLoadAboveEXC & vbNewLine
            End If
            If MyVER >= 17.05 Then PileSettingToString += IgnoreResistanceAboveEXC_TYPE & DIVS & DepthIgnoreRES & vbNewLine
        End Function
        ''' <summary>
        ''' Parses text written by PileSettingToString into P, starting at index n and moving n past
        ''' each value. The cursor adds 1 after a DIVS field and 2 after a line-ending field, so it
        ''' expects a one-character DIVS and a two-character vbNewLine. Older versions get defaults
        ''' for missing fields: FSbear copies FSallow, UseBonds becomes True, skin above the
        ''' excavation is ignored, and no load is added. P is filled, not Me.
        ''' </summary>
        Public Sub StringToPileSetting(ByRef e As String, ByRef n As Integer, ByRef P As PileSetting, ByRef DIVS As String, ByRef MyVER As Double)
            'Note: No longer using Wall Connection code from DEEPEX.  Now using global PROJECT SETTING
            '       in MOD_MAIN
            Dim v As Integer = e.IndexOf(DIVS, n)
            Dim x As String = e.Substring(n, v - n)
            P.UseAdhesionFactors = CBool(x)
            n += x.Length + 1
            v = e.IndexOf(DIVS, n)
            x = e.Substring(n, v - n)
            P.aC1 = CDbl(x)
            n += x.Length + 1
            v = e.IndexOf(DIVS, n)
            x = e.Substring(n, v - n)
            P.aC2 = CDbl(x)
            n += x.Length + 1
            v = e.IndexOf(DIVS, n)
            x = e.Substring(n, v - n)
            P.Clim1 = CDbl(x)
            n += x.Length + 1
            v = e.IndexOf(DIVS, n)
            x = e.Substring(n, v - n)
            P.Clim2 = CDbl(x)
            n += x.Length + 1
            v = e.IndexOf(DIVS, n)
            x = e.Substring(n, v - n)
            P.UseC_mult = CBool(x)
            n += x.Length + 1
            v = e.IndexOf(vbNewLine, n)
            x = e.Substring(n, v - n)
            P.Cmult = CDbl(x)
            n += x.Length + 2

            v = e.IndexOf(DIVS, n)
            x = e.Substring(n, v - n)
            P.UseDFR_mult = CBool(x)
            n += x.Length + 1
            v = e.IndexOf(DIVS, n)
            x = e.Substring(n, v - n)
            P.DFRmult = CDbl(x)
            n += x.Length + 1
            v = e.IndexOf(DIVS, n)
            x = e.Substring(n, v - n)
            P.DFRPconc = CDbl(x)
            n += x.Length + 1
            ' Files up to version 9.051 have the concrete ratio reset to 80 after it is read.
            If MyVER <= 9.051 Then P.DFRPconc = 80.0     'reset to default of concrete wall friction ratio if read prior to version 9.051
            v = e.IndexOf(vbNewLine, n)
            x = e.Substring(n, v - n)
            P.DFRPsteel = CDbl(x)
            n += x.Length + 2
            v = e.IndexOf(DIVS, n)
            x = e.Substring(n, v - n)
            P.FSallow = CDbl(x)
            n += x.Length + 1
            v = e.IndexOf(vbNewLine, n)
            x = e.Substring(n, v - n)
            P.FSeq = CDbl(x)
            n += x.Length + 2
            v = e.IndexOf(DIVS, n)
            x = e.Substring(n, v - n)
            P.IncludeEndBearing = CBool(x)
            n += x.Length + 1
            v = e.IndexOf(DIVS, n)
            x = e.Substring(n, v - n)
            P.LimitSkinFriction = CBool(x)
            n += x.Length + 1
            v = e.IndexOf(DIVS, n)
            x = e.Substring(n, v - n)
            P.mSkin = CDbl(x)
            n += x.Length + 1
            v = e.IndexOf(DIVS, n)
            x = e.Substring(n, v - n)
            P.TensionRP = CDbl(x)
            n += x.Length + 1
            v = e.IndexOf(DIVS, n)
            x = e.Substring(n, v - n)
            P.UseFullTip = CBool(x)
            n += x.Length + 1
            v = e.IndexOf(vbNewLine, n)
            x = e.Substring(n, v - n)
            P.PlugInPipes = CBool(x)
            n += x.Length + 2
            If MyVER >= 9.056 Then
                v = e.IndexOf(vbNewLine, n)
                x = e.Substring(n, v - n)
                P.FSbear = CDbl(x)
                n += x.Length + 2
            Else
                P.FSbear = P.FSallow
            End If
            If MyVER >= 10.008 Then
                ' Later fields switch from the explicit IndexOf/Substring steps to
                ' GetTextToCharNew, which takes the cursor n and a terminator (vbCr or DIVS).
                P.UseBonds = GetTextToCharNew(e, n, vbCr)
            Else
                P.UseBonds = True
            End If
            Dim btemp1 As Boolean
            If MyVER >= 12.63 Then
                x = GetTextToCharNew(e, n, DIVS)
                btemp1 = CBool(x)
                P.AddLoadAboveEXC = GetTextToCharNew(e, n, vbCr)
            Else
                btemp1 = True
                P.AddLoadAboveEXC = False
            End If
            ' The boolean read (or assumed True) selects AboveEXC or FALSE. From 17.05, the stored
            ' integer mode then replaces that choice.
            If btemp1 Then
                P.IgnoreResistanceAboveEXC_TYPE = PileSetting.IgnoreResistance_AboveEXC
            Else
                P.IgnoreResistanceAboveEXC_TYPE = PileSetting.IgnoreResistance_FALSE
            End If
            If MyVER >= 17.05 Then
                P.IgnoreResistanceAboveEXC_TYPE = GetTextToCharNew(e, n, DIVS)
                P.DepthIgnoreRES = GetTextToCharNew(e, n, vbCr)
            End If
        End Sub
        ''' <summary>
        ''' Writes a wrapper element whose Number child holds the array's upper bound (-1 for
        ''' Nothing). One PileSetting element follows per item, with the index as its ID.
        ''' </summary>
        Public Shared Sub WriteXMLarray(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef L() As PileSetting)
            Dim i, N As Integer
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "array")
            N = -1
            If L IsNot Nothing Then N = L.GetUpperBound(0)
            w.WriteElementString("Number", N)
            If N >= 0 Then
                For i = 0 To N
                    L(i).WriteTomXL(w, "PileSetting", i)
                Next
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Rebuilds the array from the wrapper's children. Number must come before the PileSetting
        ''' elements because it sizes L. Each item starts from unit-system-1 defaults and is then
        ''' overwritten by whatever elements ReadXML finds, so missing elements keep those defaults.
        ''' If no Number sizes the array, L stays Nothing.
        ''' </summary>
        Public Shared Sub ReadXMLarray(ByRef wn As XmlNodeList, ByRef L() As PileSetting)

            Dim default_item As XmlNode
            Dim N As Integer
            Dim count As Integer
            L = Nothing
            N = -1
            count = -1
            For Each default_item In wn
                With default_item
                    Select Case .LocalName
                        Case "Number"
                            N = CInt(.InnerText)
                            If N >= 0 Then ReDim L(N)
                        Case "PileSetting"
                            count += 1
                            L(count) = New PileSetting(1)
                            L(count).ReadXML(.ChildNodes)

                    End Select
                    If L IsNot Nothing Then N = L.GetUpperBound(0)
                End With
            Next
        End Sub
        ''' <summary>
        ''' One child element per field, written as text. ReadXML matches them by name, so element
        ''' order has no effect on reading.
        ''' </summary>
        Public Sub WriteTomXL(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("DFRPsteel", DFRPsteel)
            w.WriteElementString("DFRPconc", DFRPconc)         '----added Concrete DFR to XML
            w.WriteElementString("LimitSkinFriction", LimitSkinFriction)
            w.WriteElementString("mSkin", mSkin)
            w.WriteElementString("TensionRP", TensionRP)

            w.WriteElementString("UseDFR_mult", UseDFR_mult)
            w.WriteElementString("DFRmult", DFRmult)
            w.WriteElementString("UseC_mult", UseC_mult)
            w.WriteElementString("Cmult", Cmult)
            w.WriteElementString("UseAdhesionFactors", UseAdhesionFactors)
            w.WriteElementString("Clim1", Clim1)
            w.WriteElementString("aC1", aC1)
            w.WriteElementString("Clim2", Clim2)
            w.WriteElementString("aC2", aC2)
            w.WriteElementString("IncludeEndBearing", IncludeEndBearing)
            w.WriteElementString("PlugInPipes", PlugInPipes)
            w.WriteElementString("UseFullTip", UseFullTip)
            w.WriteElementString("FSallow", FSallow)
            w.WriteElementString("FSeq", FSeq)
            w.WriteElementString("FSbear", FSbear)
            w.WriteElementString("UseBonds", UseBonds)
            w.WriteElementString("IgnoreResistanceAboveEXC_TYPE", IgnoreResistanceAboveEXC_TYPE)
            w.WriteElementString("AddLoadAboveEXC", AddLoadAboveEXC)
            w.WriteElementString("DepthIgnoreRES", DepthIgnoreRES)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Values are converted with CDbl, CBool and CInt, which follow the current culture, as
        ''' does the text written by WriteTomXL.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            '----Relax the version control and just assume that this is the most up to date version
            '-----Assume that I will add anything that might come up in XML by replacing me with default.  If I add something 
            '   to the XML, it will overwrite the default
            Dim default_item As XmlNode
            For Each default_item In wn
                With default_item
                    Select Case .LocalName
                        Case "DFRPsteel" : DFRPsteel = CDbl(.InnerText)
                        Case "DFRPconc" : DFRPconc = CDbl(.InnerText)
                        Case "LimitSkinFriction" : LimitSkinFriction = CBool(.InnerText)
                        Case "mSkin" : mSkin = CDbl(.InnerText)
                        Case "TensionRP" : TensionRP = CDbl(.InnerText)
                        Case "UseDFR_mult" : UseDFR_mult = CBool(.InnerText)
                        Case "DFRmult" : DFRmult = CDbl(.InnerText)
                        Case "UseC_mult" : UseC_mult = CBool(.InnerText)
                        Case "Cmult" : Cmult = CDbl(.InnerText)
                        Case "UseAdhesionFactors" : UseAdhesionFactors = CBool(.InnerText)
                        Case "Clim1" : Clim1 = CDbl(.InnerText)
                        Case "aC1" : aC1 = CDbl(.InnerText)
                        Case "Clim2" : Clim2 = CDbl(.InnerText)
                        Case "aC2" : aC2 = CDbl(.InnerText)
                        Case "IncludeEndBearing" : IncludeEndBearing = CBool(.InnerText)
                        Case "PlugInPipes" : PlugInPipes = CBool(.InnerText)
                        Case "UseFullTip" : UseFullTip = CBool(.InnerText)
                        Case "FSallow" : FSallow = CDbl(.InnerText)
                        Case "FSeq" : FSeq = CDbl(.InnerText)
                        Case "FSbear" : FSbear = CDbl(.InnerText)
                        Case "UseBonds" : UseBonds = CBool(.InnerText)
                        Case "IgnoreResistanceAboveEXC_TYPE" : IgnoreResistanceAboveEXC_TYPE = CInt(.InnerText)
                        Case "AddLoadAboveEXC" : AddLoadAboveEXC = CBool(.InnerText)
                        Case "DepthIgnoreRES" : DepthIgnoreRES = CDbl(.InnerText)
                    End Select
                End With
            Next
        End Sub
        ''' <summary>
        ''' Scales only the adhesion limits Clim1 and Clim2 by U.S, optionally rounding them to U.rS
        ''' decimals. Acts on S, not Me.
        ''' </summary>
        Public Sub ModifyUnits(ByRef S As PileSetting, ByVal U As UnitConversion, ByVal DoRound As Boolean)
            S.Clim1 *= U.S
            S.Clim2 *= U.S
            If DoRound Then
                S.Clim1 = Math.Round(S.Clim1, U.rS)
                S.Clim2 = Math.Round(S.Clim2, U.rS)
            End If
        End Sub
        ''' <summary>
        ''' Piecewise-linear factor from cohesion c using TB's curve, not Me's; returns 1 when
        ''' adhesion factors are off. Example with unit-system-1 defaults: c = 1500 gives 0.8 +
        ''' 500·(0.5 - 0.8)/1000 = 0.65, c = 800 gives 0.8 and c = 2500 gives 0.5.
        ''' </summary>
        Public Function AdhesionFactor(ByRef TB As PileSetting, ByVal c As Double) As Double
            If TB.UseAdhesionFactors Then
                If c <= TB.Clim1 Then AdhesionFactor = TB.aC1
                If c > TB.Clim1 And c <= TB.Clim2 Then AdhesionFactor = TB.aC1 + (c - TB.Clim1) * (TB.aC2 - TB.aC1) / (TB.Clim2 - TB.Clim1)
                If c > TB.Clim2 Then AdhesionFactor = TB.aC2
            Else
                AdhesionFactor = 1.0#
            End If
        End Function
        '---PILES--------August 2011------------------------------
        'find skin friction---separate from end bearing calculation
        'find end bearing---separate calc
        'check pile stress
        'update averaged wall T and Bmax and results
        Public Sub WallAxial_CalcGeoAxial(ByRef DS As DesignSection, ByRef MyPS As PileSetting, ByRef MySoils() As Soil, ByRef MyB1 As Boring, ByRef UseBondsB As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            ' Runs the per-wall calculation for each wall index from 0 to GetNumberOfWalls,
            ' passing TempMyB1, a copy of the boring, instead of MyB1.
            Dim TempMyB1 As Boring = New Boring(False)
            MyB1.CopyTo(TempMyB1, False, False)
            Dim d As Integer
            For d = 0 To DS.GetNumberOfWalls()
                WallAxial_CalcGeoAxial(DS, MyPS, d, MySoils, TempMyB1, UseBondsB, MyScratch, P3)
            Next

        End Sub
        ''' <summary>
        ''' For one wall, clears every stage's calculated flag and copies its request flag from
        ''' staging 0. Unless the wall is WallType 7, it then runs the capacity calculation for each
        ''' stage that is both requested and already analysed. IncludeWallPulloutResistance on the
        ''' first slope record forces the request for every stage. Errors end the routine silently.
        ''' </summary>
        Public Sub WallAxial_CalcGeoAxial(ByRef DS As DesignSection, ByRef MyPS As PileSetting, ByRef Windex As Integer, ByRef MySoils() As Soil, ByRef MyB As Boring, ByRef UseBondsB As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            On Error GoTo Error_Handle
            Dim d, j As Integer
            '---check the standard DFR (what if only one code is being utilized
            'see fix_struts and fix_surcharges and fix_linloead to see how to do this.
            For j = 0 To DS.GetNumberOfStages()
                ' Flags are reset before the WallType 7 exit, so an excluded wall ends with no
                ' stage marked as calculated.
                DS.Staging(Windex).S(j).AxialGeoIsCalculated = False
                DS.Staging(Windex).S(j).Calculate_AxialGEO = DS.Staging(0).S(j).Calculate_AxialGEO
            Next
            If DS.Staging(Windex).MyWall.WallType = 7 Then Exit Sub
            For d = 0 To DS.GetNumberOfStages()
                If DS.SlopeSR(0).IncludeWallPulloutResistance Then
                    DS.Staging(Windex).S(d).Calculate_AxialGEO = True
                End If
                If DS.Staging(Windex).S(d).Calculate_AxialGEO Then
                    If DS.Staging(Windex).S(d).IsCalculated Then
                        Call WallAxialGeotechCapacityCalcs(d, DS, Windex, DS.Staging(Windex).S(d).DR_Side, MyPS, MyB, MySoils, UseBondsB, MyScratch, P3)
                    End If
                End If
            Next

Error_Handle:
            Exit Sub
        End Sub
        ''' <summary>
        ''' Order matters. Skin friction is placed per spring first, then tip bearing is computed.
        ''' The integration then reads the spring friction and adds the bearing, and demand ratios
        ''' come from the integrated capacities. AxialGeoIsCalculated becomes True only if the
        ''' integration returns without error. UseBondsB picks the bond-aware friction routine,
        ''' which receives the stage from staging 0 rather than from Windex.
        ''' </summary>
        Public Sub WallAxialGeotechCapacityCalcs(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef DRside As Integer, ByRef MyPS As PileSetting, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef UseBondsB As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            ' Kept False, so both friction routines take the branch that uses the spring's normal
            ' stress R rather than Ko times vertical stress.
            Dim UseKoStresses As Boolean = False
            Dim tempSCode As General_SoilCode
            Dim Mycase As Integer = DS.Return_CurrentUserSoilCode()

            Reset_SoilCode(tempSCode)
            DS.Return_TempUserCode(MyN, Mycase, tempSCode)
            Try
                If Not UseBondsB Then
                    DS.Staging(Windex).S(MyN).AxialGeoIsCalculated = False
                    WallAxialGeotechCapacityCalcs_PlaceSkinFriction(DS.Staging(Windex).Wres, DS.Staging(Windex).S(MyN), MyN, MyPS, UseKoStresses, DS, Windex, tempSCode, DS.GetWallSection(Windex, P3))
                Else
                    DS.Staging(Windex).S(MyN).AxialGeoIsCalculated = False
                    WallAxialGeotechCapacityCalcs_PlaceSkinFrictionFromBonds(DS.Staging(Windex).Wres, DS.Staging(0).S(MyN), MyN, MyPS, UseKoStresses, DS, Windex, tempSCode, MySoils, DS.GetWallSection(Windex, P3))
                End If
                WallAxial_CalculateBearing(MyN, DS.Staging(Windex).Wres, MyB, DS, Windex, MySoils, tempSCode, MyPS, DS.GetWallSection(Windex, P3), MyScratch, P3)
                Call WallAxialGeotechCapacityCalcs_Integral(MyN, DS, Windex, DS.Staging(Windex).S(MyN).DR_Side, P3)
                DS.Staging(Windex).S(MyN).AxialGeoIsCalculated = True
                WallAxial_CalculatePileSafetyFactors(MyN, DS.Staging(Windex).Wres)
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Integrates unit skin friction along the wall into cumulative capacity: compression from
        ''' the top down, tension from the bottom up, each as unfactored and design values. Each
        ''' segment between nodes i-1 and i averages friction × perimeter of the spring below the
        ''' upper node (J) and the spring above the lower node (I). It does so on both sides and
        ''' multiplies by segment length. IgnoreResistanceAboveEXC_TYPE decides which segments
        ''' count. Tip bearing is then added below the active wall bottom.
        ''' </summary>
        Public Sub WallAxialGeotechCapacityCalcs_Integral(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef DRside As Integer, ByRef P3 As Project3D_Deep)
            Dim i, OLDI, NewI As Integer, Lef, rw, skinen, oskin As Double
            Dim MyW As New WallResults
            MyW = DS.Staging(Windex).Wres

            Dim Zsurf() As Double
            If DS.Staging(Windex).S(MyN).AnyWallIsActive = False Then Exit Sub
            Dim SUR As Double
            '-------------ASSUMES SAME WALL PERIMETER ON EACH SIDE
            SUR = Min(DS.Staging(Windex).S(MyN).SurfaceL(DS.Staging(Windex).S(MyN).SurfaceL.GetUpperBound(0)).Y, DS.Staging(Windex).S(MyN).SurfaceR(0).Y)

            Dim N As Integer = MyW.EL.GetUpperBound(0)
            Dim ioni(N), jonj(N), PER_iiL(N), PER_iiR(N), PER_jjL(N), PER_jjR(N) As Double
            Dim IWALLDEFdrive, IWALLDEFresist, IWALLDEF As Double
            Dim EL As Double
            Dim UseKoStresses As Boolean
            Dim WI(), WJ() As Double
            Dim FORC_ERR As Boolean
            ' For each node, finds the wall section above (ioni) and below (jonj) and their
            ' perimeters. An index of -1 leaves those perimeters at zero, so that end of a segment
            ' adds nothing. Above SUR both sides use the above-excavation perimeter. Below it,
            ' DRside puts the driving perimeter on the left when zero or negative and on the right
            ' when 1.
            For i = 0 To N
                EL = MyW.EL(i)
                WallAxial_FindActiveWallSectionAtNode(i, MyN, Windex, DS, ioni(i), jonj(i))

                If ioni(i) >= 0 Then
                    Call WallEffective_Perimeter(P3.WallSections(ioni(i)), IWALLDEFdrive, IWALLDEFresist, IWALLDEF, DS.ProjectInfo)
                    If EL >= SUR Then
                        PER_iiL(i) = IWALLDEF   'use IWALLDEF as it is the wall width above ground surface for steel sheetpile or diaphragm walls
                        PER_iiR(i) = IWALLDEF
                    Else
                        Select Case DRside
                            Case Is <= 0
                                PER_iiL(i) = IWALLDEFdrive
                                PER_iiR(i) = IWALLDEFresist
                            Case 1
                                PER_iiL(i) = IWALLDEFresist
                                PER_iiR(i) = IWALLDEFdrive
                        End Select
                    End If
                End If
                If jonj(i) >= 0 Then
                    Call WallEffective_Perimeter(P3.WallSections(jonj(i)), IWALLDEFdrive, IWALLDEFresist, IWALLDEF, DS.ProjectInfo)
                    ' The J side uses a strict comparison. A node exactly at SUR therefore gets
                    ' above-ground perimeters for the section above it and embedded ones for the
                    ' section below.
                    If EL > SUR Then
                        PER_jjL(i) = IWALLDEF   'use IWALLDEF as it is the wall width above ground surface for steel sheetpile or diaphragm walls
                        PER_jjR(i) = IWALLDEF
                    Else
                        Select Case DRside
                            Case Is <= 0
                                PER_jjL(i) = IWALLDEFdrive
                                PER_jjR(i) = IWALLDEFresist
                            Case 1
                                PER_jjL(i) = IWALLDEFresist
                                PER_jjR(i) = IWALLDEFdrive
                        End Select
                    End If
                End If
            Next
            'Calculate the normal reaction along the vertical component of the embedded part of the sheet pile wall
            Dim SVL() As Double, Ctip As Double

            ' Compression capacity is zero at the top node, and each later node adds one segment
            ' to it.
            MyW.PaxialCapCompressionGEO(0, MyN) = 0.0#
            MyW.PaxialCapCompressionGEO_DES(0, MyN) = 0.0#

            ReDim SVL(N)  'Use average normal stress on either side of the embedded portion of the wall
            Ctip = SUR
            Select Case Me.IgnoreResistanceAboveEXC_TYPE
                Case PileSetting.IgnoreResistance_FALSE
                    For i = 1 To N
                        OLDI = i - 1
                        skinen = MyW.EL(OLDI) - MyW.EL(i)
                        oskin = 0.5 * (MyW.SpLJ(OLDI).tf(MyN) * PER_jjL(OLDI) + MyW.SpLI(i).tf(MyN) * PER_iiL(i)) * skinen
                        oskin += 0.5 * (MyW.SpRJ(OLDI).tf(MyN) * PER_jjR(OLDI) + MyW.SpRI(i).tf(MyN) * PER_iiR(i)) * skinen
                        MyW.PaxialCapCompressionGEO(i, MyN) = MyW.PaxialCapCompressionGEO(OLDI, MyN) + oskin
                        oskin = 0.5 * (MyW.SpLJ(OLDI).tfDES(MyN) * PER_jjL(OLDI) + MyW.SpLI(i).tfDES(MyN) * PER_iiL(i)) * skinen
                        oskin += 0.5 * (MyW.SpRJ(OLDI).tfDES(MyN) * PER_jjR(OLDI) + MyW.SpRI(i).tfDES(MyN) * PER_iiR(i)) * skinen
                        MyW.PaxialCapCompressionGEO_DES(i, MyN) = MyW.PaxialCapCompressionGEO_DES(OLDI, MyN) + oskin
                    Next
                Case PileSetting.IgnoreResistance_AboveEXC
                    For i = 1 To N
                        OLDI = i - 1
                        skinen = MyW.EL(OLDI) - MyW.EL(i)
                        oskin = 0.5 * (MyW.SpLJ(OLDI).tf(MyN) * PER_jjL(OLDI) + MyW.SpLI(i).tf(MyN) * PER_iiL(i)) * skinen
                        oskin += 0.5 * (MyW.SpRJ(OLDI).tf(MyN) * PER_jjR(OLDI) + MyW.SpRI(i).tf(MyN) * PER_iiR(i)) * skinen
                        ' Segments whose upper node is at or above SUR add nothing, so capacity
                        ' stays flat down to the excavation level.
                        If MyW.EL(OLDI) >= SUR Then oskin = 0.0#
                        MyW.PaxialCapCompressionGEO(i, MyN) = MyW.PaxialCapCompressionGEO(OLDI, MyN) + oskin
                        oskin = 0.5 * (MyW.SpLJ(OLDI).tfDES(MyN) * PER_jjL(OLDI) + MyW.SpLI(i).tfDES(MyN) * PER_iiL(i)) * skinen
                        oskin += 0.5 * (MyW.SpRJ(OLDI).tfDES(MyN) * PER_jjR(OLDI) + MyW.SpRI(i).tfDES(MyN) * PER_iiR(i)) * skinen
                        If MyW.EL(OLDI) >= SUR Then oskin = 0.0#
                        MyW.PaxialCapCompressionGEO_DES(i, MyN) = MyW.PaxialCapCompressionGEO_DES(OLDI, MyN) + oskin
                    Next
                Case PileSetting.IgnoreResistance_CIRIA
                    UseKoStresses = True
                    Array_TransferDoubleRowToSingle(MyW.WI, WI, MyN)  'these three parameters must be transferred and defined
                    Array_TransferDoubleRowToSingle(MyW.WJ, WJ, MyN)
                    Dim tempX As New MyXML_Result
                    ' The virtual base node sets Ctip. If none is found, the active wall bottom of
                    ' wall 0 or 1 is used, and any other wall index keeps Ctip = SUR.
                    Dim iBase As Integer = Find_VirtualBaseBelowExcavation(MyW, MyN, DRside, N, WI, WJ, tempX, False, FORC_ERR, DS.ProjectInfo)
                    ' FIND VIRTUAL BASE BELOW WHICH NO SKIN IS TO BE PLACED
                    If FORC_ERR = False Then
                        Ctip = MyW.EL(iBase)
                    Else    'FORC_ERR=true then the virtual base was not found use EXC
                        Select Case Windex
                            Case 0 : Ctip = DS.Staging(0).S(MyN).WallBottomActive
                            Case 1 : Ctip = DS.Staging(1).S(MyN).WallBottomActive
                        End Select
                    End If
                Case PileSetting.IgnoreResistance_ToDepthBelowEXC
                    UseKoStresses = True
                    ' The cut-off lies DepthIgnoreRES below the surface. Example: SUR = 0 with
                    ' depth 2 gives Ctip = -2.
                    Ctip = SUR - Me.DepthIgnoreRES
            End Select
            ' The driving side (left when DRside is zero or negative, else right) adds only for
            ' segments whose upper node is at or below Ctip. The resisting side adds over the full
            ' length.
            If UseKoStresses Then
                If DRside <= 0 Then
                    For i = 1 To N
                        OLDI = i - 1
                        skinen = MyW.EL(OLDI) - MyW.EL(i)
                        oskin = 0.0#
                        If MyW.EL(OLDI) <= Ctip Then
                            oskin += 0.5 * (MyW.SpLJ(OLDI).tf(MyN) * PER_jjL(OLDI) + MyW.SpLI(i).tf(MyN) * PER_iiL(i)) * skinen
                        End If
                        oskin += 0.5 * (MyW.SpRJ(OLDI).tf(MyN) * PER_jjR(OLDI) + MyW.SpRI(i).tf(MyN) * PER_iiR(i)) * skinen
                        MyW.PaxialCapCompressionGEO(i, MyN) = MyW.PaxialCapCompressionGEO(OLDI, MyN) + oskin
                        'design
                        oskin = 0.0#
                        If MyW.EL(OLDI) <= Ctip Then
                            oskin = 0.5 * (MyW.SpLJ(OLDI).tfDES(MyN) * PER_jjL(OLDI) + MyW.SpLI(i).tfDES(MyN) * PER_iiL(i)) * skinen
                        End If
                        oskin += 0.5 * (MyW.SpRJ(OLDI).tfDES(MyN) * PER_jjR(OLDI) + MyW.SpRI(i).tfDES(MyN) * PER_iiR(i)) * skinen
                        MyW.PaxialCapCompressionGEO_DES(i, MyN) = MyW.PaxialCapCompressionGEO_DES(OLDI, MyN) + oskin
                    Next
                Else
                    For i = 1 To N
                        OLDI = i - 1
                        skinen = MyW.EL(OLDI) - MyW.EL(i)
                        oskin = 0.5 * (MyW.SpLJ(OLDI).tf(MyN) * PER_jjL(OLDI) + MyW.SpLI(i).tf(MyN) * PER_iiL(i)) * skinen
                        If MyW.EL(OLDI) <= Ctip Then
                            oskin += 0.5 * (MyW.SpRJ(OLDI).tf(MyN) * PER_jjR(OLDI) + MyW.SpRI(i).tf(MyN) * PER_iiR(i)) * skinen
                        End If
                        MyW.PaxialCapCompressionGEO(i, MyN) = MyW.PaxialCapCompressionGEO(OLDI, MyN) + oskin
                        'design
                        oskin = 0.5 * (MyW.SpLJ(OLDI).tfDES(MyN) * PER_jjL(OLDI) + MyW.SpLI(i).tfDES(MyN) * PER_iiL(i)) * skinen
                        If MyW.EL(OLDI) <= Ctip Then
                            oskin += 0.5 * (MyW.SpRJ(OLDI).tfDES(MyN) * PER_jjR(OLDI) + MyW.SpRI(i).tfDES(MyN) * PER_iiR(i)) * skinen
                        End If
                        MyW.PaxialCapCompressionGEO_DES(i, MyN) = MyW.PaxialCapCompressionGEO_DES(OLDI, MyN) + oskin
                    Next
                End If
            End If
            ' Tension capacity is zero at the bottom node and accumulates upward using tfTension,
            ' so node 0 holds the full pull-out total. No segments are skipped in any mode.
            MyW.PaxialCapTensionGEO(N, MyN) = 0.0#
            MyW.PaxialCapTensionGEO_DES(N, MyN) = 0.0#
            For i = N - 1 To 0 Step -1
                NewI = i + 1
                skinen = MyW.EL(i) - MyW.EL(NewI)
                oskin = 0.5 * (MyW.SpLJ(i).tfTension(MyN) * PER_jjL(i) + MyW.SpLI(NewI).tfTension(MyN) * PER_iiL(NewI)) * skinen
                oskin += 0.5 * (MyW.SpRJ(i).tfTension(MyN) * PER_jjR(i) + MyW.SpRI(NewI).tfTension(MyN) * PER_iiR(NewI)) * skinen
                MyW.PaxialCapTensionGEO(i, MyN) = MyW.PaxialCapTensionGEO(NewI, MyN) + oskin
                oskin = 0.5 * (MyW.SpLJ(i).tfTensionDES(MyN) * PER_jjL(i) + MyW.SpLI(NewI).tfTensionDES(MyN) * PER_iiL(NewI)) * skinen
                oskin += 0.5 * (MyW.SpRJ(i).tfTensionDES(MyN) * PER_jjR(i) + MyW.SpRI(NewI).tfTensionDES(MyN) * PER_iiR(NewI)) * skinen
                MyW.PaxialCapTensionGEO_DES(i, MyN) = MyW.PaxialCapTensionGEO_DES(NewI, MyN) + oskin
            Next
            ' Tip bearing is added after the friction totals. Compression values at and below the
            ' active bottom include it; tension values do not.
            Call Me.WallAxial_PlaceBearing(MyN, MyW, DS.Staging(Windex).S(MyN))

        End Sub
        ''' <summary>
        ''' Returns in MyValI the section covering the interval just above the node and in MyValJ
        ''' the one just below it, or -1 for none. Elevations are compared after rounding to 5
        ''' decimals, so nodes lying on a boundary match despite small differences. Nodes outside
        ''' the active top and bottom get -1 for both.
        ''' </summary>
        Public Sub WallAxial_FindActiveWallSectionAtNode(ByRef i As Integer, ByRef MyN As Integer, ByRef Windex As Integer, ByRef DS As DesignSection, ByRef MyValI As Integer, ByRef MyValJ As Integer)

            Dim el, Top, Bottom, T1, t2 As Double, ii As Integer
            el = DS.Staging(Windex).Wres.EL(i)
            Top = DS.Staging(Windex).S(MyN).WallTopActive
            Bottom = DS.Staging(Windex).S(MyN).WallBottomActive
            If el < Bottom Or el > Top Then
                MyValI = -1   'Inactive  ----- NO SEGMENT
                MyValJ = -1
            Else
                ' Without wall elements, the single wall section serves both sides. The top node
                ' has no section above it, and the bottom node has none below.
                If DS.WallElements.Count = 0 Then
                    If Math.Round(el, 5) >= Math.Round(Top, 5) Then
                        MyValI = -1
                    Else
                        MyValI = DS.MyWallIndex(Windex)
                    End If
                    If Math.Round(el, 5) = Math.Round(Top, 5) Then
                        MyValJ = DS.MyWallIndex(Windex)
                    ElseIf Math.Round(el, 5) <= Math.Round(Bottom, 5) Then
                        MyValJ = -1
                    Else
                        MyValJ = DS.MyWallIndex(Windex)
                    End If
                Else 'WallElements.Count > 0
                    MyValI = -1   'Inactive  ----- NO SEGMENT
                    MyValJ = -1
                    ' With wall elements, an active base wall whose span covers the node takes
                    ' precedence, and the GoTo skips the element search. Otherwise the first
                    ' active element of this wall that covers the node is used; elements with
                    ' PositionOption other than 0 leave -1.
                    If DS.BaseWallIsActive(Windex, MyN) Then
                        If Math.Round(el, 5) < (Math.Round(DS.Staging(Windex).MyWall.Top, 5)) And Math.Round(el, 5) >= Math.Round(DS.Staging(Windex).MyWall.Top - DS.Staging(Windex).MyWall.L, 5) Then
                            MyValI = DS.MyWallIndex(Windex)
                            GoTo Extra_Spring_Above_1
                        End If
                    End If
                    For ii = 0 To DS.WallElements.Count - 1
                        If DS.WallElements(ii).IsActive(MyN) Then
                            If DS.WallElements(ii).WallIndex = Windex Then
                                If Math.Round(el, 5) < Math.Round(DS.WallElements(ii).Top, 5) And Math.Round(el, 5) >= Math.Round(DS.WallElements(ii).Bottom, 5) Then
                                    If DS.WallElements(ii).PositionOption = 0 Then
                                        MyValI = DS.WallElements(ii).WallProperty(MyN)
                                    Else
                                        'NO SEGMENT ABOVE
                                    End If
                                    Exit For
                                End If
                            End If
                        End If
                    Next
Extra_Spring_Above_1:
                    ' Same search for the section below the node, with the inclusive end of each
                    ' span moved from its bottom to its top.
                    If DS.BaseWallIsActive(Windex, MyN) Then
                        If Math.Round(el, 5) <= (Math.Round(DS.Staging(Windex).MyWall.Top, 5)) And Math.Round(el, 5) > Math.Round(DS.Staging(Windex).MyWall.Top - DS.Staging(Windex).MyWall.L, 5) Then
                            MyValJ = DS.MyWallIndex(Windex)
                            GoTo Extra_Spring_1
                        End If
                    End If
                    For ii = 0 To DS.WallElements.Count - 1
                        If DS.WallElements(ii).IsActive(MyN) Then
                            If DS.WallElements(ii).WallIndex = Windex Then
                                If Math.Round(el, 5) <= Math.Round(DS.WallElements(ii).Top, 5) And Math.Round(el, 5) > Math.Round(DS.WallElements(ii).Bottom, 5) Then
                                    If DS.WallElements(ii).PositionOption = 0 Then
                                        MyValJ = DS.WallElements(ii).WallProperty(MyN)
                                    Else
                                        'NO SEGMENT ABOVE
                                    End If
                                    Exit For
                                End If
                            End If
                        End If
                    Next
Extra_Spring_1:
                End If
            End If
        End Sub
        '---wall sections must call these calcs for each stage
        Public Sub WallAxialGeotechCapacityCalcs_PlaceSkinFriction(ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer, ByRef MyPS As PileSetting, ByRef UseKoStressesB As Boolean, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef tempSCode As General_SoilCode, ByRef Wsec As Wall)
            ' Sets unit skin friction on every active spring, on both sides (L/R) and both ends
            ' (I/J) of each node. Friction is the normal stress times tan(Fr·DFR), plus cohesion
            ' times the adhesion factor. From each unfactored tf it derives a design value, a
            ' tension value and a tension design value. Fr goes straight into Math.Tan, so spring
            ' friction angles must be in radians. Inactive springs keep their earlier values.
            Dim cs, COHhs, CPHIshI, CPHIshJ, FRs, KO, kn, DFR As Double, NumSpR As Integer, i As Integer
            Dim W1(MyW.SpLI.GetUpperBound(0)), W2(MyW.SpLI.GetUpperBound(0)) As Double
            '-------------ADAMS  PHD--see page 115 in the dissertation ----Skin friction is limited by one mpore factor of safety
            '       than end-bearing
            Dim IsStiff As Boolean, DFRPtension As Double = MyPS.TensionRP
            Dim GammaS_Axial As Double = MyPS.FSallow
            Dim GammaST_Axial As Double = MyPS.FSallow / MyPS.TensionRP
            NumSpR = WallAxial_Type(Wsec, DS.ProjectInfo)
            ' The type index from WallAxial_Type selects which soil-code pile factors apply.
            ' Without a soil code the factors are FSallow and FSallow/TensionRP; with one,
            ' DFRPtension is set to 1 through the by-reference argument.
            GammaS_Axial = WallAxial_GetSafetyFactorsFromSoilCode(MyN, DS, tempSCode, MyPS, NumSpR)
            GammaST_Axial = WallAxial_GetSafetyFactorsFromSoilCodeTension(MyN, DS, tempSCode, MyPS, NumSpR, DFRPtension)
            Dim UseBondsB As Boolean = UseBonds
            Select Case Wsec.WallType
                Case 0   '----if wall is a a bored pile wall-----
                    'complicated because interface
                    'should also come up with something better than these coefficients
                    If Not Wsec.UseReinforcement Then '-----note: have to do this because concrete section type" used to represent sheet thickness needed for SHEET GEO BEARING           
                        DFR = MyPS.DFRPsteel / 100.0
                    Else  '----square concrete sections---use soldier
                        DFR = MyPS.DFRPconc / 100.0
                    End If
                Case 1, 8, 9  '--------steel sheet pile wall  ----use steel sheet pile concrete rat RS (default to 20%)
                    DFR = MyPS.DFRPsteel / 100.0
                Case 2, 3   '-----wood lagging and H soldier
                    DFR = MyPS.DFRPconc / 100.0
                Case 4, 5, 6 '----concrete wall or ASSUMPTION: same as concrete CMIX diaphragm wall
                    DFR = MyPS.DFRPconc / 100.0
            End Select
            Dim COHhs_REL As Double 'REL-----relative area
            If UseKoStressesB Then    '--------K0 NORMAL STRESSES--EARTH PRESSURE AT REST
                For i = 0 To MyW.SpLI.GetUpperBound(0)
                    KO = MyW.SpLI(i).Ko(MyN)
                    If MyW.SpLI(i).IsActive(MyN) Then
                        ' Adhesion applies only to positive cohesion; zero or negative c gets a
                        ' factor of 0.
                        If MyW.SpLI(i).c(MyN) > 0.0# Then COHhs_REL = MyPS.AdhesionFactor(MyPS, MyW.SpLI(i).c(MyN)) Else COHhs_REL = 0.0#
                        MyW.SpLI(i).tf(MyN) = KO * MyW.SvL(i, MyN) * Math.Tan(MyW.SpLI(i).Fr(MyN) * DFR) + MyW.SpLI(i).c(MyN) * COHhs_REL
                        ' Example without a soil code (FSallow 3, TensionRP 0.5): tf = 10 gives
                        ' tfDES 3.33 and tfTension 5. With the tension factor 3/0.5 = 6,
                        ' tfTensionDES is 1.67, because the tension design value divides tf, not
                        ' tfTension.
                        MyW.SpLI(i).tfDES(MyN) = MyW.SpLI(i).tf(MyN) / GammaS_Axial
                        MyW.SpLI(i).tfTension(MyN) = MyW.SpLI(i).tf(MyN) * DFRPtension
                        MyW.SpLI(i).tfTensionDES(MyN) = MyW.SpLI(i).tf(MyN) / GammaST_Axial
                    End If
                    KO = MyW.SpLJ(i).Ko(MyN)
                    If MyW.SpLJ(i).IsActive(MyN) Then
                        If MyW.SpLJ(i).c(MyN) > 0.0# Then COHhs_REL = MyPS.AdhesionFactor(MyPS, MyW.SpLJ(i).c(MyN)) Else COHhs_REL = 0.0#
                        MyW.SpLJ(i).tf(MyN) = KO * MyW.SvL(i, MyN) * Math.Tan(MyW.SpLJ(i).Fr(MyN) * DFR) + MyW.SpLJ(i).c(MyN) * COHhs_REL
                        MyW.SpLJ(i).tfDES(MyN) = MyW.SpLJ(i).tf(MyN) / GammaS_Axial
                        MyW.SpLJ(i).tfTension(MyN) = MyW.SpLJ(i).tf(MyN) * DFRPtension
                        MyW.SpLJ(i).tfTensionDES(MyN) = MyW.SpLJ(i).tf(MyN) / GammaST_Axial
                    End If
                    KO = MyW.SpRI(i).Ko(MyN)
                    If MyW.SpRI(i).IsActive(MyN) Then
                        If MyW.SpRI(i).c(MyN) > 0.0# Then COHhs_REL = MyPS.AdhesionFactor(MyPS, MyW.SpRI(i).c(MyN)) Else COHhs_REL = 0.0#
                        MyW.SpRI(i).tf(MyN) = KO * MyW.SvR(i, MyN) * Math.Tan(MyW.SpRI(i).Fr(MyN) * DFR) + MyW.SpRI(i).c(MyN) * COHhs_REL
                        MyW.SpRI(i).tfDES(MyN) = MyW.SpRI(i).tf(MyN) / GammaS_Axial
                        MyW.SpRI(i).tfTension(MyN) = MyW.SpRI(i).tf(MyN) * DFRPtension
                        MyW.SpRI(i).tfTensionDES(MyN) = MyW.SpRI(i).tf(MyN) / GammaST_Axial
                    End If
                    KO = MyW.SpRJ(i).Ko(MyN)
                    If MyW.SpRJ(i).IsActive(MyN) Then
                        If MyW.SpRJ(i).c(MyN) > 0.0# Then COHhs_REL = MyPS.AdhesionFactor(MyPS, MyW.SpRJ(i).c(MyN)) Else COHhs_REL = 0.0#
                        MyW.SpRJ(i).tf(MyN) = KO * MyW.SvR(i, MyN) * Math.Tan(MyW.SpRJ(i).Fr(MyN) * DFR) + MyW.SpRJ(i).c(MyN) * COHhs_REL
                        MyW.SpRJ(i).tfDES(MyN) = MyW.SpRJ(i).tf(MyN) / GammaS_Axial
                        MyW.SpRJ(i).tfTension(MyN) = MyW.SpRJ(i).tf(MyN) * DFRPtension
                        MyW.SpRJ(i).tfTensionDES(MyN) = MyW.SpRJ(i).tf(MyN) / GammaST_Axial
                    End If
                Next
            Else    '---------use direct calculation of earth pressure from rankine/coulomb
                i = 0
                For i = 0 To MyW.SpLI.GetUpperBound(0)
                    '------note center plug is horizontal or vertical, which introduces a slight adhesion factor error
                    If MyW.SpLI(i).IsActive(MyN) Then
                        If MyW.SpLI(i).c(MyN) > 0.0# Then COHhs_REL = MyPS.AdhesionFactor(MyPS, MyW.SpLI(i).c(MyN)) Else COHhs_REL = 0.0#
                        ' R is the spring's own normal stress. Example: R = 20, Fr = 0.5236 rad
                        ' (30°), DFR 0.8 and c = 0 give 20·tan(0.4189) = 8.90.
                        MyW.SpLI(i).tf(MyN) = MyW.SpLI(i).R(MyN) * Math.Tan(MyW.SpLI(i).Fr(MyN) * DFR) + MyW.SpLI(i).c(MyN) * COHhs_REL
                        MyW.SpLI(i).tfDES(MyN) = MyW.SpLI(i).tf(MyN) / GammaS_Axial
                        MyW.SpLI(i).tfTension(MyN) = MyW.SpLI(i).tf(MyN) * DFRPtension
                        MyW.SpLI(i).tfTensionDES(MyN) = MyW.SpLI(i).tf(MyN) / GammaST_Axial
                    End If
                    If MyW.SpLJ(i).IsActive(MyN) Then
                        If MyW.SpLJ(i).c(MyN) > 0.0# Then COHhs_REL = MyPS.AdhesionFactor(MyPS, MyW.SpLJ(i).c(MyN)) Else COHhs_REL = 0.0#
                        MyW.SpLJ(i).tf(MyN) = MyW.SpLJ(i).R(MyN) * Math.Tan(MyW.SpLJ(i).Fr(MyN) * DFR) + MyW.SpLJ(i).c(MyN) * COHhs_REL
                        MyW.SpLJ(i).tfDES(MyN) = MyW.SpLJ(i).tf(MyN) / GammaS_Axial
                        MyW.SpLJ(i).tfTension(MyN) = MyW.SpLJ(i).tf(MyN) * DFRPtension
                        MyW.SpLJ(i).tfTensionDES(MyN) = MyW.SpLJ(i).tf(MyN) / GammaST_Axial
                    End If
                    If MyW.SpRI(i).IsActive(MyN) Then
                        If MyW.SpRI(i).c(MyN) > 0.0# Then COHhs_REL = MyPS.AdhesionFactor(MyPS, MyW.SpRI(i).c(MyN)) Else COHhs_REL = 0.0#
                        MyW.SpRI(i).tf(MyN) = MyW.SpRI(i).R(MyN) * Math.Tan(MyW.SpRI(i).Fr(MyN) * DFR) + MyW.SpRI(i).c(MyN) * COHhs_REL
                        MyW.SpRI(i).tfDES(MyN) = MyW.SpRI(i).tf(MyN) / GammaS_Axial
                        MyW.SpRI(i).tfTension(MyN) = MyW.SpRI(i).tf(MyN) * DFRPtension
                        MyW.SpRI(i).tfTensionDES(MyN) = MyW.SpRI(i).tf(MyN) / GammaST_Axial
                    End If
                    If MyW.SpRJ(i).IsActive(MyN) Then
                        If MyW.SpRJ(i).c(MyN) > 0.0# Then COHhs_REL = MyPS.AdhesionFactor(MyPS, MyW.SpRJ(i).c(MyN)) Else COHhs_REL = 0.0#
                        MyW.SpRJ(i).tf(MyN) = MyW.SpRJ(i).R(MyN) * Math.Tan(MyW.SpRJ(i).Fr(MyN) * DFR) + MyW.SpRJ(i).c(MyN) * COHhs_REL
                        MyW.SpRJ(i).tfDES(MyN) = MyW.SpRJ(i).tf(MyN) / GammaS_Axial
                        MyW.SpRJ(i).tfTension(MyN) = MyW.SpRJ(i).tf(MyN) * DFRPtension
                        MyW.SpRJ(i).tfTensionDES(MyN) = MyW.SpRJ(i).tf(MyN) / GammaST_Axial
                    End If

                    W1(i) = MyW.SpRI(i).tf(MyN) + MyW.SpLI(i).tf(MyN)
                    W2(i) = MyW.SpRJ(i).tf(MyN) + MyW.SpLJ(i).tf(MyN)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Same friction placement as WallAxialGeotechCapacityCalcs_PlaceSkinFriction, except where
        ''' bonds apply. There, each spring's tf is its Bond value times Bond_CONV instead of the
        ''' stress-based formula. The design and tension values follow the same rules.
        ''' </summary>
        Public Sub WallAxialGeotechCapacityCalcs_PlaceSkinFrictionFromBonds(ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer, ByRef MyPS As PileSetting, ByRef UseKoStressesB As Boolean, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef tempSCode As General_SoilCode, ByRef MySoils() As Soil, ByRef MyWsec As Wall)
            Dim cs, COHhs, CPHIshI, CPHIshJ, FRs, KO, kn, DFR As Double, NumSpI As Integer, i As Integer
            Dim W1(MyW.SpLI.GetUpperBound(0)), W2(MyW.SpLI.GetUpperBound(0)), TEMPold As Double, hasbond As Boolean
            '-------------ADAMS  PHD--see page 115 in the dissertation ----Skin friction is limited by one mpore factor of safety
            '       than end-bearing
            Dim IsStiff As Boolean, DFRPtension As Double = MyPS.TensionRP
            Dim GammaS_Axial As Double = MyPS.FSallow
            Dim GammaST_Axial As Double = MyPS.FSallow / MyPS.TensionRP
            ' Bond_CONV is 0.144 for the US unit system; otherwise it is the project's ConvC,
            ' multiplied by 10000 when UnitSystem is 5.
            Dim Bond_CONV As Double = 1.0
            If DS.ProjectInfo.UnitSystem = eUNIT_SYSTEM.US Then
                Bond_CONV = 0.144
            Else
                Bond_CONV = DS.ProjectInfo.ConvC
                If DS.ProjectInfo.UnitSystem = 5 Then Bond_CONV *= 10000.0#
            End If
            NumSpI = WallAxial_Type(MyWsec, DS.ProjectInfo)
            GammaS_Axial = WallAxial_GetSafetyFactorsFromSoilCode(MyN, DS, tempSCode, MyPS, NumSpI)
            GammaST_Axial = WallAxial_GetSafetyFactorsFromSoilCodeTension(MyN, DS, tempSCode, MyPS, NumSpI, DFRPtension)
            ' Bond use starts from this setting's UseBonds and is then adjusted by wall type. It
            ' is forced on for an unreinforced bored-pile section whose rounded beam depth is
            ' below the width W, and forced off for sheet types 1, 8 and 9.
            Dim UseBondsB As Boolean = UseBonds
            Select Case MyWsec.WallType
                Case 0   '----if wall is a a bored pile wall-----
                    'complicated because interface
                    'should also come up with something better than these coefficients
                    If Not MyWsec.UseReinforcement Then '-----note: have to do this because concrete section type" used to represent sheet thickness needed for SHEET GEO BEARING           
                        DFR = MyPS.DFRPsteel / 100.0
                        If Math.Round(MyWsec.Beam.D, 3) < Math.Round(MyWsec.W, 3) Then UseBondsB = True
                    Else  '----square concrete sections---use soldier
                        DFR = MyPS.DFRPconc / 100.0
                    End If
                Case 1, 8, 9  '--------steel sheet pile wall  ----use steel sheet pile concrete rat RS (default to 20%)
                    DFR = MyPS.DFRPsteel / 100.0
                    UseBondsB = False
                Case 2, 3   '-----wood lagging and H soldier
                    DFR = MyPS.DFRPconc / 100.0
                Case 4, 5, 6 '----concrete wall or ASSUMPTION: same as concrete CMIX diaphragm wall
                    DFR = MyPS.DFRPconc / 100.0
            End Select
            Dim COHhs_REL As Double 'REL-----relative area
            If UseKoStressesB Then    '--------K0 NORMAL STRESSES--EARTH PRESSURE AT REST
                For i = 0 To MyW.SpLI.GetUpperBound(0)
                    KO = MyW.SpLI(i).Ko(MyN)
                    If MyW.SpLI(i).IsActive(MyN) Then
                        If MyW.SpLI(i).c(MyN) > 0.0# Then COHhs_REL = MyPS.AdhesionFactor(MyPS, MyW.SpLI(i).c(MyN)) Else COHhs_REL = 0.0#
                        If UseBondsB Then
                            MyW.SpLI(i).tf(MyN) = MyW.SpLI(i).Bond(MyN) * Bond_CONV
                        Else
                            MyW.SpLI(i).tf(MyN) = KO * MyW.SvL(i, MyN) * Math.Tan(MyW.SpLI(i).Fr(MyN) * DFR) + MyW.SpLI(i).c(MyN) * COHhs_REL
                        End If
                        MyW.SpLI(i).tfDES(MyN) = MyW.SpLI(i).tf(MyN) / GammaS_Axial
                        MyW.SpLI(i).tfTension(MyN) = MyW.SpLI(i).tf(MyN) * DFRPtension
                        MyW.SpLI(i).tfTensionDES(MyN) = MyW.SpLI(i).tf(MyN) / GammaST_Axial
                    End If
                    KO = MyW.SpLJ(i).Ko(MyN)
                    If MyW.SpLJ(i).IsActive(MyN) Then
                        If MyW.SpLJ(i).c(MyN) > 0.0# Then COHhs_REL = MyPS.AdhesionFactor(MyPS, MyW.SpLJ(i).c(MyN)) Else COHhs_REL = 0.0#
                        If UseBondsB Then
                            MyW.SpLJ(i).tf(MyN) = MyW.SpLJ(i).Bond(MyN) * Bond_CONV
                        Else
                            MyW.SpLJ(i).tf(MyN) = KO * MyW.SvL(i, MyN) * Math.Tan(MyW.SpLJ(i).Fr(MyN) * DFR) + MyW.SpLJ(i).c(MyN) * COHhs_REL
                        End If
                        MyW.SpLJ(i).tfDES(MyN) = MyW.SpLJ(i).tf(MyN) / GammaS_Axial
                        MyW.SpLJ(i).tfTension(MyN) = MyW.SpLJ(i).tf(MyN) * DFRPtension
                        MyW.SpLJ(i).tfTensionDES(MyN) = MyW.SpLJ(i).tf(MyN) / GammaST_Axial
                    End If
                    KO = MyW.SpRI(i).Ko(MyN)
                    If MyW.SpRI(i).IsActive(MyN) Then
                        If MyW.SpRI(i).c(MyN) > 0.0# Then COHhs_REL = MyPS.AdhesionFactor(MyPS, MyW.SpRI(i).c(MyN)) Else COHhs_REL = 0.0#
                        If UseBondsB Then
                            MyW.SpRI(i).tf(MyN) = MyW.SpRI(i).Bond(MyN) * Bond_CONV
                        Else
                            MyW.SpRI(i).tf(MyN) = KO * MyW.SvR(i, MyN) * Math.Tan(MyW.SpRI(i).Fr(MyN) * DFR) + MyW.SpRI(i).c(MyN) * COHhs_REL
                        End If
                        MyW.SpRI(i).tfDES(MyN) = MyW.SpRI(i).tf(MyN) / GammaS_Axial
                        MyW.SpRI(i).tfTension(MyN) = MyW.SpRI(i).tf(MyN) * DFRPtension
                        MyW.SpRI(i).tfTensionDES(MyN) = MyW.SpRI(i).tf(MyN) / GammaST_Axial
                    End If
                    KO = MyW.SpRJ(i).Ko(MyN)
                    If MyW.SpRJ(i).IsActive(MyN) Then
                        If MyW.SpRJ(i).c(MyN) > 0.0# Then COHhs_REL = MyPS.AdhesionFactor(MyPS, MyW.SpRJ(i).c(MyN)) Else COHhs_REL = 0.0#
                        If UseBondsB Then
                            MyW.SpRJ(i).tf(MyN) = MyW.SpRJ(i).Bond(MyN) * Bond_CONV
                        Else
                            MyW.SpRJ(i).tf(MyN) = KO * MyW.SvR(i, MyN) * Math.Tan(MyW.SpRJ(i).Fr(MyN) * DFR) + MyW.SpRJ(i).c(MyN) * COHhs_REL
                        End If
                        MyW.SpRJ(i).tfDES(MyN) = MyW.SpRJ(i).tf(MyN) / GammaS_Axial
                        MyW.SpRJ(i).tfTension(MyN) = MyW.SpRJ(i).tf(MyN) * DFRPtension
                        MyW.SpRJ(i).tfTensionDES(MyN) = MyW.SpRJ(i).tf(MyN) / GammaST_Axial
                    End If
                Next
            Else    '---------use direct calculation of earth pressure from rankine/coulomb
                i = 0
                For i = 0 To MyW.SpLI.GetUpperBound(0)
                    '------note center plug is horizontal or vertical, which introduces a slight adhesion factor error
                    If MyW.SpLI(i).IsActive(MyN) Then
                        If MyW.SpLI(i).c(MyN) > 0.0# Then COHhs_REL = MyPS.AdhesionFactor(MyPS, MyW.SpLI(i).c(MyN)) Else COHhs_REL = 0.0#
                        If UseBondsB Then
                            MyW.SpLI(i).tf(MyN) = MyW.SpLI(i).Bond(MyN) * Bond_CONV
                        Else
                            MyW.SpLI(i).tf(MyN) = MyW.SpLI(i).R(MyN) * Math.Tan(MyW.SpLI(i).Fr(MyN) * DFR) + MyW.SpLI(i).c(MyN) * COHhs_REL
                        End If
                        MyW.SpLI(i).tfDES(MyN) = MyW.SpLI(i).tf(MyN) / GammaS_Axial
                        MyW.SpLI(i).tfTension(MyN) = MyW.SpLI(i).tf(MyN) * DFRPtension
                        MyW.SpLI(i).tfTensionDES(MyN) = MyW.SpLI(i).tf(MyN) / GammaST_Axial
                    End If
                    If MyW.SpLJ(i).IsActive(MyN) Then
                        If MyW.SpLJ(i).c(MyN) > 0.0# Then COHhs_REL = MyPS.AdhesionFactor(MyPS, MyW.SpLJ(i).c(MyN)) Else COHhs_REL = 0.0#
                        If UseBondsB Then
                            MyW.SpLJ(i).tf(MyN) = MyW.SpLJ(i).Bond(MyN) * Bond_CONV
                        Else
                            MyW.SpLJ(i).tf(MyN) = MyW.SpLJ(i).R(MyN) * Math.Tan(MyW.SpLJ(i).Fr(MyN) * DFR) + MyW.SpLJ(i).c(MyN) * COHhs_REL
                        End If
                        MyW.SpLJ(i).tfDES(MyN) = MyW.SpLJ(i).tf(MyN) / GammaS_Axial
                        MyW.SpLJ(i).tfTension(MyN) = MyW.SpLJ(i).tf(MyN) * DFRPtension
                        MyW.SpLJ(i).tfTensionDES(MyN) = MyW.SpLJ(i).tf(MyN) / GammaST_Axial
                    End If
                    If MyW.SpRI(i).IsActive(MyN) Then
                        If MyW.SpRI(i).c(MyN) > 0.0# Then COHhs_REL = MyPS.AdhesionFactor(MyPS, MyW.SpRI(i).c(MyN)) Else COHhs_REL = 0.0#
                        If UseBondsB Then
                            MyW.SpRI(i).tf(MyN) = MyW.SpRI(i).Bond(MyN) * Bond_CONV
                        Else
                            MyW.SpRI(i).tf(MyN) = MyW.SpRI(i).R(MyN) * Math.Tan(MyW.SpRI(i).Fr(MyN) * DFR) + MyW.SpRI(i).c(MyN) * COHhs_REL
                        End If
                        MyW.SpRI(i).tfDES(MyN) = MyW.SpRI(i).tf(MyN) / GammaS_Axial
                        MyW.SpRI(i).tfTension(MyN) = MyW.SpRI(i).tf(MyN) * DFRPtension
                        MyW.SpRI(i).tfTensionDES(MyN) = MyW.SpRI(i).tf(MyN) / GammaST_Axial
                    End If
                    If MyW.SpRJ(i).IsActive(MyN) Then
                        If MyW.SpRJ(i).c(MyN) > 0.0# Then COHhs_REL = MyPS.AdhesionFactor(MyPS, MyW.SpRJ(i).c(MyN)) Else COHhs_REL = 0.0#
                        If UseBondsB Then
                            MyW.SpRJ(i).tf(MyN) = MyW.SpRJ(i).Bond(MyN) * Bond_CONV
                        Else
                            MyW.SpRJ(i).tf(MyN) = MyW.SpRJ(i).R(MyN) * Math.Tan(MyW.SpRJ(i).Fr(MyN) * DFR) + MyW.SpRJ(i).c(MyN) * COHhs_REL
                        End If
                        MyW.SpRJ(i).tfDES(MyN) = MyW.SpRJ(i).tf(MyN) / GammaS_Axial
                        MyW.SpRJ(i).tfTension(MyN) = MyW.SpRJ(i).tf(MyN) * DFRPtension
                        MyW.SpRJ(i).tfTensionDES(MyN) = MyW.SpRJ(i).tf(MyN) / GammaST_Axial
                    End If

                    W1(i) = MyW.SpRI(i).tf(MyN) + MyW.SpLI(i).tf(MyN)
                    W2(i) = MyW.SpRJ(i).tf(MyN) + MyW.SpLJ(i).tf(MyN)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns the embedded perimeters per wall unit on the driving and resisting sides, and
        ''' the perimeter used above the excavation. Unreinforced steel sections deeper than W use
        ''' half the steel perimeter per side. Encased and reinforced sections use half the circle
        ''' of diameter W. Continuous walls use min(Swater, S), and other soldiers use capped half
        ''' circumferences. Both embedded values are finally capped at S. Labels are reached with
        ''' GoTo, and the flags decide which block assigns.
        ''' </summary>
        Public Sub WallEffective_Perimeter(ByRef W As Wall, ByRef PER_Drive As Double, ByRef PER_Resist As Double, ByRef PER_AboveExc As Double, ByRef MyI As ProjectInformation)
            Dim tempDrive_Total_Perimeter, tempResist_Total_Perimeter, tempWaterPerimeter As Double
            Dim IsReinforcedB As Boolean, IsContinuousB As Boolean
            If W.WallType = 0 Then   '-----steel H-beams
                tempWaterPerimeter = W.S
                ' Example: D = 0.4 with ConvDX 1 and W = 0.6 counts as encased, giving 0.5·π·0.6 =
                ' 0.942 per side.
                If Not W.UseReinforcement Then
                    Dim ltemp As Double = W.Beam.D * MyI.ConvDX
                    If Math.Round(ltemp, 3) <= Math.Round(W.W, 3) Then
                        IsReinforcedB = True
                        GoTo Error_Handle
                    End If
                    tempDrive_Total_Perimeter = WallEffective_PerimeterSteelBeam(W, MyI) / 2.0
                    tempResist_Total_Perimeter = tempDrive_Total_Perimeter
                Else    '------no test here.  Cannot divide between center or two side plumbs
                    IsReinforcedB = True
                    GoTo Error_Handle
                End If
            End If
            If W.WallType = 1 Or W.WallType = 4 Or W.WallType = 5 Or W.WallType = 6 Then   '---------concrete or steel sheet pile wall
                IsContinuousB = True
                GoTo Continuous
            End If
            If W.WallType = 2 Then  '-----steel sheet pile soldier
                ' A soldier at least half the spacing wide counts as continuous. Otherwise half
                ' its circumference is used, capped at S/2. Example: W = 1 and S = 3 give 1.5.
                If W.W * 2.0 >= W.S Then
                    IsContinuousB = True
                    GoTo Continuous
                End If
                tempDrive_Total_Perimeter = Math.PI * W.W * 0.5
                tempDrive_Total_Perimeter = Math.Min(tempDrive_Total_Perimeter, W.S * 0.5)
                tempResist_Total_Perimeter = tempDrive_Total_Perimeter
                GoTo Sections
            ElseIf W.WallType = 3 Then   'hard wood 'WallType = 3
                tempDrive_Total_Perimeter = Math.PI * W.W * 0.5
                tempDrive_Total_Perimeter = Math.Min(tempDrive_Total_Perimeter, W.S)
                tempResist_Total_Perimeter = tempDrive_Total_Perimeter
                GoTo Sections
            End If
Error_Handle:
            ' Encased and reinforced sections use half the circumference of diameter W on each
            ' side.
            If IsReinforcedB Then   '---concrete encased pipe
                tempDrive_Total_Perimeter = 0.5 * PI * W.W
                tempResist_Total_Perimeter = 0.5 * PI * W.W
                GoTo Sections
            End If
Continuous:
            If IsContinuousB Then
                ' Continuous walls use the smaller of Swater and S on each side and S above the
                ' excavation.
                tempDrive_Total_Perimeter = Min(W.Swater, W.S) '--------in english and derivative mks this equals the diaphragm wall thickness
                tempResist_Total_Perimeter = tempDrive_Total_Perimeter
                tempWaterPerimeter = W.S
            End If

Sections:
            '-----in english, if drive in English and Resist in mks U (wall is mks) then need to change resist perimeter
            tempDrive_Total_Perimeter = Min(tempDrive_Total_Perimeter, W.S)
            tempResist_Total_Perimeter = Min(tempResist_Total_Perimeter, W.S)
            '----------if metric ratios are the same excluding unit conversion anomalies
            PER_Drive = tempDrive_Total_Perimeter
            PER_Resist = tempResist_Total_Perimeter
            PER_AboveExc = tempWaterPerimeter
        End Sub
        ''' <summary>
        ''' Full perimeter of the steel section times ConvDX: πD for a pipe (Type 1), 2(2bf + D) for
        ''' a double channel, otherwise 2bf + 2D. Example: bf = 0.3 and D = 0.5 give 1.6;
        ''' WallEffective_Perimeter halves it for one side.
        ''' </summary>
        Public Function WallEffective_PerimeterSteelBeam(ByRef W As Wall, ByRef MyI As ProjectInformation) As Double
            Dim TempLarea As Double
            If W.Beam.Type = 1 Then
                TempLarea = W.Beam.D * PI
            ElseIf W.Beam.Type = 3 Then  'channel sections  the g or gR is per channel SO multiply by 2.0 Or 4.0 for U double channels
                If W.UseDoubleChannel Then
                    TempLarea = 2.0 * (W.Beam.bf * 2.0 + W.Beam.D)
                Else
                    TempLarea = W.Beam.bf * 2 + W.Beam.D * 2
                End If
            Else    '---channel or H-beam
                TempLarea = W.Beam.bf * 2 + W.Beam.D * 2
            End If
            WallEffective_PerimeterSteelBeam = TempLarea * MyI.ConvDX
        End Function
        ' find axial capacities or end bearing
        Public Function WallAxial_Type(ByRef MyW As Wall, ByRef MyI As ProjectInformation) As Integer  ' returns NumSpI to calculate the skin friction and end bearing capacity
            ' Type index 0 or 1 that selects the PileR factor set. Sheet piles give 0; concrete,
            ' lagging and reinforced sections give 1. Unreinforced bored sections give 1 only when
            ' W exceeds the converted flange width bf, and wall types not listed return 0.
            Select Case MyW.WallType
                Case 0
                    If Not MyW.UseReinforcement Then
                        WallAxial_Type = 0 'shall never be used for axial capacity---only reinforced
                        If Math.Round(MyW.W, 4) > Math.Round(MyW.Beam.bf * MyI.ConvDX, 4) Then
                            WallAxial_Type = 1
                        End If
                    Else
                        WallAxial_Type = 1
                    End If
                Case 1   '--------steel sheet pile wall  ----use steel sheet pile concrete rat RS (default to 20%)
                    WallAxial_Type = 0
                Case 2, 3   '-----wood lagging and H soldier
                    WallAxial_Type = 1
                Case 4, 5, 6 '----concrete wall or ASSUMPTION: same as concrete CMIX diaphragm wall
                    WallAxial_Type = 1
            End Select

        End Function

        ''' <summary>
        ''' Skin safety factor. It is MyPS.FSallow unless the stage uses a soil code in staging 0 or
        ''' stage 0 uses multiple codes. In that case it is GammaS of PileR(WTYPE) at the RcombPiles
        ''' combination, or at index 0 under multiple codes.
        ''' </summary>
        Public Function WallAxial_GetSafetyFactorsFromSoilCode(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempSCODE As General_SoilCode, ByRef MyPS As PileSetting, ByRef WTYPE As Integer) As Double
            WallAxial_GetSafetyFactorsFromSoilCode = MyPS.FSallow    '-----------DEFAULT
            Dim NegVal As Integer = 0
            Dim i, j As Integer
            If DS.Staging(0).S(MyN).SoilCode_Use Or DS.Staging(0).S(0).UseMultipleCodes Then  'USES THE SOIL CODE SAFETY FACTORS----------- 8-11-10
                NegVal = tempSCODE.S(0).RcombPiles
                If DS.Staging(0).S(0).UseMultipleCodes Then NegVal = 0  '----------------------------------------------correction 5/9/2011
                WallAxial_GetSafetyFactorsFromSoilCode = tempSCODE.PileR(WTYPE).GammaS(NegVal)
            End If
            Exit Function
        End Function
        ''' <summary>
        ''' Bearing counterpart of the skin factor: reads GammaB under the same code selection and
        ''' otherwise falls back to MyPS.FSallow.
        ''' </summary>
        Public Function WallAxial_GetSafetyFactorsFromSoilCodeBearing(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempSCODE As General_SoilCode, ByRef MyPS As PileSetting, ByRef WTYPE As Integer) As Double
            WallAxial_GetSafetyFactorsFromSoilCodeBearing = MyPS.FSallow    '-----------DEFAULT
            Dim NegVal As Integer = 0
            Dim i, j As Integer
            If DS.Staging(0).S(MyN).SoilCode_Use Or DS.Staging(0).S(0).UseMultipleCodes Then  'USES THE SOIL CODE SAFETY FACTORS----------- 8-11-10
                NegVal = tempSCODE.S(0).RcombPiles
                If DS.Staging(0).S(0).UseMultipleCodes Then NegVal = 0  '----------------------------------------------correction 5/9/2011
                WallAxial_GetSafetyFactorsFromSoilCodeBearing = tempSCODE.PileR(WTYPE).GammaB(NegVal)
            End If
            Exit Function
        End Function

        ''' <summary>
        ''' Tension factor, by default FSallow/TensionRP with aTension = TensionRP. Under a soil
        ''' code it is GammaST with aTension set to 1, so tension friction equals compression
        ''' friction before factoring. Example: FSallow 3 and TensionRP 0.5 give 6.
        ''' </summary>
        Public Function WallAxial_GetSafetyFactorsFromSoilCodeTension(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempSCODE As General_SoilCode, ByRef MyPS As PileSetting, ByRef WTYPE As Integer, ByRef aTension As Double) As Double
            WallAxial_GetSafetyFactorsFromSoilCodeTension = MyPS.FSallow / MyPS.TensionRP    '-----------DEFAULT
            aTension = MyPS.TensionRP
            Dim NegVal As Integer = 0
            Dim i, j As Integer
            If DS.Staging(0).S(MyN).SoilCode_Use Or DS.Staging(0).S(0).UseMultipleCodes Then  'USES THE SOIL CODE SAFETY FACTORS----------- 8-11-10
                NegVal = tempSCODE.S(0).RcombPiles
                If DS.Staging(0).S(0).UseMultipleCodes Then NegVal = 0  '----------------------------------------------correction 5/9/2011
                WallAxial_GetSafetyFactorsFromSoilCodeTension = tempSCODE.PileR(WTYPE).GammaST(NegVal)
                aTension = 1.0#
            End If
        End Function
        ''' <summary>
        ''' Takes the design compression capacity at the bottom node and the design tension capacity
        ''' at the top node, as accumulated by the integration. Demand ratios are PmaxST over the
        ''' compression capacity and |PminST| over the tension capacity. A zero capacity gives a
        ''' ratio of 100. Example: PmaxST 50 with capacity 200 gives 0.25.
        ''' </summary>
        Public Sub WallAxial_CalculatePileSafetyFactors(ByRef MyN As Integer, ByRef MyW As WallResults)
            Try
                Dim i As Integer = MyW.EL.GetUpperBound(0)
                MyW.PileCap_Comp(MyN) = MyW.PaxialCapCompressionGEO_DES(i, MyN)
                MyW.PileCap_Tension(MyN) = MyW.PaxialCapTensionGEO_DES(0, MyN)
                '---------Find the Ratio
                If Not MyW.PileCap_Comp(MyN) = 0.0 Then
                    MyW.RAT_PileComp(MyN) = MyW.PmaxST(MyN) / (MyW.PileCap_Comp(MyN))
                Else
                    MyW.RAT_PileComp(MyN) = 100.0
                End If
                If Not MyW.PileCap_Tension(MyN) = 0.0 Then
                    MyW.RAT_PileTension(MyN) = Math.Abs(MyW.PminST(MyN)) / (MyW.PileCap_Tension(MyN))
                Else
                    MyW.RAT_PileTension(MyN) = 100.0
                End If
                MyW.PileCapIsCalculated(MyN) = True
            Catch ex As Exception
                MyW.PileCapIsCalculated(MyN) = False
            End Try
        End Sub
        ''' <summary>
        ''' Applies the envelope update to each wall from 0 to GetNumberOfWalls.
        ''' </summary>
        Public Sub WallAxial_SetLocalRatEnvelopes(ByRef DS As DesignSection)
            Dim i As Integer
            For i = 0 To DS.GetNumberOfWalls()
                WallAxial_SetLocalRatEnvelopes(DS.Staging(i).Wres)
            Next
        End Sub
        ''' <summary>
        ''' Both envelopes restart at 0 and take the maximum ratio over stage entries whose capacity
        ''' was calculated, so with none calculated they stay 0.
        ''' </summary>
        Public Sub WallAxial_SetLocalRatEnvelopes(ByRef MyW As WallResults)
            Try
                Dim N As Integer = MyW.RAT_PileComp.GetUpperBound(0) - 1
                Dim i As Integer
                MyW.RAT_PileCompENV = 0.0
                MyW.RAT_PileTensionENV = 0.0
                '----
                For i = 0 To N
                    If MyW.PileCapIsCalculated(i) Then
                        MyW.RAT_PileCompENV = Math.Max(MyW.RAT_PileCompENV, MyW.RAT_PileComp(i))
                        MyW.RAT_PileTensionENV = Math.Max(MyW.RAT_PileTensionENV, MyW.RAT_PileTension(i))
                    End If
                Next
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Ultimate tip bearing from WallAxial_CalculateBearingULT is divided by the bearing factor
        ''' for the wall's type index. Any exception leaves the stored values as they were.
        ''' </summary>
        Public Sub WallAxial_CalculateBearing(ByRef MyN As Integer, ByRef MyW As WallResults, ByVal MyB As Boring, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef MyPS As PileSetting, ByRef Wsec As Wall, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            Try
                Dim NegVal As Integer
                Dim FSBallow As Double = MyPS.FSbear
                NegVal = WallAxial_Type(Wsec, DS.ProjectInfo)
                FSBallow = WallAxial_GetSafetyFactorsFromSoilCodeBearing(MyN, DS, tempUserCode, MyPS, NegVal)
                MyW.PaxialBearingCap(MyN) = WallAxial_CalculateBearingULT(MyN, Wsec, MyB, DS, Windex, MySoils, tempUserCode, MyPS, MyW, MyScratch, P3)
                MyW.PaxialBearingCap_DES(MyN) = MyW.PaxialBearingCap(MyN) / FSBallow
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Computes ultimate tip bearing as the bearing-equation pressure times the effective tip
        ''' area. Strength and unit weight are averaged over 11 points from the wall bottom
        ''' downward. Overburden is the smaller of the two sides' vertical stresses at the bottom
        ''' node. Embedment is the lower surface minus the wall bottom, floored at zero.
        ''' </summary>
        Public Function WallAxial_CalculateBearingULT(ByRef MyN As Integer, ByRef MyW As Wall, ByVal MyB As Boring, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef MyPS As PileSetting, ByRef Wres As WallResults, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep) As Double
            Const ISPLUG As Boolean = True
            Dim WallArea1, RTtot As Double
            Dim ConContinuous As Boolean
            Dim Dtip As Double           'depth below EXC to calc Nq and Nc
            ' Always asks for the plugged area (ISPLUG). Dtip returns the tip width, which sets
            ' the averaging depth and serves as both footing dimensions.
            WallArea1 = WallEffective_BearingArea(MyW, DS.ProjectInfo, ISPLUG, ConContinuous, Dtip)
            Dim WTip As Double = Dtip
            Dim UW As Double    'Hydrostatic pore pressure
            Dim i, SType As Integer, EXC_DIP As Double, TC50, TC5, WT, f0, gR0, WC As Double
            Dim TotalFS As Double, K1, K2, D1tot, TC0 As Double, hnode As Double, hq As Double, hc As Double
            Dim dL, RL As Double
            Dim qNP, RNP, FS0, FTi, D1, DT As Double

            ' EXCAV_EL is the lower of the two ground surfaces at the wall: the last left point
            ' and the first right point.
            Dim EXCAV_EL As Double = Min(DS.Staging(Windex).S(MyN).SurfaceR(0).Y, DS.Staging(Windex).S(MyN).SurfaceL(DS.Staging(Windex).S(MyN).SurfaceL.GetUpperBound(0)).Y)
            Dim L2 As Double = DS.Staging(Windex).S(MyN).SurfaceR(0).X
            Dim BottomWall As Double = DS.Staging(Windex).S(MyN).WallBottomActive

            ' Sampling X is the midpoint between the first X of the right surface and wall 0's X.
            L2 = (L2 + DS.Staging(0).MyWall.X) / 2.0

            If DS.UseCustomLineMode Then
                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, L2, DS, MyB, MySoils, P3)
            End If
            Dim WT_BAHR As Double, DepthAvg As Double  '-----total depth which to average BAHR (soil bearing capacity factors)
            ' Example: Dtip 0.6 gives DepthAvg 1.2 and a spacing of 0.12, so samples run from the
            ' wall bottom to 1.2 below it. Any Dtip below 0.5 uses a depth of 1.
            DepthAvg = Max(2.0 * Dtip, 1.0)
            WT_BAHR = DepthAvg / 10.0    '-----equally spaced values under the embedded wall
            Dim EXC As Double = Water_EL(MyN, L2, DS, i)
            Dim el As Double = BottomWall
            Dim sp As Soil
            Dim COHbar As Double = 0.0#, CHIBAR As Double = 0.0#, gBar As Double = 0.0#
            Dim COHtip As Double, CHItip As Double, gWT As Double
            SType = 0
            Do While SType <= 10   '--Types 0 through 10
                'now average the values over the depth below BASE of wall
                sp = SoilAt_XYZ(MyN, L2, el, DS, MyB, MySoils, tempUserCode, False, False, False, False, P3.Slabs, P3)
                COHbar += sp.c
                CHIBAR += sp.FR
                el -= WT_BAHR
                ' The wet/dry choice compares the wall bottom, not each sample, with the water
                ' elevation, so all 11 samples follow one rule. They use total minus water unit
                ' weight when the bottom is at or below the water, dry weight otherwise.
                If BottomWall <= EXC Then
                    gBar += sp.gt - DS.Staging(0).Water.g
                Else
                    gBar += sp.gd
                End If
                SType += 1
            Loop
            ' Dividing by 11 matches the loop's sample count. The averaged unit weight and
            ' cohesion are then converted by ConvG and ConvC.
            COHbar /= 11.0
            CHIBAR /= 11.0
            gBar /= 11.0
            gBar *= DS.ProjectInfo.ConvG
            COHbar *= DS.ProjectInfo.ConvC
            Dim k1B As Integer = Find_iAtEL(Wres, BottomWall)

            Dim SVGEO As Double = Min(Wres.SvL(k1B, MyN), Wres.SvR(k1B, MyN))
            Dim Lef As Double = Max(EXCAV_EL - BottomWall, 0.0#)
            Dim tempTB As New Footing(False)
            WallAxial_CalculateBearingULT = tempTB.BearingCapacityEquation_qU(MyScratch, Dtip, WTip, ConContinuous, False, Lef, 0.0#, gBar, COHbar, CHIBAR, SVGEO, 0.0#, 0.0#, 0.0#, 10.0#, DS.Staging(Windex).S(MyN).Bearing_Capacity_Equation) * WallArea1
        End Function
        ''' <summary>
        ''' Returns the tip area of one wall unit and sets IsContinuousB and MyWidth by reference.
        ''' Soldier pipes use the full circle when filled or plugged, otherwise the area from
        ''' PipeA(D, tP). Rolled sections use gross area when at least as deep as W (doubled for
        ''' double channels), else the circle of W. Sheet piles use sheet area and web thickness,
        ''' diaphragm types the first diaphragm's area, and Type 6 W·S. Only some cases set
        ''' IsContinuousB, so callers should pass it False.
        ''' </summary>
        Public Function WallEffective_BearingArea(ByRef W As Wall, ByRef MyI As ProjectInformation, ByVal IsPlugged As Boolean, ByRef IsContinuousB As Boolean, ByRef MyWidth As Double) As Double
            'returns the effective bearing area of a driven pile wall    MyI only for steel and concrete sheetpiles (continuous walls)

            'resolved:  1) use width (or diameter) if IsPlugged = True 2) use perimeter if IsPlugged=False and PipeNotPlugged
            Dim TempBearingArea As Double
            Dim convL2 As Double, CL As Double
            convL2 = MyI.ConvDX ^ 2.0#
            If W.WallType = 0 Then
                '------convert wsl to metric as required
                IsContinuousB = False
                MyWidth = W.W
                If Not W.UseReinforcement Then
                    If W.Beam.Type = 1 Then 'is a pipe
                        Dim templd As Double = W.W
                        If W.FillWConcrete Then
                            TempBearingArea = PI * W.W ^ 2.0# / 4.0#   ' plugged and concrete filled
                        Else
                            If Not IsPlugged Then   'is not plugged Then find area of steel
                                TempBearingArea = PipeA(W.Beam.D, W.Beam.tP, 10) * convL2
                                MyWidth = W.Beam.D * MyI.ConvDX
                            Else
                                TempBearingArea = convL2 * PI * W.Beam.D ^ 2.0# / 4.0#
                            End If
                        End If
                    Else   '--channel, W, or S section
                        Dim ltemp As Double = W.Beam.D * MyI.ConvDX
                        ' Both values are rounded to 3 decimals, so a section whose depth equals W
                        ' within rounding counts as exposed steel.
                        If Math.Round(ltemp, 3) >= Math.Round(W.W, 3) Then
                            TempBearingArea = W.Beam.A * convL2   ' gross section area for the soldier or double soldier
                            MyWidth = W.Beam.D * MyI.ConvDX
                            If W.Beam.Type = 3 Then If W.UseDoubleChannel Then TempBearingArea *= 2.0#
                        Else
                            TempBearingArea = PI * W.W ^ 2.0# / 4.0#
                        End If
                    End If
                Else    '------no test here.  Cannot divide between center or two side plumbs
                    TempBearingArea = PI * W.W ^ 2.0# / 4.0#
                End If
            End If
            If W.WallType = 1 Then   '--------steel sheet pile wall  ----use steel sheet pile
                'assumes web thickness is the active pile 
                TempBearingArea = W.Sheet.A * (MyI.ConvDX ^ 2.0#)
                MyWidth = W.Sheet.Tw * MyI.ConvDX
                IsContinuousB = True
            End If
            If W.WallType = 2 Then  '----- steel sheet pile soldier
                If W.W > W.S / 2.0 Then     '-----conservative estimate of the effective area of the steel sheet pile soldier
                    MyWidth = W.W * 0.85
                    Dim ltemp As Double = Math.Acos(W.S * 0.5 / W.W)
                    ' Overlapping soldiers (W > S/2) use two circle areas less a correction from
                    ' the angle θ = acos(S/(2W)). Example: W = 1 and S = 1 give θ = 1.047 and an
                    ' area of 1.571 - 2·(0.524 - 0.433) = 1.389, with width 0.85·W.
                    TempBearingArea = 2.0 * PI * W.W ^ 2.0# / 4.0# - 2.0# * (2.0# * ltemp * ((0.5 * W.W) ^ 2.0#) - 1.0# * Math.Cos(ltemp) * W.W * Math.Sin(ltemp) * W.W)
                    IsContinuousB = True
                Else    '------no test here.  Cannot divide between center or two side plumbs
                    TempBearingArea = PI * W.W ^ 2.0# / 4.0#
                    MyWidth = W.W
                End If
            End If
            If W.WallType = 3 Then '--hardwoodsoldier
                TempBearingArea = PI * W.W ^ 2.0# / 4.0#
                MyWidth = W.W
            End If
            ' Diaphragm and CMIX types take the first diaphragm's area as it stands, with the wall
            ' thickness W as width.
            If W.WallType = 4 Or W.WallType = 5 Then    '------diaphragm or cmix wall
                TempBearingArea = W.Diaphragm(0).A
                MyWidth = W.W    'thickness of the wall
                IsContinuousB = True
                'dont need to multiply by L as the area
            End If
            If W.WallType = 6 Then    '------ sand cement and for any reason is not of sections less than one foot
                TempBearingArea = W.W * W.S  '---lagging has no cohesion so group effect
                MyWidth = W.W    'thickness of the wall
                IsContinuousB = True
            End If
            WallEffective_BearingArea = TempBearingArea
        End Function
        ''' <summary>
        ''' Adds ultimate and design tip bearing to every node at or below the active wall bottom;
        ''' nodes above it keep friction only.
        ''' </summary>
        Public Sub WallAxial_PlaceBearing(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage)
            Dim i As Integer, j As Integer, PHCt As Double
            PHCt = ST.WallBottomActive
            Try
                j = MyW.EL.GetUpperBound(0)
                For i = 0 To j
                    If MyW.EL(i) <= PHCt Then
                        MyW.PaxialCapCompressionGEO(i, MyN) += MyW.PaxialBearingCap(MyN)
                        MyW.PaxialCapCompressionGEO_DES(i, MyN) += MyW.PaxialBearingCap_DES(MyN)
                    End If
                Next
            Catch ex As Exception
            End Try
        End Sub
        Public Function API_AdhesionFactor(ByRef Type As Integer, ByRef MySP As SoilSpring, ByRef MyN As Integer) As Double
        End Function
        ''' <summary>
        ''' Cohesion reduction from ψ = Su/SV: 0.5·ψ^-0.5 below 1, and 0.5·ψ^-0.25 from 1 up, with a
        ''' flag when ψ exceeds 3. SV of zero or less returns 1 without the flag. Example: ψ = 0.25
        ''' gives 1.0, and ψ = 4 gives 0.354 and sets the flag.
        ''' </summary>
        Public Function API_Approach_1(ByRef Su As Double, ByRef SV As Double, ByRef tempWARNINGb As Boolean) As Double
            API_Approach_1 = 1.0
            tempWARNINGb = False
            If SV > 0 Then
                Dim BTEMP As Double = Su / SV
                If BTEMP < 1.0 Then
                    API_Approach_1 = 0.5 * (BTEMP ^ -0.5)
                Else
                    API_Approach_1 = 0.5 * (BTEMP ^ -0.25)
                    If BTEMP > 3.0 Then tempWARNINGb = True
                End If
            End If
        End Function
        ''' <summary>
        ''' Linear factor from 1 at c ≤ c1 down to 0.5 at c ≥ c2. c1 is 24 and c2 is 74 in unit
        ''' system 2; other systems scale them by the ratio of UnitConvert stress factors. Example
        ''' in system 2: c = 49 gives 1 - 25·0.5/50 = 0.75.
        ''' </summary>
        Public Function API_Approach_2(ByRef c As Double, ByRef MyU As Integer) As Double
            Dim c1 As Double = 24.0#
            Dim c2 As Double = 74.0#
            If Not MyU = 2 Then
                c1 *= UnitConvert(1).S / UnitConvert(MyU - 1).S
                c2 *= UnitConvert(1).S / UnitConvert(MyU - 1).S
            End If
            If c <= c1 Then API_Approach_2 = 1.0
            If c > c1 And c < c2 Then API_Approach_2 = 1.0 - (c - c1) * (0.5) / (c2 - c1)
            If c >= c2 Then API_Approach_2 = 0.5
        End Function
    End Class
End Module
