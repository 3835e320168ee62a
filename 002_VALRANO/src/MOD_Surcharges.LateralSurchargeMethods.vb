' Converts surface surcharges (strips, line loads and a minimum soil surcharge) into lateral
' pressures on a wall's element ends for stage MyN. Each load is first placed on the left or right
' of the wall. Vertical stress is then built at the element ends and turned into lateral pressure
' by Surcharge_ApplySVE_toQ, using a coefficient chosen by the stage's Drive_PressureMethod. Two
' routines follow that path: the elastic strip routine and the CIRIA-style routine. Line loads
' instead get a Ka-scaled triangle written directly. Left-side results go onto left springs with a
' positive sign and right-side results onto right springs with a negative sign, accumulated with
' +=, except the minimum surcharge, which only clamps existing values.
Option Strict Off
Option Explicit On

Partial Module MOD_Surcharges


    Partial Public Class UniformAreaSurcharge
        Public Name As String 'Name for display on the DEEPEX graphics output
        Public IsActive() As Boolean
        Public Z() As Double 'Elevation in system length units
        Public qZ() As Double 'UDL in system force units e.g. kN/m^2
        Public X() As Double 'Horizonatl Plan Location
        Public Y() As Double 'Horizonatl Plan Location
        Public IsPerm As Boolean
        Public Windex As Integer
        Public DetectPath As MOD_NewDrawingFunctions.DetectionPath
    End Class


    ''' <summary>
    ''' Projects a strip down along a line inclined by THETArad from position x. Its vertical load
    ''' is split into bands of the elevation array EL, and each band goes to ApplyToSV with the
    ''' loads at its two bounding surface points. Its own return value is never assigned, so results
    ''' reach the caller only through SVI and SVJ. MySide &lt;= 0 walks surface points toward higher
    ''' X; otherwise it walks toward lower X with the projection term subtracted.
    ''' </summary>
    Public Function IntegrateStripSurchargeDistributionOneDIR(ByRef S1 As MOD_StripSurcharges.Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef xLimL As Double, ByRef xLimR As Double, ByRef THETArad As Double, ByRef ST As MOD_StageClass.Stage,
                                                              ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef EL() As Double,
                                                              ByRef SVI() As Double, ByRef SVJ() As Double, ByRef MySide As Integer) As Double

        ' insert points at bench
        Dim XA(1) As Double
        Dim ZA(1) As Double
        ' XA/ZA start as the two strip ends; InsertStageSurfacePoints may add surface points
        ' between them, so the loops below use GetUpperBound rather than assuming two points.
        XA(0) = S1.X(0) : ZA(0) = S1.Z(0, MyN)
        XA(1) = S1.X(1) : ZA(1) = S1.Z(1, MyN)
        InsertStageSurfacePoints(XA, ZA, ST, S1.X(0), S1.X(1), S1.Z(0, MyN), S1.Z(1, MyN))

        ' A zero-width strip would divide by zero in Load_Slope, so it leaves before that.
        If (S1.X(0) = S1.X(1)) Then
            Exit Function
        End If

        Dim UnitLength As Double = 1
        If (DS.ProjectInfo.UnitSystem > 1) Then
            UnitLength = 0.5
        End If

        Dim Load_Slope As Double, IncrW As Double
        Dim SGL As Double
        Dim zn As Double
        Dim OutX As Double, OutZ As Double
        Dim ELI As Integer
        Dim LoadVert As Double
        Dim LoadVerti As Double

        ' Intensity varies linearly along X: qZ 10 at X 0 and 20 at X 4 give a slope of 2.5, so X
        ' 2 carries 15.
        Load_Slope = (S1.qZ(1, MyN) - S1.qZ(0, MyN)) / (S1.X(1) - S1.X(0))
        ' only one side assume
        IncrW = 10 'initial increment for search step

        ' SGL is the elevation change per unit of horizontal distance along the projection; at 45
        ' degrees it is -1, so on the left-side branch a surface point 3 units left of x maps to 3
        ' units below it.
        SGL = -Math.Tan(THETArad)

        ' n starts at this last index and only decreases, since each accepted band needs ELI < n.
        Dim nWt As Integer = EL.GetUpperBound(0)


        If (MySide <= 0) Then

            '----IMPLEMENT WITH POINT OF INCIDENCE INCLUDED------------------

            Dim nXA As Integer = XA.GetUpperBound(0)
            Dim n As Integer
            Dim I1 As Integer

            Dim UPPERLAYER As Double
            Dim ChekLIMsINdex As Integer

            Dim Upperpoint As NODE

            ' Casts the inclined line from (x, EL(nWt)) onto the surface polyline. On a hit, the
            ' first band runs from the top index down to the projection of the surface point just
            ' past the hit, loaded from the hit value to that point's value.
            If Path_Vector_Intesect(XA, ZA, OutX, OutZ, -THETArad, x, EL(nWt)) Then
                Dim XLI As Integer = 0
                For jN = 0 To nXA
                    ' XLI ends one past the first surface point at or beyond OutX, so I1 = XLI - 1
                    ' is that point.
                    If XA(jN) >= OutX Then XLI = jN + 1 : Exit For
                Next
                n = nWt
                UPPERLAYER = EL(n)

                LoadVert = S1.qZ(0, MyN) + (OutX - S1.X(0)) * Load_Slope

                I1 = XLI - 1

                zn = ZA(I1) + SGL * (x - S1.X(I1))

                LoadVerti = S1.qZ(0, MyN) + (XA(I1) - S1.X(0)) * Load_Slope

                ELI = Find_iAtEL(EL, zn)


                ' A band is taken only when its index is valid and strictly below n, which stops
                ' bands overlapping; n, UPPERLAYER and LoadVert then become the top of the next
                ' band.
                If ELI >= 0 And ELI < n Then

                    ApplyToSV(ELI, n, SVI, SVJ, LoadVerti, LoadVert, EL)
                    ChekLIMsINdex = I1 ' needs to be starst from downstream side to stop double inclusion of load between intersect

                    n = ELI
                    UPPERLAYER = zn
                    LoadVert = LoadVerti
                End If
            Else
                ' No hit: the projection starts from the first strip end with load qZ(0).
                I1 = 0
                UPPERLAYER = ZA(I1) + SGL * (x - S1.X(I1))

                n = Find_iAtEL(EL, UPPERLAYER)
                ChekLIMsINdex = 0
                LoadVert = S1.qZ(0, MyN)

                ' A negative index from Find_iAtEL triggers a second cast at PI - THETArad. If
                ' that also misses, n stays negative and no band is ever accepted, because ELI >=
                ' 0 and ELI < n cannot both hold.
                If n < 0 Then
                    Upperpoint.X = x
                    Upperpoint.Y = EL(nWt)
                    Upperpoint.Z = EL(nWt)

                    Dim Xn As Integer = XA.GetUpperBound(0)
                    Dim XP(Xn) As Dpoint
                    For iX = 0 To nXA
                        XP(iX).X = XA(iX)
                        XP(iX).Y = ZA(iX)
                    Next

                    Dim nL As List(Of NODE)
                    Dim WallWidthTHT As Double = (Math.PI - THETArad)

                    nL = VectorSurfaceLineIntersect(Upperpoint, WallWidthTHT, XP, False)

                    If nL.Count > 0 Then
                        n = nWt
                        ' Load at the hit point, interpolated linearly between the two strip ends.
                        LoadVert = S1.qZ(0, MyN) + ((S1.qZ(1, MyN) - S1.qZ(0, MyN)) * (nL(0).X - S1.X(0)) / (S1.X(1) - S1.X(0)))
                    End If

                End If
            End If


            ' Walks the remaining points toward higher X, each closing a band from its projected
            ' index up to the current n.
            If (ChekLIMsINdex < nXA) Then
                For N1 = ChekLIMsINdex To nXA - 1

                    Dim jN1 As Integer = N1 + 1
                    zn = ZA(jN1) + SGL * (x - XA(jN1))
                    LoadVerti = S1.qZ(0, MyN) + ((XA(jN1) - S1.X(0)) * Load_Slope)
                    ELI = Find_iAtEL(EL, zn)
                    If ELI >= 0 And ELI < n Then

                        ApplyToSV(ELI, n, SVI, SVJ, LoadVerti, LoadVert, EL)


                        n = ELI
                        UPPERLAYER = zn
                        LoadVert = LoadVerti
                    End If
                Next
            End If
        Else
            ' Mirror of the branch above for the other side: the projection term is subtracted and
            ' the walk later runs toward lower X.
            Dim nXA As Integer = XA.GetUpperBound(0)
            Dim n As Integer
            Dim I1 As Integer

            Dim UPPERLAYER As Double
            Dim ChekLIMsINdex As Integer

            Dim Upperpoint As NODE

            If Path_Vector_Intesect(XA, ZA, OutX, OutZ, -THETArad, x, EL(nWt)) Then
                'CALCULATE FROM THE LEFT SIDE
                Dim XLI As Integer = 0
                For jN = 0 To nXA
                    If XA(jN) >= OutX Then XLI = jN + 1 : Exit For
                Next

                n = nWt
                UPPERLAYER = EL(nWt)

                LoadVert = S1.qZ(0, MyN) + (OutX - S1.X(0)) * Load_Slope

                I1 = XLI - 1
                zn = ZA(I1) - SGL * (x - S1.X(I1))

                LoadVerti = S1.qZ(0, MyN) + (XA(I1) - S1.X(0)) * Load_Slope

                ELI = Find_iAtEL(EL, zn)

                If ELI >= 0 And ELI < n Then

                    ApplyToSV(ELI, n, SVI, SVJ, LoadVerti, LoadVert, EL)
                    ChekLIMsINdex = I1

                    n = ELI
                    UPPERLAYER = UPPERLAYER
                    LoadVert = LoadVerti
                End If
            Else
                ' NO INTERSECT ON LINE - 
                'USE ANGLED VERSION
                I1 = 1
                ' Without a hit, projection starts from index 1 with load qZ(1), the second strip
                ' end when no surface points were inserted.
                UPPERLAYER = ZA(I1) - SGL * (x - S1.X(I1))
                n = Find_iAtEL(EL, UPPERLAYER)
                ChekLIMsINdex = 1
                LoadVert = S1.qZ(1, MyN)

                If n < 0 Then
                    Upperpoint.X = x
                    Upperpoint.Y = EL(nWt)
                    Upperpoint.Z = EL(nWt)


                    Dim Xn As Integer = XA.GetUpperBound(0)
                    Dim XP(Xn) As Dpoint
                    For iX = 0 To nXA
                        XP(iX).X = XA(iX)
                        XP(iX).Y = ZA(iX)
                    Next

                    Dim nL As List(Of NODE)
                    ' Unlike the other branch, this fallback cast uses THETArad itself with the
                    ' flag set to True.
                    nL = VectorSurfaceLineIntersect(Upperpoint, THETArad, XP, True)

                    If nL.Count > 0 Then
                        n = nWt
                        LoadVert = S1.qZ(0, MyN) + ((S1.qZ(1, MyN) - S1.qZ(0, MyN)) * (nL(0).X - S1.X(0)) / (S1.X(1) - S1.X(0)))
                    End If

                End If


            End If


            ' Walks back from ChekLIMsINdex to index 0, each step projecting the next lower-X
            ' point and closing a band up to the current n.
            If ChekLIMsINdex > 0 Then

                For N1 = ChekLIMsINdex To 1 Step -1

                    Dim jN1 As Integer = N1 - 1

                    zn = ZA(jN1) - SGL * (x - S1.X(jN1))
                    ELI = Find_iAtEL(EL, zn)

                    LoadVerti = S1.qZ(0, MyN) + ((XA(jN1) - S1.X(0)) * Load_Slope)

                    If ELI >= 0 And ELI < n Then

                        ApplyToSV(ELI, n, SVI, SVJ, LoadVerti, LoadVert, EL)

                        ' Changing ChekLIMsINdex here does not alter the For range, whose bounds
                        ' were fixed when the loop began.
                        ChekLIMsINdex = jN1
                        n = ELI
                        UPPERLAYER = UPPERLAYER
                        LoadVert = LoadVerti


                    End If


                Next
            End If

        End If

    End Function


    ''' <summary>
    ''' Turns a line load into a triangular lateral pressure on one side of the wall. The band on
    ''' the wall lies between a line at the friction angle (top, ZBL) and one at 45 degrees + phi/2
    ''' (bottom, ZBR). With phi 30 degrees, a load at Z 10 and 2 from the wall gives ZBL = 10 -
    ''' 0.577*2 = 8.85, ZBR = 10 - 1.732*2 = 6.54, H2 = 2.31. Loads between the wall and SurfaceR(0)
    ''' exit.
    ''' </summary>
    Public Sub LineLoad_ApplyToWallWithTriangularDistribution(ByRef L As MOD_LineLoads.LineLoad, ByRef MyW As MOD_WallTemplate.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyN As Integer, ByVal THETAdegV As Double, ByRef MyLF As Double, ByRef OptConsiderSoilPHI As Double, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyWi As MOD_WallTemplate.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim SGN As Double
        Dim Load_Ph_rad As Double

        ' Default angle is the complement of STRIP_BETA of the first strip in the first stage, in
        ' radians.
        Load_Ph_rad = (90 - DS.Staging(0).S(0).STRIP_BETA) * Math.PI / 180

        SGN = 1

        ' When the option is set, the soil friction angle 0.01 below the load replaces it; FR is
        ' used directly as radians.
        If (OptConsiderSoilPHI <> 0) Then
            Dim MySoil As MODsoils.Soil
            MySoil = SoilAt_XYZ(MyN, L.X, L.Z(MyN) - 0.01, DS, P3.Borings(DS.BoringIndex), P3.Soils, tempUserCode, True, DS.UseCustomLineMode, , , P3.Slabs, P3)
            Load_Ph_rad = MySoil.FR
        End If

        Dim SGL As Double
        Dim SGR As Double
        Dim ZBL As Double
        Dim ZBR As Double ' calculate angle for resultant at footing bottom over area beneath it

        SGL = -Math.Tan(Load_Ph_rad)
        SGR = -Math.Tan(Math.PI / 4 + Load_Ph_rad / 2)

        If (L.X < MyW.x) Then
            ZBL = L.Z(MyN) + SGL * (MyW.x - L.X) 'adjust calculated length`
            ZBR = L.Z(MyN) + SGR * (MyW.x - L.X) 'adjust calculated length`
            SGN = -1
        ElseIf (L.X > ST.SurfaceR(0).X) Then
            ZBL = L.Z(MyN) - SGL * (ST.SurfaceR(0).X - L.X) 'adjust calculated length`
            ZBR = L.Z(MyN) - SGR * (ST.SurfaceR(0).X - L.X)
            SGN = 1
        Else
            Exit Sub
            'allow user to use an updated Line Load maybe on both sides
        End If


        ' Nothing to apply when the band top is at or below the active wall bottom.
        If (ZBL <= ST.WallBottomActive) Then Exit Sub


        Dim Surf_Y As Double
        Dim H2 As Double

        ' ZBL is capped at the higher ground surface next to the wall; H2 is taken before the cap
        ' so that, if capping drops ZBL to or below ZBR, ZBR moves down by H2 and the band keeps
        ' its height.
        Surf_Y = Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)
        H2 = ZBL - ZBR
        ZBL = Math.Min(ZBL, Surf_Y)
        'Increase H if larger than difference between bottom and top of wedge mixing surface
        If ZBR >= ZBL Then ZBR = ZBL - H2
        If H2 <= 0 Then Exit Sub


        Dim MyLI As Integer
        Dim MyLJ As Integer
        MyLI = Find_iAtEL(MyW, ZBL)
        ' Indices stop at the wall bottom, but ZBL and ZBR pass unchanged to
        ' LineLoad_TrigPressSpring, so the triangle keeps its full height and only the part above
        ' the bottom is applied.
        If ZBR >= ST.WallBottomActive Then
            MyLJ = Find_iAtEL(MyW, ZBR)
        Else
            MyLJ = Find_iAtEL(MyW, ST.WallBottomActive)
        End If

        Dim ZB As Double

        ZB = (ZBL + ZBR) / 2

        ' -SGN is +1 for the left springs and -1 for the right, matching the sign convention of
        ' Surcharge_ApplySVE_toQ. Both ends of an element use elevation EL(i) but the spring of
        ' their own end.
        If SGN < 0 Then

            For i = MyLI To MyLJ

                MyW.QpresI(i, MyN) += -SGN * MyLF * LineLoad_TrigPressSpring(L.Pz(MyN), ZBL, ZBR, MyW.EL(i), MyW.SpLI(i), MyN, MyWi)

                MyW.QpresJ(i, MyN) += -SGN * MyLF * LineLoad_TrigPressSpring(L.Pz(MyN), ZBL, ZBR, MyW.EL(i), MyW.SpLJ(i), MyN, MyWi)
            Next
        Else
            For i = MyLI To MyLJ

                MyW.QpresI(i, MyN) += -SGN * MyLF * LineLoad_TrigPressSpring(L.Pz(MyN), ZBL, ZBR, MyW.EL(i), MyW.SpRI(i), MyN, MyWi)

                MyW.QpresJ(i, MyN) += -SGN * MyLF * LineLoad_TrigPressSpring(L.Pz(MyN), ZBL, ZBR, MyW.EL(i), MyW.SpRJ(i), MyN, MyWi)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Pressure at MyEL of a triangle between Z1 (top) and Z2 (bottom), zero at both ends and
    ''' peaking at the midpoint with q = 2P*sqrt(Ka)/(Z1 - Z2), so its area is P*sqrt(Ka). With P
    ''' 10, Ka 0.25, Z1 8, Z2 6, q = 5, and at 7.5 the result is 2*0.5/2*5 = 2.5. Elevations outside
    ''' the open range give 0.
    ''' </summary>
    Private Function LineLoad_TrigPressSpring(ByRef P As Double, ByRef Z1 As Double, ByRef Z2 As Double, ByRef MyEL As Double, ByRef SL As ModMain.SoilSpring, ByRef MyN As Integer, ByRef MyW As MOD_WallTemplate.WallInstance) As Double

        LineLoad_TrigPressSpring = 0

        If (MyEL < Z1) Then
            If MyEL <= Z2 Then Exit Function


            Dim DELTA_RAD As Double 'used to set up Spring
            Dim Ka As Double
            Dim q As Double
            Dim F1 As Double
            ' With nonzero wall friction, Coulomb Ka for a vertical back and level ground is used;
            ' otherwise Rankine. Both take this spring's soil friction at stage MyN.
            DELTA_RAD = Return_ActiveWallFrictionDeltaRAD(MyW, SL.Fr(MyN)) 'from wall angle
            If (DELTA_RAD <> 0) Then
                Ka = Coulomb_Ka(SL.Fr(MyN), 0.5 * Math.PI, 0, DELTA_RAD, True, True)
            Else
                Ka = Rankine_Ka(SL.Fr(MyN), True)
            End If
            'Bases upon Traingle Pc =P
            q = 2 * P * Math.Sqrt(Ka) / (Z1 - Z2)
            F1 = 0.5 * (Z1 + Z2)
            If MyEL >= F1 Then


                LineLoad_TrigPressSpring = 2 * (Z1 - MyEL) / (Z1 - Z2) * q


            Else


                LineLoad_TrigPressSpring = 2 * (MyEL - Z2) / (Z1 - Z2) * q


            End If
        End If
    End Function


    ''' <summary>
    ''' Lowers a strip to the depth where 45 degrees + phi/2 lines from its ends reach the wall and
    ''' spreads it over the widened span. It then takes the elastic vertical stress at the wall from
    ''' that equivalent strip and passes it to Surcharge_ApplySVE_toQ. Zero load factor, inactive
    ''' strips and strips on the wall are skipped.
    ''' </summary>
    Public Sub StripSurcharge_ElasticToVerticalThenKa(ByRef S1 As MOD_StripSurcharges.Surcharge, ByRef MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef LF As Double, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils() As MODsoils.Soil, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyWi As MOD_WallTemplate.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If LF = 0 Then Exit Sub
        If S1.IsActive(MyN) = False Then Exit Sub
        If S1.IsOnWall Then Exit Sub

        'here it is a trapiciodal surcharge reduced quick onto one limit
        Dim S2 As New MOD_StripSurcharges.Surcharge
        ' S2 is filled through S1.Copy and then gets new ends and intensities below; S1's fields
        ' are not assigned in this routine.
        S1.Copy(S2, False)

        Dim MyELUBB As Integer = MyW.EL.GetUpperBound(0)
        Dim dVL(MyELUBB), dVR(MyELUBB), dVLI(MyELUBB), dVRI(MyELUBB) As Double

        'NOT A CASE OF A UNIFORM STRIP AT AN ANGLE - CAN BE APPLIED BY THE CALLING CODE TO WARP THE LOAD INTO A RECTANGLE

        Dim MySVIII As MODsoils.Soil
        MySVIII = SoilAt_XYZ(MyN, S1.X(0), S1.Z(0, MyN), DS, MyB, MySoils, tempUserCode, True, DS.UseCustomLineMode, , , P3.Slabs, P3)

        Dim MySVIIdI As MODsoils.Soil
        MySVIIdI = SoilAt_XYZ(MyN, S1.X(1), S1.Z(1, MyN), DS, MyB, MySoils, tempUserCode, True, DS.UseCustomLineMode, , , P3.Slabs, P3)

        ' NOTE: using the strip formulas will increase horizontal pressure due to difference in surcharge between wall and Xmax

        Const AngleBeta As Double = Math.PI / 4

        ' code below is modifed from the calculate uniform offset line loads cals
        Dim Qz0 As Boolean
        Dim XL As Double
        Dim XR As Double
        Dim ZL As Double
        Dim ZR As Double
        Dim Pt As Dpoint
        ' Strip left of the wall: the right end is projected down to the wall line to give ZR, and
        ' the left end to that same level to give XL, so the equivalent strip is level and ends at
        ' the wall.
        If S1.X(1) <= MyW.x Then
            ZR = S1.Z(1, MyN) - Math.Tan(AngleBeta + MySVIIdI.FR / 2) * (MyW.x - S1.X(1))
            XR = MyW.x
            XL = S1.X(0) - (S1.Z(0, MyN) - ZR) / Math.Tan(AngleBeta + MySVIII.FR / 2)
            ZL = ZR
            Qz0 = True
            Pt.X = MyW.x
        Else ' wall is to left of surface
            ' Strip right of the wall: the left end is projected to the right surface start to
            ' give ZL, and the right end is carried out to that level.
            ZL = S1.Z(0, MyN) - Math.Tan(AngleBeta + MySVIII.FR / 2) * (S1.X(0) - MyST.SurfaceR(0).X)
            XL = MyW.x
            XR = S1.X(1) + (S1.Z(1, MyN) - ZL) / Math.Tan(AngleBeta + MySVIIdI.FR / 2)
            ZR = ZL
            Pt.X = MyST.SurfaceR(0).X
        End If
        Dim Ldist As Double
        Ldist = XR - XL
        If ZL <= MyST.WallBottomActive Then Exit Sub

        S2.X(0) = XL : S2.X(1) = XR
        S2.Z(0, MyN) = ZL : S2.Z(1, MyN) = ZR

        ' S2 is reduced to the leftside on the wall if wall is left to right
        S2.qZ(0, MyN) = S1.qZ(0, MyN) * (S1.X(1) - S1.X(0)) / Ldist
        S2.qZ(1, MyN) = S1.qZ(1, MyN) * (S1.X(1) - S1.X(0)) / Ldist

        Dim ELI As Integer
        Dim ELJ As Integer
        ELI = Find_iAtEL(MyW, ZL)

        ELJ = Find_iAtEL(MyW, MyST.WallBottomActive)

        S2.IsSurface = True

        ' Sx is a level ground just above the shifted strip, spanning the real stage's X extents,
        ' so SZ_StripLoad measures depth from the equivalent strip rather than from the real
        ' ground.
        Dim Sx As New MOD_StageClass.Stage()
        ReDim Sx.SurfaceL(1), Sx.SurfaceR(1)
        Sx.SurfaceL(0).X = MyST.SurfaceL(0).X
        Sx.SurfaceL(1).X = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
        Sx.SurfaceL(0).Y = Math.Max(ZL, MyW.EL(ELI)) + 0.00001 ' add a little addition
        Sx.SurfaceL(1).Y = Sx.SurfaceL(0).Y
        Sx.SurfaceR(0).Y = Sx.SurfaceL(0).Y
        Sx.SurfaceR(1).Y = Sx.SurfaceL(0).Y
        Sx.SurfaceR(0).X = MyST.SurfaceR(0).X
        Sx.SurfaceR(1).X = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X

        If (Qz0) Then 'LOADS ON THE WALL


            For i = ELI To ELJ ' CHANGE TO ELJ to allow for vertical Layers
                Pt.Y = MyW.EL(i)
                If i = ELJ Then
                    '''----' only the original load at top of surface is extended behing wall
                    '''----' stripsurcharge shows it applied 1:1

                End If

                dVL(i) = LF * MOD_DeepCalculator.SZ_StripLoad(S2, MyN, Pt, MyW.nPoissonJ(i), True, Sx, MyWi, P3)
                dVRI(i) = LF * MOD_DeepCalculator.SZ_StripLoad(S2, MyN, Pt, MyW.nPoissonI(i), True, Sx, MyWi, P3)
            Next i
            dVRI(ELI) = 0
        Else
            For i = ELI To ELJ
                Pt.Y = MyW.EL(i)
                dVR(i) = LF * MOD_DeepCalculator.SZ_StripLoad(S2, MyN, Pt, MyW.nPoissonJ(i), True, Sx, MyWi, P3)
                dVLI(i) = LF * MOD_DeepCalculator.SZ_StripLoad(S2, MyN, Pt, MyW.nPoissonI(i), True, Sx, MyWi, P3)
            Next i
            dVLI(ELI) = 0
        End If
        Surcharge_ApplySVE_toQ(MyW, MyN, MyST, dVL, dVRI, dVR, dVLI, ELI, ELJ, MyWi)

    End Sub

    ''' <summary>
    ''' Converts the vertical stress at each element end into lateral pressure for indices iST to n
    ''' inclusive: method 1 uses Ko, method 8 uses KaKo with the stage, any other value uses Ka.
    ''' Left-spring values are added and right-spring values subtracted, so the sign carries the
    ''' side.
    ''' </summary>
    Public Sub Surcharge_ApplySVE_toQ(ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer, ByRef MyST As MOD_StageClass.Stage, ByRef SVL() As Double, ByRef SVLI() As Double, ByRef SVR() As Double, ByRef SVRI() As Double, ByRef iST As Integer, ByRef n As Integer, ByRef MyWi As MOD_WallTemplate.WallInstance)

        If MyST.Drive_PressureMethod = 1 Then 'SVE Actual Lat PaB
            For i = iST To n
                MyW.QpresI(i, MyN) += SurchargeOnSpringFromKoSV(MyW.SpLI(i), MyN, SVLI(i), MyWi)
                MyW.QpresJ(i, MyN) += SurchargeOnSpringFromKoSV(MyW.SpLJ(i), MyN, SVL(i), MyWi)
                MyW.QpresI(i, MyN) += -SurchargeOnSpringFromKoSV(MyW.SpRI(i), MyN, SVRI(i), MyWi)
                MyW.QpresJ(i, MyN) += -SurchargeOnSpringFromKoSV(MyW.SpRJ(i), MyN, SVR(i), MyWi)
            Next
        ElseIf MyST.Drive_PressureMethod = 8 Then
            'USE VERTICAL TO LAT PRESSURES Ka then Ko
            For i = iST To n
                MyW.QpresI(i, MyN) += SurchargeOnSpringFromKaKoSV(MyW.SpLI(i), MyN, SVLI(i), MyWi, MyST)
                MyW.QpresJ(i, MyN) += SurchargeOnSpringFromKaKoSV(MyW.SpLJ(i), MyN, SVL(i), MyWi, MyST)
                MyW.QpresI(i, MyN) += -SurchargeOnSpringFromKaKoSV(MyW.SpRI(i), MyN, SVRI(i), MyWi, MyST)
                MyW.QpresJ(i, MyN) += -SurchargeOnSpringFromKaKoSV(MyW.SpRJ(i), MyN, SVR(i), MyWi, MyST)
            Next

        Else
            For i = iST To n
                MyW.QpresI(i, MyN) += SurchargeOnSpringFromKaSV(MyW.SpLI(i), MyN, SVLI(i), MyWi)
                MyW.QpresJ(i, MyN) += SurchargeOnSpringFromKaSV(MyW.SpLJ(i), MyN, SVL(i), MyWi)
                MyW.QpresI(i, MyN) += -SurchargeOnSpringFromKaSV(MyW.SpRI(i), MyN, SVRI(i), MyWi)
                MyW.QpresJ(i, MyN) += -SurchargeOnSpringFromKaSV(MyW.SpRJ(i), MyN, SVR(i), MyWi)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Manges the process of applying the vertical layer of surcharge to lateral pressures
    ''' </summary>
    Public Sub SurchargeApplyLateralFromVertical(ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer, ByRef ST As MOD_StageClass.Stage, ByRef SVLI() As Double, ByRef SVLJ() As Double, ByRef SVRI() As Double, ByRef SVRJ() As Double, ByRef MyWi As MOD_WallTemplate.WallInstance)
        ' Covers every element index and reorders the arrays so the J arrays feed the plain
        ' SVL/SVR parameters.
        Surcharge_ApplySVE_toQ(MyW, MyN, ST, SVLJ, SVLI, SVRJ, SVRI, 0, MyW.EL.GetUpperBound(0), MyWi)
    End Sub

    ''' <summary>
    ''' Applies a strip by a depth-band method. FootLen (near edge to wall) and the strip width set
    ''' depths Pn and Mt below the near edge, and Mb is spread into the SV arrays between them
    ''' before conversion over the whole wall. X(1) is the near edge for a strip left of the wall; a
    ''' strip whose X(0) lies right of it uses X(0) and measures from SurfaceR(0).
    ''' </summary>
    Public Sub StripSurcharge_CiriaSP95_1993_MEthod(ByRef MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef ST As MOD_StageClass.Stage, ByRef S As MOD_StripSurcharges.Surcharge, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MySoils() As MODsoils.Soil, ByRef LF As Double, ByRef MyWi As MOD_WallTemplate.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim XL As Double

        Dim ZL As Double
        Dim ZR As Double

        Dim qL As Double
        Dim qR As Double

        XL = S.X(1) : ZL = S.Z(1, MyN) : ZR = S.Z(0, MyN)
        qL = S.qZ(1, MyN) : qR = S.qZ(0, MyN)

        Dim Pn As Double
        Dim FootLen As Double
        Dim Mt As Double
        Dim Mb As Double
        Dim XW As Double
        Dim Delta As Double
        Dim qBL As Double
        Dim Side As Integer

        Delta = Math.Abs(S.X(1) - S.X(0))
        Side = -1
        XW = MyW.x
        qBL = S.qZ(1, MyN)

        If (S.X(0) > MyW.x) Then
            XL = S.X(0) : ZL = S.Z(0, MyN) : ZR = S.Z(1, MyN)
            qBL = S.qZ(0, MyN)
            XW = ST.SurfaceR(0).X
            Side = 1
            qL = S.qZ(0, MyN)
            qR = S.qZ(1, MyN)
        End If
        FootLen = Math.Abs(XW - XL)

        Dim MySVII As MODsoils.Soil
        ' Soil is sampled 0.01 beneath the near edge rather than on the surface line.
        MySVII = DS.SoilAt_XYZ_DS(MyN, XL, ZL - 0.01, MySoils, tempUserCode, True, , , P3.Slabs, P3.Borings, P3)


        Dim MyF1 As New MOD_Footings.Footing(False)

        Pn = MyF1.CIRIA_METHOD_depthA(FootLen, MySVII.FR)
        ' A sloping strip shortens the width by the elevation difference times cos(45 degrees +
        ' phi/2), floored at 0.1: width 3, ZR - ZL = 1, phi 30 degrees gives 2.5; a far end lower
        ' than the near end lengthens it.
        If ZL <> ZR Then
            Delta = Delta - (ZR - ZL) * Math.Cos(Math.PI / 4 + MySVII.FR / 2)
            If Delta < 0.1 Then Delta = 0.1
        End If
        Mt = MyF1.CIRIA_METHOD_depthCD(FootLen, Delta, MySVII.FR)

        'the second pass of the calculation using zetat
        Mb = MyF1.CIRIA_Pn_Footing_Svo(qBL, FootLen, Delta, Pn, Mt, MySVII.FR)

        ' adjust load factor for each Load id LF is not 1-
        If LF <> 1 Then Mb = Mb * LF

        Dim ZI As Double, ZJ As Double
        ' Band top and bottom elevations, measured down from the near edge.
        ZI = ZL - Pn 'THETA_FB_LEN
        ZJ = ZL - Mt

        Dim Zg As Double
        Zg = DS.GroundElev(MyN, Side)

        Dim IJUB1 As Integer = MyW.EL.GetUpperBound(0)
        Dim SVLI(IJUB1), SVLJ(IJUB1), SVRI(IJUB1), SVRJ(IJUB1) As Double

        ' Equal end intensities use the uniform form of CIRIA_SetSVinc, otherwise both intensities
        ' are passed; only the arrays of the loaded side are filled.
        If (qL = qR) Then
            If Side > 0 Then
                MyF1.CIRIA_SetSVinc(MyW, SVRI, SVRJ, ZI, ZJ, Mb)
            Else
                MyF1.CIRIA_SetSVinc(MyW, SVLI, SVLJ, ZI, ZJ, Mb)
            End If

        Else
            If Side > 0 Then
                MyF1.CIRIA_SetSVinc(MyW, SVRI, SVRJ, ZI, ZJ, Mb, qL, qR)
            Else
                MyF1.CIRIA_SetSVinc(MyW, SVLI, SVLJ, ZI, ZJ, Mb, qL, qR)
            End If

        End If
        SurchargeApplyLateralFromVertical(MyW, MyN, ST, SVLI, SVLJ, SVRI, SVRJ, MyWi)
    End Sub

    ''' <summary>
    ''' Enforces a minimum lateral surcharge from the driving side's surface node to the excavation
    ''' node. It equals the soil weight of a height of 3 length units (0.9144 when UnitSystem &gt;
    ''' 1) converted by Ka. Existing pressures are only raised in size: Max on the left, where they
    ''' are positive, and Min with the negated value on the right.
    ''' </summary>
    Public Sub NYC_DEP_MinSurcharge(ByRef ST As MOD_StageClass.Stage, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MySoils() As MODsoils.Soil, ByRef MyWi As MOD_WallTemplate.WallInstance)
        Dim GSurc As Double

        GSurc = 3
        If MyI.UnitSystem > 1 Then
            GSurc = GSurc * 0.3048
        End If
        Dim iSurc As Integer
        iSurc = Find_iSur(MyW, ST)
        ' A negative surface index is clamped to 0 so the spring lookups stay in range.
        If iSurc < 0 Then iSurc = 0
        Dim WallSoilIndex As Integer
        WallSoilIndex = 1
        ' Soil comes from the J spring at the surface index on the driving side; a DR_Side outside
        ' -1 to 1 keeps index 1.
        Select Case ST.DR_Side
            Case -1, 0
                WallSoilIndex = MyW.SpLJ(iSurc).SoilIndex(MyN)
            Case 1
                WallSoilIndex = MyW.SpRJ(iSurc).SoilIndex(MyN)
        End Select

        Dim SVL As Double

        ' Unit weight gd times the height times ConvG gives the one vertical stress SVL used at
        ' every node.
        SVL = MySoils(WallSoilIndex).gd * GSurc * MyI.ConvG

        Dim iExc As Integer
        iExc = Find_iExc(MyW, ST)
        Dim ExcavationElev As Double
        ExcavationElev = ST.GetExcavationLevel()
        Dim iSur As Integer

        ' Applied only when the excavation level is at or below the active wall top.
        If ExcavationElev <= ST.WallTopActive Then

            If ST.DR_Side <= 0 Then
                'lateral Left

                MyW.QpresJ(iSurc, MyN) = Math.Max(MyW.QpresJ(iSurc, MyN), SurchargeOnSpringFromKaSV(MyW.SpLJ(iSurc), MyN, SVL, MyWi))

                For iSur = iSurc + 1 To iExc - 1
                    MyW.QpresI(iSur, MyN) = Math.Max(MyW.QpresI(iSur, MyN), SurchargeOnSpringFromKaSV(MyW.SpLI(iSur), MyN, SVL, MyWi))
                    MyW.QpresJ(iSur, MyN) = Math.Max(MyW.QpresJ(iSur, MyN), SurchargeOnSpringFromKaSV(MyW.SpLJ(iSur), MyN, SVL, MyWi))
                Next
                MyW.QpresI(iExc, MyN) = Math.Max(MyW.QpresI(iExc, MyN), SurchargeOnSpringFromKaSV(MyW.SpLI(iExc), MyN, SVL, MyWi))
            Else
                ' lateral Right

                MyW.QpresJ(iSurc, MyN) = Math.Min(MyW.QpresJ(iSurc, MyN), -SurchargeOnSpringFromKaSV(MyW.SpRJ(iSurc), MyN, SVL, MyWi))

                For iSur = iSurc + 1 To iExc - 1
                    MyW.QpresI(iSur, MyN) = Math.Min(MyW.QpresI(iSur, MyN), -SurchargeOnSpringFromKaSV(MyW.SpRI(iSur), MyN, SVL, MyWi))
                    MyW.QpresJ(iSur, MyN) = Math.Min(MyW.QpresJ(iSur, MyN), -SurchargeOnSpringFromKaSV(MyW.SpRJ(iSur), MyN, SVL, MyWi))
                Next
                MyW.QpresI(iExc, MyN) = Math.Min(MyW.QpresI(iExc, MyN), -SurchargeOnSpringFromKaSV(MyW.SpRI(iExc), MyN, SVL, MyWi))

            End If
        End If


    End Sub

End Module
