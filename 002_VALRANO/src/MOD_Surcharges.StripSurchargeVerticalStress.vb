Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.CompilerServices
Imports System
Partial Module MOD_Surcharges

    ''' <summary>
    ''' Adds the vertical stress from every strip surcharge active in stage MyN to SVL (left of the
    ''' wall) and SVR (right), one value per wall elevation in MyW.EL.
    ''' </summary>
    Public Sub StripSurcharges_ApplyToVerticalStresses(ByRef S1() As Surcharge, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef SVL() As Double, ByRef SVR() As Double _
            , ByRef THETArad As Double, ByRef XlimLglobal As Double, ByRef XlimRglobal As Double, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef tempECHO As String, ByRef DR_Side As Integer _
            , ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef MySpaceS As String)

        Dim i As Integer
        Dim nSVL As Integer
        Dim nSVR As Integer
        Dim nEL As Integer
        Dim myLF As Double
        If S1 Is Nothing Then Exit Sub
        ' An empty surcharge array leaves SVL and SVR untouched.
        If S1.GetUpperBound(0) < 0 Then Exit Sub
        nSVL = SVL.GetUpperBound(0)
        nSVR = SVR.GetUpperBound(0)
        nEL = MyW.EL.GetUpperBound(0)
        ' ReDim without Preserve clears the array, so a size mismatch with MyW.EL throws away any
        ' stress already accumulated and restarts from zero.
        If Not nSVL = nEL Then ReDim SVL(nEL)
        If Not nSVR = nEL Then ReDim SVR(nEL)
        For i = 0 To S1.GetUpperBound(0)
            If S1(i).IsActive(MyN) Then
                myLF = LoadFactor_StripSurcharge(MyN, S1(i), i, DS, ST, TempUserCode, SoilCase1, tempECHO, DR_Side, UseStandardFactorB, StandardFactor, MySpaceS, False, Nothing)
                StripSurcharge_ApplyToVerticalStress(S1(i), MyW, ST, DS, MyN, XlimLglobal, XlimRglobal, SVL, SVR, THETArad, myLF)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Spreads one strip onto the side of the wall it lies on and adds the result to that side's
    ''' array, only at nodes active in stage MyN.
    ''' </summary>
    Public Sub StripSurcharge_ApplyToVerticalStress(ByRef S1 As Surcharge, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef XlimLglobal As Double, ByRef XlimRglobal As Double, ByRef SVL() As Double, ByRef SVR() As Double, ByRef THETArad As Double, ByRef MyLF As Double)

        Dim i As Integer
        Dim Kq As Double
        Dim THETArad1 As Double
        Dim xlimL As Double
        Dim xlimR As Double
        Dim Qx As Double
        ' Local copies, because the parameters are ByRef and the limits are changed below; editing
        ' them directly would change the caller's values.
        THETArad1 = THETArad
        xlimL = XlimLglobal
        xlimR = XlimRglobal
        ' Rounded to 4 decimals so a strip ending exactly at the wall counts as left despite
        ' floating-point noise.
        If System.Math.Round(S1.X(1), 4) <= System.Math.Round(MyW.x, 4) Then
            'the surcharge is on the left side

            If S1.X(1) < XlimLglobal Then Exit Sub
            xlimR = MyW.x
            ' The limit is widened to the strip's own far edge so the strip itself is never cut
            ' off.
            xlimL = System.Math.Min(xlimL, S1.X(0))
            For i = 0 To MyW.EL.GetUpperBound(0)
                If MyW.SpLJ(i).IsActive(MyN) Then
                    Qx = DistributeSurchargeAtXZ(S1, MyN, MyW.x, MyW.EL(i), ST, DS, xlimL, xlimR, THETArad1, MyLF)
                    SVL(i) += Qx
                End If
            Next i
        Else
            'the surcharge is at the right side
            If S1.X(0) > XlimRglobal Then Exit Sub
            ' Right-side stresses are measured at the first right surface point, the right face of
            ' the wall, not at MyW.x.
            xlimL = ST.SurfaceR(0).X
            xlimR = System.Math.Max(xlimR, S1.X(1))
            For i = 0 To MyW.EL.GetUpperBound(0)
                If MyW.SpRJ(i).IsActive(MyN) Then
                    Qx = DistributeSurchargeAtXZ(S1, MyN, ST.SurfaceR(0).X, MyW.EL(i), ST, DS, xlimL, xlimR, THETArad1, MyLF)
                    SVR(i) += Qx
                End If
            Next i
        End If
    End Sub


    Public Function DistributeSurchargeAtXZ(ByRef S1 As Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef Z As Double, ByRef ST As Stage, ByRef DS As DesignSection, ByRef xLimL As Double, ByRef xLimR As Double _
      , ByRef THETArad As Double, ByRef LF As Double) As Double
        '07/05/2016
        'í109 w C15 procedura korzysta z ST
        Dim thetaZX As Double

        ' A zero load factor returns 0 without evaluating the distribution.
        If LF = 0 Then Exit Function
        ' convert the strip surcharge on stage surface
        If S1.IsActive(MyN) Then
            ' Surcharges on the wall itself add nothing to the soil stresses here.
            If S1.IsOnWall Then Exit Function
            DistributeSurchargeAtXZ = DistributeVerticalSurchageAtXZspecial(S1, MyN, x, Z, THETArad, xLimL, xLimR)

            DistributeSurchargeAtXZ = DistributeSurchargeAtXZ * LF

        End If
    End Function

    ''' <summary>
    ''' True when every surface point with X inside [xL, xR] lies at elevation z (4-decimal
    ''' rounding); also True when no point falls inside.
    ''' </summary>
    Public Function StageSurfacePointsAreHorizontal(ByRef S() As Dpoint, ByRef xL As Double, ByRef xR As Double, ByRef z As Double) As Boolean

        Dim i As Integer
        StageSurfacePointsAreHorizontal = True
        For i = 0 To S.GetUpperBound(0)
            If PointIsWithin(S(i).X, xL, xR) = True Then
                If Not System.Math.Round(S(i).Y, 4) = System.Math.Round(z, 4) Then StageSurfacePointsAreHorizontal = False

            End If
        Next

    End Function
    ''' <summary>
    ''' Both bounds are inclusive.
    ''' </summary>
    Public Function PointIsWithin(ByVal x As Double, ByRef xL As Double, ByRef xR As Double) As Boolean
        PointIsWithin = True
        If x < xL Or x > xR Then PointIsWithin = False
    End Function

    ''' <summary>
    ''' Spreads a uniform load q on [xL, xR] at elevation Zb over the restricted effective length at
    ''' (x, Z), keeping the total force.
    ''' </summary>
    Public Function DistributeVerticalSurchargeAtXZ(ByRef q As Double, ByRef xL As Double, ByRef xR As Double, ByRef Zb As Double, ByRef x As Double, ByRef Z As Double, ByRef xLimL As Double, ByRef xLimR As Double _
            , ByRef THETArad As Double) As Double

        Dim pL As Double
        ' This procedure is used to calculate :
        ' the load on a wall made by a uniform vertical surcharge
        ' split into two separated strip load
        ' applied at specific xy point to the right of a wall
        '                               to the left of a wall

        If Math.Abs(xL - xR) = 0 Then Exit Function
        pL = EffectiveLengthAtElevationRestricted(xL, xR, Zb, x, Z, xLimL, xLimR, THETArad)
        If pL = 0 Then Exit Function
        ' Force over the spread width, e.g. q = 20 on a width of 1 spread over pL = 4 gives 5.
        DistributeVerticalSurchargeAtXZ = q * Math.Abs(xR - xL) / pL

    End Function
    Public Function DistributeVerticalSurchageAtXZspecial(ByRef S As Surcharge, ByRef MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef THETArad As Double, ByRef XlimL As Double, ByRef XlimR As Double) As Double

        Dim L0 As Double 'fictive uniformly loaded Length
        Dim Z0rat As Double 'Z ratio -  between 0 and 1
        'L0 is recalculated unde X, and acts in the strip between
        'S.X(0) and S.X(1) with linear distribution between S.qz(0) and S.qz(1)

        'L0 and Z0rat will depend on Z (local uplift)
        If Math.Abs(S.X(1) - S.X(0)) = 0 Then
            Exit Function
        End If

        L0 = EffectiveBaseLengthAtElevation(S, MyN, X, Z, THETArad, XlimL, XlimR, True, Z0rat)
        If L0 = 0 Then
            Exit Function
        End If

        ' Load is interpolated between qZ(0) and qZ(1) by Z0rat, then the strip force is spread
        ' over L0. Example: qZ = 10 and 20, Z0rat = 0.5, width 2, L0 = 4 gives 15 * 2 / 4 = 7.5.
        DistributeVerticalSurchageAtXZspecial = (Z0rat * (S.qZ(1, MyN) - S.qZ(0, MyN)) + S.qZ(0, MyN)) * (S.X(1) - S.X(0)) / L0

    End Function
    ''' <summary>
    ''' Sums the strip as small rectangles, each spread separately; follows the stage surface when
    ''' the strip is not a surface strip.
    ''' </summary>
    Public Function IntegrateStripSurchargeDistribution(ByRef S1 As Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef z As Double, ByRef xLimL As Double, ByRef xLimR As Double, ByRef THETArad As Double _
            , ByRef ST As Stage, ByRef DS As DesignSection) As Double
        Dim tQx As Double
        Dim Qx As Double
        Dim m As Double
        Dim qxRect As Double
        Dim j As Integer
        Dim I As Integer
        Dim nx As Integer
        Dim dxDefault As Double
        Dim dx As Double
        Dim nxmin As Double
        Dim dz As Double
        Dim zi As Double
        Dim xR As Double
        Dim xi As Double
        Dim pX(1) As Double
        Dim pZ(1) As Double

        pX(0) = S1.X(0)
        pZ(0) = S1.Z(0, MyN)
        pX(1) = S1.X(1)
        pZ(1) = S1.Z(1, MyN)
        If S1.IsSurface = False Then
            ' Replaces pX and pZ with the strip ends plus the stage surface points strictly
            ' between them.
            InsertStageSurfacePoints(pX, pZ, ST, S1.X(0), S1.X(1), S1.Z(0, MyN), S1.Z(1, MyN))
        End If
        If S1.X(0) = S1.X(1) Then Exit Function
        m = (S1.qZ(1, MyN) - S1.qZ(0, MyN)) / (S1.X(1) - S1.X(0))
        dxDefault = 1
        ' Step is 1 for UnitSystem 1 or below, 0.5 above; every segment gets at least 10 pieces.
        If DS.ProjectInfo.UnitSystem > 1 Then dxDefault = 0.5

        nxmin = 10

        For I = 0 To pX.GetUpperBound(0) - 1
            ' With Option Strict Off the Double result is rounded to an Integer, e.g. 3.4 becomes
            ' 3, which the minimum then raises to 10, giving dx = 0.34.
            nx = (pX(I + 1) - pX(I)) / dxDefault

            nx = Math.Max(nx, nxmin)

            dx = (pX(I + 1) - pX(I)) / nx
            dz = (pZ(I + 1) - pZ(I)) / nx
            For j = 0 To nx - 1
                xi = pX(I) + dx * j
                ' Each rectangle is taken at its mid-depth and, on the next line, at its mid-width
                ' load.
                zi = pZ(I) + dz * j + dz * 0.5
                qxRect = S1.qZ(0, MyN) + m * (xi + dx / 2 - S1.X(0))
                xR = xi + dx
                tQx = DistributeVerticalSurchargeAtXZ(qxRect, xi, xR, zi, x, z, xLimL, xLimR, THETArad)
                Qx = Qx + tQx
            Next j

        Next I

        IntegrateStripSurchargeDistribution = Qx

    End Function
    ''' <summary>
    ''' Builds x, y as x1, the surface points strictly between x1 and x2 in increasing order, then
    ''' x2; the caller's arrays are discarded, and the result always has at least two points.
    ''' </summary>
    Public Sub InsertStageSurfacePoints(ByRef x() As Double, ByRef y() As Double, ByRef ST As Stage, ByRef x1 As Double, ByRef x2 As Double, ByRef y1 As Double, ByRef y2 As Double)
        Dim i As Integer
        Dim j As Integer

        ReDim x(0)
        ReDim y(0)
        j = 0
        x(0) = x1
        y(0) = y1

        ' Left when x2 is not beyond the last left surface point, right when x1 is not before the
        ' first right one; otherwise only the two ends are kept.
        If System.Math.Round(x2, 4) <= System.Math.Round(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X, 4) Then
            'left side
            For i = 0 To ST.SurfaceL.GetUpperBound(0)
                If ST.SurfaceL(i).X > x(j) And ST.SurfaceL(i).X < x2 Then
                    j = j + 1
                    ReDim Preserve x(j)
                    ReDim Preserve y(j)
                    x(j) = ST.SurfaceL(i).X
                    y(j) = ST.SurfaceL(i).Y
                End If
            Next
        ElseIf System.Math.Round(x1, 4) >= System.Math.Round(ST.SurfaceR(0).X, 4) Then
            'x1,x2 entirely on the right
            For i = 0 To ST.SurfaceR.GetUpperBound(0)
                If ST.SurfaceR(i).X > x(j) And ST.SurfaceR(i).X < x2 Then
                    j = j + 1
                    ReDim Preserve x(j)
                    ReDim Preserve y(j)
                    x(j) = ST.SurfaceR(i).X
                    y(j) = ST.SurfaceR(i).Y
                End If
            Next
        End If
        j = j + 1
        ReDim Preserve x(j)
        ReDim Preserve y(j)
        x(j) = x2
        y(j) = y2

    End Sub
    Public Function EffectiveLengthAtElevation(ByRef xL As Double, ByRef xR As Double, ByRef Zb As Double, ByRef x As Double, ByRef Z As Double, ByRef xLimL As Double, ByRef xLimR As Double, ByRef THETArad As Double) As Double

        Dim Zsb As Double 'surface elevation at projection on the strip base
        Dim Zsi As Double 'surface elevation under point i
        Dim xp As Double 'projection from i to strip base on the left
        Dim Tg As Double
        'xp = 0 means no available space on the left (ex : strip directly applied on a slab).

        If Z > Zb Then Exit Function

        ' Tg is negative, so the spread lines descend away from the strip edges as |x| grows.
        Tg = -Math.Tan(THETArad)

        If x >= xR Then
            'surcharge on the right, calc x1 on the left
            Zsi = Zb + Tg * (x - xR)
            ' Points above the spread line leaving the near edge get no load.
            If Z > Zsi Then Exit Function
            'calc x1 on the left :
            xp = xL + (Zb - Z) / Tg
            xp = Math.Max(xp, xLimL)
            EffectiveLengthAtElevation = x - xp

        ElseIf x <= xL Then
            'surcharge on the left, calc x1prime on the right
            Zsi = Zb - Tg * (x - xL)
            If Z > Zsi Then Exit Function
            'calc x1 on the right
            xp = xR - (Zb - Z) / Tg
            xp = Math.Min(xp, xLimR)
            EffectiveLengthAtElevation = xp - x
        Else
            Dim xMin As Double
            Dim xMax As Double
            'under the surface

            xMin = xL + (Zb - Z) / Tg
            xMin = Math.Max(xMin, xLimL)
            xMax = xR - (Zb - Z) / Tg
            xMax = Math.Min(xMax, xLimR)
            ' Each edge spreads outward by (Zb - Z) / |Tg|, e.g. xL = 0, xR = 2, depth 1 and Tg =
            ' -1 give -1 to 3, length 4, before the limits clip it.
            EffectiveLengthAtElevation = Math.Abs(xMin - xMax)

        End If
    End Function
    Public Function EffectiveLengthAtElevationRestricted(ByRef xL As Double, ByRef xR As Double, ByRef Zb As Double, ByRef x As Double, ByRef Z As Double, ByRef xLimL As Double, ByRef xLimR As Double _
            , ByRef THETArad As Double) As Double

        Dim Zsb As Double 'surface elevation at projection on the strip base
        Dim Zsi As Double 'surface elevation under point i
        Dim xp As Double 'projection from i to strip base on the left
        Dim Tg As Double
        'xp = 0 means no available space on the left (ex : strip directly applied on a slab).
        If Z > Zb Then Exit Function

        Tg = -Math.Tan(THETArad)

        If x >= xR Then
            'surcharge on the right, calc x1 on the left
            Zsi = Zb + Tg * (x - xR)
            If Z > Zsi Then Exit Function
            'calc x1 on the left :
            xp = xL - (x - xR)
            xp = Math.Max(xp, xLimL)
            EffectiveLengthAtElevationRestricted = x - xp
        ElseIf x <= xL Then
            'surcharge on the left, calc x1prime on the right
            Zsi = Zb - Tg * (x - xL)
            If Z > Zsi Then Exit Function
            'calc x1 on the right
            xp = xR + (xL - x)
            xp = Math.Min(xp, xLimR)
            EffectiveLengthAtElevationRestricted = xp - x
        Else
            'x follow within the base :
            Dim xMin As Double
            Dim xMax As Double
            'under the surface
            xMin = xL + (Zb - Z) / Tg
            xMin = Math.Max(xMin, xLimL)
            xMax = xR - (Zb - Z) / Tg
            xMax = Math.Min(xMax, xLimR)
            EffectiveLengthAtElevationRestricted = Math.Abs(xMin - xMax)
        End If
    End Function
    ''' <summary>
    ''' Returns the width L0 over which the strip force is spread at (x, Z) and sets Z0rat for
    ''' interpolating the load; returns 0 when the point is outside the spread zone.
    ''' </summary>
    Public Function EffectiveBaseLengthAtElevation(ByRef S As Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef Z As Double, ByRef THETArad As Double, ByRef XlimL As Double, ByRef XlimR As Double, ByVal OptLimitAt2ndProjection As Boolean, ByRef Z0rat As Double) As Double
        '2016-04-08T
        Dim Tg As Double  'trigo tangent of natural slope angle

        Dim Zb As Double 'surface elevation at projection on the strip base
        Dim Zsi As Double 'surface elevation under point i
        Dim Zp As Double 'elev of point i projected to the slope
        Dim xp As Double 'projection from i to strip base on the left
        Dim xSurch As Double
        'as a response, the calculation delivers the following parameters

        'xp = 0 means no available space on the left (ex : strip directly applied on a slab).

        Tg = -Math.Tan(THETArad)

        If x >= S.X(1) Then
            'surcharge on the right, calc x0 on the left
            If Z > S.Z(1, MyN) Then Exit Function
            ' Elevation of the spread line from the near edge X(1) at x.
            Zb = S.Z(1, MyN) + Tg * (x - S.X(1))
            If Z > Zb Then Exit Function
            'calc x0 on the left :
            xp = S.X(0) - (Zb - S.Z(0, MyN)) / Tg
            xp = Math.Max(xp, XlimL)
            If OptLimitAt2ndProjection = True Then
                'on the Z side project backward
                Zp = Zb + Tg * (x - xp)
                If Z < Zp Then Exit Function
            End If
            Z0rat = (Z - Zp) / (Zb - Zp)
            EffectiveBaseLengthAtElevation = x - xp

        ElseIf x <= S.X(0) Then
            'surcharge on the left, calc x1prime on the right
            If Z > S.Z(0, MyN) Then Exit Function
            Zb = S.Z(0, MyN) - Tg * (x - S.X(0))
            If Z > Zb Then Exit Function
            'calc x1 on the right
            xp = S.X(1) + (Zb - S.Z(1, MyN)) / Tg
            xp = Math.Min(xp, XlimR)

            If OptLimitAt2ndProjection = True Then
                'on the Z side project backward
                Zp = Zb - Tg * (x - xp)
                If Z < Zp Then Exit Function
            End If
            Z0rat = (Z - Zp) / (Zb - Zp)
            EffectiveBaseLengthAtElevation = xp - x

        Else
            'under the surface
            If Z > S.Z(0, MyN) Then Exit Function
            ' Under the strip the base widens on both sides, e.g. width 2, depth 3 and 45 degrees
            ' give 2 + 6 = 8.
            EffectiveBaseLengthAtElevation = S.X(1) - S.X(0) + Math.Abs(2 * (Z - S.Z(0, MyN)) / Tg)

            ' Under the strip the load is interpolated by horizontal position across it.
            Z0rat = (x - S.X(0)) / (S.X(1) - S.X(0))
        End If
    End Function
    Public Sub LineLoad_ApplyToWallWithDistributionAngle(ByRef L As LineLoad, ByRef MyW As WallResults, ByRef ST As Stage, ByRef DS As DesignSection, ByRef MyN As Integer, ByVal THETAdegV As Double, ByRef MyLF As Double _
       , ByRef OptConsiderSoilPHI As Double, ByRef tempUserCode As General_SoilCode, ByRef OptUseElasticToSVE As Boolean, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef OptDistApproach As Integer _
       , ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)
        'X20190611... Considérer une charge linéique comme une surcharge rectangulaire de largeur 0.50m 
        Dim LS As Surcharge


        ' A line load is modelled as a strip of width 0.5 (0.2 when UnitSystem > 1) with intensity
        ' Pz / LW, so the total force is kept: Pz = 10 gives 20 over 0.5.
        Dim LW As Double = 0.5
        If P3.GeneralInfo.UnitSystem > 1 Then
            'convert to english
            LW = 0.2
        End If
        ReDim LS.X(1)
        ReDim LS.Z(1, MyN)
        ReDim LS.qZ(1, MyN)
        ReDim LS.qX(1, MyN)
        ReDim LS.IsActive(MyN)
        LS.IsActive(MyN) = True
        LS.X(0) = L.X - LW / 2
        LS.X(1) = L.X + LW / 2
        ' A strip that would cross the wall is shifted to end at the wall face, keeping its width
        ' LW.
        If L.X < MyW.x Then
            If LS.X(1) > MyW.x Then
                LS.X(1) = MyW.x
                LS.X(0) = MyW.x - LW
            End If
        Else
            If L.X > ST.SurfaceR(0).X Then
                If LS.X(0) < ST.SurfaceR(0).X Then
                    LS.X(0) = ST.SurfaceR(0).X
                    LS.X(1) = ST.SurfaceR(0).X + LW
                End If
            End If
        End If
        LS.qZ(0, MyN) = L.Pz(MyN) / LW
        LS.qZ(1, MyN) = LS.qZ(0, MyN)

        StripSurcharges_ApplyFromVerticalStressAndKa(LS, MyW, ST, DS, MyN, THETAdegV, MyLF, True, OptConsiderSoilPHI _
                                                     , tempUserCode, OptUseElasticToSVE, MySoils, MyB, OptDistApproach, MyWi _
                                                     , P3)
    End Sub

    '-------------------------------------------
    Public Sub StripSurcharge_ApplyToVerticalOneDirection(ByRef S1 As Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef ST As Stage, ByRef DS As DesignSection, ByRef XlimL As Double, ByRef XlimR As Double _
    , ByRef THETAxRad1 As Double, ByRef EL() As Double, ByRef SVLI() As Double, ByRef SVLJ() As Double, ByRef SVRI() As Double _
    , ByRef SVRJ() As Double, ByRef LF As Double, ByRef OptConsiderSoilPHI As Double, ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep)
        'v: 01/03/2016
        'October 2015: finally I decide do do the calculation separately right side or left side
        'because the existing projections will probably differ, 
        ' SURCHARGE 1 : 

        'wall side : S1.X(0) < x
        ' end of surcharge towards the wall : S1.X(1) < x
        ' end of surcharge towards the embankment's atg<ele : S1.X(0) > x

        'controls :
        'the left calculated points must all be on the right side from " x "

        'first, it is calculated for the left side
        'Once done, the same is done for the right side
        'DistributeSurchargeAtXY uses the global x limits
        'DistributeSurchargeAtXY gives the surcharge value at any horizontal projection with THETA 
        'from the left end of the surcharge
        'but the same procedure is applied for the right hand side
        'Parameters : xLimR : limit below
        'xLimL : Limit beyond the surcharge end, but on the adjacent point on the left

        Dim i1 As Integer
        Dim i2 As Integer
        Dim THETAxRad As Double
        Dim m As Double
        Dim Zint(1) As Double
        Dim i As Integer
        Dim n As Integer
        Dim k As Double
        Dim ss As Double
        Dim j As Double

        Dim Zsurf As Double
        Dim pSoil As Soil

        ' Local copy because the angle may be replaced by a friction-based one below; the ByRef
        ' argument stays unchanged.
        THETAxRad = THETAxRad1
        m = -Math.Tan(THETAxRad)


        Dim S As Integer
        S = 1
        n = EL.GetUpperBound(0)
        ' S = -1 means the strip lies entirely left of x.
        If S1.X(1) <= x Then S = -1


        If Not OptConsiderSoilPHI = 0 Then

            If S <= 0 Then
                Zsurf = Y_SurfaceGeneral(MyN, S1.X(1), DS, P3)
                ' Uses the friction angle only when the strip base is no more than 0.1 below the
                ' general surface; soil is sampled 0.1 under the strip edge nearer the wall.
                If S1.Z(1, MyN) - 0.1 < Zsurf Then
                    pSoil = ModMain.SoilAt_XYZ(MyN, S1.X(1), S1.Z(1, MyN) - 0.1, DS, P3.Borings(DS.BoringIndex), P3.Soils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3.Slabs, P3)
                    ' Rankine failure-plane angle 45 degrees + phi/2; FR is taken in radians here.
                    THETAxRad = pSoil.FR / 2 + Math.PI / 4
                End If
            Else
                Zsurf = Y_SurfaceGeneral(MyN, S1.X(0), DS, P3)
                If S1.Z(0, MyN) - 0.1 < Zsurf Then
                    pSoil = ModMain.SoilAt_XYZ(MyN, S1.X(0), S1.Z(0, MyN) - 0.1, DS, P3.Borings(DS.BoringIndex), P3.Soils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3.Slabs, P3)
                    THETAxRad = pSoil.FR / 2 + Math.PI / 4
                End If
            End If
        End If
        m = -Math.Tan(THETAxRad)

        ' ss stays 0 only for a non-surface strip of zero width, which then always goes to
        ' integration.
        If S1.IsSurface = False Then
            If S1.X(0) = S1.X(1) Then
            Else
                ss = 1
            End If
        Else
            ss = 1
        End If
        If ss = 1 Then
            If Not S1.Z(0, MyN) = S1.Z(1, MyN) Then
            Else
                'l'idée : s.X(1) est toujours plus grand que s.X(0)
                If Not S1.qZ(0, MyN) = S1.qZ(1, MyN) Then

                Else


                    ' Fast path only for a horizontal, uniform strip over horizontal stage
                    ' surface: the full qZ is applied between the two projected elevations.
                    If S <= 0 Then
                        'l'idée : s.X(1) est toujours plus grand que s.X(0)
                        Zint(0) = S1.Z(1, MyN) + m * (x - S1.X(1))
                        'missing soil underneath ??
                        If Zint(0) < EL(n) Then Exit Sub

                        If StageSurfacePointsAreHorizontal(ST.SurfaceL, S1.X(0), S1.X(1), S1.Z(0, MyN)) = True Then
                            If StageSurfacePointsAreHorizontal(ST.SurfaceR, S1.X(0), S1.X(1), S1.Z(0, MyN)) = True Then
                                DetermineSurchargeProjections(S1, MyN, x, THETAxRad, XlimL, XlimR, Zint, EL, i1, i2)
                                ApplyToSV(i1, i2, SVLI, SVLJ, S1.qZ(0, MyN) * LF)
                                Exit Sub
                            End If
                        End If
                    Else

                        'l'idée : s.X(1) est toujours plus grand que s.X(0)
                        Zint(0) = S1.Z(0, MyN) - m * (x - S1.X(0))
                        'missing soil underneath ??
                        If Zint(0) < EL(n) Then Exit Sub

                        If StageSurfacePointsAreHorizontal(ST.SurfaceL, S1.X(0), S1.X(1), S1.Z(0, MyN)) = True Then
                            If StageSurfacePointsAreHorizontal(ST.SurfaceR, S1.X(0), S1.X(1), S1.Z(0, MyN)) = True Then
                                DetermineSurchargeProjections(S1, MyN, x, THETAxRad, XlimL, XlimR, Zint, EL, i1, i2)
                                ApplyToSV(i1, i2, SVRI, SVRJ, S1.qZ(0, MyN) * LF)
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            End If
        End If

        If S <= 0 Then
            'this is slow but flexible
            IntegrateStripSurchargeDistributionOneDIR(S1, MyN, x, XlimL, XlimR, THETAxRad, ST, DS, EL, SVLI, SVLJ, S)
        Else
            IntegrateStripSurchargeDistributionOneDIR(S1, MyN, x, XlimL, XlimR, THETAxRad, ST, DS, EL, SVRI, SVRJ, S)
        End If

    End Sub
    ''' <summary>
    ''' Finds node range i1 to i2 on EL (ordered top down) between where the spread lines from the
    ''' near and far edges meet x; a far edge at or beyond the limit extends the range to the
    ''' bottom.
    ''' </summary>
    Private Sub DetermineSurchargeProjections(ByRef S1 As Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef THETAxRad As Double, ByRef XlimL As Double, ByRef XlimR As Double _
        , ByRef Zint() As Double, ByRef EL() As Double, ByRef i1 As Integer, ByRef i2 As Integer)
        Dim i As Integer
        Dim m As Double
        m = -Math.Tan(THETAxRad)



        Dim S As Integer
        S = 1
        i = EL.GetUpperBound(0)
        If S1.X(1) <= x Then
            Zint(0) = S1.Z(1, MyN) + m * (x - S1.X(1))
            Zint(1) = S1.Z(0, MyN) + m * (x - S1.X(0))
            If S1.X(0) <= XlimL Then Zint(1) = EL(i)
            S = -1
        Else
            Zint(0) = S1.Z(0, MyN) - m * (x - S1.X(0))
            Zint(1) = S1.Z(1, MyN) - m * (x - S1.X(1))
            If S1.X(1) >= XlimR Then Zint(1) = EL(i)
        End If
        If Zint(0) <= EL(i) Then
            Exit Sub
        Else
            If Zint(0) >= EL(0) Then
                i1 = 0
            Else
                i1 = Find_iAtEL(EL, Zint(0))
            End If
        End If
        If Zint(1) <= EL(i) Then
            i2 = i
        Else
            i2 = Find_iAtEL(EL, Zint(1))

        End If

    End Sub
    Public Sub ApplyToSV(ByRef i1 As Integer, ByRef i2 As Integer, ByRef SVI() As Double, ByRef SVJ() As Double, ByRef q As Double)

        Dim i As Integer
        SVJ(i1) += q
        For i = i1 + 1 To i2 - 1
            SVI(i) += q
            SVJ(i) += q
        Next i
        SVI(i2) += q
    End Sub
    Public Sub ApplyToSV(ByRef i1 As Integer, ByRef i2 As Integer, ByRef SVI() As Double, ByRef SVJ() As Double, ByRef q1 As Double _
        , ByRef q2 As Double, ByRef EL() As Double)

        Dim i As Integer
        Dim qS As Double
        SVJ(i1) += q1
        qS = 0
        ' Load varies linearly with elevation, e.g. q1 = 10, q2 = 20, EL from 0 to -4 gives 12.5
        ' at -1.
        qS = (q2 - q1) / (EL(i2) - EL(i1))
        For i = i1 + 1 To i2 - 1
            SVI(i) += q1 + qS * (EL(i) - EL(i1))
            SVJ(i) += q1 + qS * (EL(i) - EL(i1))
        Next i
        SVI(i2) += q2
    End Sub

End Module
