' Hit-testing for a graphical cross-section editor. Each Detect function takes a cursor position
' in model coordinates and returns the index of the first item whose outline, band or tolerance
' box contains it, or -1 or False when nothing is hit. Tolerances are either fixed lengths chosen
' by unit system or screen-sized ones derived from the graph scale, usually 6 divided by the
' smaller of ScaleX and ScaleY. The list-level functions loop over a design section's collections
' and defer to the single-item tests further down, while DetectFootings and DetectBuildings
' collect every hit into a ByRef array instead of stopping at the first. Handle_ItemContextCommand
' then acts on a picked item by its type code and index: it opens an edit form, deletes after
' confirmation, or switches the item's per-stage activity through Handle_ItemOptions.
Imports VALRANO.MODgraphs
Imports VALRANO.MOD_typicalWalls

Module MOD_DetectItems

    'Tests if a point on screen is inside rectangle
    Public Function DetectPrescribedLoads(ByRef P As List(Of MOD_PrescribedConditions.PrescribedLoad), _
                                          ByVal X As Double, _
                                          ByVal Z As Double, _
                                          ByRef MyInfo As MODprojectInfo.ProjectInformation) As Integer

        ' Asks each prescribed load, in list order, to test itself through Detect_Prescribed and
        ' returns the index of the first one that reports a hit, so overlapping loads resolve to
        ' the lowest index. An empty list returns -1 straight away. An exception in any test is
        ' swallowed and the function returns -1.
        If P.Count = 0 Then Return -1 'default to no items detected if there are no Prescribed Loads

        Dim i As Integer
        Dim Detected As Boolean
        Dim block As Integer = -1
        Try

            For i = 0 To P.Count - 1
                Detected = P(i).Detect_Prescribed(X, Z, MyInfo)
                If Detected Then
                    block = i
                    Exit For
                End If
            Next

        Catch ex As Exception

        End Try
        Return block

    End Function

    ''' <summary>
    ''' Returns the index of the wall under the cursor, scanning walls 0 through GetNumberOfWalls
    ''' inclusive and stopping at the first hit. Ordinary walls are tested as a rectangle and, when
    ''' IncludeWallElementsB is set, through their attached wall elements; a hit on an element still
    ''' reports the owning wall index, not the element index. Retaining walls of type RT_Wall use
    ''' their own shape test instead.
    ''' </summary>
    Public Function DetectWall(ByRef DS As MOD_DesignSectionClass.DesignSection, _
                               ByRef Xcur As Double, _
                               ByRef Zcur As Double, _
                               ByRef IncludeWallElementsB As Boolean, _
                               ByRef IncludeOnlyActiveElementsB As Boolean, _
                               ByRef MyN As Integer) As Integer
        'returns the index of the wall (i) detected
        'returns -1 if no wall detected
        Dim N As Integer
        Dim i As Integer
        Dim j As Integer
        N = DS.GetNumberOfWalls()

        Dim Block As Integer

        Block = -1
        Dim Detected As Boolean

        For i = 0 To N
            'skip if a parametric retaining wall - the method to detect is employed later in this sub
            If DS.Staging(i).MyWall.WallType <> E_WallType.RT_Wall Then
                'test first the wall itself
                If Xcur >= DS.Staging(i).MyWall.X And Xcur <= DS.Staging(i).MyWall.X + Math.Max(DS.Staging(i).MyWall.W, 0.5) Then
                    ' Vertically the wall spans from Top down by its length L; for example, Top =
                    ' 0 and L = 12 accept Zcur from -12 to 0.
                    If Zcur <= DS.Staging(i).MyWall.Top And Zcur >= DS.Staging(i).MyWall.Top - DS.Staging(i).MyWall.L Then
                        Block = i
                        Exit For
                    End If
                End If

                ' Any exception while reading element data is ignored here, so the scan carries on
                ' with the remaining walls.
                Try
                    If IncludeWallElementsB Then

                        'test wall elements of this wall
                        For j = 0 To DS.WallElements.Count - 1
                            ' With IncludeOnlyActiveElementsB set, elements inactive in stage MyN
                            ' are skipped. Both operands of And are evaluated, so IsActive(MyN) is
                            ' called even when the flag is off.
                            If IncludeOnlyActiveElementsB And Not DS.WallElements(j).IsActive(MyN) Then Continue For

                            If DS.WallElements(j).WallIndex = i Then
                                ' Element width comes from the project-wide wall section
                                ' referenced by the element's property for stage MyN, again
                                ' floored at 0.5, so the pick area follows the section chosen for
                                ' the current stage.
                                If Xcur >= DS.WallElements(j).X And Xcur <= DS.WallElements(j).X + Math.Max(MOD_3D_Project.Project3D.WallSections(DS.WallElements(j).WallProperty(MyN)).W, 0.5) Then
                                    ' Elements carry their own Top and Bottom elevations rather
                                    ' than a length measured from the top.
                                    If Zcur <= DS.WallElements(j).Top And Zcur >= DS.WallElements(j).Bottom Then
                                        Block = i
                                        Return Block
                                    End If
                                End If
                            End If
                        Next
                    End If
                Catch ex As Exception

                End Try
            ElseIf DS.Staging(i).MyWall.WallType = E_WallType.RT_Wall Then
                ' Retaining walls keep their geometry in RT_Wal, and Detect_RT_Wall decides the
                ' hit from it.
                Detected = MOD_RT_WALL.Detect_RT_Wall(DS.Staging(i).RT_Wal, Xcur, Zcur)
                If Detected Then Block = i : Exit For
            End If
        Next

        Return Block

    End Function

    ''' <summary>
    ''' Returns the first boring whose drawn column contains the cursor, scanning from index 1
    ''' upward, or -1 if none does. The column is 10 / ScaleX wide, lies to the right of the
    ''' boring's X, and reaches from the bottom of the graph (GLXY.Ymin) up to the elevation of the
    ''' boring's layer MyLayers(1).
    ''' </summary>
    Public Function DetectBorings(ByRef B As List(Of MOD_BoringClass.Boring), ByRef GLXY As GraphSetting, ByRef Xcur As Double, ByRef Zcur As Double) As Integer
        'returns the index of the borings (i) detected
        'returns -1 if no boring detected
        Dim N As Integer
        Dim i As Integer

        N = B.Count - 1

        Dim Block As Integer

        Block = -1
        For i = 1 To N
            ' With ScaleX = 20 the column is 10 / 20 = 0.5 model units wide, so a boring at X = 3
            ' is hit for Xcur between 3 and 3.5.
            If Xcur >= B(i).X And Xcur <= B(i).X + (10 / GLXY.ScaleX) Then
                If Zcur <= B(i).MyLayers(1).EL And Zcur >= GLXY.Ymin Then
                    Block = i
                    Exit For
                End If
            End If

        Next

        Return Block

    End Function

    ''' <summary>
    ''' Returns the first support whose drawn line contains the cursor, or -1. Each support is
    ''' treated as a segment from its head (X, Z) back along its angle by the total length Lfix +
    ''' Lfree, and the cursor must lie within a vertical tolerance DX of that segment at Xcur. The
    ''' support type changes the segment or the tolerance: steep anchors get a box test, stairs get
    ''' a scale-based band, and footbridges and bearding get a short horizontal extent around X. The
    ''' anchor tolerance reads the strut section from P3.Struts through the support's Index.
    ''' </summary>
    Public Function DetectSupport( _
        ByRef DS As MOD_DesignSectionClass.DesignSection, _
        ByRef GLXY As GraphSetting, _
        ByRef Xcur As Double, ByRef Zcur As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Integer
        'returns the index of the Support (i) detected
        'returns -1 if no Support detected
        Dim N As Integer
        Dim d As Double
        ' Divisor used for the anchor tolerance below: 12 in US units, replaced by 100 in SI.
        Dim ds2 As Double = 12.0#
        Dim i As Integer
        Dim C1, y1, Y2, f, X1, swapX, Y3 As Double, Block As Integer
        Dim DX As Double

        Block = -1

        If DS.Supports.Count = 0 Then
            Return Block
        End If

        N = DS.Supports.Count - 1

        If DS.MyInfo.UnitSystem = eUNIT_SYSTEM.SI Then
            DX = 0.15
            ds2 = 100.0# 'Kpa
        Else

            DX = 0.5
        End If

        Dim ScaleX As Double = GLXY.ScaleX
        Dim ScaleY As Double = GLXY.ScaleY

        For i = 0 To N

            d = DS.Supports(i).Angle * Math.PI / 180.0#
            Dim L As Double = DS.Supports(i).Lfix + DS.Supports(i).Lfree

            X1 = DS.Supports(i).X
            Y2 = DS.Supports(i).Z
            ' The far end lies L back along the support angle, which is converted from degrees to
            ' radians above. For X = 0, Z = -5, Angle = 30 and L = 10, the far end is at C1 =
            ' -8.66, y1 = -10.
            C1 = X1 - L * Math.Cos(d)
            y1 = Y2 - L * Math.Sin(d)
            ' DX is reset for every support because the Select below may have overwritten it for
            ' the previous one: 0.15 in SI and 0.5 otherwise.
            DX = If(DS.MyInfo.UnitSystem = eUNIT_SYSTEM.SI, 0.15, 0.5)

            Select Case DS.Supports(i).Type

                Case MOD_Supports.SupportType.Anchor

                    ' For anchors between 60 and 120 degrees, the tolerance becomes the strut
                    ' section depth D divided by 2 * ds2, scaled by the sine of the angle. For
                    ' example, D = 24 in US units at 90 degrees gives DX = 24 / 24 = 1.
                    If DS.Supports(i).Angle >= 60.0# And DS.Supports(i).Angle <= 120.0# Then

                        DX = Math.Sin(d) * P3.Struts(DS.Supports(i).Index).BM.D / (2.0# * ds2)


                        ' Between 80 and 110 degrees the anchor is close to vertical, so C1 and X1
                        ' nearly coincide and the slope test below would give only a narrow strip.
                        ' Instead, a box spanning the two ends in Z, widened by DX on both sides
                        ' in X, is used. A miss here still falls through to the segment test.
                        If DS.Supports(i).Angle >= 80 And DS.Supports(i).Angle <= 110 Then
                            If Zcur <= Math.Max(Y2, y1) And Zcur >= Math.Min(Y2, y1) Then
                                If Xcur >= Math.Min(C1, X1) - DX And Xcur <= Math.Max(C1, X1) + DX Then
                                    Block = i
                                    Exit For
                                End If

                            End If
                        End If

                    End If

                    'For stairs
                Case MOD_Supports.SupportType.Stair

                    ' Stairs keep the angled segment but use a band of 4 / ScaleY.
                    DX = 4.0# / ScaleY

                Case MOD_Supports.SupportType.FootBridge


                    ' Footbridges replace the horizontal extent with 7.5 / ScaleX on either side
                    ' of X, while y1 and Y2 remain the angled end elevations computed above.
                    C1 = DS.Supports(i).X - 7.5 / ScaleX
                    X1 = DS.Supports(i).X + 7.5 / ScaleX
                    DX = 7.5 / ScaleY

                Case MOD_Supports.SupportType.Bearding
                    ' Bearding uses an asymmetric extent: 4 / ScaleX to the left of X and 7.5 /
                    ' ScaleX to the right.
                    C1 = DS.Supports(i).X - 4 / ScaleX
                    X1 = DS.Supports(i).X + 7.5 / ScaleX
                    DX = 7.5 / ScaleY

            End Select

            ' The ends are swapped as pairs so that C1 is the left end, which the range test and
            ' interpolation below rely on. Without this, a support pointing right would never
            ' satisfy Xcur >= C1 And Xcur <= X1.
            If X1 < C1 Then
                swapX = C1
                Y3 = y1
                C1 = X1
                y1 = Y2
                X1 = swapX
                Y2 = Y3
            End If

            If Xcur >= C1 And Xcur <= X1 Then
                f = 0
                If C1 <> X1 Then
                    ' Slope of the segment. When both ends share the same X, f stays 0 and the
                    ' band is horizontal at y1.
                    f = (Y2 - y1) / (X1 - C1)
                End If
                ' Segment elevation at Xcur. For ends (0, -10) and (10, 0), f = 1, and Xcur = 4
                ' gives Y3 = -6; with DX = 0.5, a Zcur from -6.5 to -5.5 is a hit.
                Y3 = y1 + f * (Xcur - C1)
                If Zcur <= Y3 + DX And Zcur >= Y3 - DX Then Block = i : Exit For
            End If

        Next

        Return Block

    End Function

    ''' <summary>
    ''' Returns the index of the first surcharge under the cursor for stage MyN, or -1. Each
    ''' surcharge is routed by its flags: surface surcharges go to DetectSurfaceSurcharge, those on
    ''' a wall to DetectWallSurcharge, and those with neither flag to DetectSurcharge. Exit Try
    ''' leaves both the loop and the Try as soon as Block is set, and any exception from a test ends
    ''' the scan with -1.
    ''' </summary>
    Public Function DetectSurcharges(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyN As Integer, ByRef Xcur As Double, ByRef Zcur As Double) As Integer
        'Returns the index of the first surcharge it detects


        Dim i As Integer
        Dim SurchargeDetectedB As Boolean
        Dim Block As Integer
        Block = -1

        Try

            For i = 0 To DS.Surcharges.Count - 1

                If DS.Surcharges(i).IsSurface Then
                    SurchargeDetectedB = DetectSurfaceSurcharge(DS.Surcharges(i), MyN, Xcur, Zcur, DS)
                    ' The flag checks run in turn for the same surcharge, so one with both
                    ' IsSurface and IsOnWall set is tested as a surface surcharge first and as a
                    ' wall surcharge only if that misses.
                    If SurchargeDetectedB Then Block = i : Exit Try
                End If

                If DS.Surcharges(i).IsOnWall Then
                    SurchargeDetectedB = DetectWallSurcharge(DS.Surcharges(i), MyN, Xcur, Zcur, DS)
                    If SurchargeDetectedB Then Block = i : Exit Try
                End If

                If Not DS.Surcharges(i).IsOnWall And Not DS.Surcharges(i).IsSurface Then
                    SurchargeDetectedB = DetectSurcharge(DS.Surcharges(i), MyN, Xcur, Zcur, DS)
                    If SurchargeDetectedB Then Block = i : Exit Try
                End If

            Next

            Exit Try
        Catch ex As Exception
            Exit Try
        End Try

        Return Block
    End Function

    ''' <summary>
    ''' Tests each line load in order with DetectLineLoad and returns the first index hit. It
    ''' returns -1 for an empty list, when nothing is hit, or when an exception occurs during the
    ''' tests.
    ''' </summary>
    Public Function DetectLineLoads(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyN As Integer, ByRef Xcur As Double, ByRef Zcur As Double) As Integer
        'Returns the index of the first line load it detects
        Dim i As Integer
        Dim DetectedB As Boolean
        Dim Block As Integer
        If DS.LineLoads.Count = 0 Then Return -1
        Block = -1

        Try

            For i = 0 To DS.LineLoads.Count - 1


                DetectedB = DetectLineLoad(DS.LineLoads(i), MyN, Xcur, Zcur, DS)

                If DetectedB Then Block = i : Exit Try


            Next

            Exit Try
        Catch ex As Exception
            Exit Try
        End Try

        Return Block

    End Function

    ''' <summary>
    ''' Each wall has its own groundwater data per stage, fetched with DS.Water(i, MyN). Walls are
    ''' scanned 0 through GetNumberOfWalls, and the index returned is the wall whose water line was
    ''' hit, or -1 if none was or an exception stopped the scan.
    ''' </summary>
    Public Function DetectWater(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyN As Integer, ByRef Xcur As Double, ByRef Zcur As Double) As Integer
        'Returns the index of the first Groundwater object it detects
        Dim i As Integer
        Dim DetectedB As Boolean
        Dim Block As Integer
        Block = -1

        Dim MyWater As MODwater.GroundWaterStageData

        Try

            For i = 0 To DS.GetNumberOfWalls()

                MyWater = DS.Water(i, MyN)
                DetectedB = DetectGroundWater(MyWater, DS.Staging(i).MyWall, MyN, Xcur, Zcur, DS)

                If DetectedB Then Block = i : Exit Try

            Next

            Exit Try
        Catch ex As Exception
            Exit Try
        End Try

        Return Block
    End Function

    ''' <summary>
    ''' Collects every footing hit into FACT rather than stopping at the first, growing the array
    ''' with ReDim Preserve so that FACT(0..k) hold footing indices in list order, and returns True
    ''' when at least one was found. FACT is only written when something is hit, so on a False
    ''' result it keeps whatever the caller passed in. Footings are first screened against the
    ''' section plane at the Y of wall 0, so only those crossing the current cross-section are
    ''' tested.
    ''' </summary>
    Public Function DetectFootings(ByRef FACT() As Integer, ByRef MyN As Integer, ByRef Xcur As Double, ByRef Zcur As Double, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
        Dim i, N As Integer
        Dim DetectedB, SECDETECTED As Boolean
        Dim k As Integer
        DetectedB = False
        SECDETECTED = False
        k = -1
        If P3.Footings.Count < 1 Then Return False

        Try
            N = P3.Footings.Count - 1

            Dim A1, A0, AA As Double
            For i = 0 To N

                AA = P3.Footings(i).THETA * Math.PI / 180.0#
                ' Out-of-plane extent of the rotated footing, enlarged by 1.5: the half-widths
                ' By/2 and Bx/2 are projected with the cosine and sine of THETA. For By = 4, Bx =
                ' 2 and THETA = 0 the half-extent is 1.5 * 2 = 3, so a footing at y = 10 spans 7
                ' to 13 and is tested for a section at Y = 12.
                A0 = P3.Footings(i).y - 1.5 * (P3.Footings(i).By * 0.5 * Math.Cos(AA) + P3.Footings(i).Bx * 0.5 * Math.Sin(AA))
                A1 = P3.Footings(i).y + 1.5 * (P3.Footings(i).By * 0.5 * Math.Cos(AA) + P3.Footings(i).Bx * 0.5 * Math.Sin(AA))

                ' Footings lying wholly on one side of the section plane are skipped. A footing
                ' whose extent ends exactly on the plane passes neither check and is tested.
                If A0 < DS.Staging(0).MyWall.Y And A1 < DS.Staging(0).MyWall.Y Then Continue For
                If A0 > DS.Staging(0).MyWall.Y And A1 > DS.Staging(0).MyWall.Y Then Continue For


                SECDETECTED = DetectFooting(P3.Footings(i), MyN, Xcur, Zcur, DS)

                If SECDETECTED Then
                    k = k + 1
                    ' k starts at -1, so the first hit makes FACT a one-element array.
                    ReDim Preserve FACT(k)

                    FACT(k) = i
                End If

            Next

        Catch ex As Exception
        End Try

        If (k >= 0) Then DetectedB = True

        Return DetectedB
    End Function

    ''' <summary>
    ''' Tests one footing at stage MyStage as two boxes. The first is the cap, Bx wide, centred on
    ''' x, and T high above the stage elevation z. The second is a narrow stem of half-width DX (1
    ''' in US units, 0.5 in SI) reaching L above z. A cap hit jumps past the stem test.
    ''' </summary>
    Public Function DetectFooting(ByVal F As MOD_Footings.Footing, ByVal MyStage As Integer, ByVal X As Double, ByVal Y As Double, ByRef DS As MOD_DesignSectionClass.DesignSection) As Boolean
        Dim RangeX0 As Double
        Dim RangeX1 As Double
        Dim RangeY1 As Double
        Dim RangeY0 As Double
        Dim DX As Double
        If DS.MyInfo.UnitSystem = eUNIT_SYSTEM.US Then
            DX = 1
        Else
            DX = 0.5#
        End If

        Dim DetectedB As Boolean = False

        'Detects if the cap is picked up
        RangeX0 = F.x - F.Bx / 2.0#
        RangeX1 = F.x + F.Bx / 2.0#

        RangeY1 = F.z(MyStage) + F.T
        RangeY0 = F.z(MyStage)

        ' For x = 5, Bx = 4, z = -3 and T = 1, the cap accepts X from 3 to 7 and Y from -3 to -2.
        If X >= RangeX0 And X <= RangeX1 Then
            If Y >= RangeY0 And Y <= RangeY1 Then DetectedB = True : GoTo jumpout
        End If

        'Detects if the stem is picked up
        RangeX0 = F.x - DX
        RangeX1 = F.x + DX

        RangeY1 = F.z(MyStage) + F.L
        RangeY0 = F.z(MyStage)

        If X >= RangeX0 And X <= RangeX1 Then
            If Y >= RangeY0 And Y <= RangeY1 Then DetectedB = True
        End If

jumpout:

        Return DetectedB
    End Function

    ''' <summary>
    ''' Tests a surface surcharge by building the polyline it follows across the ground surface and
    ''' checking whether the cursor lies within MINDY = 1 of it, vertically, at X. The polyline
    ''' starts at the surcharge's left end (X(0), Z(0, stage)), takes the vertices of the stage's
    ''' left or right surface profile (chosen by IsAtLeft) that fall between the ends, and finishes
    ''' at the right end. The tolerance is fixed at 1 regardless of the unit system.
    ''' </summary>
    Public Function DetectSurfaceSurcharge(ByVal MySU As MOD_StripSurcharges.Surcharge, ByVal MyStage As Integer, ByVal X As Double, ByVal Y As Double, ByRef DS As MOD_DesignSectionClass.DesignSection) As Boolean

        'detects a Surface surcharge
        Dim L0, i As Integer
        Dim H2 As Double

        Dim MINDX, MINDY As Double

        Dim WIDTHATSTART As Boolean = False
        Dim ALARGHEZZA As Integer
        Dim NUMERODIELEMENTI As Integer
        Dim ALTBASE2 As Double

        MINDX = 1
        MINDY = 1


        NUMERODIELEMENTI = 20 'number of subdivisions of the surface surcharge
        ALARGHEZZA = 8 'percentage


        Dim ALTVERIF As Boolean = False

        Dim ALTPREC As Integer = 0

        Dim X3, Z2 As Double

        'if it is a surface surcharge
        If MySU.IsSurface Then

            ' A zero-width surcharge would never contain X, so its left end is moved left by MINDX
            ' for the test; the shift is undone just before returning.
            If MySU.X(0) = MySU.X(1) Then
                MySU.X(0) = MySU.X(1) - MINDX
                WIDTHATSTART = True
            End If

            ' Only cursors between the two ends are tested; outside that range the result is
            ' False.
            If MySU.X(0) <= X And MySU.X(1) >= X Then


                Dim XX(0) As Double

                Dim ZZ(0) As Double

                XX(0) = MySU.X(0)
                ZZ(0) = MySU.Z(0, MyStage)

                'Find the surface profile points falling into the influence zone of the surcharge

                If MySU.IsAtLeft Then
                    L0 = DS.Stages(MyStage).SurfaceL.GetUpperBound(0)
                    ' The loop stops at L0 - 1, so the last vertex of the surface profile is not
                    ' added; the same holds for the right profile below.
                    For i = 0 To L0 - 1

                        X3 = DS.Stages(MyStage).SurfaceL(i).X
                        Z2 = DS.Stages(MyStage).SurfaceL(i).Y

                        If X3 >= MySU.X(0) And X3 <= MySU.X(1) Then
                            ALTPREC = ALTPREC + 1
                            ReDim Preserve XX(ALTPREC)

                            ReDim Preserve ZZ(ALTPREC)

                            XX(ALTPREC) = X3
                            ZZ(ALTPREC) = Z2

                        End If

                    Next

                Else
                    L0 = DS.Stages(MyStage).SurfaceR.GetUpperBound(0)
                    For i = 0 To L0 - 1

                        X3 = DS.Stages(MyStage).SurfaceR(i).X
                        Z2 = DS.Stages(MyStage).SurfaceR(i).Y

                        If X3 >= MySU.X(0) And X3 <= MySU.X(1) Then
                            ALTPREC = ALTPREC + 1
                            ReDim Preserve XX(ALTPREC)
                            ReDim Preserve ZZ(ALTPREC)
                            XX(ALTPREC) = X3
                            ZZ(ALTPREC) = Z2

                        End If

                    Next

                End If

                ALTPREC = ALTPREC + 1
                ReDim Preserve XX(ALTPREC)
                ReDim Preserve ZZ(ALTPREC)
                XX(ALTPREC) = MySU.X(1)
                ZZ(ALTPREC) = MySU.Z(1, MyStage)

                'Here we have X() and Z() defined

                'test hypothetical surcharges

                For i = 0 To ALTPREC - 1

                    ' Each of the ALTPREC segments is extended as a straight line and evaluated at
                    ' X, even when X lies outside that segment, and a vertical distance of at most
                    ' MINDY from any of them counts as a hit. Vertical segments get slope 0. For a
                    ' segment from (0, 2) to (4, 4) the slope is 0.5, and X = 2 gives ALTBASE2 =
                    ' 3, accepting Y from 2 to 4.
                    Try
                        If XX(i + 1) <> XX(i) Then
                            H2 = (ZZ(i + 1) - ZZ(i)) / (XX(i + 1) - XX(i))
                        Else
                            H2 = 0.0#
                        End If

                    Catch ex As Exception
                        H2 = 0.0#
                    End Try

                    ALTBASE2 = ZZ(i) + H2 * (X - XX(i))

                    If Y <= ALTBASE2 + MINDY And Y >= ALTBASE2 - MINDY Then
                        ALTVERIF = True : Exit For
                    End If

                Next

            End If

        End If

        ' Undoes the temporary widening of a zero-width surcharge, restoring its left end.
        If WIDTHATSTART Then MySU.X(0) += MINDX

        Return ALTVERIF
    End Function

    ''' <summary>
    ''' Tests a plain strip surcharge, one neither on the surface nor on a wall, as the straight
    ''' line between its two end points at stage MyStage. The cursor must lie between the ends in X
    ''' and within MINDY of the line vertically, where MINDY is 1 in US units and 0.3 in SI.
    ''' </summary>
    Public Function DetectSurcharge(ByVal MySU As MOD_StripSurcharges.Surcharge, ByVal MyStage As Integer, ByVal X As Double, ByVal Y As Double, ByRef DS As MOD_DesignSectionClass.DesignSection) As Boolean

        Dim i As Integer
        Dim H1 As Double
        Dim YY(), XX() As Double
        Dim MINDY As Double

        Dim ALARGHEZZA As Integer
        Dim NUMERODIELEMENTI As Integer
        Dim ALTBASE2 As Double

        Dim ALTVERIF As Boolean = False

        MINDY = 1.0#

        'Default tolerance
        If DS.MyInfo.UnitSystem = eUNIT_SYSTEM.SI Then
            MINDY = 0.3
        End If

        NUMERODIELEMENTI = 20 'number of subdivisions of the surface surcharge
        ALARGHEZZA = 8 'percentage


        Dim ALTPREC As Integer = 0

        If (Not MySU.IsSurface) And (Not MySU.IsOnWall) Then
            If MySU.X(0) <= X And MySU.X(1) >= X Then
                ReDim XX(1), YY(1)
                XX(0) = MySU.X(0)
                YY(0) = MySU.Z(0, MyStage)

                XX(1) = MySU.X(1)
                YY(1) = MySU.Z(1, MyStage)

                i = 0
                'here we have X() and Z() defined

                'test hypothetical surcharges

                Try
                    ' Equal end X values give slope 0, so the band is horizontal at the left end's
                    ' elevation.
                    If XX(i + 1) <> XX(i) Then
                        H1 = (YY(i + 1) - YY(i)) / (XX(i + 1) - XX(i))
                    Else
                        H1 = 0.0#
                    End If

                Catch ex As Exception
                    H1 = 0.0#
                End Try

                ' For ends (2, 5) and (6, 7), H1 = 0.5, and X = 4 puts the line at 6; in SI, a Y
                ' from 5.7 to 6.3 is a hit.
                ALTBASE2 = YY(i) + H1 * (X - XX(i))

                If Y <= ALTBASE2 + MINDY And Y >= ALTBASE2 - MINDY Then
                    ALTVERIF = True
                Else
                End If
            Else

            End If

        End If

        Return ALTVERIF
    End Function

    ''' <summary>
    ''' Tests a surcharge applied on a wall as a vertical segment at X(0). The cursor must be within
    ''' MINDX (1 in US units, 0.3 in SI) of X(0) horizontally and between Z(1, stage) and Z(0,
    ''' stage) vertically. Z(0) is taken as the upper end, so if it lies below Z(1) no Y passes. For
    ''' Z(0) = 10 and Z(1) = 2, a Y from 2 to 10 is a hit.
    ''' </summary>
    Public Function DetectWallSurcharge(ByVal MySU As MOD_StripSurcharges.Surcharge, ByVal MyStage As Integer, ByVal X As Double, ByVal Y As Double, ByRef DS As MOD_DesignSectionClass.DesignSection) As Boolean

        Dim ALTVERIF As Boolean
        Dim ALARGHEZZA As Integer
        Dim NUMERODIELEMENTI As Integer
        Dim MINDX As Double

        MINDX = 1.0#

        'default tolerances
        If DS.MyInfo.UnitSystem = eUNIT_SYSTEM.SI Then
            MINDX = 0.3
        End If

        NUMERODIELEMENTI = 20 'number of subdivisions of the surface surcharge
        ALARGHEZZA = 8 'percentage


        ALTVERIF = False
        Dim ALTPREC As Integer = 0

        'if it is a surcharge on wall
        If MySU.IsOnWall Then

            If MySU.X(0) <= X + MINDX And MySU.X(0) >= X - MINDX Then
                'only add if it intersects the wall
                Dim XX(0) As Double

                Dim ZZ(0) As Double

                XX(0) = MySU.X(0)
                ZZ(0) = MySU.Z(0, MyStage)

                ALTPREC = ALTPREC + 1
                ReDim Preserve XX(ALTPREC)
                ReDim Preserve ZZ(ALTPREC)
                XX(ALTPREC) = MySU.X(1)
                ZZ(ALTPREC) = MySU.Z(1, MyStage)

                'Here we have X() and Z() defined

                'test hypothetical surcharges

                If Y <= MySU.Z(0, MyStage) And Y >= MySU.Z(1, MyStage) Then
                    ALTVERIF = True
                Else
                End If
            Else


            End If

        End If

        Return ALTVERIF
    End Function

    ''' <summary>
    ''' Tests one line load as a square of half-width ERR around its point (X, Z at stage MyStage).
    ''' ERR is 6 divided by the smaller graph scale, with the divisor floored at 1 so the box never
    ''' exceeds 6 units. Scales of 20 and 30 give 0.3, and any scale below 1 gives 6.
    ''' </summary>
    Public Function DetectLineLoad(ByVal MyL As MOD_LineLoads.LineLoad, ByRef MyStage As Integer, ByVal X As Double, ByVal Y As Double, ByRef DS As MOD_DesignSectionClass.DesignSection) As Boolean

        Dim ERR, ZFRAN, XFRAN As Double
        ERR = 6.0# / Math.Max(Math.Min(DS.GlobalXY.ScaleY, DS.GlobalXY.ScaleX), 1)


        Dim DETECT As Boolean = False

        ZFRAN = MyL.Z(MyStage)
        XFRAN = MyL.X

        If X <= XFRAN + ERR And X >= XFRAN - ERR Then
            If Y >= ZFRAN - ERR And Y <= ZFRAN + ERR Then
                DETECT = True
            Else
            End If
        Else

        End If

        Return DETECT

    End Function

    ''' <summary>
    ''' Returns the index of the first vertex of the stage's left surface profile that lies within
    ''' ERROR_RANGE of the cursor in both X and Y, or -1. Every vertex up to the upper bound is
    ''' checked. The result is held in an Object and converted back with CInt.
    ''' </summary>
    Public Function DetectStagePointL(ByRef MyST As MOD_StageClass.Stage, ByVal X As Double, ByVal Y As Double, ByRef DS As MOD_DesignSectionClass.DesignSection) As Integer
        Dim ERROR_RANGE As Double

        ERROR_RANGE = 1.0#
        ERROR_RANGE = 6.0# / Math.Max(Math.Min(DS.GlobalXY.ScaleY, DS.GlobalXY.ScaleX), 1)

        Dim DETECT As Object = -1

        For i As Integer = 0 To MyST.SurfaceL.GetUpperBound(0)
            If Y >= MyST.SurfaceL(i).Y - ERROR_RANGE And Y <= MyST.SurfaceL(i).Y + ERROR_RANGE Then
                If X >= MyST.SurfaceL(i).X - ERROR_RANGE And X <= MyST.SurfaceL(i).X + ERROR_RANGE Then
                    DETECT = i
                    Exit For
                End If
            End If
        Next

        Return CInt(DETECT)
    End Function

    ''' <summary>
    ''' Same vertex pick as DetectStagePointL, but over the right surface profile SurfaceR.
    ''' </summary>
    Public Function DetectStagePointR(ByRef MyST As MOD_StageClass.Stage, ByVal X As Double, ByVal Y As Double, ByRef DS As MOD_DesignSectionClass.DesignSection) As Integer

        Dim ERROR_RANGE As Double

        ERROR_RANGE = 1.0#
        ERROR_RANGE = 6.0# / Math.Max(Math.Min(DS.GlobalXY.ScaleY, DS.GlobalXY.ScaleX), 1)

        Dim DETECT As Object = -1

        For i As Integer = 0 To MyST.SurfaceR.GetUpperBound(0)
            If Y >= MyST.SurfaceR(i).Y - ERROR_RANGE And Y <= MyST.SurfaceR(i).Y + ERROR_RANGE Then
                If X >= MyST.SurfaceR(i).X - ERROR_RANGE And X <= MyST.SurfaceR(i).X + ERROR_RANGE Then
                    DETECT = i
                    Exit For
                End If
            End If
        Next

        Return CInt(DETECT)

    End Function

    ''' <summary>
    ''' Tests the groundwater lines of one wall. Left of the wall's X, the cursor must be within
    ''' ERROR_RANGE of level Z; right of the wall's far face at X + W, it must be within ERROR_RANGE
    ''' of Zexc. A cursor over the wall width itself never hits.
    ''' </summary>
    Public Function DetectGroundWater(ByRef MyW As MODwater.GroundWaterStageData, _
                                     ByRef MyWL As MOD_WallTemplate.WallInstance, _
                                     ByVal MyN As Integer, ByVal X As Double, _
                                     ByVal Y As Double, _
                                     ByRef DS As MOD_DesignSectionClass.DesignSection) As Boolean

        Dim ERROR_RANGE As Double

        ERROR_RANGE = 1.0#
        ERROR_RANGE = 6.0# / Math.Max(Math.Min(DS.GlobalXY.ScaleY, DS.GlobalXY.ScaleX), 1)
        Dim DETECT As Boolean = False

        If X < MyWL.X And Y <= MyW.Z + ERROR_RANGE And Y >= MyW.Z - ERROR_RANGE Then
            DETECT = True
        ElseIf X > MyWL.X + MyWL.W And Y <= MyW.Zexc + ERROR_RANGE And Y >= MyW.Zexc - ERROR_RANGE Then
            DETECT = True
        Else

        End If

        Return DETECT
    End Function

    ''' <summary>
    ''' Tests one building against the cursor, with Y giving the position of the current section
    ''' plane. In section the building is a rectangle from X0 - Xwidth to X0 and from GradeEL - Hb
    ''' to GradeEL + H. It is considered only if its out-of-plane range, Y0 ± 1.25 * Xwidth * (sin +
    ''' cos of THETA), contains Y; for Xwidth = 8 and THETA = 0 that range is Y0 ± 10.
    ''' </summary>
    Public Function DetectBuilding(ByRef B As MOD_Buildings.Building, ByRef MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef Y As Double) As Boolean
        Dim DETECT As Boolean = False
        Dim X1, X2, Z1, Z2 As Double
        X1 = B.X0 - B.Xwidth
        Z1 = B.GradeEL - B.Hb
        X2 = B.X0
        Z2 = B.GradeEL + B.H

        Dim AL, Y1, Y2 As Double
        AL = B.THETA * Math.PI / 180.0#
        Y1 = B.Y0 - 1.25 * (B.Xwidth * Math.Sin(AL) + B.Xwidth * Math.Cos(AL))
        Y2 = B.Y0 + 1.25 * (B.Xwidth * Math.Sin(AL) + B.Xwidth * Math.Cos(AL))

        ' If both bounds lie on the same side of Y, the building does not cross the section and
        ' nothing is tested.
        If Y1 < Y And Y2 < Y Then 'occurs behind plane
        ElseIf Y1 > Y And Y2 > Y Then 'occurs infront of the plane
        Else
            If X >= X1 And X <= X2 Then
                If Z >= Z1 And Z <= Z2 Then DETECT = True
            End If

        End If

        Return DETECT

    End Function

    ''' <summary>
    ''' Collects the index of every building hit at section Ysection into L, growing it with ReDim
    ''' Preserve so that L(0..K) hold the hits in list order, and returns True if there was any. L
    ''' is left untouched when nothing is hit.
    ''' </summary>
    Public Function DetectBuildings(ByRef MyN As Integer, ByRef B As List(Of MOD_Buildings.Building), ByRef X As Double, ByRef Z As Double, ByRef L() As Integer, ByRef Ysection As Double) As Boolean
        Dim DetectedB As Boolean = False
        Dim i, N, K As Integer
        N = B.Count - 1

        K = -1
        Dim SECDETECTED As Boolean
        For i = 0 To N

            SECDETECTED = DetectBuilding(B(i), MyN, X, Z, Ysection)

            If SECDETECTED Then
                K = K + 1
                ReDim Preserve L(K)

                L(K) = i
                DetectedB = True
            End If

        Next

        Return DetectedB

    End Function

    ''' <summary>
    ''' Generic point pick: returns True when (X, Y) lies within a square of half-width Err around
    ''' (Xp, Yp), where Err is 6 over the smaller scale of MyG with the divisor floored at 1.
    ''' </summary>
    Public Function DetectPoint(ByRef X As Double, ByRef Y As Double, ByRef Xp As Double, ByRef Yp As Double, ByRef MyG As GraphSetting) As Boolean
        Dim DetectedB As Boolean
        Dim Err As Double
        Err = 1.0#
        Err = 6.0# / Math.Max(Math.Min(MyG.ScaleY, MyG.ScaleX), 1)

        DetectedB = False

        If Y >= Yp - Err And Y <= Yp + Err Then

            If X >= Xp - Err And X <= Xp + Err Then

                DetectedB = True
            Else

            End If
        Else

        End If

        Return DetectedB

    End Function

    ''' <summary>
    ''' Moment loads are tested like line loads, but at a single Z that does not depend on the
    ''' stage.
    ''' </summary>
    Public Function DetectMomentLoad(ByVal MyL As MOD_PARATIE.MomentLoad, ByRef MyStage As Integer, ByVal X As Double, ByVal Y As Double, ByRef DS As MOD_DesignSectionClass.DesignSection) As Boolean
        Dim ERR, ZFRAN, XFRAN As Double
        ERR = 6.0# / Math.Max(Math.Min(DS.GlobalXY.ScaleY, DS.GlobalXY.ScaleX), 1)


        Dim DETECT As Boolean = False

        ZFRAN = MyL.Z
        XFRAN = MyL.X

        If X <= XFRAN + ERR And X >= XFRAN - ERR Then
            If Y >= ZFRAN - ERR And Y <= ZFRAN + ERR Then
                DETECT = True
            Else
            End If
        Else

        End If

        Return DETECT
    End Function

    ''' <summary>
    ''' Prescribed loads use the same stage-independent box test as moment loads, centred on their X
    ''' and Z.
    ''' </summary>
    Public Function DetectPrescribedLoad(ByVal MyL As MOD_PrescribedConditions.PrescribedLoad, ByRef MyStage As Integer, ByVal X As Double, ByVal Y As Double, ByRef DS As MOD_DesignSectionClass.DesignSection) As Boolean
        Dim ERR, ZFRAN, XFRAN As Double
        ERR = 6.0# / Math.Max(Math.Min(DS.GlobalXY.ScaleY, DS.GlobalXY.ScaleX), 1)


        Dim DETECT As Boolean = False

        ZFRAN = MyL.Z
        XFRAN = MyL.X

        If X <= XFRAN + ERR And X >= XFRAN - ERR Then
            If Y >= ZFRAN - ERR And Y <= ZFRAN + ERR Then
                DETECT = True
            Else
            End If
        Else

        End If

        Return DETECT
    End Function

    ''' <summary>
    ''' Carries out a context-menu command on an item picked by the Detect functions. ItemType
    ''' selects the collection and ItemIndex the entry. CommandType 3 opens the item's edit form, 10
    ''' deletes after a Yes/No/Cancel prompt, and any other value is passed on to change per-stage
    ''' activity from stage MyN. Edit forms that return True set the shared UpdateGenTreeNow flag,
    ''' and every exception is swallowed, so a failed command returns quietly.
    ''' </summary>
    Sub Handle_ItemContextCommand(ByVal ItemType As Integer, _
                                  ByVal ItemIndex As Integer, _
                                  ByRef CommandType As Integer, _
                                  ByRef MyN As Integer, _
                                  ByRef nStageMax As Integer, _
                                  ByRef DS As MOD_DesignSectionClass.DesignSection, _
                                  ByVal SubItemIndex As Integer, _
                                  ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim nDSD As Integer
        Try
            If CommandType = 3 Then

                Select Case ItemType
                    Case 0 'Line Load
                        ' Forms receive the index of the parent design section, found by
                        ' GetMyDSparent from the current nDesignSection.
                        nDSD = MOD_DesignSections.GetMyDSparent(P3.DesignSections, nDesignSection)
                        Dim IT1 As New FRM_EditLineLoad(ItemIndex, MyN, nDSD)
                        If IT1.GetValues Then
                            UpdateGenTreeNow = True
                        End If
                        IT1.Dispose()

                    Case 1 'Vehicle
                        Dim nDSD1 As Integer
                        nDSD1 = MOD_DesignSections.GetMyDSparent(P3.DesignSections, nDSD1)
                        Dim VehF As New FRM_Vehicles(ItemIndex, MyN)
                        If VehF.GetVals Then UpdateGenTreeNow = True
                        VehF.Dispose()

                    Case 2 'Uniform Area Surcharge
                        Dim nDSD1 As Integer
                        nDSD1 = MOD_DesignSections.GetMyDSparent(P3.DesignSections, nDSD1)
                        Dim ssF As New FRM_AreaSurcharge(ItemIndex, MyN)
                        If ssF.GetVals Then UpdateGenTreeNow = True
                        ssF.Dispose()

                    Case 3 'Soil Nail
                        Dim ndsd1 As Integer
                        ndsd1 = MOD_DesignSections.GetMyDSparent(P3.DesignSections, ndsd1)
                        Dim snailF As New FRM_SoilNail(ItemIndex, MyN, nDesignSection, False)
                        If snailF.GetValues Then UpdateGenTreeNow = True
                        snailF.Dispose()

                    Case 4 'Wall Element -- Beam Section
                        ' Wall elements are edited through the command center, which receives
                        ' UpdateGenTreeNow as an argument instead of the flag being set here.
                        MOD_DeepCommandCenter.DeepCommandCenter.LaunchEditWallForm(MOD_3D_Project.Project3D, nDesignSection, P3.DesignSections, ItemIndex, UpdateGenTreeNow, True, True)

                    Case 5 'Wall
                        Dim nDSD1 As Integer
                        nDSD1 = MOD_DesignSections.GetMyDSparent(P3.DesignSections, nDesignSection)
                        Dim SCF As New FRM_QuickWall(nDSD1, ItemIndex, False, False)
                        If SCF.Getvalues Then UpdateGenTreeNow = True
                        SCF.Dispose()
                    Case 6 ' Soil Facing
                        Dim ndsd1 As Integer
                        ndsd1 = MOD_DesignSections.GetMyDSparent(P3.DesignSections, nDesignSection)
                        Dim snailF As New FRM_SoilNailFacing(ItemIndex, MyN, ndsd1, False)
                        If snailF.GetVals Then UpdateGenTreeNow = True
                        snailF.Dispose()

                    Case 7
                        Dim ndsd1 As Integer
                        ndsd1 = MOD_DesignSections.GetMyDSparent(P3.DesignSections, nDesignSection)
                        Dim snailF As New FRM_Soil_Reinforcement(ItemIndex, MyN, ndsd1, False)
                        If snailF.GetValues Then UpdateGenTreeNow = True
                        snailF.Dispose()

                    Case 8 'Moment Load
                        Dim nDSD1 As Integer

                        nDSD1 = MOD_DesignSections.GetMyDSparent(P3.DesignSections, nDesignSection)
                        Dim IT1 As New FRM_MomentLoad(ItemIndex, MyN, nDesignSection)
                        If IT1.GetValues Then UpdateGenTreeNow = True
                        IT1.Dispose()


                    Case 9 'MSE Wall

                        Dim nDSD1 As Integer
                        nDSD1 = MOD_DesignSections.GetMyDSparent(P3.DesignSections, nDSD1)

                        Dim FORMS As New FRM_MseWall(ItemIndex)
                        If FORMS.GetValues Then UpdateGenTreeNow = True
                        FORMS.Dispose()
                    Case 10 'Prescribed load
                        Dim nDSD1 As Integer

                        nDSD1 = MOD_DesignSections.GetMyDSparent(P3.DesignSections, nDesignSection)
                        ' The prescribed load form is seeded with the load's wall index and
                        ' elevation from the current section.
                        Dim IT2 As New FRM_Prescribed(ItemIndex, MyN, DS.PrescribedLoads(ItemIndex).WallIndex, DS.PrescribedLoads(ItemIndex).Z, nDSD1)

                        If IT2.getValues Then UpdateGenTreeNow = True
                        IT2.Dispose()

                    Case 11 'Heel block
                        Dim nDSD1 As Integer

                        nDSD1 = MOD_DesignSections.GetMyDSparent(P3.DesignSections, nDesignSection)
                        Dim IT2 As New FRM_HeelBlocks(DS.HeelBlocks(ItemIndex), nDSD1, MyN, ItemIndex)

                        If IT2.GetVals Then UpdateGenTreeNow = True
                        IT2.Dispose()
                    Case 16
                        Dim nDSD1 As Integer

                        nDSD1 = MOD_DesignSections.GetMyDSparent(P3.DesignSections, nDesignSection)
                        Dim TF As New FRM_TrainForm(DS.Trains(ItemIndex), nDesignSection)

                        If TF.getVals Then UpdateGenTreeNow = True
                        TF.Dispose()

                    Case 17
                        Dim nDSD1 As Integer

                        nDSD1 = MOD_DesignSections.GetMyDSparent(P3.DesignSections, nDesignSection)
                        Dim TF As New FRM_TunnelInstance(P3.DesignSections(nDSD1).TunnelInstances(ItemIndex), MyN)

                        If TF.GetVals Then UpdateGenTreeNow = True
                        TF.Dispose()

                End Select

                Exit Sub

            ElseIf CommandType = 10 Then 'Delete

                ' Only wall, train, tunnel and layer-zone types (5, 16, 17, 19) have a delete
                ' path; line loads return at once, and type 18 and all other types do nothing.
                Dim tempS As String = "This action will permanently delete the selected "

                Dim DSD1 As Integer = MOD_DesignSections.GetMyDSparent(P3.DesignSections, nDesignSection)

                Select Case ItemType
                    Case 0 'Line Load
                        Exit Sub
                    Case 5 'WALL

                        tempS = tempS & " wall and attached items. Do you want to proceed?"
                        ' Loops in this module run walls from 0 to GetNumberOfWalls, so a value of
                        ' 0 means only one wall remains, and it is kept.
                        If DS.GetNumberOfWalls = 0 Then
                            MsgBox("Cannot delete wall. Model must have atleast one wall.", MsgBoxStyle.OkOnly, MyProgName & ":  Warning.")
                            Exit Sub
                        End If
                        Dim tv As MsgBoxResult

                        tv = MsgBox(tempS, MsgBoxStyle.YesNoCancel, MyProgName & ":  Warning")

                        If tv = MsgBoxResult.Yes Then

                            ' DELETE_WALL receives the parent section and the whole project.
                            ' ExamineAllLinks is run on the parent section afterwards, as after
                            ' every delete in this branch.
                            Call MOD_DeepCommandCenter.DeepCommandCenter.DELETE_WALL(ItemIndex, P3.DesignSections(DSD1), DSD1, P3)
                            MOD_DesignSections.ExamineAllLinks(DSD1, P3.DesignSections)

                        End If

                        Exit Sub

                    Case 16 'train

                        tempS = tempS & " train-tracks. Do you want to proceed?"


                        Dim tv As MsgBoxResult

                        tv = MsgBox(tempS, MsgBoxStyle.YesNoCancel, MyProgName & ":  Warning")

                        If tv = MsgBoxResult.Yes Then
                            P3.DesignSections(DSD1).Trains.RemoveAt(ItemIndex)
                            MOD_DesignSections.ExamineAllLinks(DSD1, P3.DesignSections)

                        End If

                        Exit Sub

                    Case 17 'tunnels

                        tempS = tempS & " tunnel. Do you want to proceed?"


                        Dim tv As MsgBoxResult

                        tv = MsgBox(tempS, MsgBoxStyle.YesNoCancel, MyProgName & ":  Warning")

                        If tv = MsgBoxResult.Yes Then

                            ' Items tied to the tunnel are removed first, using the instance's
                            ' Tag, which must be read before the instance itself is removed from
                            ' the list.
                            P3.DesignSections(DSD1).RemoveItemsConnectedToTunnelInstance(P3.DesignSections(DSD1).TunnelInstances(ItemIndex).Tag)
                            P3.DesignSections(DSD1).TunnelInstances.RemoveAt(ItemIndex)
                            MOD_DesignSections.ExamineAllLinks(DSD1, P3.DesignSections)

                        End If

                        Exit Sub

                    Case 19


                        tempS = tempS & " layer zone. Do you want to proceed?"


                        Dim tv As MsgBoxResult

                        tv = MsgBox(tempS, MsgBoxStyle.YesNoCancel, MyProgName & ":  Warning")

                        If tv = MsgBoxResult.Yes Then

                            P3.DesignSections(DSD1).SoilZones.RemoveAt(ItemIndex)
                            MOD_DesignSections.ExamineAllLinks(DSD1, P3.DesignSections)

                        End If

                    Case 18


                End Select
            Else

                ' Activation commands pass the picked object to Handle_ItemOptions. The tunnel
                ' instead handles its own stages and also takes SubItemIndex.
                Select Case ItemType
                    Case 0 'DYNAMIC LOAD
                        Handle_ItemOptions(P3.PointLoads(ItemIndex), CommandType, MyN, nStageMax, ItemIndex)
                    Case 1 'Vehicle
                        Handle_ItemOptions(P3.Vehicles(ItemIndex), CommandType, MyN, nStageMax, ItemIndex)
                    Case 2 'Uniform Area Surcharge
                        Handle_ItemOptions(P3.UniformAreaSurcharges(ItemIndex), CommandType, MyN, nStageMax, ItemIndex)
                    Case 3 'Soil Nail
                        Handle_ItemOptions(DS.SoilNails(ItemIndex), CommandType, MyN, nStageMax, ItemIndex)
                    Case 4 'Wall Element -- Beam Section
                        Handle_ItemOptions(DS.WallElements(ItemIndex), CommandType, MyN, nStageMax, ItemIndex)
                    Case 5 ' MAIN WALL
                        Handle_ItemOptions(DS.Staging(ItemIndex).S, CommandType, MyN, nStageMax, ItemIndex)
                    Case 6
                        Handle_ItemOptions(DS.SoilNailFacings(ItemIndex), CommandType, MyN, nStageMax, ItemIndex)
                    Case 7
                        Handle_ItemOptions(DS.SoilReinforcements(ItemIndex), CommandType, MyN, nStageMax, ItemIndex)
                    Case 8
                        Handle_ItemOptions(DS.MomentLoads(ItemIndex), CommandType, MyN, nStageMax, ItemIndex)
                    Case 9
                        Handle_ItemOptions(DS.MSEwalls(ItemIndex), CommandType, MyN, nStageMax, ItemIndex)
                    Case 10
                        Handle_ItemOptions(DS.PrescribedLoads(ItemIndex), CommandType, MyN, nStageMax, ItemIndex)
                    Case 11
                        Handle_ItemOptions(DS.HeelBlocks(ItemIndex), CommandType, MyN, nStageMax, ItemIndex)
                    Case 16
                        Handle_ItemOptions(DS.Trains(ItemIndex), CommandType, MyN, nStageMax, ItemIndex)
                    Case 17
                        DS.TunnelInstances(ItemIndex).Handle_ItemOptions(CommandType, MyN, nStageMax, SubItemIndex)
                    Case 19
                        Handle_ItemOptions(DS.SoilZones(ItemIndex), CommandType, MyN, nStageMax, ItemIndex)
                End Select
            End If

            Exit Sub

        Catch ex As Exception
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Applies an activation command, through late binding on Object, to any item that exposes an
    ''' IsActive collection indexed by stage. Commands 1 and 2 set the current stage, 4 and 5 apply
    ''' from it to the last stage, 6 and 7 apply from stage 0 up to it, 8 and 9 apply to every
    ''' stage, and 3 calls the item's LaunchEdit. Any exception, such as an item lacking the
    ''' expected members, ends the command silently.
    ''' </summary>
    Sub Handle_ItemOptions(ByRef O As Object, ByRef CommandType As Integer, ByRef MyN1 As Integer, ByRef MyNmax As Integer, ByRef ItemIndex As Integer)
        Try
            Dim MYN3, I As Integer

            Dim tempUpperBound As Integer
            ' The last stage index is read from IsActive as an array first and, failing that, from
            ' Count as for a list. If both fail it stays 0, and only stage 0 can then be changed.
            Try
                tempUpperBound = O.IsActive.getUpperBound(0)
            Catch ex As Exception
                Try
                    tempUpperBound = O.IsActive.Count - 1
                Catch ex1 As Exception

                End Try
            End Try

            ' The current stage is clamped to the last stored one. With IsActive(0..5) and MyN1 =
            ' 7, MYN3 is 5, so command 4 sets only stage 5 while command 6 sets stages 0 to 5.
            MYN3 = Math.Min(MyN1, tempUpperBound)


            Select Case CommandType
                Case 1 'Activate sequence
                    O.IsActive(MYN3) = True
                Case 2 'Deactivate sequency
                    O.IsActive(MYN3) = False
                Case 3 'Edit
                    Call O.LaunchEdit(ItemIndex)
                Case 4 'activate from here
                    For I = MYN3 To tempUpperBound
                        O.IsActive(I) = True
                    Next I
                Case 5 'deactivate from here
                    For I = MYN3 To tempUpperBound
                        O.IsActive(I) = False
                    Next I
                Case 6 'Activate upto here
                    For I = 0 To MYN3
                        O.IsActive(I) = True
                    Next I
                Case 7 'Deactivate from the beginning 
                    For I = 0 To MYN3
                        O.IsActive(I) = False
                    Next I

                Case 8 'Activate upto last stage
                    MYN3 = tempUpperBound
                    For I = 0 To MYN3
                        O.IsActive(I) = True
                    Next I

                Case 9 'Deactivate upto last stage
                    MYN3 = tempUpperBound
                    For I = 0 To MYN3
                        O.IsActive(I) = False
                    Next I
            End Select


            Exit Sub

        Catch ex As Exception
            Exit Sub

        End Try
    End Sub

    'OVERLOAD
    Sub Handle_ItemOptions(ByRef O As List(Of MOD_StageClass.Stage), ByRef CommandType As Integer, ByRef MyN1 As Integer, ByRef MyNmax As Integer, ByRef ItemIndex As Integer)
        ' Same command set for a list of stages, switching each stage's BaseWallIsActive flag,
        ' with the stage clamped to the last list index. Edit (3) does nothing here.
        Try
            Dim MYN3, I As Integer

            MYN3 = Math.Min(MyN1, O.Count - 1)
            Select Case CommandType
                Case 1 'Activate sequence
                    O(MYN3).BaseWallIsActive = True
                Case 2 'Deactivate sequency
                    O(MYN3).BaseWallIsActive = False
                Case 3 'Edit

                Case 4 'activate from here
                    For I = MYN3 To O.Count - 1
                        O(I).BaseWallIsActive = True
                    Next I
                Case 5 'deactivate from here
                    For I = MYN3 To O.Count - 1
                        O(I).BaseWallIsActive = False
                    Next I
                Case 6 'Activate upto here
                    For I = 0 To MYN3
                        O(I).BaseWallIsActive = True
                    Next I
                Case 7 'Deactivate from the beginning 
                    For I = 0 To MYN3
                        O(I).BaseWallIsActive = False
                    Next I

                Case 8 'Activate upto last stage
                    MYN3 = O.Count - 1
                    For I = 0 To MYN3
                        O(I).BaseWallIsActive = True
                    Next I

                Case 9 'Deactivate upto last stage
                    MYN3 = O.Count - 1
                    For I = 0 To MYN3
                        O(I).BaseWallIsActive = False
                    Next I
            End Select


            Exit Sub

        Catch ex As Exception
            Exit Sub

        End Try
    End Sub

End Module
