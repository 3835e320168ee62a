' Computes lateral earth-pressure results for a wall body stored as a closed polygon of x/y
' vertices. GenerateEquivalentKa_wedge adds the water and ys elevations to the boring's layer
' tops. It runs an active wedge analysis per sublayer and turns the results into per-layer force
' increments, each with an elevation where it acts. RT_FxCalculateMoments sums those increments'
' moments about a pivot elevation. The remaining routines fill surcharge stresses on RT_Line
' points outside the wall, set wall EI at each node from the polygon's horizontal thickness, and
' give gross or net vertical section weights, using SVE_RTneutral for the vertical stress.
Option Explicit On


Imports VALRANO.CBIOS4NET.DeepEx
Imports VALRANO.CBIOS4NET.DeepEx.Convert
Imports VALRANO.VBlas.ZGEEV

Imports System.Math
Imports VALRANO.MOD_3D_Project
Imports TopoMark.Core.Import

Partial Module MOD_RT_WALL
    ''' <summary>
    ''' Returns the sum of the positive force increments FX. It fills RXact, FX and y_FX through
    ''' ByRef and appends a log to tempECHO. Layer boundaries are copied into a local EL array, so
    ''' inserting the water and ys elevations never changes MyB itself.
    ''' </summary>
    Public Function GenerateEquivalentKa_wedge(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tanD As Double, ByRef RXact As Double(), ByRef FX As Double(), ByRef y_FX As Double(), ByRef xs As Double, ByRef ys As Double, ByRef VER_Ndiv As Integer, MyB As Boring, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, DR_Side As Integer, ByRef FZfriction As Double, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseCustomLineMode As Boolean, ByRef FwaterX As Double, ByRef ZwaterX As Double, ByRef OptionIncludeWaterOnSidesB As Boolean, ByRef tempECHO As String, ByRef tempSpace As String, ByRef P3 As Project3D_Deep) As Double
        GenerateEquivalentKa_wedge = 0

        Dim i As Integer, j As Integer
        ' Nlayers starts as the boring count but grows as boundaries are inserted below. Every
        ' array sized from it later uses the enlarged count.
        Dim Nlayers As Integer = MyB.Nlayers
        Dim EL() As Double
        ' EL is used from index 1; element 0 stays at zero and is never read.
        ReDim EL(Nlayers)
        Dim DeltaN As Double
        Dim Y_SurfaceAtXs As Double
        Dim ys_dig As Double
        Dim Yd As Double
        Dim WaterIndex As Integer
        Dim tanD_active As Double
        Dim tanD_passive As Double
        Dim tmpY As Double
        Dim tempSoil As Soil
        Dim t_anD As Double

        Dim Eps As Double = 0.01
        Dim Eps2 As Double = 0.0000001
        Dim y2 As Double
        Dim y3 As Double
        Dim y4 As Double
        Dim y5 As Double
        Dim ELwater As Double
        Dim ya As Double
        Dim yp As Double
        Dim Finclude_side As Double

        '--------------------------------------------------------------------------------------------------------
        'update layers True Elevations
        For i = 1 To Nlayers
            EL(i) = MyB.MyLayers(i).EL
        Next i

        Y_SurfaceAtXs = Y_SurfaceGeneral(MyN, xs, DS, P3)
        Yd = Water_EL(MyN, xs, DS, WaterIndex)
        ELwater = Yd

        ' The water elevation becomes an extra boundary only when it lies below the top layer.
        ' With several layers it is inserted only if strictly between two consecutive tops.
        ' Example: EL = {10, 5, 0} and Yd = 3 gives {10, 5, 3, 0} with Nlayers = 4. A Yd equal to
        ' a top, or below the last top, adds nothing.
        If Nlayers = 1 Then
            If (Yd < EL(1)) Then
                Nlayers = Nlayers + 1
                ReDim Preserve EL(Nlayers)
                EL(Nlayers) = Yd
            End If
        Else
            If (Yd < EL(1)) Then
                For i = 1 To Nlayers - 1
                    If (Yd < EL(i) And Yd > EL(i + 1)) Then
                        Array_InsertPoint(EL, Yd, i + 1)
                        Nlayers = Nlayers + 1
                        Exit For
                    End If
                Next i
            End If
        End If

        ' ys is merged the same way, except that a ys below the last boundary is appended at the
        ' end. Example: EL = {10, 5, 3, 0} and ys = -2 gives {10, 5, 3, 0, -2}. A ys equal to an
        ' existing top adds nothing.
        If Nlayers = 1 Then
            If (ys < EL(1)) Then
                Nlayers = Nlayers + 1
                ReDim Preserve EL(Nlayers)
                EL(Nlayers) = ys
            End If
        Else
            If (ys < EL(1)) Then
                If EL(Nlayers) < ys Then
                    For i = 1 To Nlayers - 1
                        If (ys < EL(i) And ys > EL(i + 1)) Then
                            Array_InsertPoint(EL, ys, i + 1)
                            Nlayers = Nlayers + 1
                            Exit For
                        End If
                    Next i
                Else
                    Nlayers = Nlayers + 1
                    ReDim Preserve EL(Nlayers)
                    EL(Nlayers) = ys
                End If
            End If
        End If

        ' ReDim without Preserve resets every entry to zero. RXact(0) therefore stays 0 and acts
        ' as the baseline for FX(1), and any interval skipped below also keeps 0.
        ReDim RXact(Nlayers)
        Dim ymax As Double = Y_SurfaceAtXs
        Dim ymin As Double = ys
        tanD_active = -1
        Dim JJ As Integer

        JJ = DS.GetNumberOfStages
        ' If the ground surface at xs is above the first layer top, the first interval is
        ' stretched up to the surface.
        EL(1) = Max(EL(1), Y_SurfaceAtXs)

        If Nlayers > 1 Then
            'Calculate RxActBasedOnWaterLayers compared to the normal Ka relative to the layer which wedge makes contact

            For j = 1 To Nlayers - 1

                ' find wedge top Y (Use as top for analysis) Start----- 
                y2 = Max(ymin, EL(j + 1))
                ' Intervals are analysed only if they overlap the band between ys and the surface.
                ' Each interval's bottom is clamped to ys, so no wedge base is placed below ys.
                If (EL(j) > ymin And y2 < ymax) Then
                    tempECHO = tempECHO & tempSpace & tempSpace & "*Start active wedge analysis Layer " & j & _
                               ", Layer top Elevation= " & EL(j) & _
                               ", Bottom Elevation= " & y2 & vbCrLf
                    RXact(j) = Fhorizontal_VsliceSoilWedgeAnalysis(0, tanD, MyN, xs, y2, 20, MyB, MySoiLs, tempUserCode,
                                                               DS, DR_Side, FZFriction, SoilCase1, UseStandardFactorB,
                                                               StandardFactor, UseCustomLineMode, FwaterX, ZwaterX,
                                                               OptionIncludeWaterOnSidesB, P3)

                    tempECHO = tempECHO & tempSpace & tempSpace & "*End active wedge Layer " & j & _
                           ". Total wedge forces with factors RXact = " & Round(RXact(j), 2) & vbCrLf
                End If
                ' find wedge top Y (Use as top for analysis) END----- 
            Next j
        End If
        ' The last interval uses ys itself as the base. When ys was appended as the final
        ' boundary, EL(Nlayers) equals ys, so this block is skipped and RXact(Nlayers) stays 0.
        j = Nlayers
        y2 = ymin
        If (EL(j) > ymin And y2 < ymax) Then
            tempECHO = tempECHO & tempSpace & tempSpace & "*Start active wedge analysis Layer " & j & _
            ": Top elevation= " & ymax & ", Layer top Elevation= " & EL(j) & _
                               ", Bottom Elevation= " & ymin & vbCrLf
            RXact(j) = Fhorizontal_VsliceSoilWedgeAnalysis(0, tanD, MyN, xs, ys, 20, MyB, MySoiLs, tempUserCode,
                                                           DS, DR_Side, FZFriction, SoilCase1, UseStandardFactorB,
                                                           StandardFactor, UseCustomLineMode, FwaterX, ZwaterX,
                                                           OptionIncludeWaterOnSidesB, P3)
            tempECHO = tempECHO & tempSpace & tempSpace & "*End active wedge Layer " & j & _
                           ". Total wedge forces with factors RXact = " & Round(RXact(j), 2) & vbCrLf
        End If

        ReDim FX(Nlayers)


        'find RxActBasedOnWaterLayers compared to the normal Ka relative to the layer which wedge makes contact
        For j = 1 To Nlayers
            'find difference compared to normal Ka relative to the layer which wedge makes contact ---> FX(j) = RXact(j) - RXact(j - 1)
            FX(j) = RXact(j) - RXact(j - 1)
            FX(j) = Max(FX(j), 0)
        Next j


        '4) Using the layer boundaries (EL) of the soil profile compute the moments locations relative to the pivot 
        'point for each of the wedges corressponding to the differential active loads.
        Dim yt() As Double
        ReDim yt(Nlayers)
        Dim y2s As Double
        Dim ys2 As Double
        ' After the For loop above, j holds Nlayers + 1, so y_FX gets that upper bound.
        ReDim y_FX(j)
        Dim tempCount As Integer
        tempCount = 0

        ' Elevations are assigned only for intervals 1 to Nlayers - 1 that have a positive
        ' increment and lie in the surface-to-ys band. All other entries of y_FX stay 0.
        For j = 1 To Nlayers - 1
            tempCount = tempCount + 1
            If (FX(j) > 0) Then
                If (EL(j) > ymin And EL(j + 1) <= ymax) Then
                    ys_dig = 0.5 * (EL(j) + EL(j + 1))
                    ' The soil properties, including cohesion c, are taken at the mid-height of
                    ' the interval.
                    tempSoil = SoilAt_XYZ_BASE(MyN, xs, ys_dig, DS, MyB, MySoiLs, tempUserCode, True, False, False, P3)
                    ' y2 and y3 are the interval top and bottom clipped to the band. y4 and y5 are
                    ' the Water_UatXYZ values there, passed to SVE together with the water
                    ' elevation.
                    y2 = Min(EL(j), ymax)
                    y3 = Max(EL(j + 1), ymin)
                    y4 = Water_UatXYZ(MyN, DS, xs, y2, 0, DS.ProjectInfo)
                    y5 = Water_UatXYZ(MyN, DS, xs, y3, 0, DS.ProjectInfo)
                    y2s = SVE(P3.Slabs, MyN, xs, y2, ELwater, y4, MyB, False, DS.ProjectInfo.UnitSystem,
                              MySoiLs, DS, False, UseCustomLineMode, tempUserCode, False, P3)
                    ys2 = SVE(P3.Slabs, MyN, xs, y3, ELwater, y5, MyB, False, DS.ProjectInfo.UnitSystem,
                              MySoiLs, DS, False, UseCustomLineMode, tempUserCode, False, P3)

                    'Calculate the ys_fx location for active loadings above ys water level --------------
                    Dim aCoeff As Double
                    Dim bCoeff As Double
                    Dim cCoeff As Double

                    Dim atemp As Double
                    Dim btemp As Double

                    ' Unknown t is the square root of the pressure coefficient K, with pressure =
                    ' K·σ - 2c·t. The resultant of a trapezoid of height h is h/2·(K·(σtop +
                    ' σbottom) - 4c·t). Setting it equal to FX gives (σtop + σbottom)t² - 4c·t -
                    ' 2FX/h = 0. Example: σ = 20 and 60, c = 0, FX = 40, h = 2 gives 80t² - 40 =
                    ' 0, so t² = 0.5.
                    aCoeff = y2s + ys2
                    bCoeff = -4 * tempSoil.c
                    cCoeff = -2 * FX(j) / Abs(y2 - y3)
                    Call Solve_Quadratic(atemp, btemp, aCoeff, bCoeff, cCoeff)
                    ' The larger root is kept and then squared into the coefficient itself.
                    yt(j) = Max(atemp, btemp)

                    yt(j) = Yt(j) ^ 2
                    yt(j) = Max(yt(j), 0)
                    ' ya and yp are the pressures at the interval top and bottom, floored at zero.
                    ' In the example above, ya = 10 and yp = 30; their trapezoid over height 2 has
                    ' area 40, which reproduces FX.
                    ya = Max(yt(j) * y2s - 2 * tempSoil.c * Sqrt(yt(j)), 0)
                    yp = Max(yt(j) * ys2 - 2 * tempSoil.c * Sqrt(yt(j)), 0)

                    If ya >= 0 And yp >= 0 Then
                        ' The centroid elevation of the pressure trapezoid spanning y2 to y3
                        ' becomes the point where FX(j) acts.
                        Call Find_Centroid_TrapezoidVals(xs, y2, xs, ya, y3, yp, Finclude_side, y_FX(j))
                    Else
                        'if ya < 0 or/and yp < 0 assume the soil pressure at y2 or/and y3 is equal to zero (flattening effect)
                        Dim Ksa As Double
                        Dim y5a As Double
                        Dim x_ys As Double

                        Ksa = 2 * tempSoil.c * Sqrt(yt(j)) / yt(j)
                        x_ys = Ksa * y2 / y2s
                        y5a = (y3 - x_ys) / 3
                        y_FX(j) = y3 + y5a

                    End If

                End If
            End If
        Next j
        tempECHO = tempECHO & vbCrLf


        For j = 1 To Nlayers

            ' This total equals the sum of all clipped increments, including FX(Nlayers).
            GenerateEquivalentKa_wedge = GenerateEquivalentKa_wedge + FX(j)
        Next j

    End Function
    ''' <summary>
    ''' Returns Σ Fx(i)·(yC(i) - yB) from index 0. A force acting above the pivot adds a positive
    ''' moment. Example: Fx = {0, 10, 5}, yC = {0, 4, 1}, yB = 2 gives 20 - 5 = 15. Any exception,
    ''' such as yC being shorter than Fx, is swallowed and returns the sum reached so far.
    ''' </summary>
    Public Function RT_FxCalculateMoments(ByRef yB As Double, ByRef Fx() As Double, ByRef yC() As Double) As Double
        'pivot point at yB, Fx and yC should has the same indexs
        RT_FxCalculateMoments = 0
        Dim i As Integer
        Try
            For i = 0 To Fx.GetUpperBound(0)
                RT_FxCalculateMoments = RT_FxCalculateMoments + Fx(i) * (yC(i) - yB)
            Next i
        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' Applies the per-line overload to every RT_Line in R.RL for stage MyN.
    ''' </summary>
    Public Sub RT_Fhorizontal_SurchargesRTline(ByRef ST As Stage, ByVal MyN As Integer, ByRef MyW As WallInstance, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef R As RT_Wall, ByVal DR_Side As Integer, ByRef THETArad As Double, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseCustomLineMode As Boolean, ByRef P3 As Project3D_Deep)
        Dim i As Integer
        ' for each RL calculate the soil stress on it
        For i = 0 To R.RL.GetUpperBound(0)
            RT_Fhorizontal_SurchargesRTline(ST, MyN, MyW, tempUserCode, DS, R, DR_Side, THETArad, SoilCase1, UseStandardFactorB, StandardFactor, UseCustomLineMode, R.RL(i), P3)
        Next i
    End Sub
    ''' <summary>
    ''' Writes the horizontal surcharge stress into RB.qx(i, MyN) for each point of the line that
    ''' lies beyond the wall on the DR_Side side. Points that fail the tests keep whatever qx they
    ''' already had.
    ''' </summary>
    Public Sub RT_Fhorizontal_SurchargesRTline(ByRef ST As Stage, ByVal MyN As Integer, ByRef MyW As WallInstance, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef R As RT_Wall, ByVal DR_Side As Integer, ByRef THETArad As Double, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseCustomLineMode As Boolean, ByRef RB As RT_Line, ByRef P3 As Project3D_Deep)
        If (RB.yp Is Nothing) = True Then Exit Sub
        Dim i As Integer
        Dim EL1 As Integer
        Dim EL2 As Integer
        Dim countLayer As Integer
        Dim ELvalue As Double
        Dim wedgeY As Double
        Dim wedgeX As Double
        Dim XAtY() As Double
        Dim result1 As Boolean
        Dim result2 As Boolean
        Dim surchargeSx As Double
        Dim result As Boolean
        Dim palificationPileCap As PalificationPileCap
        Dim palificationOther As PalificationStripFooting
        Dim FootBuilding As FootingAndBuilding
        Dim TypeA As Boolean
        Dim strip As Surcharge
        ' A line whose first and last y agree to four decimals is horizontal and is skipped. So is
        ' a line flagged by IsKey(0).
        If Round(RB.yp(0), 4) = Round(RB.yp(RB.yp.GetUpperBound(0)), 4) Then Exit Sub
        If RB.IsKey Is Nothing Then Exit Sub
        If RB.IsKey(0) = True Then Exit Sub
        EL1 = -1
        For i = 0 To RB.xp.GetUpperBound(0)
            ' Points whose sve entry for stage MyN is zero or negative get no surcharge.
            If RB.sve(i, MyN) <= 0 Then Continue For
            ' R.y is passed before R.x, so XAtY receives the x values where the wall polygon
            ' crosses the horizontal line at the point's elevation.
            result1 = Inter_ClosedPath_MultiYatX(R.y, R.x, XAtY, RB.yp(i), True)
            result2 = False
            If XAtY Is Nothing Then
                result2 = False
            Else
                ' For DR_Side <= 0 the point must be left of the first crossing; for DR_Side > 0
                ' it must be right of the second crossing. Only XAtY(0) and XAtY(1) are consulted.
                If Not (DR_Side > 0) Then
                    If RB.xp(i) < XAtY(0) Then result2 = True
                Else
                    If RB.xp(i) > XAtY(1) Then result2 = True
                End If
            End If
            If result2 Then
                surchargeSx = Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, RB.xp(i), MyW.Y, RB.yp(i), 0.35, ST, MyW, DS, 0, THETArad, tempUserCode, DR_Side, SoilCase1, UseStandardFactorB, StandardFactor, CBool(0), result, P3)
                ' The sign is set by -DR_Side. Example: DR_Side = 1 and a computed stress of 3
                ' stores -3; DR_Side = -1 stores +3.
                RB.qx(i, MyN) = surchargeSx * (-DR_Side)

            End If
        Next i
    End Sub
    ''' <summary>
    ''' Sets W.EI(j, nST) for each wall node j. One face of the wall is interpolated along the
    ''' polygon vertices from index 0 up to the wall-top vertex jj0. The other face is interpolated
    ''' from jj0 + 1 down to the vertex at elevation Top - L. The horizontal distance between the
    ''' faces is the section depth used in I_rect.
    ''' </summary>
    Public Sub SetUpRT_WallEI(ByRef W As WallResults, ByRef nST As Integer, ByRef R As RT_Wall, ByRef Mx() As Double, ByRef MyI As ProjectInformation, ByRef Wsec As Wall)
        Dim i As Integer, j As Integer, k As Integer
        Dim DD As Double
        Dim Ykp As Double, Ykm As Double
        Dim Ypp As Double, Ypm As Double, Yk_p As Double, Yp_p As Double
        Dim xk() As Double, xp() As Double
        Dim Xkm As Double, Xk_p As Double, Xpm As Double, Xp_p As Double

        Dim dx As Double
        Dim theta As Double
        Dim atANm As Double
        'get index of pivot point xp, yp
        Dim jj0 As Integer = 0
        ' The vertex elevations must equal W.Top and W.Top - W.L exactly. Otherwise jj0 or jj1
        ' keeps 0 and the matching face loop does nothing.
        For i = 0 To R.x.GetUpperBound(0)
            If (R.y(i) = W.Top) Then jj0 = i : Exit For
        Next
        Dim jj2 As Integer = jj0 + 1
        Dim jj1 As Integer
        For i = jj2 To R.x.GetUpperBound(0)
            If (R.y(i) = W.Top - W.L) Then jj1 = i : Exit For
        Next
        ' Any node elevation not crossed by a segment keeps x = 0 on that face.
        ReDim xk(W.Nd)
        ReDim xp(W.Nd)

        For i = 0 To jj0 - 1
            Ykp = R.y(i)
            Xkm = R.x(i)
            Ypp = R.y(i + 1)
            Xpm = R.x(i + 1)

            If Ykp = Ypp Then Continue For
            theta = ASin(1)
            Try
                ' atANm is dy/dx of the segment. A node at elevation E gets x = Xkm + (E -
                ' Ykp)/atANm. Example: segment (0,0) to (2,4) has slope 2, so E = 3 gives x = 1.5.
                ' Vertical segments take the branch that uses Xkm directly.
                atANm = (Ypp - Ykp) / (Xpm - Xkm)
                theta = atan(atANm)
            Catch ex As Exception
                theta = ASin(1)
            End Try

            For j = 0 To W.Nd
                ' On this face only segments whose second vertex is higher match nodes. The other
                ' face uses Min/Max, so it accepts either direction.
                If (W.EL(j) <= Ypp And W.EL(j) >= Ykp) Then
                    If Xpm <> Xkm Then
                        xk(j) = Xkm + (W.EL(j) - Ykp) / atANm
                    Else
                        xk(j) = Xkm
                    End If
                End If
            Next ' j
        Next ' i
        'count fullwall length left first side
        'wall has pivot point at Jj0+1 as a boundary
        Ykp = R.y(jj2)
        i = jj2
        Ypp = R.y(i + 1)
        ' Horizontal segments are skipped on this face. A node lying on a shared vertex is
        ' overwritten by the later segment.
        For i = jj2 To jj1 - 1
            Ykp = R.y(i)
            Xpm = R.x(i)
            Ypp = R.y(i + 1)
            Xp_p = R.x(i + 1)
            If Ykp <> Ypp Then
                theta = ASin(1)
                Try
                    atANm = (Ypp - Ykp) / (Xp_p - Xpm)
                    theta = atan(atANm)
                Catch ex As Exception
                    theta = ASin(1)
                End Try
                For j = 0 To W.Nd
                    If (W.EL(j) > Max(Ykp, Ypp) Or W.EL(j) < Min(Ykp, Ypp)) Then Continue For
                    If Xp_p <> Xpm Then
                        xp(j) = Xpm + (W.EL(j) - Ykp) / atANm
                    Else
                        xp(j) = Xpm
                    End If
                Next ' j
            End If
        Next ' i

        For j = 0 To W.Nd
            ' Width W.S and thickness |xp - xk| are both scaled by ConvLD before I_rect, and the
            ' result is multiplied by the concrete modulus.
            W.EI(j, nST) = I_rect(W.S * MyI.ConvLD, MyI.ConvLD * Abs(xp(j) - xk(j))) * Wsec.Econc
        Next ' j

        ' For GeneralType 1, EI is scaled by widthH/spaceH. Example: widthH = 0.5 and spaceH = 2
        ' give a quarter of the full-width value.
        If R.GeneralType = 1 Then
            Dim ratioOfHF_to_Wall As Double = R.widthH / R.spaceH
            For j = 0 To W.Nd
                W.EI(j, nST) *= ratioOfHF_to_Wall
            Next ' j

        End If
    End Sub
    ''' <summary>
    ''' Returns gWall times the total length of the wall polygon cut by a vertical line at x. The
    ''' crossings are paired as (0,1), (2,3) and so on, so an even crossing count is expected.
    ''' </summary>
    Public Function RT_Wall_SectionVertical(ByRef R As RT_Wall, ByRef gWall As Double, ByRef x As Double, ByVal Ylimit As Double, ByVal UseYLimB As Boolean)

        ' Returns total area of vertical cross sections at x
        Dim YatX() As Double
        Dim XLines() As Double
        Dim YLines() As Double
        Dim result As Boolean
        RT_Wall_SectionVertical = 0
        Dim i As Integer
        result = Inter_ClosedPath_MultiYatX(R.x, R.y, YatX, x, False)
        If result = True Then
            If UseYLimB = True Then
                For i = 0 To YatX.GetUpperBound(0)
                    ' With UseYLimB, crossings below Ylimit are raised to it, so only material
                    ' above Ylimit counts. Example: crossings {2, 8} with Ylimit = 5 become {5,
                    ' 8}, giving 3·gWall.
                    YatX(i) = Max(YatX(i), Ylimit)
                Next i
            End If

            For i = 0 To YatX.GetUpperBound(0) Step 2
                RT_Wall_SectionVertical += Abs(YatX(i + 1) - YatX(i))
            Next i

        End If
        RT_Wall_SectionVertical *= gWall

    End Function
    ''' <summary>
    ''' Net weight at x: each inside segment contributes gWall times its length, minus the change in
    ''' SVE_RTneutral between its ends. Walls of Type 14 are delegated to R.WnetAtXBlockWall.
    ''' </summary>
    Public Function RT_Wall_SectionW_NET(ByRef R As RT_Wall, ByRef gWall As Double, ByRef x As Double, _
                                     ByVal UseYLimB As Boolean, ByVal MyN As Integer, ByVal Y As Double, _
                                     ByVal ELW As Double, ByVal u As Double, ByRef MyST As Stage, _
                                     ByRef MyB As Boring, ByRef MyW As WallInstance, ByVal AddWaterAboveY As Boolean, _
                                     ByVal MyU As Integer, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Double
        'Returns total NET area of vertical cross sections at x

        Dim YatX() As Double
        Dim XLines() As Double
        Dim YLines() As Double
        Dim y1 As Double, y2 As Double, y3 As Double, y4 As Double
        Dim result As Boolean
        Dim i As Integer
        Dim Ylimit As Double = y
        Dim jLimit As Integer
        Dim yUp As Double
        Dim yDn As Double
        Dim jb As Integer
        RT_Wall_SectionW_NET = 0

        result = Inter_ClosedPath_MultiYatX(R.x, R.y, YatX, x, False)
        If result = True Then
            If R.Type = 14 Then
                RT_Wall_SectionW_NET = R.WnetAtXBlockWall(x, y)
                Exit Function
            End If

            jLimit = YatX.GetUpperBound(0)
            ' An odd crossing count from 3 to 11 is evened by shifting everything down one slot,
            ' which drops crossing 0. Example: {a, b, c} becomes {b, c}.
            If jLimit = 2 Or jLimit = 4 Or jLimit = 6 Or jLimit = 8 Or jLimit = 10 Then
                For i = 0 To jLimit - 1
                    YatX(i) = YatX(i + 1)
                Next i
                ReDim Preserve YatX(jLimit - 1)
                jLimit = jLimit - 1
            End If

            If UseYLimB = True Then
                For i = 0 To YatX.GetUpperBound(0)
                    YatX(i) = Max(YatX(i), Ylimit)
                Next i
            End If

            ' At least two crossings are needed to form a pair; otherwise the result stays 0.
            If YatX.GetUpperBound(0) > 0 Then
                For i = 0 To YatX.GetUpperBound(0) Step 2
                    RT_Wall_SectionW_NET += Abs(YatX(i + 1) - YatX(i)) * gWall
                    ' Both ends are evaluated with u = 0 and water above the surface included. The
                    ' difference is therefore the soil-and-water stress change over the segment's
                    ' height.
                    y1 = SVE_RTneutral(MyN, x, YatX(i), ELW, CDbl(0), MyST, MyB, MyW, CBool(1), MyU, MySoils, DS, R, P3)
                    y2 = SVE_RTneutral(MyN, x, YatX(i + 1), ELW, CDbl(0), MyST, MyB, MyW, CBool(1), MyU, MySoils, DS, R, P3)
                    RT_Wall_SectionW_NET += -Abs(y2 - y1)
                Next i
            End If

        End If
    End Function
    ''' <summary>
    ''' Vertical stress at (X, Y) below the surface yGS, divided by factor and reduced by u. Total
    ''' unit weight gt is used below the water elevation ELW and gd above it. The result is 0 at or
    ''' above the surface, apart from any water added at the end.
    ''' </summary>
    Public Function SVE_RTneutral(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double, ByRef MyST As Stage, ByRef MyB As Boring, ByRef MyW As WallInstance, ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef R As RT_Wall, ByRef P3 As Project3D_Deep) As Double
        Dim i As Integer, j As Integer, k As Integer
        Dim DD As Double
        Dim yGS As Double
        Dim yGS_i As Double
        Dim H As Double
        Dim Nlayers As Integer
        Dim y2 As Double
        Dim Lay1 As Integer
        Dim Lay2 As Integer

        Dim L2 As Integer

        Dim y3 As Double
        Dim HW As Double
        Dim dz As Double
        Dim dw As Double
        Dim factor As Double

        factor = 1000
        ' MyU = 1 divides by 1000, and MyU >= 2 multiplies by ConvG. Any other MyU keeps 1000.
        Select Case MyU
            Case Is = 1
                factor = 1000
            Case Is >= 2
                factor = 1 / DS.ProjectInfo.ConvG
        End Select

        Nlayers = MyB.Nlayers
        yGS = Y_Surface(MyN, X, MyST, MyW, R, P3)
        If Y >= yGS Then
            SVE_RTneutral = 0
        Else
            If Nlayers = 1 Then
                ' Single layer: gt·(yGS - Y), then (gt - gd) is removed over the dry part.
                ' Example: yGS = 10, ELW = 6, Y = 2, gt = 20, gd = 18 gives 160 - 8 = 152, or
                ' 0.152 for MyU = 1. When Y equals ELW exactly, neither correction applies and gt
                ' is used throughout.
                SVE_RTneutral = (yGS - Y) * MySoils(MyB.MyLayers(1).LayerIndx).gt / factor
                If (ELW < yGS) And (Y < ELW) Then
                    SVE_RTneutral -= (yGS - ELW) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd) / factor
                End If
                If ELW < Y Then
                    SVE_RTneutral -= (yGS - Y) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd) / factor
                End If
                SVE_RTneutral -= u
            Else
                Lay1 = 1
                L2 = 1
                Lay2 = 1
                ' Lay1 is the deepest layer whose top is at or above the surface, Lay2 the deepest
                ' whose top is above Y, and L2 the deepest whose top is above ELW. Layer tops are
                ' scanned top-down, so each keeps the last match.
                For j = 1 To Nlayers
                    y2 = MyB.MyLayers(j).EL
                    If yGS <= y2 Then Lay1 = j
                    If Y < y2 Then Lay2 = j
                    If ELW < y2 Then L2 = j
                Next ' j
                SVE_RTneutral = 0
                ' Weight is summed with gt from the boring top EL(1) down to Y. Any soil between
                ' the surface and EL(1) is added when the surface is higher.
                If Lay2 > 1 Then
                    For j = 1 To Lay2 - 1
                        SVE_RTneutral += (MyB.MyLayers(j).EL - MyB.MyLayers(j + 1).EL) * MySoils(MyB.MyLayers(j).LayerIndx).gt
                    Next ' j
                    SVE_RTneutral += (MyB.MyLayers(Lay2).EL - Y) * MySoils(MyB.MyLayers(Lay2).LayerIndx).gt
                Else
                    SVE_RTneutral += (MyB.MyLayers(Lay2).EL - Y) * MySoils(MyB.MyLayers(Lay2).LayerIndx).gt
                End If
                If yGS > MyB.MyLayers(1).EL Then
                    SVE_RTneutral += (yGS - MyB.MyLayers(1).EL) * MySoils(MyB.MyLayers(1).LayerIndx).gt
                End If


                y3 = 0
                ' When the surface is below the boring top, the gt weight from EL(1) down to yGS
                ' is subtracted. This leaves only the column from the surface down.
                If yGS < MyB.MyLayers(1).EL Then
                    If Lay1 > 1 Then
                        For j = 1 To Lay1 - 1
                            y3 = y3 + (MyB.MyLayers(j).EL - MyB.MyLayers(j + 1).EL) * MySoils(MyB.MyLayers(j).LayerIndx).gt
                        Next ' j
                        y3 = y3 + (MyB.MyLayers(Lay1).EL - yGS) * MySoils(MyB.MyLayers(Lay1).LayerIndx).gt
                    Else
                        y3 += (MyB.MyLayers(Lay1).EL - yGS) * MySoils(MyB.MyLayers(Lay1).LayerIndx).gt
                    End If
                    SVE_RTneutral -= y3
                End If

                HW = 0

                If (ELW < yGS) And (Y < yGS) Then
                    Dim LayerN As Integer = MyB.Nlayers
                    Dim ii As Integer
                    ii = L2

                    ' For layers 1 to L2, the dry thickness between min(layer top, yGS) and
                    ' max(ELW, next top, Y) is counted, floored at 0. HW collects that thickness
                    ' times (gt - gd), so those parts carry gd instead of gt.
                    For j = 1 To ii
                        If j < LayerN Then
                            dw = Min(MyB.MyLayers(j).EL, yGS) - Max(Max(ELW, MyB.MyLayers(j + 1).EL), Y)
                        Else
                            dw = Min(MyB.MyLayers(j).EL, yGS) - Max(ELW, Y)
                        End If
                        dw = Max(dw, 0)
                        HW += dw * (MySoils(MyB.MyLayers(j).LayerIndx).gt - MySoils(MyB.MyLayers(j).LayerIndx).gd)

                    Next j

                    If yGS > MyB.MyLayers(1).EL Then
                        HW += (yGS - MyB.MyLayers(1).EL) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd)
                    End If

                End If
                SVE_RTneutral -= HW

                ' Division by factor comes before u is subtracted, so u must already be in the
                ' output units.
                SVE_RTneutral = SVE_RTneutral / factor - u
            End If
        End If
        ' Water standing above the surface adds (ELW - yGS) times the stage-0 water unit weight.
        If AddWaterAboveY = True Then
            If ELW > yGS Then
                SVE_RTneutral += (ELW - yGS) * DS.Staging(0).Water.g / factor
            End If
        End If
    End Function

End Module
