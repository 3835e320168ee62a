Option Strict Off
Option Explicit On

Imports System.Math
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_Supports
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MODprojectInfo

Imports VALRANO.MOD_XmlResults
Imports VALRANO.MODsoils
Imports VALRANO.MODwater
Imports VALRANO.MOD_3D_Project

Partial Module MOD_DeepCalculator

    Public Sub FEM_Solution_WMATA(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring, ByVal DR_Side As Integer, ByVal RS_Side As Integer, ByRef MyU As Integer, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByVal FSeffectActions As Double, ByRef MySoils() As Soil, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
        ' Forwards every argument to FEM_Solution_Fixed, with P3 moved to the front and True
        ' passed as the final argument.
        FEM_Solution_Fixed(P3, MyN, MyW, MyST, MySP, MyGWT, MyB, DR_Side, RS_Side, MyU, Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS, OptRecordXML, MyXML, FSeffectActions, MySoils, Winst, True)


    End Sub


    Public Function FX_M1(ByVal MyN As Integer, ByVal wi() As Double, ByVal wj() As Double, ByVal QL() As Double, ByVal nStart As Integer, ByVal nFinish As Integer, ByRef MyW As WallResults, ByRef Winst As WallInstance) As Double

        ' Find centoid from top wall to wall bottom of product of line loads times sidewall pressure

        ' Centroid is taken at top of stage which is wall top for first stage or support shaft bottom for later stages

        ' CODES   nFinish must be > NStart


        Dim i As Integer


        Dim FMtemp As Double = 0.0#


        FMtemp = 0.0#

        Dim wTRA As Double
        FX_M1 = 0.0#


        ' moment arm in sliding direction to centroid
        Dim ZZ As Double
        ' elevation of each point
        Dim ELtemp As Double

        ' moment arm in sliding direction to centroid
        Dim ZZ2 As Double, ZZ2max As Double
        ' some triangle and rectangle sides
        Dim XX1 As Double, XX2 As Double, XX3 As Double

        ' PROJECTION angle ***********************************************************************
        Dim icosendX As Double = 1.0

        ' Depths are stretched by 1/ReturnWallInclinedCosSine(Winst) only for an inclined
        ' wall; otherwise icosendX stays 1.
        If Winst.WallIsInclined = True Then
            ' CON:1 ***************************************************************************
            icosendX = 1.0 / ReturnWallInclinedCosSine(Winst)
            ' ****************************************************************** END 1. ********
        End If

        ' PROJECTED STAGE HEIGHT (only projected if wall is inclined)
        ZZ = icosendX * (MyW.EL(nStart) - MyW.EL(nFinish))

        Dim WTRA1 As Double, WTRA2 As Double, wi1 As Double, wj1 As Double, Z1 As Double, Z2 As Double

        If Winst.WallIsInclined = True Then
            ' Projection keeps EL(nStart) fixed and scales each drop below it by icosendX, so
            ' ZZ2max is the projected stage bottom and is passed as XL.
            ZZ2max = (MyW.EL(nStart) - (MyW.EL(nStart) - MyW.EL(nFinish)) * icosendX)
            For i = nStart To nFinish - 1

                ZZ2 = (MyW.EL(nStart) - (MyW.EL(nStart) - MyW.EL(i)) * icosendX)
                ELtemp = (MyW.EL(nStart) - (MyW.EL(nStart) - MyW.EL(i + 1)) * icosendX)
                ' wj(i) at node i and wi(i + 1) at node i + 1 are passed to the trapezoid as
                ' its w1 and w2.
                WTRA2 = wj(i)
                WTRA1 = wi(i + 1)
                Try
                    ' Equal elevations mean a zero-height segment; skipping it keeps the
                    ' trapezoid functions from dividing by X2 − X1.
                    If ELtemp = ZZ2 Then
                        wTRA = 0.0#
                        GoTo nect
                    End If


                    wTRA = FX_M_TRAPEZOID_RIGHT(WTRA2, WTRA1, ZZ2, ELtemp, ZZ2max, MyW.EL(nStart))
nect:

                Catch ex As Exception
                    ' A failure in one segment drops only that segment's share.
                    wTRA = 0.0#

                End Try
                FX_M1 = FX_M1 + wTRA
            Next
        Else
            For i = nStart To nFinish - 1
                ZZ2 = (MyW.EL(i))
                ELtemp = (MyW.EL(i + 1))
                WTRA2 = wj(i)
                WTRA1 = wi(i + 1)
                Try
                    If ELtemp = ZZ2 Then
                        wTRA = 0.0#
                        GoTo nect2
                    End If
                    ' For a vertical wall, XL is the stage bottom EL(nFinish) and XR is the
                    ' top EL(nStart).
                    wTRA = FX_M_TRAPEZOID_RIGHT(WTRA2, WTRA1, ZZ2, ELtemp, MyW.EL(nFinish), MyW.EL(nStart))
nect2:
                Catch ex As Exception
                    wTRA = 0.0#

                End Try
                FX_M1 = FX_M1 + wTRA

            Next
        End If
        FMtemp = 0.0#

        ' CALCULATIONs (20122106) ****************************************************************************************************

        For i = nStart To nFinish - 1

            ' Moment from line loads

            ' Triangle
            XX3 = icosendX * (MyW.EL(nStart) - MyW.EL(i + 1))
            XX1 = ZZ - XX3
            ' MOMENT SUM
            FMtemp = FMtemp + QL(i + 1) * XX1 * XX1 * XX3 / (ZZ ^ 2)


            ' Source: Roark's Formulas for Stress and Strain
            ' Seventh Edition p. 826, table 21.8
        Next

        FX_M1 = FX_M1 + FMtemp

        ' The sum is returned with its sign flipped, while FX_M2 returns its sum unchanged.
        Return -FX_M1

    End Function


    Public Function FX_M2(ByVal MyN As Integer, ByVal wi() As Double, ByVal wj() As Double, ByVal QL() As Double, ByVal nStart As Integer, ByVal nFinish As Integer, ByRef MyW As WallResults) As Double

        ' Find centoid from top wall to wall bottom of product of line loads times sidewall pressure

        ' Centroid is taken at top of stage which is wall top for first stage or support shaft bottom for later stages

        ' CODES   nFinish must be > NStart


        Dim i As Integer


        Dim FMtemp As Double = 0.0#


        FMtemp = 0.0#

        Dim wTRA As Double
        FX_M2 = 0.0#

        ' elevation of each point
        Dim ELtemp As Double

        ' moment arm in sliding direction to centroid
        Dim ZZ2 As Double, ZZ2max As Double
        ' some triangle and rectangle sides
        Dim XX1 As Double, XX2 As Double, XX3 As Double

        ' ZZ2max is the stage length L and must be positive, since the pressure and line-load
        ' sums divide by its square.
        ZZ2max = (MyW.EL(nStart) - MyW.EL(nFinish))

        Dim WTRA1 As Double, WTRA2 As Double, wi1 As Double, wj1 As Double, Z1 As Double, Z2 As Double

        For i = nStart To nFinish - 1

            ZZ2 = (MyW.EL(nStart) - MyW.EL(i))
            ELtemp = (MyW.EL(nStart) - MyW.EL(i + 1))
            WTRA2 = wj(i)
            WTRA1 = wi(i + 1)
            Try
                If ELtemp = ZZ2 Then
                    wTRA = 0.0#
                    GoTo nect
                End If
                ' Slope of the pressure per unit depth across this segment; the equal-depth
                ' check above keeps the divisor nonzero.
                wTRA = (WTRA1 - WTRA2) / (ELtemp - ZZ2)
                ' The three coefficients come from integrating w(x)·x²·(L − x) from ZZ2 to
                ' ELtemp, with w(x) = WTRA2 + slope·(x − ZZ2), x measured down from EL(nStart)
                ' and L = ZZ2max. Dividing by L² below gives the fixed-fixed end-moment kernel
                ' a²·b/L², summed over the distributed load.
                Z1 = -wTRA / 5.0#
                Z2 = (ZZ2max * wTRA + wTRA * ZZ2 - WTRA2) / 4.0#
                wi1 = (WTRA2 * ZZ2max - ZZ2max * wTRA * ZZ2) / 3.0#
                wTRA = Z1 * (ELtemp ^ 5 - ZZ2 ^ 5) + Z2 * (ELtemp ^ 4 - ZZ2 ^ 4) + wi1 * (ELtemp ^ 3 - ZZ2 ^ 3)

                wTRA = wTRA / ZZ2max ^ 2.0#
nect:

            Catch ex As Exception
                wTRA = 0.0#

            End Try
            FX_M2 = FX_M2 + wTRA
        Next

        FMtemp = 0.0#

        ' CALCULATIONs (20122106) ****************************************************************************************************

        For i = nStart To nFinish - 1

            ' Moment from line loads

            ' Triangle
            XX3 = (MyW.EL(nStart) - MyW.EL(i + 1))
            XX1 = ZZ2max - XX3
            ' MOMENT SUM
            FMtemp = FMtemp + QL(i + 1) * XX1 * XX3 * XX3 / (ZZ2max ^ 2)


            ' Source: Roark's Formulas for Stress and Strain
            ' Seventh Edition p. 826, table 21.8
        Next

        FX_M2 = FX_M2 + FMtemp

        Return FX_M2

    End Function

    Public Function FM_DX(ByVal EI As Double, ByVal L As Double, ByVal DX As Double, ByVal Top As Boolean)
        Dim Sign As Integer = 1
        DX = DX / 12.0#
        EI = EI / 144.0#
        If Top = True Then
            Sign = -1
        Else
            Sign = -1
        End If

        ' 6·EI·Δ/L² is the fixed-end moment of a fixed-fixed member whose ends are displaced
        ' laterally by Δ relative to each other. Example after the scaling above: EI = 1000,
        ' DX = 0.01 and L = 10 give −0.6. The sign is −1 for either value of Top. With no
        ' declared return type, the result is an Object under Option Strict Off.
        Return Sign * (6) * (EI) * (DX) / (L ^ 2)

    End Function


    Public Function FX_M1N(ByVal MyN As Integer, ByRef W1() As Double, ByRef W2() As Double, ByRef QL() As Double, ByVal nStart As Integer, ByVal nFinish As Integer, ByRef MyW As WallResults) As Double
        ' Find centoid from top wall to wall bottom of product of line loads times sidewall pressure
        ' Centroid is taken at top of stage which is wall top for first stage or support shaft bottom for later stages
        ' CODES   nFinish must be > NStart

        Dim FMtotal As Double = 0.0#
        Dim FMtrapezoid As Double = 0.0#
        Dim interQ As Double = 0.0#
        Dim Length As Double = MyW.EL(nStart) - MyW.EL(nFinish)
        If Length <= 0 Then
            ' A zero or inverted stage returns 0 before any division by Length.
            Return FMtotal + FMtrapezoid
        End If

        Dim i As Double, Y1 As Double, Y2 As Double, Ratior As Double, X1X As Double, X2Y As Double, Delta_Y As Double, FMtemp As Double

        For i = nStart + 1 To nFinish
            ' Distance to top `

            Y1 = MyW.EL(nStart) - MyW.EL(i - 1)
            Y2 = MyW.EL(nStart) - MyW.EL(i)
            Delta_Y = Y2 - Y1
            ' Zero- or negative-height segments skip both pressure terms, but jumping to L1
            ' still adds the line load at node i.
            If Delta_Y <= 0 Then GoTo L1
            ' PLACED L1 in section so we also account for the moment from rotation angle in all cases
            interQ = W2(i - 1)
            '  STAGE 1  M[1] = Left Direction Moment from Trapezoid ******************************************

            Dim Part1 As Double = Y2 * Y2 / 2.0# - 2.0# * Y2 * Y2 * Y2 / (3.0# * Length) + Y2 * Y2 * Y2 * Y2 / (4.0# * Length * Length)
            Dim Part2 As Double = (Y1 ^ 2) / 2.0# - 2.0# * (Y1 ^ 3) / (3.0# * Length) + (Y1 ^ 4) / (4.0# * Length * Length)

            ' Part1 − Part2 is the integral of x·(1 − x/L)² from Y1 to Y2, i.e. the a·b²/L²
            ' end-moment kernel applied to the uniform part interQ = W2(i − 1) of the segment.
            FMtotal -= interQ * (Part1 - Part2)

            '  STAGE 2  M[1] = Right Direction Moment from Trapezoid ******************************************

            '  Total from trapezoid = rectangle + triangle
            ' NEED RATIOS SO TEST TRIANGLE IS REALLY WITHIN EXCAVATION HEIGHT

            Dim triangleInterQ As Double = (W1(i) - W2(i - 1)) / Delta_Y

            ' Part3 − Part4 − (Part5 − Part6) is the integral of (x − Y1)·x·(1 − x/L)², the
            ' triangular rise that starts from zero at Y1 with slope triangleInterQ.
            Dim Part3 As Double = (Y2 ^ 3) / 3.0# - 2.0# * (Y2 ^ 4) / (4.0# * Length) + (Y2 ^ 5) / (5.0# * Length * Length)
            Dim Part4 As Double = (Y1 ^ 3) / 3.0# - 2.0# * (Y1 ^ 4) / (4.0# * Length) + (Y1 ^ 5) / (5.0# * Length * Length)
            Dim Part5 As Double = Y1 * ((Y2 ^ 2) / 2.0# - 2.0# * (Y2 ^ 3) / (3.0# * Length) + (Y2 ^ 4) / (4.0# * Length * Length))
            Dim Part6 As Double = Y1 * ((Y1 ^ 2) / 2.0# - 2.0# * (Y1 ^ 3) / (3.0# * Length) + (Y1 ^ 4) / (4.0# * Length * Length))

            FMtrapezoid -= triangleInterQ * Part3 - triangleInterQ * Part4 - (triangleInterQ * Part5 - triangleInterQ * Part6)
L1:
            ' ************************************************************************************************************
            Ratior = Y2 / Length
            X1X = (Length - Y2) / Length
            ' Line load at depth a = Y2 with b = L − a: Q·(a/L)·(b/L)²·L = Q·a·b²/L². Example
            ' L = 10, a = 2: 0.2 × 0.64 × 10 = 1.28·Q.
            FMtemp = QL(i) * Ratior * X1X * X1X * Length
            ' ************************************************************************************************************
            FMtotal -= FMtemp

        Next
        ' Both sums are built by subtraction, so positive pressures and loads give a negative
        ' result; FX_M2N returns the opposite sign.
        Return FMtotal + FMtrapezoid

    End Function


    Public Function FX_M2N(ByVal MyN As Integer, ByRef W1() As Double, ByRef W2() As Double, ByRef QL() As Double, ByVal nStart As Integer, ByVal nFinish As Integer, ByRef MyW As WallResults) As Double
        ' Find centoid from top wall to wall bottom of product of line loads times sidewall pressure
        ' Centroid is taken at top of stage which is wall top for first stage or support shaft bottom for later stages
        ' CODES   nFinish must be > NStart


        Dim FMtotal As Double = 0.0#
        Dim FMtrapezoid As Double = 0.0#
        Dim interQ As Double = 0.0#
        Dim Length As Double = MyW.EL(nStart) - MyW.EL(nFinish)
        If Length <= 0 Then
            Return 0.0#
        End If


        Dim i As Double, Y1 As Double, Y2 As Double, Ratior As Double, X1X As Double, X2Y As Double, Delta_Y As Double, FMtemp As Double

        For i = nStart + 1 To nFinish
            ' Distance to top `
            Y1 = MyW.EL(nStart) - MyW.EL(i - 1)
            Y2 = MyW.EL(nStart) - MyW.EL(i)
            Delta_Y = Y2 - Y1
            If Delta_Y <= 0 Then GoTo L1
            interQ = W2(i - 1)

            '  STAGE 1  M[1] = Left Direction Moment from Trapezoid ******************************************

            Dim Part4 As Double = interQ * ((Length * (Y2 ^ 3)) / 3.0# - (Y2 ^ 4) / 4.0#) / (Length * Length)
            Dim Part2 As Double = interQ * ((Length * (Y1 ^ 3)) / 3.0# - (Y1 ^ 4) / 4.0#) / (Length * Length)
            ' Part4 − Part2 is interQ times the integral of x²·(L − x)/L² from Y1 to Y2, the
            ' a²·b/L² kernel for the end away from EL(nStart).
            FMtotal -= Part4 - Part2

            '  STAGE 2 M[1] Right direction Part from Trapezoid ******************************************
            ' ****************************************************************************************************************************************************
            Dim triangleInterQ As Double = (W1(i) - W2(i - 1)) / Delta_Y
            ' Part6 − Part8 integrates (x − Y1)·x²·(L − x)/L², the triangular rise from zero
            ' at Y1 with slope triangleInterQ.
            Dim Part6 As Double = triangleInterQ / (Length * Length) * (-(Y2 ^ 5) / 5.0# + (Length + Y1) * (Y2 ^ 4) / 4.0# - Y1 * Length * (Y2 ^ 3) / 3.0#)
            Dim Part8 As Double = triangleInterQ / (Length * Length) * (-(Y1 ^ 5) / 5.0# + (Length + Y1) * (Y1 ^ 4) / 4.0# - Y1 * Length * (Y1 ^ 3) / 3.0#)

            FMtrapezoid += Part6 - Part8

L1:
            ' ****************************************************************************************************************************************************
            Ratior = Y2 / Length
            X2Y = (Length - Y2) / Length
            ' Same example L = 10, a = 2: 0.04 × 0.8 × 10 = 0.32·Q, which is Q·a²·b/L².
            FMtemp = QL(i) * Ratior * Ratior * X2Y * Length

            FMtotal -= FMtemp

        Next

        ' FMtotal was accumulated negative, so negating it makes the uniform and line-load
        ' parts positive before the triangular part is added.
        Return -FMtotal + FMtrapezoid

    End Function



    Public Function FX_M_TRAPEZOID_RIGHT(ByRef w1 As Double, ByRef w2 As Double, ByRef X1 As Double, ByRef X2 As Double, ByRef XL As Double, ByRef XR As Double) As Double
        ' Find moment as projected onto XR from XL
        Dim Ftemp As Double
        FX_M_TRAPEZOID_RIGHT = 0.0#
        Try
            ' ************************************************** RECTANGLE SECTION
            Dim F1 As Double = FX_M_RECT_SEGMENT_RIGHT(w1, X1, X2, XL, XR)
            ' ************************************************** TRIANGLE SECTION
            Dim W_TRI As Double = w2 - w1

            ' The trapezoid is split into a uniform w1 plus a triangle of height w2 − w1 over
            ' X1 to X2, with the span running from XL to XR. Any exception makes the whole
            ' segment contribute 0.
            Ftemp = FX_M_TRIANGLE_SEGMENT_RIGHT(W_TRI, X1, X2, XL, XR)

            FX_M_TRAPEZOID_RIGHT = F1 + Ftemp
        Catch ex As Exception
            FX_M_TRAPEZOID_RIGHT = 0.0#
        End Try
    End Function
    Public Function FX_M_RECT_SEGMENT_RIGHT(ByRef w As Double, ByRef X1 As Double, ByRef X2 As Double, ByRef XL As Double, ByRef XR As Double) As Double

        ' ********************
        ' RECTANGLE SECTION
        Dim Ltotal As Double = (XR - XL)
        Try
            ' a and b are heights of X1 and X2 above XL. The result is the partial uniform
            ' load up to a minus the one up to b, so X1 above X2 gives a positive result for
            ' positive w. A zero Ltotal gives Infinity or NaN rather than an exception, so the
            ' Catch does not cover it.
            Dim a As Double = (X1 - XL)
            Dim b As Double = (X2 - XL)
            ' CALCULATE RECTANGULAR SECTION
            FX_M_RECT_SEGMENT_RIGHT = w / (12.0# * Ltotal ^ 2.0#) * (a ^ 3.0# * (4.0# * Ltotal - 3.0# * a) - b ^ 3.0# * (4.0# * Ltotal - 3.0# * b))
        Catch ex As Exception
            FX_M_RECT_SEGMENT_RIGHT = 0.0#
        End Try


    End Function
    Public Function FX_M_TRIANGLE_SEGMENT_RIGHT(ByRef w As Double, ByRef X1 As Double, ByRef X2 As Double, ByRef XL As Double, ByRef XR As Double) As Double
        Dim Ltotal As Double = (XR - XL)
        Dim Tleft As Double, Trect As Double, Tright As Double

        Try
            Dim k1 As Double, k2 As Double
            ' ************************************************** TRIANGLE SECTION
            ' Width of Triangle as Rectangle
            Dim aY As Double = (X2 - XL)

            ' K1 and k2 are the percents of COMPLETE triangle to get to X1 and X2
            k1 = (X1 - XL) / Ltotal
            ' k1 and k2 are the heights of X1 and X2 above XL as fractions of Ltotal, which
            ' must be nonzero.
            k2 = (X2 - XL) / Ltotal

            ' TOT_WHEre w is equivalinet to a trapezoid pressure then
            Dim TOT_W As Double = (XL - X1) * w / (X2 - X1)
            ' This is the equivalent triangle sider for Triangle 1
            ' TOT_W is the assinged Sidewall pressure where it is interpolated acros from X1 to X2
            ' TOT_W needs to be reduced by "w" for the other two conditons
            ' ********************** CALCULATE 3 SLOPES ***********************************************************************************


            Tleft = FX_M_TRIANGLE_R(TOT_W, k1, Ltotal)
            ' TOT_W is the value at XL of the line that is 0 at X1 and w at X2, so X1 must
            ' differ from X2. Example XL = 0, X1 = 4, X2 = 2, w = 3 gives TOT_W = 6.
            Trect = FX_M_RECT_R(w, aY, Ltotal)
            Dim TOT_W2 As Double = TOT_W - w
            Tright = FX_M_TRIANGLE_R(TOT_W2, k2, Ltotal)

            ' The segment triangle is the large triangle up to k1, less the rectangle of
            ' height w over aY, less the triangle of height TOT_W − w up to k2.
            FX_M_TRIANGLE_SEGMENT_RIGHT = Tleft - Trect - Tright

        Catch ex As Exception
            FX_M_TRIANGLE_SEGMENT_RIGHT = 0.0#
        End Try

    End Function

    ' SOURCE: Roark's Formulas for Stress and Strain
    ' Seventh Edition p. 826, table 21.8



    Public Function FX_M_TRIANGLE_R(ByRef w As Double, ByRef k As Double, ByRef L As Double) As Double
        ' k is the percent
        ' L is the length to moment off of which is usually the distance across

        'SOURCE: Roark's Formulas for Stress and Strain
        ' Seventh Edition p. 826, table 21.8
        Try
            ' k = 1 gives w·L²/30, the standard fixed-end moment of a full-span triangular
            ' load; k = 0 gives 0.
            FX_M_TRIANGLE_R = (w * k ^ 3.0#) * (L ^ 2.0# / 60.0#) * (5.0# - 3.0# * k)
        Catch ex As Exception
            FX_M_TRIANGLE_R = 0.0#
        End Try


    End Function

    Public Function FX_M_RECT_R(ByRef w As Double, ByRef a As Double, ByRef L As Double) As Double
        ' L is the length to moment off of which is usually the distance across
        Try
            ' a = L gives w·L²/12, the fixed-end moment of a full-span uniform load; a = 0
            ' gives 0.
            FX_M_RECT_R = (w * a ^ 3.0#) * (4.0# * L - 3.0# * a) / (12.0# * L ^ 2.0#)
        Catch ex As Exception
            Return 0.0#
        End Try
    End Function

    Public Sub Recorrect_Fixed_FEM_M(ByRef M1() As Double, ByRef MyW As WallResults, ByRef iST As Integer, ByRef iFN As Integer, ByRef FEMtop As Double, ByRef FEMbot As Double)
        ' Here it is assumed that the values after iFN are in fact correct.
        ' We have already accounted for the flip in slope at the start of the Load_FEM within the subroutine of Load_FEM as properly attributed using FEMtop term for cantilever wall first stages
        ' M1( ) and M2( ) are not corrected in subroutine with the FEMtop term
        ' at this point BOTH M1() and M2() are NOT corrected
        '****************************************************************************
        Dim i As Integer

        Dim TempRot As Double ' ( M1( iNF ) -  M1( iST) - FEMtop ) / L
        Dim X1 As Double, X2 As Double, temp1 As Double, temp2 As Double, sign As Double

        ' Shifts every M1 from iST to iFN by the same amount so that M1(iST) becomes −FEMtop.
        ' Example: M1(iST) = 5 and FEMtop = 2 give a shift of −7 and M1(iST) = −2.
        TempRot = -FEMtop - M1(iST)
        For i = iST To iFN
            M1(i) = M1(i) + TempRot
        Next

        ' temp2 is taken after the shift, so it is only the gap still left between M1(iFN) and
        ' FEMbot.
        temp2 = FEMbot - (M1(iFN))


        ' part for support 1 + 1 to SUP end ********************************************
        For i = iFN To Max(iST - 1, 0) Step -1
            ' sign positive fo r rotation
            ' below the bolline condition
            If iST <> iFN Then
                ' temp2 is added in proportion to the drop below EL(iST): none at iST and all
                ' of it at iFN. M1(iFN) therefore ends at FEMbot while M1(iST) keeps −FEMtop.
                ' Skipped when iST = iFN, where the span would be zero.
                M1(i) = M1(i) + temp2 * (MyW.EL(iST) - MyW.EL(i)) / (MyW.EL(iST) - MyW.EL(iFN))
            End If
        Next

        '****************************************************************************


    End Sub

    Public Function FS_Toe_MULTI(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByVal DR_Side As Integer, ByVal i_SP As Integer, ByRef QL() As Double, ByVal Elpass1 As Double, ByRef ReqToe As Double, ByRef WaterFDR As Double, ByRef WaterFRES As Double, ByRef UseNetWaterMethodB As Boolean, ByRef Mdrive As Double, ByRef Mresist As Double, ByRef MtopDR As Double, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptReportXML As Boolean, ByRef MyXML As MyXML_Result, ByRef UseTotalMethodB As Boolean, ByRef MyWinst As WallInstance, ByRef MyI As ProjectInformation) As Double
        Dim ELPASS As Double = Elpass1
        ' When the wall instance sets its own ELpass, the lower of the two elevations is used.
        If MyWinst.UseElPass Then
            ELPASS = Min(ELPASS, MyWinst.ELpass)
        End If

        ' The stage flag chooses between the net-pressure and gross methods; both receive the
        ' adjusted ELPASS.
        If ST.Use_FS_ROT_NETMETHOD = True Then
            Return FS_Toe_MULTI_NETPRESSURES(MyN, MyW, ST, DR_Side, i_SP, QL, ELPASS, ReqToe, WaterFDR, WaterFRES, UseNetWaterMethodB, Mdrive, Mresist, MtopDR, tempECHO, MySpaceS, OptReportXML, MyXML, UseTotalMethodB, MyWinst, MyI)
        Else
            Return FS_Toe_MULTI_GROSSMETHOD(MyN, MyW, ST, DR_Side, i_SP, QL, ELPASS, ReqToe, WaterFDR, WaterFRES, UseNetWaterMethodB, Mdrive, Mresist, MtopDR, tempECHO, MySpaceS, OptReportXML, MyXML, UseTotalMethodB, MyWinst, MyI)
        End If
    End Function


    Public Function FS_Toe_MULTI_GROSSMETHOD(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByVal DR_Side As Integer, ByVal i_SP As Integer, ByRef QL() As Double, ByVal Elpass As Double, ByRef ReqToe As Double, ByRef WaterFDR As Double, ByRef WaterFRES As Double, ByRef UseNetWaterMethodB As Boolean, ByRef Mdrive As Double, ByRef Mresist As Double, ByRef MtopDR As Double, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptReportXML As Boolean, ByRef MyXML As MyXML_Result, ByRef UseTotalMethodB As Boolean, ByRef MyWinst As WallInstance, ByRef MyI As ProjectInformation) As Double
        ' does not use water pressures
        ' WaterFDR and WaterFRES are not used for this subroutine

        Dim FS As Double, FSf As Double, FS1 As Double, AR1 As Double, AR2 As Double
        Dim MX As Double, MY As Double, MX_1 As Double, MY_1 As Double
        Dim i As Integer, j As Integer

        Dim iBottom As Integer, n As Integer

        Dim TempY As Double, temp2Str As String


        n = MyW.Nd


        Dim D_Pi_L() As Double
        ' ReDim with n gives indices 0 to n, one slot per node.
        ReDim D_Pi_L(n)

        Dim D_Pi_R() As Double
        ReDim D_Pi_R(n)
        Dim R_Pi_L() As Double
        ReDim R_Pi_L(n)

        Dim R_Pi_R() As Double
        ReDim R_Pi_R(n)


        Dim S_QL() As Double, S_QR() As Double
        ReDim S_QL(n), S_QR(n)

        ' Moments are summed from the pivot node i_SP down to this active wall-bottom node.
        iBottom = Find_iAtEL(MyW, ST.WallBottomActive)

        If OptReportXML Then
            MyXML.Add_SimpleText(" ")
        End If

        If DR_Side = -1 Then
            ' LEFT_SIDE DRIVING ***************************************************************************************************************
            Place_SidePres(MyN, MyW, D_Pi_L, D_Pi_R, Elpass, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)
            ' Resisting pressures are placed for the side opposite DR_Side.
            Place_SidePresRES(MyN, MyW, R_Pi_L, R_Pi_R, Elpass, 1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)


            ' Elpass IS GREATER NOW than the Pi terms active must be considered
            ' ***** ELEV. TOP   To Base *****************************************

            For i = 0 To iBottom
                ' Positive line loads go to S_QL and negative ones to S_QR. Left driving takes
                ' S_QL as driving and S_QR as resisting; the right-driving branch swaps them.
                S_QL(i) = Max(QL(i), 0.0#)
                S_QR(i) = Min(QL(i), 0.0#)

            Next
            MX = Mbot_about_iTOE(i_SP, iBottom, MyW, S_QL, D_Pi_L, D_Pi_R, 0.0#, -1, MyWinst)
            ' Only magnitudes are kept, so the sign convention of Mbot_about_iTOE does not
            ' change FS.
            MX = System.Math.Abs(MX)
            MY = Mbot_about_iTOE(i_SP, iBottom, MyW, S_QR, R_Pi_L, R_Pi_R, 0.0#, 1, MyWinst)
            MY = System.Math.Abs(MY)
        Else
            ' Right_SIDE DRIVING *************************************************************************************************************
            Place_SidePres(MyN, MyW, D_Pi_L, D_Pi_R, Elpass, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)
            Place_SidePresRES(MyN, MyW, R_Pi_L, R_Pi_R, Elpass, -1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)
            For i = 0 To iBottom
                S_QL(i) = Max(QL(i), 0.0#)
                S_QR(i) = Min(QL(i), 0.0#)
            Next

            ' ***** ELEV. TOP   To Excavation Bottom *****************************************

            MX = Mbot_about_iTOE(i_SP, iBottom, MyW, S_QR, D_Pi_L, D_Pi_R, 0.0#, 1, MyWinst)
            MX = System.Math.Abs(MX)
            MY = Mbot_about_iTOE(i_SP, iBottom, MyW, S_QL, R_Pi_L, R_Pi_R, 0.0#, -1, MyWinst)
            MY = System.Math.Abs(MY)

        End If

        ' FS starts at 0. If this block throws before FS is set, the toe search is skipped and
        ' 0 is returned with ReqToe unchanged.
        Try
            ' Mdrive adds MtopDR, the moment above the pivot, but the zero test below checks
            ' MX alone.
            Mdrive = MX + MtopDR
            Mresist = MY
            tempECHO = tempECHO + MySpaceS + "* Calculate wall embedment safety factor based on Driving / Resisting moments" & vbNewLine
            tempECHO = tempECHO + MySpaceS + "* Moments summarized about point (lowest support) at Elevation ELtop = " & System.Math.Round(MyW.EL(i_SP), 3) & MyI.UnitL & vbNewLine
            tempECHO = tempECHO + MySpaceS + "*                                       to bottom Elevation ELbottom = " & System.Math.Round(MyW.EL(iBottom), 3) & MyI.UnitL & vbNewLine
            tempECHO = tempECHO + MySpaceS + "*                            Driving moment below pivot point Mdrive = " & System.Math.Round(MX, 3) & MyI.UnitM & vbNewLine
            tempECHO = tempECHO + MySpaceS + "*                      Resisting moment about pivot point Mresisting = " & System.Math.Round(MY, 3) & MyI.UnitM & vbNewLine

            If OptReportXML Then
                MyXML.Add_SimpleText("Calculate wall embedment safety factor based on driving and resisting moments about pivot point El. " & System.Math.Round(MyW.EL(i_SP), 3) & MyI.UnitL)
                MyXML.Add_SimpleEqual("Moments examined to base elevation of EL", "bottom", "" & System.Math.Round(MyW.EL(iBottom), 3), MyI.UnitL)
                MyXML.Add_SimpleEqual("M", "dr", "" & System.Math.Round(MX, MyI.RoundM), MyI.UnitM & " (driving moment below pivot point)")
                MyXML.Add_SimpleEqual("M", "res", "" & System.Math.Round(MY, MyI.RoundM), MyI.UnitM & " (resisting moment below pivot point)")
                MyXML.Add_SimpleEqual("M", "dr.top", "" & System.Math.Round(MtopDR, MyI.RoundM), MyI.UnitM & "(moment above pivot point)")
                MyXML.Add_TwoParameterAdd("M", "drive", "M", "dr", "M", "dr.top", "" & System.Math.Round(Mdrive, MyI.RoundM), MyI.UnitM & " (total driving moment)")

            End If
            If MX <> 0.0# Then
                FS = Abs(MY / Mdrive)
                tempECHO = tempECHO + MySpaceS + "*    Moment based wall embedment safety factor FSrotation = Mres/Mdr = " & Round(FS, 3) & vbNewLine
                If OptReportXML Then
                    MyXML.Add_TwoParameterFraction("FS", "rotation", "M", "res", "M", "drive", "" & System.Math.Round(FS, 3), " (rotational safety factor)")
                End If
            ElseIf MX = 0.0# And MY <> 0.0# Then
                ' 1000 stands in for an undefined ratio so that this stage does not govern.
                ' The same value is used when both moments are zero.
                FS = 1000
                tempECHO = tempECHO + MySpaceS + "*    Driving moment is zero set safety factor to 1000 so that this stage does not become critical." & vbNewLine
                MyXML.Add_SimpleEqual("Set FS", "rotation", "1000", " since driving moment is zero")
            Else
                FS = 1000
                tempECHO = tempECHO + MySpaceS + "*    Driving moment is zero and resisting moment is zero. Safety factor cannot be calculated." & vbNewLine
                MyXML.Add_SimpleEqual("Set FS", "rotation", "1000", " since driving and resisting moments are zero.")
            End If
        Catch ex As Exception

        End Try
        ' ********** looking for embedment depth below top of support *****************************
        If FS > 0 Then
            ' Each node from the excavation level downward is treated as the wall bottom in
            ' turn. The scan stops at the first node where the resisting moment at least
            ' equals the driving moment.
            For i = MyW.iExc(MyN) To iBottom

                If DR_Side = -1 Then
                    ' LEFT_SIDE DRIVING ***************************************************************************************************************
                    MX = Mbot_about_iTOE(i_SP, i, MyW, S_QL, D_Pi_L, D_Pi_R, 0.0#, -1, MyWinst)
                    MX = System.Math.Abs(MX)
                    MY = Mbot_about_iTOE(i_SP, i, MyW, S_QR, R_Pi_L, R_Pi_R, 0.0#, 1, MyWinst)
                    MY = System.Math.Abs(MY)
                Else
                    ' Right_SIDE DRIVING *************************************************************************************************************
                    ' ***** ELEV. TOP   To Excavation Bottom *****************************************
                    MX = Mbot_about_iTOE(i_SP, i, MyW, S_QR, D_Pi_L, D_Pi_R, 0.0#, 1, MyWinst)
                    MX = System.Math.Abs(MX)
                    MY = Mbot_about_iTOE(i_SP, i, MyW, S_QL, R_Pi_L, R_Pi_R, 0.0#, -1, MyWinst)
                    MY = System.Math.Abs(MY)
                End If
                Try
                    If MX <> 0.0# Then
                        FSf = MY / MX
                    ElseIf MX = 0.0# And MY <> 0.0# Then
                        FSf = 1000
                    Else
                        FSf = 1000
                    End If

                Catch ex As Exception
                End Try
                If FSf >= 1.0# Then
                    ' Depth below the excavation node, e.g. EL(iExc) = −10 and EL(i) = −16
                    ' give 6.
                    ReqToe = MyW.EL(MyW.iExc(MyN)) - MyW.EL(i)

                    ' MX_1 and MY_1 hold the previous node's moments. They start at 0, so the
                    ' first node scanned is never interpolated.
                    If MX_1 <> 0 And i > 0 Then
                        AR1 = MyW.EL(MyW.iExc(MyN)) - MyW.EL(i - 1)
                        FS1 = MY_1 / MX_1
                        ' Refines ReqToe toward FS = 1.0 using the previous depth AR1 with FS1
                        ' and this depth with FSf.
                        TempY = Find_VALinBetweenX(1.0#, FS1, AR1, FSf, ReqToe)
                        ReqToe = TempY
                    End If

                    tempECHO = tempECHO + MySpaceS + "* Required wall embedment for FSrotation determined iteratively, at Elevation.FS1 = " & System.Math.Round(MyW.EL(i), 3) & MyI.UnitL & vbNewLine
                    tempECHO = tempECHO + MySpaceS + "*   Where Moment.res = " & System.Math.Round(MY, 3) & MyI.UnitM & ">= Moment.drive = " & System.Math.Round(MX, 3) & MyI.UnitM & vbNewLine
                    If OptReportXML Then
                        MyXML.Add_SimpleEqual("EL", "FS.rot=1.0", "" & System.Math.Round(MyW.EL(i), 3), MyI.UnitL & " (determined by iteration), with:")
                        MyXML.Add_SimpleEqual("M", "dr.FS1", "" & System.Math.Round(MX, MyI.RoundM), MyI.UnitM & " (driving moment below pivot point)")
                        MyXML.Add_SimpleEqual("M", "res.FS1", "" & System.Math.Round(MY, MyI.RoundM), MyI.UnitM & " (resisting moment below pivot point)")

                        MyXML.Add_SimpleEqual("L", "toe.FSrot=1.0", "" & System.Math.Round(ReqToe, 3), MyI.UnitL & " (approximate required wall embedment for FSrotation=1.0)")
                    End If
                    GoTo FoundToeX
                End If

                MY_1 = MY ' Resisting moment
                MX_1 = MX ' Driving Moment

            Next

            ' −1 marks that no node down to iBottom reached FSf ≥ 1; a found toe jumps past
            ' this line.
            ReqToe = -1.0#
            If OptReportXML Then
                MyXML.Add_SimpleText("Required wall embedment for FSrotation=1 not found.")
            End If

        End If
FoundToeX:
        Return FS

    End Function



    Public Sub Place_SidePres(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef wi() As Double, ByRef wj() As Double, ByVal ELpass As Double, ByVal My_Side As Integer, ByVal DR_Side As Integer, ByVal WaterFDR As Double, ByVal WaterFRES As Double, ByVal UseNetWaterPressureMethodB As Boolean, ByRef UseTotal As Boolean)


        ' UseTotal selects total-stress pressures, otherwise effective; either way wi and wj
        ' are filled.
        If UseTotal = True Then
            Place_SidePres_Total(MyN, MyW, wi, wj, ELpass, My_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterPressureMethodB)
        Else
            Place_SidePres_Effective(MyN, MyW, wi, wj, ELpass, My_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterPressureMethodB)
        End If
    End Sub

End Module
