' Builds per-node lateral pressure terms for one wall case and integrates them into a
' passive-to-driving force ratio and a required embedment depth. Every routine reads and writes
' the shared WallResults record `MyW`, whose per-node stress arrays are addressed as `.R(MyN)` or
' `(i, MyN)`. Each node's multipliers are chosen by comparing its elevation with a pass elevation
' (`ELpass`). Nodes above it use `MyW.S` throughout. At it, only the J end switches to
' `Sact`/`Spass`. Below it, both ends switch. `Dr_Side` = -1 puts the active multipliers on the
' left and passive on the right; other values swap them. `Place_FixedCantR` must write the
' stresses at `i1` and `i2` before `Place_SOILWAtI` reads them back.
Imports VALRANO.MOD_WallTemplate
Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Fixes the stresses at `i1` and `i2` from the supplied active (`sa*`) and passive (`sp*`)
    ''' arrays. It then interpolates a soil balance line between those two nodes and, for each
    ''' interior node, calls `Place_RsoilAtIforW` to rebuild the node's stresses from the side the
    ''' line's sign picks.
    ''' </summary>
    Sub Place_FixedCantR(MyN As Integer, DR_SIDE As Integer, ByRef MyW As WallResults, i1 As Integer, i2 As Integer,
    ByRef saLI() As Double, ByRef saLJ() As Double, ByRef spLI() As Double, ByRef spLJ() As Double,
    ByRef saRI() As Double, ByRef saRJ() As Double, ByRef spRI() As Double, ByRef spRJ() As Double, ByRef Winst As WallInstance)

        Dim BwL(MyW.Nd) As Double, BwR(MyW.Nd) As Double, wL(MyW.Nd) As Double, wR(MyW.Nd) As Double, CosSin As Double, DwL As Double, DwR As Double, BwSlope As Double
        Dim i As Integer, ELi As Double, ELj As Double, eL As Double, eR As Double, Dh As Double

        ' `ReturnWallInclinedCosSine` is inverted, so elevation differences below are stretched to
        ' lengths along an inclined wall.
        CosSin = 1 / ReturnWallInclinedCosSine(Winst)

        ' Length of the span from `i1` down to `i2`; it becomes zero when both nodes share an
        ' elevation, and the slope below divides by it.
        Dh = (MyW.EL(i1) - MyW.EL(i2)) * CosSin

        ' THIS IS FOR RETAIN DR_SIDE CONDITION-------------------------------------------------------------------

        Select Case DR_SIDE

            ' Driving side is the right at `i1`, where the left takes active and the right
            ' passive, and the roles reverse at `i2`.
            Case -1

                MyW.SpRJ(i1).R(MyN) = spRJ(i1) : MyW.SpLJ(i1).R(MyN) = saLJ(i1)
                MyW.SpRI(i1).R(MyN) = spRI(i1) : MyW.SpLI(i1).R(MyN) = saLI(i1)

                ' At `i2` the right side takes the active values and the left the passive ones,
                ' the opposite of `i1`.
                MyW.SpRJ(i2).R(MyN) = saRJ(i2) : MyW.SpLJ(i2).R(MyN) = spLJ(i2)
                MyW.SpRI(i2).R(MyN) = saRI(i2) : MyW.SpLI(i2).R(MyN) = spLI(i2)

                Call Place_SOILWAtI(MyN, MyW, i1, eL, ELi, MyW.EL(MyW.iExc(MyN)), DR_SIDE)

                Call Place_SOILWAtI(MyN, MyW, i2, eR, ELj, MyW.EL(MyW.iExc(MyN)), 1) ' Dr_Side = 1 limits below Grnd level


                ' Worked example: with `ELi` = 10, `eR` = -20, EL(i1) = 0, EL(i2) = -3 and a
                ' vertical wall, Dh = 3 and the slope is -10. The line then crosses zero at
                ' elevation -1 and reaches -20 at `i2`.
                BwSlope = (eR - ELi) / Dh

                BwL(i1) = ELi

                ' At `i = i1` the elevation difference is zero, so `BwL(i1)` stays `ELi`; each
                ' later node lies on the straight line from `ELi` toward `eR`.
                For i = i1 To i2 - 1

                    BwL(i) = ELi + BwSlope * (MyW.EL(i1) - MyW.EL(i)) * CosSin
                    eL = BwL(i)

                Next i

                ' The end value is pinned to `eR` so the last node matches the value computed at
                ' `i2` exactly, without rounding from the interpolation.
                BwL(i2) = eR

                ' Starts at `i1 + 1` because `i1` already holds fixed stresses. Each node's
                ' stresses are rewritten in place through `Place_RsoilAtIforW`.
                For i = i1 + 1 To i2

                    ' Zero or negative balance uses the right-side active values and redistributes
                    ' with side -1; a positive balance uses the right-side passive values with
                    ' side 1.
                    If BwL(i) <= 0 Then

                        wL(i) = saRI(i) : wR(i) = saRJ(i)
                        Call Place_RsoilAtIforW(MyN, MyW, i, wL(i), wR(i), MyW.EL(MyW.iExc(MyN)), -1, saLI, saLJ, spLI, spLJ, saRI, saRJ, spRI, spRJ)

                    Else

                        wL(i) = spRI(i) : wR(i) = spRJ(i)
                        Call Place_RsoilAtIforW(MyN, MyW, i, wL(i), wR(i), MyW.EL(MyW.iExc(MyN)), 1, saLI, saLJ, spLI, spLJ, saRI, saRJ, spRI, spRJ)

                    End If

                Next i

            ' THIS IS FOR RETAIN -DR_SIDE CONDITION------------------------------------------------------------------------------------------------

            Case 1

                ' Mirror of the case above: at `i1` the right side is active and the left passive,
                ' and the roles swap at `i2`.
                MyW.SpRJ(i1).R(MyN) = saRJ(i1) : MyW.SpLJ(i1).R(MyN) = spLJ(i1)
                MyW.SpRI(i1).R(MyN) = saRI(i1) : MyW.SpLI(i1).R(MyN) = spLI(i1)

                MyW.SpRJ(i2).R(MyN) = spRJ(i2) : MyW.SpLJ(i2).R(MyN) = saLJ(i2)
                MyW.SpRI(i2).R(MyN) = spRI(i2) : MyW.SpLI(i2).R(MyN) = saLI(i2)

                ' `Place_SOILWAtI` is called at `i2` with the opposite side (-1) from the one used
                ' at `i1`.
                Call Place_SOILWAtI(MyN, MyW, i1, eL, ELi, MyW.EL(MyW.iExc(MyN)), DR_SIDE)

                Call Place_SOILWAtI(MyN, MyW, i2, eR, ELj, MyW.EL(MyW.iExc(MyN)), -1) ' Dr_Side = -1 limits below Grnd level

                ' Same linear interpolation as the -1 case, from `ELi` at `i1` to `eR` at `i2`.
                BwSlope = (eR - ELi) / Dh

                BwL(i1) = ELi

                For i = i1 To i2 - 1

                    BwL(i) = ELi + BwSlope * (MyW.EL(i1) - MyW.EL(i)) * CosSin
                    eL = BwL(i)

                Next i

                BwL(i2) = eR

                For i = i1 + 1 To i2

                    ' A strictly negative balance is needed here, so a node whose balance is
                    ' exactly zero takes the `Else` branch with the left active values.
                    If BwL(i) < 0 Then ' only used pres c above

                        wL(i) = spLI(i) : wR(i) = spLJ(i)
                        Call Place_RsoilAtIforW(MyN, MyW, i, wL(i), wR(i), MyW.EL(MyW.iExc(MyN)), -1, saLI, saLJ, spLI, spLJ, saRI, saRJ, spRI, spRJ)

                    Else

                        wL(i) = saLI(i) : wR(i) = saLJ(i)
                        Call Place_RsoilAtIforW(MyN, MyW, i, wL(i), wR(i), MyW.EL(MyW.iExc(MyN)), 1, saLI, saLJ, spLI, spLJ, saRI, saRJ, spRI, spRJ)

                    End If

                Next i

        End Select

    End Sub

    Sub Place_TotalWAtI(MyN As Integer, ByRef MyW As WallResults, i As Integer, ByRef wi As Double, ByRef wj As Double,
                        ELpass As Double,
                        Dr_Side As Integer,
                        WaterFDR As Double, WaterFRES As Double,
                        UseNetWaterPressureMethodB As Boolean)

        Dim SaL As Double, SaR As Double, SpL As Double, SpR As Double ' Retain side if 1 and DR_Side side if -1
        Dim QwL As Double, QwR As Double, Qf As Double
        Dim EL As Double, m1 As Double, m2 As Double, WaterFDRX As Double, WaterFRESX As Double ' WaterF is corrected to also account that pressure is applied on the other side

        ' Water factors swap when `Dr_Side` is positive, so the drive factor always lands on the
        ' side that drives. Example: with `Dr_Side` = 1, `WpresL` is scaled by `WaterFRES` and
        ' `WpresR` by `WaterFDR`.
        If Dr_Side > 0 Then
            WaterFDRX = WaterFRES : WaterFRESX = WaterFDR
        Else
            WaterFDRX = WaterFDR : WaterFRESX = WaterFRES
        End If


        ' The first branch is taken only for exactly -1; any other value takes the mirrored branch
        ' below.
        If Dr_Side = -1 Then

            EL = MyW.EL(i)

            ' Above the pass elevation every term uses `MyW.S` on both ends.
            If EL > ELpass Then
                SaL = MyW.S : SpL = MyW.S

                SaR = MyW.S : SpR = MyW.S
                QwL = MyW.S : QwR = MyW.S

                Qf = MyW.S : m1 = MyW.S : m2 = MyW.S

            ElseIf EL = ELpass Then

                SaL = MyW.S : SpL = MyW.Sact

                SaR = MyW.S : SpR = MyW.Spass
                QwL = MyW.S : QwR = MyW.Swater

                Qf = MyW.S : m1 = MyW.S : m2 = MyW.Sact

            ElseIf EL < ELpass Then

                ' Below the pass elevation both ends use active on the left, passive on the right
                ' and water multipliers.
                SaL = MyW.Sact : SpL = MyW.Sact

                SaR = MyW.Spass : SpR = MyW.Spass
                QwL = MyW.Swater : QwR = MyW.Swater

                Qf = MyW.S : m1 = MyW.Sact : m2 = MyW.Sact

            End If

        Else

            ' eliminated Dr_Side = -1 case since Dr_Side = 1
            EL = MyW.EL(i)

            ' Mirrored selection: passive multipliers sit on the left and active on the right.
            If EL > ELpass Then
                SaL = MyW.S : SpL = MyW.S

                SaR = MyW.S : SpR = MyW.S
                QwL = MyW.S : QwR = MyW.S

                Qf = MyW.S : m1 = MyW.S : m2 = MyW.S

            ElseIf EL = ELpass Then

                SaL = MyW.S : SpL = MyW.Spass

                SaR = MyW.S : SpR = MyW.Sact
                QwL = MyW.S : QwR = MyW.Swater

                Qf = MyW.S : m1 = MyW.S : m2 = MyW.Sact

            ElseIf EL < ELpass Then

                SaL = MyW.Spass : SpL = MyW.Spass

                SaR = MyW.Sact : SpR = MyW.Sact
                QwL = MyW.Swater : QwR = MyW.Swater

                Qf = MyW.S : m1 = MyW.Sact : m2 = MyW.Sact

            End If

        End If

        wi = SaL * MyW.SpLI(i).R(MyN) +
            m1 * MyW.QpresI(i, MyN) -
            MyW.SpRI(i).R(MyN) * SaR

        wj = SpL * MyW.SpLJ(i).R(MyN) +
            m2 * MyW.QpresJ(i, MyN) -
            MyW.SpRJ(i).R(MyN) * SpR


        ' using Net water Gradient in shear stress force method


        If UseNetWaterPressureMethodB = False Then ' added this sentence 26 April 2013 ... This part is formerly in another Mod name Place_TotalWAtI_ADD_ BUT is used IN ALL CACILLATIONS

            ' Method A scales each side's water pressure by its own factor before taking the
            ' difference.
            wi += QwL * (WaterFDRX * MyW.WpresL(i, MyN) -
                WaterFRESX * MyW.WpresR(i, MyN)
                )
            wj += QwR * (WaterFDRX * MyW.WpresL(i, MyN) -
               WaterFRESX * MyW.WpresR(i, MyN)
               )

        Else

            ' Method B factors the net difference once, picking the factor by its sign. A zero net
            ' stays zero. Example: `Dr_Side` = 1, left 5, right 8, net -3, then scaled by
            ' `WaterFDR`.
            Dim NetPRES As Double = MyW.WpresL(i, MyN) - MyW.WpresR(i, MyN)

            If Dr_Side > 0 Then

                If NetPRES < 0 Then
                    NetPRES *= WaterFDR ' if net pressure is actually causing drive pressure apply water drive factor (FDR)
                ElseIf NetPRES > 0 Then
                    NetPRES *= WaterFRES
                End If

            Else

                ' For `Dr_Side` = -1 a positive net counts as driving, the reverse of the branch
                ' above.
                If NetPRES > 0 Then
                    NetPRES *= WaterFDR
                ElseIf NetPRES < 0 Then
                    NetPRES *= WaterFRES
                End If

            End If

            wi += QwL * NetPRES

            wj += QwR * NetPRES

        End If

    End Sub



    ' 8June2008
    Sub Place_TotalWAtIwithFSres(MyN As Integer, ByRef MyW As WallResults, i As Integer, ByRef wi As Double, ByRef wj As Double,
                        ELpass As Double,
                        Dr_Side As Integer,
                        WaterFDR As Double, WaterFRES As Double,
                        UseNetWaterPressureMethodB As Boolean,
                        ByRef FSres As Double)

        ' Same calculation as `Place_TotalWAtI`, except every passive multiplier `Spass` is scaled
        ' by `FSres`. `FSres` is read only, never changed.
        Dim SaL As Double, SaR As Double, SpL As Double, SpR As Double ' Retain side if 1 and DR_Side side if -1
        Dim QwL As Double, QwR As Double, Qf As Double
        Dim EL As Double, m1 As Double, m2 As Double, WaterFDRX As Double, WaterFRESX As Double ' WaterF is corrected to also account that pressure is applied on the other side

        If Dr_Side > 0 Then
            WaterFDRX = WaterFRES : WaterFRESX = WaterFDR
        Else
            WaterFDRX = WaterFDR : WaterFRESX = WaterFRES
        End If


        If Dr_Side = -1 Then

            EL = MyW.EL(i)

            If EL > ELpass Then

                ' set to zeroin exc elev all are 
                SaL = MyW.S : SpL = MyW.S
                SaR = MyW.S : SpR = MyW.S
                QwL = MyW.S : QwR = MyW.S
                Qf = MyW.S : m1 = MyW.S : m2 = MyW.S

            ElseIf EL = ELpass Then

                SaL = MyW.S : SpL = MyW.Sact
                SaR = MyW.S : SpR = MyW.Spass * FSres
                QwL = MyW.S : QwR = MyW.Swater
                Qf = MyW.S : m1 = MyW.S : m2 = MyW.Sact


            ElseIf EL < ELpass Then

                SaL = MyW.Sact : SpL = MyW.Sact
                SaR = MyW.Spass * FSres : SpR = MyW.Spass * FSres
                QwL = MyW.Swater : QwR = MyW.Swater
                Qf = MyW.S : m1 = MyW.Sact : m2 = MyW.Sact


            End If

        Else

            ' eliminated Dr_Side = -1 case since Dr_Side = 1
            EL = MyW.EL(i)

            If EL > ELpass Then
                SaL = MyW.S : SpL = MyW.S

                SaR = MyW.S : SpR = MyW.S
                QwL = MyW.S : QwR = MyW.S

                Qf = MyW.S : m1 = MyW.S : m2 = MyW.S


            ElseIf EL = ELpass Then

                SaL = MyW.S : SpL = MyW.Spass * FSres
                SaR = MyW.S : SpR = MyW.Sact
                QwL = MyW.S : QwR = MyW.Swater
                Qf = MyW.S : m1 = MyW.S : m2 = MyW.Sact

            ElseIf EL < ELpass Then

                SaL = MyW.Spass * FSres : SpL = MyW.Spass * FSres
                SaR = MyW.Sact : SpR = MyW.Sact
                QwL = MyW.Swater : QwR = MyW.Swater

                Qf = MyW.S : m1 = MyW.Sact : m2 = MyW.Sact

            End If

        End If

        ' The totals and the water treatment that follow match `Place_TotalWAtI` term for term.
        wi = SaL * MyW.SpLI(i).R(MyN) +
            m1 * MyW.QpresI(i, MyN) -
            MyW.SpRI(i).R(MyN) * SaR

        wj = SpL * MyW.SpLJ(i).R(MyN) +
            m2 * MyW.QpresJ(i, MyN) -
            MyW.SpRJ(i).R(MyN) * SpR


        If UseNetWaterPressureMethodB = False Then ' added this sentence 26 April 2013 ... This part is formerly in another Mod name Place_TotalWAtI_ADD_ BUT is used IN ALL CACILLATIONS

            wi += QwL * (WaterFDRX * MyW.WpresL(i, MyN) -
                WaterFRESX * MyW.WpresR(i, MyN)
                )
            wj += QwR * (WaterFDRX * MyW.WpresL(i, MyN) -
               WaterFRESX * MyW.WpresR(i, MyN)
               )

        Else

            Dim NetPRES As Double = MyW.WpresL(i, MyN) - MyW.WpresR(i, MyN)

            If Dr_Side > 0 Then

                If NetPRES < 0 Then
                    NetPRES *= WaterFDR ' if net pressure is actually causing drive pressure apply water drive factor (FDR)
                ElseIf NetPRES > 0 Then
                    NetPRES *= WaterFRES
                End If

            Else

                If NetPRES > 0 Then
                    NetPRES *= WaterFDR
                ElseIf NetPRES < 0 Then
                    NetPRES *= WaterFRES
                End If

            End If

            wi += QwL * NetPRES

            wj += QwR * NetPRES

        End If

    End Sub


    '8June2008
    Sub Place_SOILWAtI(MyN As Integer, ByRef MyW As WallResults, i As Integer, ByRef wi As Double, ByRef wj As Double,
                        ELpass As Double,
                        Dr_Side As Integer)

        ' Soil-only net stress at node `i`: left stress times its multiplier minus right stress
        ' times its multiplier. Surcharge and water are left out. The multipliers are chosen
        ' against `ELpass` exactly as in the routines above.
        Dim SaL As Double, SaR As Double, SpL As Double, SpR As Double ' Retain side if 1 and DR_Side side if -1
        Dim QfL As Double, QfR As Double
        Dim EL As Double, m1 As Double, m2 As Double

        If Dr_Side = -1 Then

            EL = MyW.EL(i)
            If EL > ELpass Then
                SaL = MyW.S : SpL = MyW.S
                SaR = MyW.S : SpR = MyW.S
                QfL = MyW.S : QfR = MyW.S

                m1 = MyW.S : m2 = MyW.S

            ElseIf EL = ELpass Then

                SaL = MyW.S : SpL = MyW.Sact
                SaR = MyW.S : SpR = MyW.Spass

                QfL = MyW.S : QfR = MyW.Sact
                m1 = MyW.S : m2 = MyW.Sact

            ElseIf EL < ELpass Then

                SaL = MyW.Sact : SpL = MyW.Sact
                SaR = MyW.Spass : SpR = MyW.Spass

                QfL = MyW.Sact : QfR = MyW.Sact
                m1 = MyW.Sact : m2 = MyW.Sact

            End If

        Else

            EL = MyW.EL(i)
            If EL > ELpass Then

                SaL = MyW.S : SpL = MyW.S
                SaR = MyW.S : SpR = MyW.S

                QfL = MyW.S : QfR = MyW.S
                m1 = MyW.S : m2 = MyW.S

            ElseIf EL = ELpass Then

                SaL = MyW.S : SpL = MyW.Spass
                SaR = MyW.S : SpR = MyW.Sact

                QfL = MyW.S : QfR = MyW.Sact
                m1 = MyW.S : m2 = MyW.Sact

            ElseIf EL < ELpass Then

                SaL = MyW.Spass : SpL = MyW.Spass
                SaR = MyW.Sact : SpR = MyW.Sact

                QfL = MyW.Sact : QfR = MyW.Sact
                m1 = MyW.Sact : m2 = MyW.Sact

            End If

        End If


        ' `wi` uses the I-end stresses with `SaL`/`SaR`; `wj` uses the J-end stresses with
        ' `SpL`/`SpR`.
        wi = SaL * MyW.SpLI(i).R(MyN) -
            MyW.SpRI(i).R(MyN) * SaR
        wj = SpL * MyW.SpLJ(i).R(MyN) -
            MyW.SpRJ(i).R(MyN) * SpR

    End Sub

    ''' <summary>
    ''' Rewrites node `i`'s stresses so the side opposite `Dr_Side` carries the magnitudes of
    ''' `wi`/`wj` on top of the other side's active stress. Each rebuilt value is capped by the
    ''' matching passive limit array. Only `Dr_Side` values -1 and 1 change anything.
    ''' </summary>
    Sub Place_RsoilAtIforW(MyN As Integer, ByRef MyW As WallResults, i As Integer, ByRef wi As Double, ByRef wj As Double,
                        ELpass As Double,
                        Dr_Side As Integer,
                         ByRef saLI() As Double, ByRef saLJ() As Double, ByRef spLI() As Double, ByRef spLJ() As Double,
                         ByRef saRI() As Double, ByRef saRJ() As Double, ByRef spRI() As Double, ByRef spRJ() As Double)

        Dim SaL As Double, SaR As Double, SpL As Double, SpR As Double ' Retain side if 1 and DR_Side side if -1
        Dim QfL As Double, QfR As Double
        Dim EL As Double, m1 As Double, m2 As Double


        If Dr_Side = -1 Then

            EL = MyW.EL(i)
            If EL > ELpass Then

                SaL = MyW.S : SpL = MyW.S
                SaR = MyW.S : SpR = MyW.S
                QfL = MyW.S : QfR = MyW.S
                m1 = MyW.S : m2 = MyW.S

            ElseIf EL = ELpass Then

                SaL = MyW.S : SpL = MyW.Sact
                SaR = MyW.S : SpR = MyW.Spass
                QfL = MyW.S : QfR = MyW.Sact
                m1 = MyW.S : m2 = MyW.Sact

            ElseIf EL < ELpass Then

                SaL = MyW.Sact : SpL = MyW.Sact
                SaR = MyW.Spass : SpR = MyW.Spass
                QfL = MyW.Sact : QfR = MyW.Sact
                m1 = MyW.Sact : m2 = MyW.Sact

            End If

        Else

            EL = MyW.EL(i)

            If EL > ELpass Then
                SaL = MyW.S : SpL = MyW.S
                SaR = MyW.S : SpR = MyW.S
                QfL = MyW.S : QfR = MyW.S

                m1 = MyW.S : m2 = MyW.S

            ElseIf EL = ELpass Then

                SaL = MyW.S : SpL = MyW.Spass
                SaR = MyW.S : SpR = MyW.Sact
                QfL = MyW.S : QfR = MyW.Sact

                m1 = MyW.S : m2 = MyW.Sact

            ElseIf EL < ELpass Then

                SaL = MyW.Spass : SpL = MyW.Spass
                SaR = MyW.Sact : SpR = MyW.Sact
                QfL = MyW.Sact : QfR = MyW.Sact

                m1 = MyW.Sact : m2 = MyW.Sact

            End If

        End If


        Select Case Dr_Side

            Case -1

                MyW.SpLI(i).R(MyN) = saLI(i)
                MyW.SpLJ(i).R(MyN) = saLJ(i)

                ' Solves right * `SaR` = |wi| + left * `SaL`. Example: |wi| = 4, left = 2, `SaL` =
                ' `SaR` = 1 gives 6, which is cut to `spRI(i)` if that is 5.
                MyW.SpRI(i).R(MyN) = (Math.Abs(wi) + MyW.SpLI(i).R(MyN) * SaL) / SaR
                MyW.SpRI(i).R(MyN) = System.Math.Min(MyW.SpRI(i).R(MyN), spRI(i))

                MyW.SpRJ(i).R(MyN) = (Math.Abs(wj) + MyW.SpLJ(i).R(MyN) * SaL) / SaR
                MyW.SpRJ(i).R(MyN) = System.Math.Min(MyW.SpRJ(i).R(MyN), spRJ(i))

            Case 1

                MyW.SpRI(i).R(MyN) = saRI(i)
                MyW.SpRJ(i).R(MyN) = saRJ(i)

                ' Mirror case: the right side is set to its active values, and the left is solved
                ' from them and capped by `spLI`/`spLJ`.
                MyW.SpLI(i).R(MyN) = (Math.Abs(wi) + MyW.SpRI(i).R(MyN) * SaR) / SaL
                MyW.SpLI(i).R(MyN) = System.Math.Min(MyW.SpLI(i).R(MyN), spLI(i))

                MyW.SpLJ(i).R(MyN) = (Math.Abs(wj) + MyW.SpRJ(i).R(MyN) * SaR) / SaL
                MyW.SpLJ(i).R(MyN) = System.Math.Min(MyW.SpLJ(i).R(MyN), spLJ(i))

        End Select


    End Sub

    ''' <summary>
    ''' Loop form of `Place_TotalWAtI` over nodes `i1` to `i2` inclusive, filling the `wi`/`wj`
    ''' arrays. It also adds the `EQI`/`EQJ` terms with the same `m1`/`m2` multipliers as surcharge.
    ''' </summary>
    Sub Place_TotalPresI1toI2(MyN As Integer, ByRef MyW As WallResults, i1 As Integer, i2 As Integer, ByRef wi() As Double, ByRef wj() As Double,
                        ELpass As Double,
                        Dr_Side As Integer,
                        WaterFDR As Double, WaterFRES As Double,
                        UseNetWaterPressureMethodB As Boolean)

        Dim SaL As Double, SaR As Double, SpL As Double, SpR As Double ' Retain side if 1 and DR_Side side if -1
        Dim QwL As Double, QwR As Double, Qf As Double
        Dim EL As Double, m1 As Double, m2 As Double, i As Integer, WaterFDRX As Double, WaterFRESX As Double ' WaterF is corrected to also account that pressure is applied on the other side

        Dim NetPRES As Double

        If Dr_Side > 0 Then
            WaterFDRX = WaterFRES : WaterFRESX = WaterFDR
        Else
            WaterFDRX = WaterFDR : WaterFRESX = WaterFRES
        End If

        ' Multipliers are chosen again for every node, since each node's elevation is compared
        ' with `ELpass` on its own.
        For i = i1 To i2

            If Dr_Side = -1 Then

                EL = MyW.EL(i)

                If EL > ELpass Then
                    SaL = MyW.S : SpL = MyW.S
                    SaR = MyW.S : SpR = MyW.S
                    QwL = MyW.S : QwR = MyW.S
                    Qf = MyW.S : m1 = MyW.S : m2 = MyW.S

                ElseIf EL = ELpass Then

                    SaL = MyW.S : SpL = MyW.Sact
                    SaR = MyW.S : SpR = MyW.Spass
                    QwL = MyW.S : QwR = MyW.Swater
                    Qf = MyW.S : m1 = MyW.S : m2 = MyW.Sact


                ElseIf EL < ELpass Then

                    SaL = MyW.Sact : SpL = MyW.Sact
                    SaR = MyW.Spass : SpR = MyW.Spass
                    QwL = MyW.Swater : QwR = MyW.Swater

                    Qf = MyW.S : m1 = MyW.Sact : m2 = MyW.Sact


                End If

            Else

                ' eliminated Dr_Side = -1 case since Dr_Side = 1
                EL = MyW.EL(i)

                If EL > ELpass Then
                    SaL = MyW.S : SpL = MyW.S

                    SaR = MyW.S : SpR = MyW.S
                    QwL = MyW.S : QwR = MyW.S

                    Qf = MyW.S : m1 = MyW.S : m2 = MyW.S


                ElseIf EL = ELpass Then

                    SaL = MyW.S : SpL = MyW.Spass

                    SaR = MyW.S : SpR = MyW.Sact
                    QwL = MyW.S : QwR = MyW.Swater

                    Qf = MyW.S : m1 = MyW.S : m2 = MyW.Sact

                ElseIf EL < ELpass Then

                    SaL = MyW.Spass : SpL = MyW.Spass

                    SaR = MyW.Sact : SpR = MyW.Sact
                    QwL = MyW.Swater : QwR = MyW.Swater

                    Qf = MyW.S : m1 = MyW.Sact : m2 = MyW.Sact

                End If

            End If


            ' `EQI` and `EQJ` share `m1`/`m2` with surcharge, so they are also switched off
            ' (`MyW.S`) above the pass elevation.
            wi(i) = SaL * MyW.SpLI(i).R(MyN) +
                m1 * MyW.QpresI(i, MyN) -
                MyW.SpRI(i).R(MyN) * SaR +
                m1 * MyW.EQI(i, MyN)
            wj(i) = SpL * MyW.SpLJ(i).R(MyN) +
                m2 * MyW.QpresJ(i, MyN) -
                MyW.SpRJ(i).R(MyN) * SpR +
                m2 * MyW.EQJ(i, MyN)


            If UseNetWaterPressureMethodB = False Then 'this was added 26 April 2013 ... but partially modifies Place_TotalWAtI in this module which was never originally part of MOD_DeepCalculator.

                wi(i) += QwL * (WaterFDRX * MyW.WpresL(i, MyN) -
                    WaterFRESX * MyW.WpresR(i, MyN)
                    )
                wj(i) += QwR * (WaterFDRX * MyW.WpresL(i, MyN) -
                   WaterFRESX * MyW.WpresR(i, MyN)
                   )
            Else

                ' `NetPRES` is declared outside the loop but recomputed here for every node, so
                ' nothing carries over between nodes.
                NetPRES = MyW.WpresL(i, MyN) - MyW.WpresR(i, MyN)

                If Dr_Side > 0 Then

                    If NetPRES < 0 Then
                        NetPRES *= WaterFDR ' if net pressure is actually causing drive pressure apply water drive factor (FDR)
                    ElseIf NetPRES > 0 Then
                        NetPRES *= WaterFRES
                    End If

                Else

                    If NetPRES > 0 Then
                        NetPRES *= WaterFDR
                    ElseIf NetPRES < 0 Then
                        NetPRES *= WaterFRES
                    End If

                End If

                wi(i) += QwL * NetPRES
                wj(i) += QwR * NetPRES

            End If

        Next i

    End Sub


    '8June2008
    Function Total_F_i1toi2(MyN As Integer, ByRef MyW As WallResults,
                     i1 As Integer, i2 As Integer,
                     ByRef wi() As Double,
                     ByRef wj() As Double,
                     ByRef QL() As Double,
                     ByRef FX() As Double) As Double ' if TotalMethodB =TRUE then includes FExtraload arrays

        ' Trapezoidal integration of the end pressures over elevation from `i1` to `i2`, adding
        ' the point loads `QL` and `FX` at each lower node. It returns 0 when `i2` <= `i1`.
        Total_F_i1toi2 = 0
        Dim i As Integer

        For i = i1 + 1 To i2

            Total_F_i1toi2 += (wi(i) + wj(i - 1)) * (MyW.EL(i - 1) - MyW.EL(i)) / 2
            Total_F_i1toi2 = Total_F_i1toi2 + QL(i) + FX(i)

        Next i

    End Function


    ''' <summary>
    ''' Returns the ratio of cumulative resisting to driving horizontal force down to node `i2`. It
    ''' also outputs both totals and the shallowest node at or below the excavation where resistance
    ''' catches up with driving.
    ''' </summary>
    Function Cant_FS_PAS(MyN As Integer, DR_Side As Integer, ByRef MyW As WallResults,
                     ByRef QL() As Double,
                     i1 As Double, i2 As Double,
                     ByRef ReqToe As Double,
                     ByRef WaterFDR As Double, ByRef WaterFRES As Double,
                     UseNetWaterMethodB As Boolean,
                    ByRef FXdrive As Double, ByRef FXresist As Double,
                        ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef UseTotalMethodB As Boolean, ByRef MyWi As WallInstance, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

        Cant_FS_PAS = 0
        FXdrive = 0
        FXresist = 0

        Dim i As Integer
        Dim Fpas(MyW.Nd) As Double
        Dim Fact(MyW.Nd) As Double

        Dim wi(MyW.Nd) As Double
        Dim wj(MyW.Nd) As Double

        Dim wiRES(MyW.Nd) As Double
        Dim wjRES(MyW.Nd) As Double

        Dim QLdrive(MyW.Nd) As Double
        Dim QLresist(MyW.Nd) As Double


        ' The reference elevation is the excavation node's elevation, lowered to `ELpass` when the
        ' wall instance enables it.
        Dim ELi As Double = MyW.EL(MyW.iExc(MyN))
        If MyWi.UseElPass Then ELi = System.Math.Min(ELi, MyWi.ELpass)

        ' we need to compute wi and wj  (page 18)
        ' we need to compute pas and act forces ip and Fj (page 20)
        ' we need to compute resisting and driving Q forces (eq 4.7 page 19)

        If DR_Side > 0 Then ' if Dr_Side is 1 then DR_Side is Left hand side Fixed RES it is right hand side

            ' Driving pressures use `DR_Side`; resisting pressures are built for the opposite side
            ' (-1 here, 1 in the other branch), with `DR_Side` passed as the second side argument.
            Call Place_SidePres(MyN, MyW, wi, wj, ELi, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)
            ' factored net water pressure shear stress as fnctn of eL  multiplied as fnctn of eL By (unitHMFW (e) - unitHMFS (e))

            Call Place_SidePresRES(MyN, MyW, wiRES, wjRES, ELi, -1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)

            ' Positive point loads count as driving and negative ones as resisting; a zero load
            ' adds to neither.
            For i = 0 To MyW.Nd
                QLdrive(i) = System.Math.Max(QL(i), 0.0#)
                QLresist(i) = System.Math.Min(QL(i), 0.0#)
            Next

            For i = i1 + 1 To i2

                Fpas(i) = Fpas(i - 1) +
                      (wjRES(i) + wiRES(i - 1)) *
                      (MyW.EL(i - 1) - MyW.EL(i)) / 2.0# + QLresist(i)

                Fact(i) = Fact(i - 1) +
                      (wj(i) + wi(i - 1)) *
                      (MyW.EL(i - 1) - MyW.EL(i)) / 2.0# + QLdrive(i)


            Next i

        Else ' if Dr_Side is -1 then DR_Side is Right hand side Fixed RES it is Left hand side

            ' Same as the branch above with sides mirrored; only the resisting side passed to
            ' `Place_SidePresRES` differs.
            Call Place_SidePres(MyN, MyW, wi, wj, ELi, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)

            Call Place_SidePresRES(MyN, MyW, wiRES, wjRES, ELi, 1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)

            For i = 0 To MyW.Nd
                QLdrive(i) = System.Math.Max(QL(i), 0.0#)
                QLresist(i) = System.Math.Min(QL(i), 0.0#)
            Next

            For i = i1 + 1 To i2

                Fpas(i) = Fpas(i - 1) +
                      (wjRES(i) + wiRES(i - 1)) *
                      (MyW.EL(i - 1) - MyW.EL(i)) / 2.0# + QLresist(i)

                Fact(i) = Fact(i - 1) +
                      (wj(i) + wi(i - 1)) *
                      (MyW.EL(i - 1) - MyW.EL(i)) / 2.0# + QLdrive(i)


            Next i

        End If


        Try

            ' Example: resisting 150 and driving 100 give FS = 1.5.
            If Fact(i2) <> 0.0# Then

                FXdrive = Fact(i2)
                FXresist = Fpas(i2)

                Cant_FS_PAS = Fpas(i2) / Fact(i2)


                If OptRecordXML = True Then 'record XML


                    MyXML.Add_SimpleText("Calculate wall embedment safety factor based on horizontal force ratio:")
                    MyXML.Add_TwoParameterFractionExtended("FS", "passive", "F", "x.resisting", "", "F", "x.driving", "", CType(Math.Round(Cant_FS_PAS, 3), String), " ", Math.Round(Fpas(i2), MyI.RoundF), 1, 1, Math.Round(Fact(i2), MyI.RoundF))


                End If
            ElseIf Fact(i2) = 0 And Fpas(i2) <> 0 Then
                ' With zero driving force the ratio is set to 1000 whether or not resisting force
                ' is also zero; only the recorded message differs.
                Cant_FS_PAS = 1000 ' this should only occur when wall is very very long

                If OptRecordXML = True Then
                    MyXML.Add_SimpleEqual("Set FS", "passive", "1000", " since both driving and resisting horizontal forces are zero.")
                End If


            Else
                Cant_FS_PAS = 1000 ' this should only occur when wall is very very long


                If OptRecordXML = True Then
                    MyXML.Add_SimpleEqual("Set FS", "passive", "1000", " since both driving horizontal force is zero.")
                End If

            End If

        Catch ex As Exception
            ' Any exception inside the block, such as from XML recording, is printed to debug
            ' output and swallowed, and the function keeps the value set so far.
            Debug.Print(ex.Message)
        End Try

        ' The embedment search runs only for a positive factor; otherwise `ReqToe` keeps its
        ' incoming value.
        If Cant_FS_PAS > 0 Then

            For i = MyW.iExc(MyN) To MyW.Nd

                ' Nodes not filled by the loops above hold zero in both arrays and therefore pass
                ' this test.
                If Fpas(i) >= Fact(i) Then

                    ' Depth below the excavation elevation, such as excavation 0 and node -4.2
                    ' giving 4.2.
                    ReqToe = MyW.EL(MyW.iExc(MyN)) - MyW.EL(i)

                    If OptRecordXML = True Then
                        MyXML.Add_SimpleEqual("L", "toe.FS.fx0", CType(Math.Round(ReqToe, 3), String), MyI.UnitL + " required wall embedment for FS=1.0 in horizontal force balance.")
                        MyXML.Add_SimpleEqual("EL", "FS.fx0", CType(Math.Round(MyW.EL(i), 3), String), MyI.UnitL + " elevation where FS=1.0 in horizontal force balance.")
                    End If

                    Exit Function

                End If

            Next i

            ' No node from the excavation down to `Nd` balanced, so -1 marks that no embedment was
            ' found.
            ReqToe = -1

        End If

    End Function
End Module
