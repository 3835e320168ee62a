Module MOD_SpringMethods

    ''' <summary>
    ''' Spring resistance at stage MyN for displacement dx measured from dX0. Past the yield
    ''' deflection the value is frozen at the yield resistance and ReleaseSpring is set. An inactive
    ''' spring returns 0, because both the result and bA stay zero.
    ''' </summary>
    Public Function Spring_R_Linear(ByRef SP As ModMain.SoilSpring, ByVal MyN As Integer,
                                ByRef dx As Double, ByRef dxPOS As Integer, ByRef dX0 As Double, ByRef LY As Double, ByRef ReleaseSpring As Boolean) As Double


        ' based on GHFT of seq., return R as function of dx using Springs

        Dim dxD As Double, RA As Double, YP As Double, YA As Double, bA As Double, bP As Double, kLinP As Double

        dxD = Math.Abs(dx - dX0)
        ReleaseSpring = False

        ' dxPOS sets which sign of dx - dX0 is passive. A zero offset takes the passive branch and
        ' gives So.
        If SP.IsActive(MyN) = True Then


            'is it the active or the passive direction

            If (dx - dX0) / dxPOS >= 0 Then

                RA = SP.Sp(MyN) ' yield resistance per length

                kLinP = SP.kLinP(MyN)

                ' Example: So = 100, Sp = 300 and kLinP = 50 give YP = 4.
                YP = (RA - SP.So(MyN)) / kLinP  'limit dx as math discontinuity   ' yield deflection

                ' The multiplier ramps from bA to bP over the same 0..YP range and is capped at
                ' bP. With bA = 1, bP = 1.5 and dxD = 2 it is 1.25.
                bA = SP.bA(MyN) + (SP.bP(MyN) - SP.bA(MyN)) * dxD / YP
                bA = Math.Min(bA, SP.bP(MyN))

                ' With the example numbers, dxD = 2 gives 200, so with LY = 1 the function returns
                ' 200 * 1.25 = 250.
                If dxD < YP Then
                    ReleaseSpring = False
                    Spring_R_Linear = SP.So(MyN) + (SP.Sp(MyN) - SP.So(MyN)) * dxD / YP ' THIS IS RESISTANCE PER CM
                Else
                    ReleaseSpring = True
                    Spring_R_Linear = RA '' FROZEN
                End If

                Spring_R_Linear = Math.Min(Spring_R_Linear, SP.Sp(MyN))


            Else  ' ACTIVE CONDITION

                RA = SP.Sa(MyN)   'yield resistance per Length
                kLinP = SP.kLinA(MyN)
                bA = SP.bA(MyN)

                ' Abs keeps YA positive. Resistance falls linearly from So to Sa over YA, with a
                ' fixed bA and no ramp.
                YA = Math.Abs(RA - SP.So(MyN)) / kLinP ' yield deflection (dx is positive on the LEFT)
                YP = 1 ' math...

                If dxD < YA Then
                    Spring_R_Linear = SP.So(MyN) - (SP.So(MyN) - SP.Sa(MyN)) * dxD / YA ' THIS IS RESISTANCE PER CM
                Else
                    ReleaseSpring = True
                    Spring_R_Linear = RA
                End If

                Spring_R_Linear = Math.Max(Spring_R_Linear, SP.Sa(MyN))


            End If 'dxpos >= 0


        End If


        ' The result is scaled by bA and LY, so the R given to Spring_DX_Linear must carry the
        ' same scaling.
        Spring_R_Linear = Spring_R_Linear * bA * LY


    End Function


    ''' <summary>
    ''' Inverse of Spring_R_Linear. It returns dx for a resistance R already scaled by LY and the b
    ''' multipliers. RPOS gives the sign of R and dxPOS the sign of the result.
    ''' </summary>
    Public Function Spring_DX_Linear(ByRef SP As ModMain.SoilSpring, ByVal MyN As Integer,
                                ByRef R As Double, ByRef dxPOS As Integer, ByRef RPOS As Integer, ByRef dX0 As Double, ByRef LY As Double, ByRef ReleaseSpring As Boolean) As Double

        ' current implementation is for linear kL,max
        ' based on GHFT of seq., return dx as function of R using Springs

        Dim dxD As Double, RA As Double, RP As Double, YP As Double, YA As Double
        Dim R0 As Double
        Dim Qb As Double, Qc As Double, QL As Double
        Dim HasRoots As Boolean, x1 As Double, x2 As Double

        ReleaseSpring = False


        ' Thresholds use the same units as R: Sa scaled by bA, the rest value So scaled by bA, and
        ' Sp scaled by bP.
        RA = SP.Sa(MyN) * LY * SP.bA(MyN)
        YA = SP.So(MyN) * LY * SP.bA(MyN)
        RP = SP.Sp(MyN) * LY * SP.bP(MyN)

        If SP.IsActive(MyN) Then


            If RPOS >= 0 Then
                R0 = R
            Else
                R0 = -R
            End If


            ' Below RA the resistance is clamped and ReleaseSpring is set. dxD stays 0, so the
            ' result is dX0.
            If R0 < RA Then                       ' FROZEN PRE FAILURE CONDITION IN ACTIVE MODE

                R0 = RA
                ReleaseSpring = True

            ElseIf R0 >= RA And R0 < YA Then

                ' frozen range in ACTIVE mode

                dxD = -(SP.So(MyN) - R0 / (LY * SP.bA(MyN))) / SP.kLinA(MyN)

            ElseIf R0 >= YA And R0 <= RP Then             ' LINEAR POINT

                YP = (SP.Sp(MyN) - SP.So(MyN)) / SP.kLinP(MyN)

                HasRoots = False
                ' This inverts the passive branch. With t = dxD/YP, R/LY = (So + (Sp-So)t)(bA +
                ' (bP-bA)t). Multiplying by YP squared gives QL*dxD^2 + Qb*dxD + Qc = 0.
                QL = (SP.Sp(MyN) - SP.So(MyN)) * (SP.bP(MyN) - SP.bA(MyN))

                Qb = YP * (SP.So(MyN) * (SP.bP(MyN) - SP.bA(MyN)) + (SP.Sp(MyN) - SP.So(MyN)) * SP.bA(MyN))

                Qc = (YP * YP) * (SP.So(MyN) * SP.bA(MyN) - R0 / LY)


                ' The larger root is taken. Without real roots dxD stays 0.
                HasRoots = Solve_Quadratic(x1, x2, QL, Qb, Qc)

                ' dxD = dx - dx0
                If HasRoots = True Then dxD = Math.Max(x1, x2)

            ElseIf R0 >= RP Then

                ' fully mobilized state

                R0 = RP
                ' dxD is not set here either, so the result is dX0.
                ReleaseSpring = True

            End If


        End If

        ' dxD is 0 unless a branch assigned it. An inactive spring, a clamped range or a missing
        ' root all return dX0.
        Spring_DX_Linear = dX0 + dxD * dxPOS


    End Function


    ''' <summary>
    ''' Recomputes the linear stiffness of all four spring sets for every node 0..Nd and stage 0..j.
    ''' The stage count comes from SpLJ(0).So, so every set needs at least that many stages. AMP = 1
    ''' makes kLinA equal kLinP.
    ''' </summary>
    Public Sub SetUp_WallLinearSprings(ByRef myW As WallResults, ByVal myN As Integer, ByVal UseZeroStage As Boolean)

        ' sets node independent values from input on a spring matrix frozen in Y axis - directly related to free excavation

        Dim iD As Integer, [iN] As Integer, Nd As Integer
        Dim j As Integer
        Dim DXCONVERT As Double, AMP As Double

        AMP = 1

        Nd = myW.Nd
        j = myW.SpLJ(0).So.GetUpperBound(0)
        DXCONVERT = 12                           ' divide by distance to translate from inches to Feet


        For [iN] = 0 To j
            For iD = 0 To Nd

                SetUp_LinearSpring(myW.SpLI(iD), [iN], UseZeroStage, AMP, DXCONVERT)
                SetUp_LinearSpring(myW.SpLJ(iD), [iN], UseZeroStage, AMP, DXCONVERT)
                SetUp_LinearSpring(myW.SpRI(iD), [iN], UseZeroStage, AMP, DXCONVERT)
                SetUp_LinearSpring(myW.SpRJ(iD), [iN], UseZeroStage, AMP, DXCONVERT)

            Next
        Next

    End Sub


    ''' <summary>
    ''' kLinP = fDM7 * Rmax / gT(MyN) and kLinA = kLinP * mAP. Example: Rmax = 2000, gT = 0.5 and
    ''' fDM7 = 0.1 give K0 = 4000 and kLinP = 400. A zero gT gives an infinite stiffness.
    ''' </summary>
    Public Sub SetUp_LinearSpring(ByRef SP As ModMain.SoilSpring, ByVal MyN As Integer, ByVal UseZeroStage As Boolean, ByVal mAP As Double, ByVal DXCONVERT As Double)

        'sets node independent values from input on spring method

        Dim i As Integer, ua As Integer
        Dim RmaxPSF As Double, ChO As Integer, K0 As Double


        ChO = SP.So.GetUpperBound(0)

        ' The largest Sv over stages 0..ChO replaces the stage's own value, so Sv must be at least
        ' as long as So.
        If UseZeroStage = True Then

            RmaxPSF = SP.Sv(0)
            For i = 0 To ChO
                RmaxPSF = Math.Max(RmaxPSF, SP.Sv(i))
            Next

        Else

            RmaxPSF = SP.Sv(MyN)

        End If


        ' limit dx as math discontinuity, as done in the GHFT eq with YP
        K0 = RmaxPSF / SP.gT(MyN)  'dx at first yieldig

        SP.kLinP(MyN) = SP.fDM7 * K0
        SP.kLinA(MyN) = SP.kLinP(MyN) * mAP

    End Sub

    Public Sub SolveBeam_SpringLinear(ByRef myW As Wall, ByVal MyN As Integer)


    End Sub

End Module
