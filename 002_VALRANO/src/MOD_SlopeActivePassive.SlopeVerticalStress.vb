' Builds and adjusts the active earth pressures carried by the soil springs on one side of a wall
' for one construction stage. One path cuts the irregular ground behind the wall into slices along
' a line inclined at the wedge angle. It spreads each slice's horizontal force and vertical-stress
' step onto the springs, then adds a surcharge to each spring's Sa using the stage's
' driving-pressure method. A second path turns 3D-to-2D Sa ratios into per-spring factors clamped
' to 0.5..1, which then scale Sa and R of a stage. Side -1 (or any non-positive value in the ratio
' routines) means the left springs and 1 the right; a stage column of elevations and spring state
' can also be copied between result sets.
Partial Module MOD_SlopeActivePassive

    Partial Public Class ActivePassivePressureCalculator


        ''' <summary>
        ''' Copies the wall elevations and one stage column of vertical stresses and spring state
        ''' from W1 (column MyN1) into W2 (column MyN2). The loop runs to W2.Nd, so W1's elevation,
        ''' stress and spring arrays need at least that many entries.
        ''' </summary>
        Private Sub CopyWallELandSpringsToStage(ByRef W1 As WallResults,
                                                ByRef W2 As WallResults,
                                                ByRef MyN1 As Integer,
                                                ByRef MyN2 As Integer,
                                                ByRef DS As DesignSection)


            Dim MyN As Integer, i As Integer

            'redimWallResults (WallResults , Nsections)
            MyN = W1.EL.GetUpperBound(0)
            ' W2 is resized before anything is copied, using W1's elevation count and the target
            ' column MyN2.
            W2.RedimWallResults(MyN2, MyN)

            'dimELs
            ReDim W2.EL(W2.Nd)

            'copy walkELs
            For i = 0 To W2.Nd
                ' EL was just reallocated without Preserve, so every elevation is refilled here
                ' from W1.
                W2.EL(i) = W1.EL(i)
                'copy initial values
                W2.SvL(i, MyN2) = W1.SvL(i, MyN1)
                W2.SvR(i, MyN2) = W1.SvR(i, MyN1)
                'copy springs values
                W2.SpLI(i).IsActive(MyN2) = W1.SpLI(i).IsActive(MyN1)
                W2.SpLJ(i).IsActive(MyN2) = W1.SpLJ(i).IsActive(MyN1)
                W2.SpRI(i).IsActive(MyN2) = W1.SpRI(i).IsActive(MyN1)
                W2.SpRJ(i).IsActive(MyN2) = W1.SpRJ(i).IsActive(MyN1)

                W2.SpLI(i).Fr(MyN2) = W1.SpLI(i).Fr(MyN1)
                W2.SpLJ(i).Fr(MyN2) = W1.SpLJ(i).Fr(MyN1)
                W2.SpRI(i).Fr(MyN2) = W1.SpRI(i).Fr(MyN1)
                W2.SpRJ(i).Fr(MyN2) = W1.SpRJ(i).Fr(MyN1)

                W2.SpLI(i).c(MyN2) = W1.SpLI(i).c(MyN1)
                W2.SpLJ(i).c(MyN2) = W1.SpLJ(i).c(MyN1)
                W2.SpRI(i).c(MyN2) = W1.SpRI(i).c(MyN1)
                W2.SpRJ(i).c(MyN2) = W1.SpRJ(i).c(MyN1)

            Next i


        End Sub


        ''' <summary>
        ''' Allocates the three ratio arrays with one entry per wall elevation and fills the neutral
        ''' state: elevations copied from the wall and both ratios 1. With these ratios
        ''' AdjustSoilSpringsFor3DpressRat leaves Sa and R unchanged; ReDim discards anything the
        ''' arrays held before.
        ''' </summary>
        Public Sub ResetRAT2D3D(ByRef MyW As WallResults, ByRef RATI() As Double, ByRef RATJ() As Double, ByRef RATEL() As Double)


            Dim i As Integer, MyN As Integer


            'initialize/redim
            MyN = MyW.EL.GetUpperBound(0)
            ReDim RATI(MyN)
            ReDim RATJ(MyN)
            ReDim RATEL(MyN)


            For i = 0 To MyN
                RATEL(i) = MyW.EL(i) 'initial elevation = wall elevation
                RATI(i) = 1
                RATJ(i) = 1
            Next i


        End Sub
        ''' <summary>
        ''' Fills RATI and RATJ with per-node 3D-to-2D Sa ratios for one side's springs, comparing
        ''' 2D stage MyN1 with 3D stage MyN2. Nodes above the first positive J ratio are reset to 1,
        ''' and every ratio ends clamped to 0.5..1. The arrays must already hold at least as many
        ''' entries as MyW3D has elevations, as ResetRAT2D3D provides.
        ''' </summary>
        Private Sub SetRat2D3D_Ka(ByRef MyW2D As WallResults,
                                  ByRef MyW3D As WallResults,
                                  ByRef MyN1 As Integer,
                                  ByRef MyN2 As Integer,
                                  ByRef MySide As Integer,
                                  ByRef RATI() As Double,
                                  ByRef RATJ() As Double)


            ' Lower bound applied to every ratio, so a pressure is never cut below half of its 2D
            ' value.
            Dim Rat As Double = 0.5
            Dim nmin As Integer, i As Integer, j As Integer

            'calculation of ka flow direction ratio based on min ka's
            If MySide <= 0 Then
                ' Loops run over MyW3D's elevations, so MyW2D's spring arrays must reach the same
                ' index.
                For i = 0 To MyW3D.EL.GetUpperBound(0)
                    RATI(i) = SetRat2D3DspringsInitialKa(MyW2D.SpLI(i), MyW3D.SpLI(i), MyN1, MyN2)
                    RATJ(i) = SetRat2D3DspringsInitialKa(MyW2D.SpLJ(i), MyW3D.SpLJ(i), MyN1, MyN2)
                Next i
            Else
                For i = 0 To MyW3D.EL.GetUpperBound(0)
                    RATI(i) = SetRat2D3DspringsInitialKa(MyW2D.SpRI(i), MyW3D.SpRI(i), MyN1, MyN2)
                    RATJ(i) = SetRat2D3DspringsInitialKa(MyW2D.SpRJ(i), MyW3D.SpRJ(i), MyN1, MyN2)
                Next i
            End If

            'calculation for Ah
            nmin = Find1stPositive(RATJ)
            ' Example: RATJ = {-1, 0, 0.6, ...} gives nmin = 2, so RATI(0..2) and RATJ(0..1)
            ' become 1 and those springs keep full 2D pressure, while RATJ(2) keeps 0.6. When nmin
            ' is 0, because RATJ(0) is positive or no entry is, nothing is reset.
            If nmin > 0 Then
                For i = 0 To nmin
                    RATI(i) = 1
                Next i
                For j = 0 To nmin - 1
                    RATJ(j) = 1
                Next j
            End If

            ' Example with a 2D Sa of 20: a 3D Sa of 8 gives 0.4, raised to 0.5; 14 gives 0.7,
            ' kept; 25 gives 1.25, cut to 1. A -1 marker not reset above also ends at 0.5. The
            ' bound comes from RATI, so RATJ must be at least as long.
            For i = 0 To RATI.GetUpperBound(0)
                RATI(i) = Math.Max(RATI(i), Rat)
                RATJ(i) = Math.Max(RATJ(i), Rat)

                RATI(i) = Math.Min(RATI(i), 1)
                RATJ(i) = Math.Min(RATJ(i), 1)
            Next i

        End Sub
        ''' <summary>
        ''' Returns the 3D-to-2D Sa ratio for one spring. When the 2D Sa is zero or negative the
        ''' division is skipped and -1 is returned as a marker, which Find1stPositive treats like
        ''' any non-positive value.
        ''' </summary>
        Private Function SetRat2D3DspringsInitialKa(ByRef SP2D As SoilSpring,
                                                    ByRef SP3D As SoilSpring,
                                                    ByRef MyN1 As Integer,
                                                    ByRef MyN2 As Integer) As Double


            Dim RatKa2D3D As Double = -1

            If SP2D.Sa(MyN1) > 0 Then
                RatKa2D3D = SP3D.Sa(MyN2) / SP2D.Sa(MyN1)
                ' A negative 3D Sa over a positive 2D Sa is lifted to 0, so a real ratio is never
                ' negative.
                RatKa2D3D = Math.Max(RatKa2D3D, 0)
            End If

            Return RatKa2D3D

        End Function
        ''' <summary>
        ''' Returns the index of the first strictly positive entry, or 0 when none is positive, so a
        ''' result of 0 cannot tell "first entry positive" from "none positive". Example: {-1, 0,
        ''' 0.6} returns 2.
        ''' </summary>
        Private Function Find1stPositive(ByRef R1() As Double) As Integer

            'locate the 1st positive to break 3d/2d pressure attenuation
            Dim i As Integer, nmin As Integer = 0

            For i = 0 To R1.GetUpperBound(0)
                If R1(i) > 0 Then
                    nmin = i
                    Exit For
                End If
            Next i

            Return nmin

        End Function

        Public Sub AdjustSoilSpringsFor3DpressRat(ByRef MyW As WallResults,
                                                  ByRef MyN As Integer,
                                                  ByRef R2D As Ratios2D3Darching,
                                                  ByRef MySide As Integer)


            Dim i As Integer
            'reduce 2d active pressures according to ratio
            If MySide <= 0 Then
                For i = 0 To MyW.EL.GetUpperBound(0)
                    'modify ka
                    MyW.SpLI(i).Sa(MyN) *= R2D.RATI(i)
                    MyW.SpLJ(i).Sa(MyN) *= R2D.RATJ(i)
                    'modify active pressures
                    MyW.SpLI(i).R(MyN) *= R2D.RATI(i)
                    MyW.SpLJ(i).R(MyN) *= R2D.RATJ(i)
                Next i
            Else
                For i = 0 To MyW.EL.GetUpperBound(0)
                    'modify ka
                    MyW.SpRI(i).Sa(MyN) *= R2D.RATI(i)
                    MyW.SpRJ(i).Sa(MyN) *= R2D.RATJ(i)
                    'modify active pressures
                    MyW.SpRI(i).R(MyN) *= R2D.RATI(i)
                    MyW.SpRJ(i).R(MyN) *= R2D.RATJ(i)
                Next i
            End If
        End Sub

        ''' <summary>
        ''' Computes vertical stresses at every spring of one side from the irregular ground and
        ''' adds the resulting term to each spring's Sa for stage MyN. DR_Side -1 updates the left
        ''' springs and 1 the right; any other value still runs the stress calculation but changes
        ''' no spring. Drive_PressureMethod 1 uses the Ko form, 8 the KaKo form, and every other
        ''' value the Ka form.
        ''' </summary>
        Public Sub CheckSlopeActive_VerticalStressKaApproach(ByVal MyN As Integer,
                                                             ByVal DR_Side As Integer,
                                                             ByRef MyW As WallResults,
                                                             ByRef GWT As GroundWaterStageData,
                                                             ByRef MyST As Stage,
                                                             ByRef MyB As Boring,
                                                             ByRef MySoils() As Soil,
                                                             ByRef tempUserCode As General_SoilCode,
                                                             ByRef SoilCase1 As Integer,
                                                             ByRef DS As DesignSection,
                                                             ByRef MyWi As WallInstance,
                                                             ByRef P3 As Project3D_Deep)


            'input :one stage, one section
            'return:soil springs pressures for current stage with active conditions

            'add active vertical stress//////////////////////////////////////////////////////////////////////////////////////////
            Dim SVLI() As Double, SVLJ() As Double   'vertical soil pressure

            ' The wedge angle is passed as a degrees-to-radians expression, so the 45-degree
            ' default the callee applies to a non-positive angle does not write back into
            ' MyST.WedgeSettings.
            AddVerticalStressesIrregularGround_DISTR(MyW, MyST, MyN, DR_Side, SVLI, SVLJ, MyST.WedgeSettings.THETA * Math.PI / 180, DS, MyB, MySoils, tempUserCode, GWT, SoilCase1, MyWi, P3)

            ' The callee sizes SVLI and SVLJ to the wall's elevation count, so this bound matches
            ' the spring arrays indexed below.
            Dim NSoils As Integer = SVLI.GetUpperBound(0)

            'modify horizontal soil pressure based on Vert pressure//////////////////////////////////////////////////////////////
            Select Case DR_Side
                Case -1
                    'specific modification at soil springs
                    If MyST.Drive_PressureMethod = 1 Then  'At-rest case
                        For i As Integer = 0 To NSoils
                            MyW.SpLI(i).Sa(MyN) += SurchargeOnSpringFromKoSV(MyW.SpLI(i), MyN, SVLI(i), MyWi)
                            MyW.SpLJ(i).Sa(MyN) += SurchargeOnSpringFromKoSV(MyW.SpLJ(i), MyN, SVLJ(i), MyWi)
                        Next i
                    ElseIf MyST.Drive_PressureMethod = 8 Then  'KaKo case
                        For i As Integer = 0 To NSoils
                            MyW.SpLI(i).Sa(MyN) += SurchargeOnSpringFromKaKoSV(MyW.SpLI(i), MyN, SVLI(i), MyWi, MyST)
                            MyW.SpLJ(i).Sa(MyN) += SurchargeOnSpringFromKaKoSV(MyW.SpLJ(i), MyN, SVLJ(i), MyWi, MyST)
                        Next i
                    Else
                        For i As Integer = 0 To NSoils
                            MyW.SpLI(i).Sa(MyN) += SurchargeOnSpringFromKaSV(MyW.SpLI(i), MyN, SVLI(i), MyWi)
                            MyW.SpLJ(i).Sa(MyN) += SurchargeOnSpringFromKaSV(MyW.SpLJ(i), MyN, SVLJ(i), MyWi)
                        Next i
                    End If
                ' The right branch reads the same SVLI and SVLJ arrays, which the callee fills
                ' from the right-hand springs when the side is 1.
                Case 1
                    If MyST.Drive_PressureMethod = 1 Then  'At-rest case
                        For i As Integer = 0 To NSoils
                            MyW.SpRI(i).Sa(MyN) += SurchargeOnSpringFromKoSV(MyW.SpRI(i), MyN, SVLI(i), MyWi)
                            MyW.SpRJ(i).Sa(MyN) += SurchargeOnSpringFromKoSV(MyW.SpRJ(i), MyN, SVLJ(i), MyWi)
                        Next i
                    ElseIf MyST.Drive_PressureMethod = 8 Then  'KaKo case
                        For i As Integer = 0 To NSoils
                            MyW.SpRI(i).Sa(MyN) += SurchargeOnSpringFromKaKoSV(MyW.SpRI(i), MyN, SVLI(i), MyWi, MyST)
                            MyW.SpRJ(i).Sa(MyN) += SurchargeOnSpringFromKaKoSV(MyW.SpRJ(i), MyN, SVLJ(i), MyWi, MyST)
                        Next i
                    Else
                        For i As Integer = 0 To NSoils
                            MyW.SpRI(i).Sa(MyN) += SurchargeOnSpringFromKaSV(MyW.SpRI(i), MyN, SVLI(i), MyWi)
                            MyW.SpRJ(i).Sa(MyN) += SurchargeOnSpringFromKaSV(MyW.SpRJ(i), MyN, SVLJ(i), MyWi)
                        Next i
                    End If
            End Select

        End Sub


        Public Sub AddVerticalStressesIrregularGround_DISTR(ByRef MyW As WallResults,
                                                            ByRef ST As Stage,
                                                            ByRef MyN As Integer, 'DISTRIBUTION INDEX
                                                            ByRef MySIDE As Integer,
                                                            ByRef SVLI() As Double, 'DISTRIBUTION Vert.stress at springsI
                                                            ByRef SVLJ() As Double, 'DISTRIBUTION Vert.stress at springsJ
                                                            ByRef THETArad As Double,
                                                            ByRef DS As DesignSection,
                                                            ByRef MyB As Boring,
                                                            ByRef MySoils() As Soil,
                                                            ByRef tempUserCode As General_SoilCode,
                                                            ByRef GWT As GroundWaterStageData,
                                                            ByVal SoilCase1 As Integer,
                                                            ByRef MyWi As WallInstance,
                                                            ByRef P3 As Project3D_Deep)


            ' k is declared without a value, so it starts at 0 and the left loop's first slice
            ' lands at index 1.
            Dim i As Integer, j As Integer, k As Integer, NT As Integer
            Dim NR As Integer
            Dim UWAT As Double, gw As Double
            Dim SVLCABu As Double, SVLCABB As Double
            Dim SVLN_1 As Double

            'vertical stress
            Dim SVL() As Double  'vertical stress
            Dim SVBaudL() As Double 'horizontal slice stresses
            Dim HS() As Double 'soil thickness
            Dim Xaxes() As Double 'x cut axes 
            Dim Yaxes() As Double 'y cut axes 

            Dim Ncut As Integer
            Dim Xori As Double
            Dim Y As Double

            'redim arrays
            Dim NNSVE As Integer = MyW.EL.GetUpperBound(0)
            ReDim SVLI(NNSVE)
            ReDim SVLJ(NNSVE)

            ' A wedge angle of zero or less falls back to 45 degrees; tan of 45 degrees is 1, so
            ' the cut line then drops one unit per unit of horizontal distance.
            If THETArad <= 0 Then THETArad = Math.PI / 4

            'initialize init axes
            Select Case MySIDE
                Case -1
                    ' Left: the reference elevation is the last surface point's Y, taken at the
                    ' wall's own x, and slices run from the second-to-last point outward.
                    NT = ST.SurfaceL.GetUpperBound(0)
                    Xori = MyW.x
                    Y = ST.SurfaceL(NT).Y
                Case 1
                    ' Right: the first surface point is the reference, so slice j matches surface
                    ' point j directly.
                    NT = ST.SurfaceR.GetUpperBound(0)
                    Xori = ST.SurfaceR(0).X
                    Y = ST.SurfaceR(0).Y
            End Select

            ' One entry per surface point; entry 0 is the reference line at elevation Y with zero
            ' stress and zero slice force, and entries not set later stay 0.
            ReDim SVL(NT)
            ReDim Xaxes(NT)
            ReDim Yaxes(NT)
            ReDim SVBaudL(NT)
            ReDim HS(NT)

            j = 0 'surface index
            Xaxes(j) = 0
            Yaxes(j) = Y
            SVL(j) = 0 'vertical stress
            SVBaudL(j) = 0

            ' Minimum subdivision count passed to the slice-force routine.
            Ncut = 10
            Select Case MySIDE
                Case -1
                    'left 
                    Dim H As Integer
                    ' Walks the left surface from the wall outward while k counts up from 1, so
                    ' slice index k grows with distance from the wall.
                    For j = NT - 1 To 0 Step -1
                        k = k + 1
                        'get cut points based on surface point distance
                        H = CInt(Math.Abs(ST.SurfaceL(j).Y - Y) / 0.25)
                        ' One subdivision per 0.25 of height difference, never fewer than 10.
                        ' Example: a point 3.6 above Y gives 14.4, rounded to 14; a point 1.0
                        ' above gives 4, raised to 10.
                        H = Math.Max(H, Ncut)
                        'slope section
                        Xaxes(k) = Xori - ST.SurfaceL(j).X
                        ' Cut-line elevation at the slice's horizontal distance from the wall.
                        ' Example at the 45-degree default: a point 2.0 from the wall gives Yaxes
                        ' = Y - 2.0.
                        Yaxes(k) = Y - Xaxes(k) * Math.Tan(THETArad)
                        ' Groundwater level and pore pressure are taken at the surface point's x,
                        ' with pore pressure at the reference elevation Y.
                        gw = Water_EL(MyN, ST.SurfaceL(j).X, DS, NR)
                        UWAT = Water_UatXYZ(MyN, DS, ST.SurfaceL(j).X, Y, MyW.y, DS.ProjectInfo)

                        ' Ground above the reference: SVL is the vertical stress at elevation Y
                        ' under that point and SVBaudL the slice's horizontal force, with HS(k)
                        ' passed for the slice.
                        If ST.SurfaceL(j).Y > Y Then
                            SVL(k) = SVE(P3.Slabs, MyN, ST.SurfaceL(j).X, Y, gw, UWAT, MyB, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, tempUserCode, False, P3)
                            'if slab is out -> add concrete surcharge
                            SVBaudL(k) = Fhorizontal_VSliceSoil_Rankine(P3, ST, MyN, ST.SurfaceL(j).X, Y, ST.SurfaceL(j).Y, H, GWT, MyB, MyWi, MySoils, tempUserCode, DS, False, MySIDE, SoilCase1, DS.UseCustomLineMode, SVLCABu, SVLCABB, MyW, HS(k))
                        Else
                            ' Ground at or below the reference: the stress is taken at the wall's
                            ' x at the point's own elevation and stored negative, and SVBaudL
                            ' keeps 0 for this slice.
                            SVL(k) = -SVE(P3.Slabs, MyN, Xori, ST.SurfaceL(j).Y, gw, UWAT, MyB, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, tempUserCode, False, P3)
                        End If
                    Next j
                    'initial values
                    j = 0 'index for DEEPEX LINE
                    ' i starts at the wall node Find_iAtEL gives for the reference elevation; a
                    ' negative result is raised to 0.
                    i = Find_iAtEL(MyW, Yaxes(j)) 'index for wall point line
                    i = Math.Max(i, 0)

                    Dim dSVL As Double
                    'calc vertical stresses at springs
                    For j = 1 To NT
                        ' Slices whose upper cut elevation is at or below the active wall bottom
                        ' are skipped entirely, leaving i and SVLN_1 unchanged.
                        If Yaxes(j - 1) > ST.WallBottomActive Then 'in case of active springs are out or fixed to hinge
                            ' k is the wall node at the slice's lower cut elevation, clipped so it
                            ' never falls below the active wall bottom.
                            k = Find_iAtEL(MyW, Math.Max(Yaxes(j), ST.WallBottomActive)) 'index for wall point line
                            'in any case
                            dSVL = SVBaudL(j) - SVLN_1
                            ' Only the change in slice force from the previous active slice is
                            ' spread. The J end of node i, both ends of nodes strictly between i
                            ' and k, and both ends of node k each get a share that
                            ' FH_act_SoilSpringTemp computes from the node elevation and the
                            ' slice's cut elevations.
                            If dSVL <> 0 Then
                                'first spring below the stage
                                SVLJ(i) += FH_act_SoilSpringTemp(MyW.SpLJ(i), MyN, MyW.EL(i), Yaxes(j - 1), Yaxes(j), dSVL, SVL(j), HS(j))
                                For k1 = i + 1 To k - 1
                                    SVLI(k1) += FH_act_SoilSpringTemp(MyW.SpLI(k1), MyN, MyW.EL(k1), Yaxes(j - 1), Yaxes(j), dSVL, SVL(j), HS(j))
                                    SVLJ(k1) += FH_act_SoilSpringTemp(MyW.SpLJ(k1), MyN, MyW.EL(k1), Yaxes(j - 1), Yaxes(j), dSVL, SVL(j), HS(j))
                                Next k1
                                'first spring above the dsection
                                SVLI(k) += FH_act_SoilSpringTemp(MyW.SpLI(k), MyN, MyW.EL(k), Yaxes(j - 1), Yaxes(j), dSVL, SVL(j), HS(j))
                                SVLJ(k) += FH_act_SoilSpringTemp(MyW.SpLJ(k), MyN, MyW.EL(k), Yaxes(j - 1), Yaxes(j), dSVL, SVL(j), HS(j))
                                'in case of slice reach wall bottom active
                                If MyW.EL(k) > ST.WallBottomActive Then
                                    ' When node k is still above the active bottom and is not the
                                    ' last node, every lower node gets this slice's full
                                    ' vertical-stress step. Example: SVL(j-1) = 10 and SVL(j) = 25
                                    ' add 15 to both ends of each lower node; later slices add
                                    ' their own steps, so those nodes accumulate the sum.
                                    If k < MyW.EL.GetUpperBound(0) Then
                                        'points at bottom bound depth still carry vertical stress
                                        'it is assumed they extend to stress SVL(J) "below the section"
                                        For k1 = k + 1 To MyW.EL.GetUpperBound(0)
                                            SVLI(k1) += SVL(j) - SVL(j - 1)
                                            SVLJ(k1) += SVL(j) - SVL(j - 1)
                                        Next k1
                                    End If
                                End If
                            End If
                            'next slice
                            i = k
                            ' SVLN_1 starts at 0, so the first active slice uses its full SVBaudL
                            ' and later slices use the difference from the previous slice's SVBaudL.
                            ' A zero dSVL skips the spreading but still moves i to k and sets
                            ' SVLN_1 to this slice's SVBaudL.
                            SVLN_1 = SVBaudL(j)
                        End If
                    Next j
                ' Right side repeats the left procedure with the right-hand springs; slices follow
                ' surface-point order, and H starts at the minimum until each point sets it.
                Case 1
                    'right 
                    Dim H As Integer = Ncut
                    For j = 1 To NT
                        'offset 
                        Xaxes(j) = ST.SurfaceR(j).X - Xori
                        ' Same cut line as on the left, using point j's horizontal offset from the
                        ' first right surface point.
                        Yaxes(j) = Y - Xaxes(j) * Math.Tan(THETArad)

                        gw = Water_EL(MyN, ST.SurfaceR(j).X, DS, NR)
                        UWAT = Water_UatXYZ(MyN, DS, ST.SurfaceR(j).X, Y, MyW.y, DS.ProjectInfo)

                        H = CInt(Math.Abs(ST.SurfaceR(j).Y - Y) / 0.25)
                        H = Math.Max(H, Ncut)

                        ' As on the left, ground above Y gives a positive stress and a slice
                        ' force; ground at or below Y gives a negative stress evaluated at the
                        ' first surface point's x, with SVBaudL left at 0.
                        If ST.SurfaceR(j).Y > Y Then
                            SVL(j) = SVE(P3.Slabs, MyN, ST.SurfaceR(j).X, Y, gw, UWAT, MyB, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, tempUserCode, False, P3)
                            'if slab is out -> add concrete surcharge
                            SVBaudL(j) = Fhorizontal_VSliceSoil_Rankine(P3, ST, MyN, ST.SurfaceR(j).X, Y, ST.SurfaceR(j).Y, H, GWT, MyB, MyWi, MySoils, tempUserCode, DS, False, MySIDE, SoilCase1, DS.UseCustomLineMode, SVLCABu, SVLCABB, MyW, HS(j))
                        Else
                            SVL(j) = -SVE(P3.Slabs, MyN, Xori, ST.SurfaceR(j).Y, gw, UWAT, MyB, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, tempUserCode, False, P3)
                        End If

                    Next j

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''                
                    '   surface boring slices
                    '   Calculations of active surcharge (per unit width)
                    '   coupled for left and right side
                    '               | 
                    '           |\  |
                    '   |       | \ |   |       
                    '   |         \     |
                    '   |          
                    '   |
                    '|                 \|
                    '|/////////////////////////\
                    '            |    |    \///
                    'Yi = last node elevation = upper left wall boundary
                    'Yj = pointer to wall point elevation line
                    'SVL = working array
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''


                    'initial values
                    j = 0 'index for deepex line
                    ' Start node and the loop below mirror the left branch but read SpRI and SpRJ;
                    ' results still go into SVLI and SVLJ.
                    i = Find_iAtEL(MyW, Yaxes(j)) 'index for wall point line
                    i = Math.Max(i, 0)

                    Dim dSVL As Double
                    'calc vertical stresses at springs
                    For j = 1 To NT
                        If Yaxes(j - 1) > ST.WallBottomActive Then 'in case of active springs are out or fixed to hinge
                            k = Find_iAtEL(MyW, Math.Max(Yaxes(j), ST.WallBottomActive)) 'index for wall point line
                            'in any case
                            dSVL = SVBaudL(j) - SVLN_1
                            If dSVL <> 0 Then
                                'first spring below the stage
                                SVLJ(i) += FH_act_SoilSpringTemp(MyW.SpRJ(i), MyN, MyW.EL(i), Yaxes(j - 1), Yaxes(j), dSVL, SVL(j), HS(j))
                                For k1 = i + 1 To k - 1
                                    SVLI(k1) += FH_act_SoilSpringTemp(MyW.SpRI(k1), MyN, MyW.EL(k1), Yaxes(j - 1), Yaxes(j), dSVL, SVL(j), HS(j))
                                    SVLJ(k1) += FH_act_SoilSpringTemp(MyW.SpRJ(k1), MyN, MyW.EL(k1), Yaxes(j - 1), Yaxes(j), dSVL, SVL(j), HS(j))
                                Next k1
                                'first spring above the dsection
                                SVLI(k) += FH_act_SoilSpringTemp(MyW.SpRI(k), MyN, MyW.EL(k), Yaxes(j - 1), Yaxes(j), dSVL, SVL(j), HS(j))
                                SVLJ(k) += FH_act_SoilSpringTemp(MyW.SpRJ(k), MyN, MyW.EL(k), Yaxes(j - 1), Yaxes(j), dSVL, SVL(j), HS(j))
                                'in case of slice reach wall bottom active
                                If MyW.EL(k) > ST.WallBottomActive Then
                                    If k < MyW.EL.GetUpperBound(0) Then
                                        'points at bottom bound depth still carry vertical stress
                                        'it is assumed they extend to stress SVL(J) "below the section"
                                        For k1 = k + 1 To MyW.EL.GetUpperBound(0)
                                            ' Nodes below k take the raw SVL step with no
                                            ' FH_act_SoilSpringTemp share, so the spring set has
                                            ' no effect on this amount.
                                            SVLI(k1) += SVL(j) - SVL(j - 1)
                                            SVLJ(k1) += SVL(j) - SVL(j - 1)
                                        Next k1
                                    End If
                                End If
                            End If
                            'next slice
                            i = k
                            SVLN_1 = SVBaudL(j)
                        End If
                    Next j

            End Select

        End Sub


    End Class

End Module
