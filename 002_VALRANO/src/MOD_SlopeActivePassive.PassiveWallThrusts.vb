' Computes the passive pressures on a wall for one stage and reconciles the pressures carried by
' the wall's soil springs with the lateral forces of critical sliding surfaces.
' AnalyzeWallThrustsPassive finds the top, base and ground nodes, builds a working boring and
' places search surfaces. It then runs a passive analysis on every entry of MyCFS and sets Rankine
' passive pressures on each active spring before handing off to AdjustPressuresOnWall. The segment
' routines compare the spring force between two nodes with the change in cumulative surface force
' FX across their elevations, then rescale or redistribute R and Sa/Sp on the springs inside that
' segment. MyCFS, the 3D settings and IsCalculated are shared class state.
Option Strict Off

Partial Module MOD_SlopeActivePassive
    'The following classes and modules are related to finding the active/passive pressures
    '   and surcharge forces applied by soil at the toes of slopes

    Partial Public Class ActivePassivePressureCalculator

        ''' <summary>
        ''' Fits the spring pressures on the segment from node i1 to node i2 to the wedge force
        ''' gained across it. The height terms assume EL(i1) is above EL(i2). IsActiveB picks
        ''' whether Sa or Sp is changed alongside R.
        ''' </summary>
        Private Sub AdjustPressuresOnIntervalActive(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef iTOP As Integer, ByRef IsActiveB As Boolean, ByRef MyCFS_FORCE As Double, ByRef ST As Stage, ByRef DS As DesignSection, ByRef DFXprevious As Double, ByRef minFactor As Double)

            Dim SVI As Double 'calculation of vertical force between the 2 elevations
            Dim FXTOT As Double 'total force between elevations
            ' SVI starts as the force the current springs carry over the segment. The copy kept in
            ' ForceAtBottomRank is used later to soften the Rankine replacement.
            SVI = IntegrateWallForce(MyN, MyW, i1, i2, MySide) 'added 10.22 used to adjust FX forces

            Dim ForceAtBottom As Double
            Dim ForceAtTop As Double
            Dim ForceAtBottomRank As Double

            ForceAtBottomRank = SVI
            ' For water modes 2, 4 and 5, the baseline is replaced by an effective-stress Rankine
            ' active force.
            If ST.Water.Mode = 2 Or ST.Water.Mode = 4 Or ST.Water.Mode = 5 Then
                SVI = RankineActiveFromNodeToNode(MyN, MyW, ST, i1, i2, MySide, DS) 'met and was reported that when there is reinforced soil the equalization did not seem to work when there was water in front of the soil 
            End If

            'Set the force at top and bottom using the segment
            ForceAtBottom = MyW.EL(i1)
            ' Despite their names, both values are elevations, not forces.
            ForceAtTop = MyW.EL(i2)


            ' Gives the cumulative wedge force at EL(i2) minus that at EL(i1), which is the force
            ' to be carried over this segment.
            FXTOT = NetForceBetweelElevations(ForceAtBottom, ForceAtTop, iTOP, MyW)
            If (ST.Water.Mode = 2 Or ST.Water.Mode = 4 Or ST.Water.Mode = 5) Then
                ' Only when the spring force is more than twice the Rankine value is the baseline
                ' pulled 20% of the way back toward it. With 100 and 40, the baseline becomes 40 +
                ' 0.2 × 60 = 52.
                If (ForceAtBottomRank > 2 * SVI) Then
                    SVI = SVI + 0.2 * (ForceAtBottomRank - SVI)
                End If
            End If
            ' In passive mode, a negative MyCFS_FORCE zeroes every spring pressure on the segment
            ' through a factor of 0.
            If (IsActiveB = False) And (MyCFS_FORCE < 0) Then
                MultiplyPressuresByFactor(MyN, 0, i1, i2, MyW, MySide, IsActiveB)
            Else
                ' A segment gaining no wedge force keeps its existing pressures.
                If FXTOT <= 0 Then Exit Sub 'no need to make changes
                ' Below the top node, passive segments first try to continue from the pressure
                ' left at i1 by the segment above. If that succeeds, no scaling is done.
                If i1 > iTOP And IsActiveB = False Then
                    If AdjustPressuresOnSegFromPrevious(MyN, MyW, MySide, i1, i2, FXTOT, IsActiveB) Then
                        'has been taken care of in the program
                        Exit Sub
                    End If
                End If
                Dim FacTORE As Double
                If SVI > 0 Then
                    ' Scales the existing profile so its area matches FXTOT, but never below
                    ' minFactor. For FXTOT 30 and SVI 60, the factor is 0.5 unless minFactor is
                    ' larger.
                    FacTORE = Math.Max(FXTOT / SVI, minFactor)
                    MultiplyPressuresByFactor(MyN, FacTORE, i1, i2, MyW, MySide, IsActiveB)
                Else
                    ' With no baseline force to scale, a new profile is built from the vertical
                    ' stresses at the segment ends.
                    AdjustPressuresOnSegmentBySVE(MyN, FXTOT, i1, i2, MyW, MySide, IsActiveB)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Integrates the effective-stress Rankine active pressure between nodes i1 and i2 with the
        ''' trapezoid rule. For φ of 30°, KA is 1/3. With SV 60 and c 5, the pressure is max(20 − 10
        ''' × 0.577, 0) ≈ 14.2.
        ''' </summary>
        Function RankineActiveFromNodeToNode(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef i1 As Integer, ByRef i2 As Integer, ByRef DR_SIDE As Integer, ByRef DS As DesignSection) As Double

            ' The arrays have Nd()+1 entries, one per node index from 0 to Nd().
            Dim akk1(MyW.Nd()) As Double
            Dim akk2(MyW.Nd()) As Double
            Dim sSv(MyW.Nd()) As Double
            Dim ST As New Stage
            Dim KA As Double
            Dim SV As Double
            RankineActiveFromNodeToNode = 0

            Dim i As Integer
            Dim ijprev As Double
            Dim SWPRESSi As Double
            Dim SWPRESSj As Double
            'now find rankine active 
            MyST.GetLeftRightWaterElev(SWPRESSi, SWPRESSj, MyW.x)

            Dim Gw As Double
            ' Unit weight of the first water entry, converted by the project's ConvG factor. It
            ' turns a head below the water level into pore pressure.
            Gw = DS.Water(0).g * DS.ProjectInfo.ConvG

            Dim SQ As Double
            If DR_SIDE <= 0 Then
                For i = i1 To i2 'left side
                    KA = (1 - Math.Sin(MyW.SpLI(i).Fr(MyN))) / (1 + Math.Sin(MyW.SpLI(i).Fr(MyN)))

                    ' Pore pressure comes from the left water level at the wall x. Nodes above
                    ' that level get zero.
                    SQ = (Math.Max(SWPRESSi - MyW.EL(i), 0) * Gw)

                    SV = MyW.SvTL(i, MyN) - SQ
                    sSv(i) = Math.Max(SV * KA - 2 * MyW.SpLI(i).c(MyN) * Math.Sqrt(KA), 0) 'drained strength force
                    KA = (1 - Math.Sin(MyW.SpLJ(i).Fr(MyN))) / (1 + Math.Sin(MyW.SpLJ(i).Fr(MyN)))

                    akk2(i) = Math.Max(SV * KA - 2 * MyW.SpLJ(i).c(MyN) * Math.Sqrt(KA), 0)
                Next i
            Else
                ' Unlike the left branch, the right branch fills every node and not only i1 to i2.
                ' Only i1 to i2 are summed below.
                For i = 0 To MyW.Nd() 'RIGHT SIDE
                    KA = (1 - Math.Sin(MyW.SpRI(i).Fr(MyN))) / (1 + Math.Sin(MyW.SpRI(i).Fr(MyN)))

                    SQ = (Math.Max(SWPRESSj - MyW.EL(i), 0) * Gw)

                    SV = MyW.SvTR(i, MyN) - SQ
                    sSv(i) = Math.Max(SV * KA - 2 * MyW.SpRI(i).c(MyN) * Math.Sqrt(KA), 0)
                    KA = (1 - Math.Sin(MyW.SpRJ(i).Fr(MyN))) / (1 + Math.Sin(MyW.SpRJ(i).Fr(MyN)))

                    akk2(i) = Math.Max(SV * KA - 2 * MyW.SpRJ(i).c(MyN) * Math.Sqrt(KA), 0)

                Next i
            End If
            For i = i1 + 1 To i2
                ijprev = (((MyW.EL(i - 1) - MyW.EL(i)) * (akk2(i - 1) + sSv(i))) / 2)
                RankineActiveFromNodeToNode = RankineActiveFromNodeToNode + ijprev
            Next
        End Function

        ''' <summary>
        ''' Returns the cumulative surface force at EL2 minus that at EL1. It is positive when EL2
        ''' lies deeper, in the sense of the depth table built in ForceAtElevation.
        ''' </summary>
        Function NetForceBetweelElevations(ByRef EL1 As Double, ByRef EL2 As Double, ByRef iTOP As Integer, ByRef MyW As WallResults) As Double
            Dim FX1 As Double 'force at first elevation
            Dim FX2 As Double 'force at 2nd elevation
            FX1 = ForceAtElevation(EL1, iTOP, MyW)
            FX2 = ForceAtElevation(EL2, iTOP, MyW)

            NetForceBetweelElevations = FX2 - FX1

        End Function

        ''' <summary>
        ''' Builds a table of depth below EL(iTOP) against FX, with one row per entry of MyCFS plus
        ''' a zero row at depth 0. It then reads the force at myEL from that table through
        ''' Find_VALatX. The result is written straight into the return value, which is passed as
        ''' the ByRef output argument.
        ''' </summary>
        Function ForceAtElevation(ByRef myEL As Double, ByRef iTOP As Integer, ByRef MyW As WallResults) As Double
            Dim BottomD() As Double 'elevation minus mytop
            Dim FX() As Double 'ft force on each search surface
            Dim n As Integer
            Dim i As Integer
            Dim j As Integer
            Dim myDist As Double
            ' The surfaces fill rows 1 to n, since row 0 is the zero-depth anchor.
            n = MyCFS.GetUpperBound(0) + 1

            ReDim BottomD(n)
            ReDim FX(n)
            BottomD(0) = 0
            FX(0) = 0


            For i = 1 To n
                j = i - 1
                ' Each surface is placed by how far its base point lies below the elevation of the
                ' top node.
                BottomD(i) = MyW.EL(iTOP) - MyCFS(j).PTbase.Y
                FX(i) = MyCFS(j).FX
            Next
            myDist = MyW.EL(iTOP) - myEL
            Find_VALatX(BottomD, FX, myDist, ForceAtElevation, 0)

        End Function
        Sub MultiplyPressuresByFactor(ByRef MyN As Integer, ByRef mFactor As Double, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef IsActiveB As Boolean)
            If IsActiveB = True Then
                Select Case MySide
                    Case -1
                        For i = i1 To i2 - 1

                            MyW.SpLJ(i).R(MyN) = MyW.SpLJ(i).R(MyN) * mFactor
                            MyW.SpLJ(i).Sa(MyN) = MyW.SpLJ(i).Sa(MyN) * mFactor

                        Next
                        For i = i1 + 1 To i2

                            MyW.SpLI(i).R(MyN) = MyW.SpLI(i).R(MyN) * mFactor
                            MyW.SpLI(i).Sa(MyN) = MyW.SpLI(i).Sa(MyN) * mFactor

                        Next
                    Case 1
                        For i = i1 To i2 - 1

                            MyW.SpRJ(i).R(MyN) = MyW.SpRJ(i).R(MyN) * mFactor
                            MyW.SpRJ(i).Sa(MyN) = MyW.SpRJ(i).Sa(MyN) * mFactor

                        Next
                        For i = i1 + 1 To i2
                            MyW.SpRI(i).R(MyN) = MyW.SpRI(i).R(MyN) * mFactor
                            MyW.SpRI(i).Sa(MyN) = MyW.SpRI(i).Sa(MyN) * mFactor

                        Next
                End Select
            Else
                Select Case MySide
                    Case -1
                        For i = i1 To i2 - 1

                            MyW.SpLJ(i).R(MyN) = MyW.SpLJ(i).R(MyN) * mFactor
                            MyW.SpLJ(i).Sp(MyN) = MyW.SpLJ(i).Sp(MyN) * mFactor

                        Next

                        For i = i1 + 1 To i2

                            MyW.SpLI(i).R(MyN) = MyW.SpLI(i).R(MyN) * mFactor
                            MyW.SpLI(i).Sp(MyN) = MyW.SpLI(i).Sp(MyN) * mFactor

                        Next
                    Case 1
                        For i = i1 To i2 - 1

                            MyW.SpRJ(i).R(MyN) = MyW.SpRJ(i).R(MyN) * mFactor
                            MyW.SpRJ(i).Sp(MyN) = MyW.SpRJ(i).Sp(MyN) * mFactor

                        Next
                        For i = i1 + 1 To i2
                            MyW.SpRI(i).R(MyN) = MyW.SpRI(i).R(MyN) * mFactor
                            MyW.SpRI(i).Sp(MyN) = MyW.SpRI(i).Sp(MyN) * mFactor

                        Next
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Builds a linear pressure profile whose area over the segment equals FXTOT, shaped by the
        ''' vertical stresses at the two ends. For FXTOT 60, height 3 and Sv 40 and 80, the mean
        ''' pressure 20 splits into 13.33 and 26.67, and the trapezoid area is again 60.
        ''' </summary>
        Private Sub AdjustPressuresOnSegmentBySVE(ByRef MyN As Integer, ByRef FXTOT As Double, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef IsActiveB As Boolean)
            Dim SVkPA1 As Double
            Dim SVkPA2 As Double
            Dim afrom As Double
            Dim ato As Double
            Dim sh1 As Double
            Dim Sh2 As Double
            Dim avSv As Double
            Select Case MySide
                Case -1
                    SVkPA1 = MyW.SvL(i1, MyN)
                    SVkPA2 = MyW.SvL(i2, MyN)
                Case 1
                    SVkPA1 = MyW.SvR(i1, MyN)
                    SVkPA2 = MyW.SvR(i2, MyN)
            End Select
            ato = MyW.EL(i1) - MyW.EL(i2)
            ' Gives the average horizontal pressure over the segment height.
            afrom = (FXTOT / ato)
            avSv = (SVkPA1 + SVkPA2) / 2.0#
            ' Dividing by the mean stress keeps the average of sh1 and Sh2 equal to afrom, so the
            ' total force is unchanged.
            sh1 = afrom * SVkPA1 / avSv
            Sh2 = afrom * SVkPA2 / avSv
            DistributeForcesOnSeg(MyN, sh1, Sh2, i1, i2, MyW, MySide, IsActiveB)
        End Sub
        Private Sub DistributeForcesOnSeg(ByRef MyN As Integer, ByRef sh1 As Double, ByRef sh2 As Double, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef IsActiveB As Boolean)
            Dim ELdiff As Double
            Dim SHdiff As Double
            Dim PDIFF As Double
            ELdiff = MyW.EL(i1) - MyW.EL(i2)
            SHdiff = sh2 - sh1
            PDIFF = SHdiff / ELdiff
            If IsActiveB = True Then
                Select Case MySide
                    Case -1
                        For i = i1 To i2 - 1
                            MyW.SpLJ(i).R(MyN) = sh1 + (MyW.EL(i1) - MyW.EL(i)) * PDIFF
                            MyW.SpLJ(i).Sa(MyN) = MyW.SpLJ(i).R(MyN)
                        Next
                        For i = i1 + 1 To i2
                            MyW.SpLI(i).R(MyN) = sh1 + (MyW.EL(i1) - MyW.EL(i)) * PDIFF
                            MyW.SpLI(i).Sa(MyN) = MyW.SpLI(i).R(MyN)
                        Next
                    Case 1
                        For i = i1 To i2 - 1
                            MyW.SpRJ(i).R(MyN) = sh1 + (MyW.EL(i1) - MyW.EL(i)) * PDIFF
                            MyW.SpRJ(i).Sa(MyN) = MyW.SpRJ(i).R(MyN)
                        Next
                        For i = i1 + 1 To i2
                            MyW.SpRI(i).R(MyN) = sh1 + (MyW.EL(i1) - MyW.EL(i)) * PDIFF
                            MyW.SpRI(i).Sa(MyN) = MyW.SpRI(i).R(MyN)
                        Next
                End Select
            Else
                Select Case MySide
                    Case -1
                        For i = i1 To i2 - 1
                            MyW.SpLJ(i).R(MyN) = sh1 + (MyW.EL(i1) - MyW.EL(i)) * PDIFF
                            MyW.SpLJ(i).Sp(MyN) = MyW.SpLJ(i).R(MyN)
                        Next
                        For i = i1 + 1 To i2
                            MyW.SpLI(i).R(MyN) = sh1 + (MyW.EL(i1) - MyW.EL(i)) * PDIFF
                            MyW.SpLI(i).Sp(MyN) = MyW.SpLI(i).R(MyN)
                        Next
                    Case 1
                        For i = i1 To i2 - 1
                            MyW.SpRJ(i).R(MyN) = sh1 + (MyW.EL(i1) - MyW.EL(i)) * PDIFF
                            MyW.SpRJ(i).Sp(MyN) = MyW.SpRJ(i).R(MyN)
                        Next
                        For i = i1 + 1 To i2
                            MyW.SpRI(i).R(MyN) = sh1 + (MyW.EL(i1) - MyW.EL(i)) * PDIFF
                            MyW.SpRI(i).Sp(MyN) = MyW.SpRI(i).R(MyN)
                        Next
                End Select
            End If
        End Sub

        Private Sub AdjustNodePointPressures(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef iNode As Integer)
            Select Case MySide
                Case -1 'left side
                    If MyW.SpLI(iNode).SoilIndex(MyN) = MyW.SpLJ(iNode).SoilIndex(MyN) Then 'if same soil then adjust for redistribution of forces
                        MyW.SpLJ(iNode).R(MyN) = Math.Max(MyW.SpLJ(iNode).R(MyN), MyW.SpLI(iNode).R(MyN))
                        MyW.SpLI(iNode).R(MyN) = MyW.SpLJ(iNode).R(MyN)
                    End If
                Case 1 'right side
                    If MyW.SpRI(iNode).SoilIndex(MyN) = MyW.SpRJ(iNode).SoilIndex(MyN) Then
                        MyW.SpRJ(iNode).R(MyN) = Math.Max(MyW.SpRJ(iNode).R(MyN), MyW.SpRI(iNode).R(MyN))
                        MyW.SpRI(iNode).R(MyN) = MyW.SpRJ(iNode).R(MyN)
                    End If
            End Select
        End Sub
        Private Function AdjustPressuresOnSegFromPrevious(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef DFX1 As Double, ByRef IsActiveB As Boolean) As Boolean
            Dim DL As Double
            Dim sh1 As Double
            Dim Sh2 As Double
            Select Case MySide
                Case -1
                    If MyW.SpLJ(i1).SoilIndex(MyN) = MyW.SpLI(i1).SoilIndex(MyN) Then
                        If MyW.SpLI(i2).SoilIndex(MyN) = MyW.SpLJ(i1).SoilIndex(MyN) Then
                            DL = (MyW.EL(i1) - MyW.EL(i2))
                            sh1 = MyW.SpLI(i1).R(MyN)
                            Sh2 = 2 * DFX1 / DL - sh1

                            DistributeForcesOnSeg(MyN, sh1, Sh2, i1, i2, MyW, MySide, IsActiveB)
                        Else
                            Exit Function
                        End If
                    Else
                        Exit Function
                    End If

                Case 1
                    If MyW.SpRJ(i1).SoilIndex(MyN) = MyW.SpRI(i1).SoilIndex(MyN) Then
                        If MyW.SpRI(i2).SoilIndex(MyN) = MyW.SpRJ(i1).SoilIndex(MyN) Then
                            DL = (MyW.EL(i1) - MyW.EL(i2))
                            sh1 = MyW.SpRI(i1).R(MyN)
                            Sh2 = 2 * DFX1 / DL - sh1

                            DistributeForcesOnSeg(MyN, sh1, Sh2, i1, i2, MyW, MySide, IsActiveB)
                        Else
                            Exit Function
                        End If
                    Else
                        Exit Function
                    End If
            End Select
            AdjustPressuresOnSegFromPrevious = True
        End Function


        ''' <summary>
        ''' Runs the full passive pressure calculation for one wall and one stage. IsCalculated
        ''' stays False if the method leaves early, and is set True only after every step has
        ''' finished.
        ''' </summary>
        Public Sub AnalyzeWallThrustsPassive(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef RS_SIDE As Integer, ByRef ST As Stage, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, ByRef P3 As Project3D_Deep)
            IsCalculated = False
            Dim iBase As Integer 'bottom active
            Dim iTOP As Integer 'top of active region
            Dim iGROUND As Integer
            Dim GROUNDEL As Double
            If RS_SIDE > 0 Then
                ' The right side takes the first point of SurfaceR as ground, and the left side
                ' takes the last point of SurfaceL.
                GROUNDEL = ST.SurfaceR(0).Y
            Else
                GROUNDEL = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
            End If

            iTOP = Find_iAtEL(MyW, ST.WallTopActive) 'node point at top of toe pressures
            iBase = Find_iAtEL(MyW, ST.WallBottomActive) 'node point at base active pressure
            iGROUND = Find_iAtEL(MyW, GROUNDEL) 'intersection with ground

            ' Keeps the larger of the two node indices, so pressures start at the wall top or at
            ' the ground line, whichever gives that index.
            iTOP = Math.Max(iTOP, iGROUND) 'add 11.8 (because I had additional check that was causing the program to crash) not using iBase because it may also be at a layer line
            'adjust normal stress and add force to the critical force
            Dim activeArea As Double
            activeArea = MyW.EL(iTOP) - MyW.EL(iBase)
            ' Zero or negative height between the top and base nodes means no passive region at
            ' this stage.
            If activeArea <= 0 Then Exit Sub 'there is no active region at this stage
            Dim TMPB As New Boring(True) 'boring to use as substitute for custom layer lines
            Dim X_VAL As Double 'x distance for the sounding to estimate from layer lines
            X_VAL = MyW.x
            If RS_SIDE > 0 Then X_VAL = ST.SurfaceR(0).X
            ' In custom layer-line mode, an equivalent boring is generated at X_VAL. Otherwise the
            ' stage boring is copied, so the steps below work on TMPB.
            If DS.UseCustomLineMode = True Then
                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X_VAL, DS, TMPB, MySoils, P3)
            Else
                MyB.CopyTo(TMPB, False, False)
            End If

            Dim BTM As Double
            BTM = Math.Min(ST.WallTopActive, GROUNDEL)
            Dim ELVS() As Double = Nothing

            ' Splits from the lower of the active top and the ground, down to the active bottom,
            ' at layer contacts. CheckElevationSpacings then applies the DZ spacing.
            Call SplitLayerElevationsInActiveWall(BTM, ST.WallBottomActive, ELVS, TMPB, True) 'layer contact points
            Call CheckElevationSpacings(ELVS, DZ, BTM)
            Call ResetSearchSurfaces(ELVS, BTM, RS_SIDE, X_VAL, DS.ProjectInfo) 'take search surfaces that are on top of the wall and place at the top

            'find the area limit on SvE
            If Is3D Then
                ' The vertical-stress cap is computed before the surfaces are analyzed, because
                ' AnalyzeCriticalSurfacesPassive copies SVEmaxLIM3D into each surface.
                SVEmaxLIM3D = MaxLimitingSVE3D_Passive(MyW, ST, MyN)
            End If

            Call AnalyzeCriticalSurfacesPassive(MyN, DS, TMPB, MySoils, TXT_Up, MyFRM, OptAllowTensionCrack, OptRefreshForm, RS_SIDE, OptUseEQK, P3)


            'added 11.16
            AdjustPassiveWedgeForceForLowerForce(MyN, MyW, iTOP)

            ' Rankine passive pressures are written to the springs before AdjustPressuresOnWall
            ' runs with False for passive mode. The adjustment helpers in this file scale, or
            ' continue from, R values that are already on the springs.
            Call SetUpLateralSoilPressuresPassive(MyN, MyW, RS_SIDE, ST)
            Call AdjustPressuresOnWall(MyN, MyW, iTOP, RS_SIDE, False)
            IsCalculated = True


        End Sub
        Private Sub SetUpLateralSoilPressuresPassive(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySIDE As Integer, ByRef ST As Stage)
            Dim iTOP As Integer
            Dim iBase As Integer
            Dim iNODE As Integer
            Dim GROUNDELEV As Double
            If MySIDE > 0 Then
                GROUNDELEV = ST.SurfaceR(0).Y
            Else
                GROUNDELEV = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
            End If
            iTOP = Find_iAtEL(MyW, ST.WallTopActive)
            iBase = Find_iAtEL(MyW, ST.WallBottomActive)
            Select Case MySIDE
                Case -1
                    For iNODE = 0 To MyW.EL.GetUpperBound(0)
                        SetSpringKpRankine(MyW.SpLI(iNODE), MyN, MyW.SvL(iNODE, MyN))
                        SetSpringKpRankine(MyW.SpLJ(iNODE), MyN, MyW.SvL(iNODE, MyN))
                    Next
                Case 1
                    For iNODE = 0 To MyW.EL.GetUpperBound(0)
                        SetSpringKpRankine(MyW.SpRI(iNODE), MyN, MyW.SvR(iNODE, MyN))
                        SetSpringKpRankine(MyW.SpRJ(iNODE), MyN, MyW.SvR(iNODE, MyN))
                    Next
            End Select
        End Sub
        ''' <summary>
        ''' Sets passive pressure only on springs flagged active for stage MyN. The Kp value is held
        ''' in the variable named KA and stored in Sa. With Kp 3, Sv 50 and c 0, Sa and R become
        ''' 150.
        ''' </summary>
        Private Sub SetSpringKpRankine(ByRef SP As SoilSpring, ByRef MyN As Integer, ByRef MySVE As Double)
            If SP.IsActive(MyN) = True Then
                Dim KA As Double
                KA = Rankine_Kp(SP.Fr(MyN), True)
                ' Cohesion adds to the passive pressure. The clamp below still keeps a negative
                ' vertical stress from giving a negative pressure.
                SP.Sa(MyN) = (KA * MySVE + 2 * SP.c(MyN) * Math.Sqrt(KA))
                '11.26 added
                SP.Sa(MyN) = Math.Max(SP.Sa(MyN), 0)
                SP.R(MyN) = SP.Sa(MyN)
            End If
        End Sub


        ''' <summary>
        ''' Gives each critical surface a new SlidingSurface and copies the calculator's 3D, side
        ''' and nail settings into it. It then runs the passive auto-iteration on each one. An empty
        ''' MyCFS with upper bound −1 runs nothing.
        ''' </summary>
        Private Sub AnalyzeCriticalSurfacesPassive(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef RS_Side As Integer, ByRef OptUseEQK As Boolean, ByRef P3 As Project3D_Deep) 'modified 11.14
            Dim nC As Integer 'number of critical failures
            nC = MyCFS.GetUpperBound(0)
            Dim i As Integer
            For i = 0 To nC 'set the force at base of the active wedge  
                MyCFS(i).MySurface = New SlidingSurface
                MyCFS(i).Is3D = Is3D
                MyCFS(i).RC_Side = RC_Side
                MyCFS(i).SVE3Dmax = SVEmaxLIM3D
                MyCFS(i).UseSVE3DLimit = UseLimitSVE3D
                MyCFS(i).Width3D = Width3D
                ' A width of 0 is treated as 10000, the same substitution MaxLimitingSVE3D_Passive
                ' makes.
                If MyCFS(i).Width3D = 0 Then MyCFS(i).Width3D = 10000
                MyCFS(i).IncludeNailsInRes = IncludeNailsInRes
                MyCFS(i).MyRS_Side = RS_Side

                Call MyCFS(i).AnalyzePassiveSurfaceAutoIteration(MyN, DS, MyB, MySoils, MyCFS(i).MySurface, TXT_Up, MyFRM, OptAllowTensionCrack, OptRefreshForm, RS_Side, OptUseEQK, False, P3)

            Next
        End Sub
        ''' <summary>
        ''' Caps vertical stress for 3D passive elements. It reads the side's Sv at the node found a
        ''' chosen length below the structure top. For top 10, bottom 0, Limit3DHP 0.5 and width 8,
        ''' the length is min(5, 8) = 5, so Sv is read at elevation 5.
        ''' </summary>
        Public Function MaxLimitingSVE3D_Passive(ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer) As Double
            'use to limit the maximum allow force on the system passive pressure behind a 3D passive element
            Dim TopofStructureEL As Double 'elevation of top of structure
            ' Takes the lower of the two surface points next to the wall as the top of the
            ' structure.
            TopofStructureEL = Math.Min(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)
            Dim H3Dwall As Double 'active height of the 3d wall
            H3Dwall = TopofStructureEL - ST.WallBottomActive

            Dim LengthConsider As Double
            Dim W3D As Double = Width3D
            If W3D = 0 Then W3D = 10000

            If UseHwall3D = True Then
                ' With UseHwall3D set, the length is a multiple of the active height, capped by
                ' the element width.
                LengthConsider = H3Dwall * Limit3DHP
                LengthConsider = Math.Min(LengthConsider, W3D)
            Else
                LengthConsider = W3D
            End If
            Dim ELROUT As Double 'elevation that represents the limiting surcharge
            ELROUT = TopofStructureEL - LengthConsider
            Dim iGROUND As Integer = Find_iAtEL(MyW, ELROUT)
            ' The node index is clamped into the valid node range, so the Sv lookup below cannot
            ' go out of bounds.
            iGROUND = Math.Min(iGROUND, MyW.EL.GetUpperBound(0))
            iGROUND = Math.Max(iGROUND, 0)
            ' The side is chosen by ST.DR_Side, not by the RS_SIDE passed to the passive analysis.
            If ST.DR_Side <= 0 Then
                MaxLimitingSVE3D_Passive = MyW.SvL(iGROUND, MyN)
            Else
                MaxLimitingSVE3D_Passive = MyW.SvR(iGROUND, MyN)
            End If
        End Function
        'ActivePassivePressuresCalculator class save
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            ' Writes the settings separated by DIVS, and the reading order depends on it. The 3D
            ' fields are inserted between mMin and mMax only when MyVER is at least 12.26.
            ToString = nDIV & DIVS & DZ & DIVS & nP & DIVS & DXtol & DIVS & DXstart & DIVS & mMin & DIVS
            If MyVER >= 12.26 Then
                ToString = ToString & Is3D & DIVS & Width3D & DIVS & RC_Side & DIVS & UseLimitSVE3D & DIVS & UseHwall3D & DIVS & Limit3DHP & DIVS
            End If
            ToString = ToString & mMax & vbCrLf
            ' IncludeNailsInRes goes on its own line for MyVER of at least 12.5. Numerically, this
            ' includes every version that also writes the 3D fields.
            If MyVER >= 12.5 Then ToString = ToString & IncludeNailsInRes & vbCrLf
        End Function

    End Class


End Module
