' Draws a vehicle's body and wheels in cross-section view, scales its dimensions to new units,
' tests whether a point and a range along the vehicle's Y axis meet its body, and opens an editor
' for it. DrawSection and Detect both build the body footprint the same way: a rectangle around
' the vehicle's reference point for state N, rotated by THETA(N) degrees and reduced to its
' axis-aligned extents. Both clamp the state index to the upper bound of IsActive. ModifyUnits
' rescales the stored lengths and loads, then calls GenerateCoordinates so that later drawing and
' detection use wheel coordinates that match the new units.
Partial Module MOD_Surcharges

    Partial Public Class Vehicle

        ''' <summary>
        ''' Draws vehicle S at state MyN onto g as a section view. Horizontal screen position comes
        ''' from the rotated plan footprint. Vertical position comes from elevations mapped through
        ''' MyG, with the origin at MyXo and MyYo. Body boxes are drawn first and the wheels are
        ''' drawn over them.
        ''' </summary>
        Public Sub DrawSection(ByRef g As Graphics, ByRef S As Vehicle, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Xc As Double, ByRef Yc As Double, ByRef MyI As ProjectInformation)
            'When drawing section views first the wheels are drawn to enable the vehicle to be drawy
            'Only the tyres are drawn in elevation
            'The wheel plan is drawn first then the elevation
            Dim myHatchB As New System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.Percent80, Color.Yellow, Color.OrangeRed)
            Dim myPen As New Pen(Color.Red)
            Dim j As Integer
            Dim N As Integer
            Dim X() As Integer
            Dim Y() As Integer
            Dim Xx() As Double
            Dim Yy() As Double
            Dim myStrFont As New Font("Verdana", 8, FontStyle.Bold)
            Dim myBrush As New SolidBrush(Color.LightGray)
            'Enable the State
            'Handling unequal sets of arrays
            N = Math.Min(MyN, S.IsActive.GetUpperBound(0))
            ' An inactive state is drawn in muted styling. The brush colour ends as BlanchedAlmond
            ' because the second assignment replaces Black.
            If S.IsActive(N) = False Then
                myHatchB.Dispose()
                myHatchB = New System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.DottedDiamond, Color.LightGray, Color.Empty)
                myBrush.Color = Color.Black
                myPen.Color = Color.LightGray
                myBrush.Color = Color.BlanchedAlmond
            End If

            Dim U1 As Double    'top level of vehicle
            Dim U2 As Double
            Dim Lo As Double
            Dim X1 As Integer
            Dim X2 As Integer
            Dim nL As Integer
            Dim myGraphPath As New System.Drawing.Drawing2D.GraphicsPath
            Dim tB As New System.Drawing.Drawing2D.GraphicsPath
            'back of truck box
            Select Case S.Type
                ' Type 0 is a single box whose plan corners are at X ± Width/2. It runs from Y +
                ' Lstart to Y - (sum of AxleOffset) - Lend.
                Case 0
                    ReDim X(3)
                    ReDim Y(3)
                    ReDim Xx(3)
                    ReDim Yy(3)
                    Xx(0) = S.X(N) + S.Width * 0.5
                    Yy(0) = S.Y(N) + S.Lstart
                    Xx(1) = S.X(N) - S.Width * 0.5
                    Yy(1) = Yy(0)
                    Lo = 0
                    'Compute distance from centerline to front of truck
                    For nL = 0 To S.AxleOffset.GetUpperBound(0)
                        Lo += S.AxleOffset(nL)
                    Next nL
                    ' For example, with Y = 0, Lstart = 1, offsets {3, 4} and Lend = 1.5: Yy(0) =
                    ' 1 and Yy(2) = 1 - 7 - 1 - 1.5 = -8.5, so the box is 9.5 long.
                    Yy(2) = Yy(0) - Lo - S.Lstart - S.Lend
                    Yy(3) = Yy(2)
                    Xx(2) = Xx(1)
                    Xx(3) = Xx(0)
                    ' In elevation, the box runs from 0.35 wheel diameters above the base level
                    ' Z(N) up to the full Height.
                    U1 = Z(N) + 0.35 * WheelDiameter
                    U2 = Z(N) + Height
                    ' THETA is stored in degrees and converted to radians here. The corners are
                    ' then rotated about the vehicle reference point S.X(N), S.Y(N).
                    Lo = S.THETA(N) * Math.PI / 180
                    Rotate_CoordinatesMult(Xx, Yy, S.X(N), S.Y(N), Lo)
                    ' Only the smallest and largest rotated X values are used, so the section
                    ' shows the widest horizontal extent of the rotated box.
                    X1 = MyXo + (Array_FindMin(Xx) - MyG.Xmin) * MyG.ScaleX
                    X2 = MyXo + (Array_FindMax(Xx) - MyG.Xmin) * MyG.ScaleX
                    For j = 0 To 3
                        X(j) = MyXo + (Xx(j) - MyG.Xmin) * MyG.ScaleX
                    Next j
                    ' Screen Y grows downward, so elevations are subtracted from MyG.Ymax. This
                    ' puts the higher U2 above U1 on screen.
                    Y(0) = MyYo + (MyG.Ymax - U1) * MyG.ScaleY
                    Y(1) = MyYo + (MyG.Ymax - U2) * MyG.ScaleY
                    myGraphPath.AddLine(X1, Y(0), X2, Y(0))
                    myGraphPath.AddLine(X2, Y(0), X2, Y(1))
                    myGraphPath.AddLine(X2, Y(1), X1, Y(1))
                    ' GraphicsPath joins a new line to the end of the previous segment. This
                    ' zero-length line therefore adds the left edge from (X1, Y1) back to (X1,
                    ' Y0).
                    myGraphPath.AddLine(X1, Y(0), X1, Y(0))
                    g.FillPath(myHatchB, myGraphPath)
                    g.DrawPath(myPen, myGraphPath)

                ' Type 1 draws two boxes. The rear box runs Lfront back from Y + Lstart, and the
                ' front box is handled below.
                Case 1
                    ReDim X(3)
                    ReDim Y(3)
                    ReDim Xx(3)
                    ReDim Yy(3)
                    Xx(0) = S.X(N) + S.Width * 0.5
                    Yy(0) = S.Y(N) + S.Lstart
                    Xx(1) = S.X(N) - S.Width * 0.5
                    Yy(1) = Yy(0)
                    Yy(2) = Yy(0) - S.Lfront
                    Yy(3) = Yy(2)
                    Xx(2) = Xx(1)
                    Xx(3) = Xx(0)
                    U1 = Z(N) + 0.35 * WheelDiameter
                    U2 = Z(N) + Height
                    Lo = S.THETA(N) * Math.PI / 180
                    Rotate_CoordinatesMult(Xx, Yy, S.X(N), S.Y(N), Lo)
                    X1 = MyXo + (Array_FindMin(Xx) - MyG.Xmin) * MyG.ScaleX
                    X2 = MyXo + (Array_FindMax(Xx) - MyG.Xmin) * MyG.ScaleX
                    For j = 0 To 3
                        X(j) = MyXo + (Xx(j) - MyG.Xmin) * MyG.ScaleX
                    Next j
                    Y(0) = MyYo + (MyG.Ymax - U1) * MyG.ScaleY
                    Y(1) = MyYo + (MyG.Ymax - U2) * MyG.ScaleY
                    myGraphPath.AddLine(X1, Y(0), X2, Y(0))
                    myGraphPath.AddLine(X2, Y(0), X2, Y(1))
                    myGraphPath.AddLine(X2, Y(1), X1, Y(1))
                    myGraphPath.AddLine(X1, Y(0), X1, Y(0))
                    g.FillPath(myHatchB, myGraphPath)
                    g.DrawPath(myPen, myGraphPath)

                    g.FillPath(myHatchB, myGraphPath)
                    g.DrawPath(myPen, myGraphPath)
                    ' The path is cleared so the front box becomes a separate figure instead of
                    ' being joined to the rear box.
                    myGraphPath.Reset()

                    'front of truck
                    Lo = 0
                    For nL = 0 To S.AxleOffset.GetUpperBound(0)
                        Lo += S.AxleOffset(nL)
                    Next nL
                    Xx(0) = S.X(N) + S.Width * 0.5
                    ' The front box ends at Y - (sum of offsets) - Lend and is Ltract long. With
                    ' offsets {3, 4}, Lend 1.5 and Ltract 2 at Y = 0, it spans -6.5 to -8.5.
                    Yy(0) = S.Y(N) - Lo + S.Ltract - S.Lend
                    Xx(1) = S.X(N) - S.Width * 0.5
                    Yy(1) = Yy(0)
                    Yy(2) = S.Y(N) - Lo - S.Lend
                    Yy(3) = Yy(2)
                    Xx(2) = Xx(1)
                    Xx(3) = Xx(0)
                    U1 = Z(N) + 0.35 * WheelDiameter
                    U2 = Z(N) + Height

                    Lo = S.THETA(N) * Math.PI / 180
                    Rotate_CoordinatesMult(Xx, Yy, S.X(N), S.Y(N), Lo)
                    X1 = MyXo + (Array_FindMin(Xx) - MyG.Xmin) * MyG.ScaleX
                    X2 = MyXo + (Array_FindMax(Xx) - MyG.Xmin) * MyG.ScaleX
                    For j = 0 To 3
                        X(j) = MyXo + (Xx(j) - MyG.Xmin) * MyG.ScaleX
                    Next j
                    Y(0) = MyYo + (MyG.Ymax - U1) * MyG.ScaleY
                    Y(1) = MyYo + (MyG.Ymax - U2) * MyG.ScaleY
                    myGraphPath.AddLine(X1, Y(0), X2, Y(0))
                    myGraphPath.AddLine(X2, Y(0), X2, Y(1))
                    myGraphPath.AddLine(X2, Y(1), X1, Y(1))
                    myGraphPath.AddLine(X1, Y(0), X1, Y(0))
                    g.FillPath(myHatchB, myGraphPath)
                    g.DrawPath(myPen, myGraphPath)

                ' Type 2 uses the same single-box footprint as type 0. Any other Type value draws
                ' no body, only wheels.
                Case 2
                    ReDim X(3)
                    ReDim Y(3)
                    ReDim Xx(3)
                    ReDim Yy(3)
                    Xx(0) = S.X(N) + S.Width * 0.5
                    Yy(0) = S.Y(N) + S.Lstart
                    Xx(1) = S.X(N) - S.Width * 0.5
                    Yy(1) = Yy(0)
                    Lo = 0
                    'Compute distance from centerline to front of truck
                    For nL = 0 To S.AxleOffset.GetUpperBound(0)
                        Lo += S.AxleOffset(nL)
                    Next nL
                    Yy(2) = Yy(0) - Lo - S.Lstart - S.Lend
                    Yy(3) = Yy(2)
                    Xx(2) = Xx(1)
                    Xx(3) = Xx(0)

                    U1 = Z(N) + 0.35 * WheelDiameter
                    U2 = Z(N) + Height
                    Lo = S.THETA(N) * Math.PI / 180
                    Rotate_CoordinatesMult(Xx, Yy, S.X(N), S.Y(N), Lo)
                    X1 = MyXo + (Array_FindMin(Xx) - MyG.Xmin) * MyG.ScaleX
                    X2 = MyXo + (Array_FindMax(Xx) - MyG.Xmin) * MyG.ScaleX
                    For j = 0 To 3
                        X(j) = MyXo + (Xx(j) - MyG.Xmin) * MyG.ScaleX
                    Next j
                    Y(0) = MyYo + (MyG.Ymax - U1) * MyG.ScaleY
                    Y(1) = MyYo + (MyG.Ymax - U2) * MyG.ScaleY
                    myGraphPath.AddLine(X1, Y(0), X2, Y(0))
                    myGraphPath.AddLine(X2, Y(0), X2, Y(1))
                    myGraphPath.AddLine(X2, Y(1), X1, Y(1))
                    myGraphPath.AddLine(X1, Y(0), X1, Y(0))
                    g.FillPath(myHatchB, myGraphPath)
                    g.DrawPath(myPen, myGraphPath)

                    g.FillPath(myHatchB, myGraphPath)
                    g.DrawPath(myPen, myGraphPath)

            End Select

            ' The angle is recomputed because Lo was reused as an axle-offset sum inside the
            ' Select Case.
            Lo = S.THETA(N) * Math.PI / 180

            'Wheels are next (if included)
            If S.IsActive(N) Then
                ' Active vehicles draw their wheels in dark grey with light grey fill. Inactive
                ' ones keep the muted pen and brush set earlier.
                myPen.Color = Color.DarkGray 'Very importnt(ModWheel Color) Color.DarkGray
                myBrush.Color = Color.LightGray
            End If
            ' Each axle index reads the wheel coordinate arrays xA, yA and zA as (axle, side,
            ' state). Side 0 and side 1 are the two ends of the axle.
            For nL = 0 To S.AxleOffset.GetUpperBound(0)
                Dim Z2 As Double
                Dim Z3 As Double
                Dim Z4 As Double
                ' A single axle is drawn as a bar between its two wheel positions, with the wheels
                ' drawn separately.
                If S.IsTandem(nL) = False Then
                    'Z2 is the y value in elevation
                    Z2 = S.WheelDiameter * 0.1
                    Z3 = 0.5 * (S.xA(nL, 0, N) + S.xA(nL, 1, N))
                    Z4 = S.zA(nL, 0, N) + 0.5 * S.WheelDiameter
                    ' The axle bar is centred between the two wheel X values, is 0.1 wheel
                    ' diameters thick, and sits half a diameter above the wheel's base level.
                    DrawPlan_Rect(g, S.AxleWidth(nL), Z2, Z3, Z4, 0.0, MyG, MyXo, MyYo, myPen, Brushes.Crimson)

                    ' Both wheels are cut at 0.65 of the wheel diameter and drawn with the same
                    ' angle as the body.
                    Draw_WheelSection(g, S.WheelDiameter, S.WheelThick, 0.65 * S.WheelDiameter, S.xA(nL, 0, N), S.yA(nL, 0, N), S.zA(nL, 0, N), Lo, MyG, MyXo, MyYo, myPen, myBrush)

                    Draw_WheelSection(g, S.WheelDiameter, S.WheelThick, 0.65 * S.WheelDiameter, S.xA(nL, 1, N), S.yA(nL, 1, N), S.zA(nL, 1, N), Lo, MyG, MyXo, MyYo, myPen, myBrush)

                Else
                    'set the coordinates
                    Xx(0) = S.xA(nL, 0, N) + 0.6 * S.WheelThick * Math.Cos(Lo)
                    ' A tandem axle doubles each wheel. Two wheels are placed 0.6 wheel
                    ' thicknesses either side of each end point, along the direction given by (cos
                    ' Lo, sin Lo). These values fill the four-element Xx and Yy arrays from the
                    ' body step.
                    Yy(0) = S.yA(nL, 0, N) + 0.6 * S.WheelThick * Math.Sin(Lo)
                    Xx(1) = S.xA(nL, 0, N) - 0.6 * S.WheelThick * Math.Cos(Lo)
                    Yy(1) = S.yA(nL, 0, N) - 0.6 * S.WheelThick * Math.Sin(Lo)
                    Xx(2) = S.xA(nL, 1, N) + 0.6 * S.WheelThick * Math.Cos(Lo)
                    Yy(2) = S.yA(nL, 1, N) + 0.6 * S.WheelThick * Math.Sin(Lo)
                    Xx(3) = S.xA(nL, 1, N) - 0.6 * S.WheelThick * Math.Cos(Lo)
                    Yy(3) = S.yA(nL, 1, N) - 0.6 * S.WheelThick * Math.Sin(Lo)
                    Z2 = S.WheelDiameter * 0.1
                    Z3 = 0.5 * (S.xA(nL, 0, N) + S.xA(nL, 1, N))
                    Z4 = S.zA(nL, 0, N) + 0.5 * S.WheelDiameter
                    DrawPlan_Rect(g, S.AxleWidth(nL), Z2, Z3, Z4, 0.0, MyG, MyXo, MyYo, myPen, Brushes.Crimson)

                    ' All four tandem wheels use the side-0 base level, so both sides are drawn at
                    ' the same height.
                    For j = 0 To 3
                        Draw_WheelSection(g, S.WheelDiameter, S.WheelThick, 0.65 * S.WheelDiameter, Xx(j), Yy(j), S.zA(nL, 0, N), Lo, MyG, MyXo, MyYo, myPen, myBrush)
                    Next
                End If
            Next
            ' These objects were created by this method and are released here. The caller keeps
            ' ownership of g.
            myHatchB.Dispose()
            myPen.Dispose()
            myStrFont.Dispose()
            myBrush.Dispose()
            myGraphPath.Dispose()
            tB.Dispose()
        End Sub

        ''' <summary>
        ''' Multiplies every stored length by U.L and every axle load by U.F, optionally rounds the
        ''' results, and then rebuilds the derived coordinates.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            Dim KK As Integer
            WheelDiameter = WheelDiameter * U.L
            WheelThick = WheelThick * U.L
            Width = Width * U.L
            Height = Height * U.L
            Lend = Lend * U.L
            Lstart = Lstart * U.L
            Ltract = Ltract * U.L
            Lfront = Lfront * U.L
            Try
                ' AxleWidth and AxleOffset are looped over AxleLoad's bound. Any exception is
                ' swallowed, so elements after the failing index stay unconverted.
                For KK = 0 To AxleLoad.GetUpperBound(0)
                    AxleLoad(KK) = AxleLoad(KK) * U.F
                    AxleWidth(KK) = AxleWidth(KK) * U.L
                    AxleOffset(KK) = AxleOffset(KK) * U.L
                Next
            Catch ex As Exception

            End Try


            Try
                ' Y and Z are looped over X's bound, with the same swallowed-exception behaviour
                ' as the axle loop.
                For KK = 0 To X.GetUpperBound(0)
                    X(KK) = X(KK) * U.L
                    Y(KK) = Y(KK) * U.L
                    Z(KK) = Z(KK) * U.L
                Next
            Catch ex As Exception

            End Try

            ' Rounding is done after scaling, so the number of decimals applies to the new units.
            ' For example, Width 2.5 × 0.3048 = 0.762, which rounds to 0.8 when rL = 1.
            If DoRound Then
                WheelDiameter = Math.Round(WheelDiameter, U.rL)
                WheelThick = Math.Round(WheelThick, U.rL)
                Width = Math.Round(Width, U.rL)
                Height = Math.Round(Height, U.rL)
                Lend = Math.Round(Lend, U.rL)
                Lstart = Math.Round(Lstart, U.rL)
                Ltract = Math.Round(Ltract, U.rL)
                Lfront = Math.Round(Lfront, U.rL)
                Try
                    For KK = 0 To AxleLoad.GetUpperBound(0)
                        AxleLoad(KK) = Math.Round(AxleLoad(KK), U.rF)
                        AxleWidth(KK) = Math.Round(AxleWidth(KK), U.rL)
                        AxleOffset(KK) = Math.Round(AxleOffset(KK), U.rL)
                    Next
                Catch ex As Exception

                End Try


                Try
                    For KK = 0 To X.GetUpperBound(0)
                        X(KK) = Math.Round(X(KK), U.rL)
                        Y(KK) = Math.Round(Y(KK), U.rL)
                        Z(KK) = Math.Round(Z(KK), U.rL)
                    Next
                Catch ex As Exception

                End Try
            End If
            'Regenerate the Coordinates
            Try
                ' Wheel coordinates are regenerated from the rescaled dimensions so that drawing
                ' and detection match. A failure here is ignored and the old coordinates are kept.
                GenerateCoordinates()
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Returns True when elevation Z lies between S's base level and its top, X lies within the
        ''' rotated footprint's X extent, and the range Ymin to Ymax overlaps the footprint's Y
        ''' extent. All bounds are inclusive. Inside this function, X and Z are the parameters,
        ''' which hide the instance arrays of the same names, so vehicle positions are read through
        ''' S.
        ''' </summary>
        Public Function Detect(ByRef S As Vehicle, ByRef MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef Ymin As Double, ByRef Ymax As Double) As Boolean
            'Determine whether a point is in a vehicle
            'First check Z
            Dim o As Integer
            Dim N As Integer
            ' The state index is clamped in the same way as in DrawSection, so an index beyond
            ' IsActive uses the last state.
            N = Math.Min(S.IsActive.GetUpperBound(0), MyN)
            Dim Zmin As Double
            Dim Zmax As Double
            Zmin = S.Z(N)
            Zmax = Zmin + S.Height
            ' A point above or below the body falls through the empty branch, and the function
            ' returns its default of False.
            If Z > Zmax Or Z < Zmin Then

            Else
                Detect = False
                'Coordinates around the body
                Dim Lo As Double
                ' The footprint matches the type 0 body in DrawSection: ± Width/2 across, and from
                ' Y + Lstart to Y - (sum of offsets) - Lend along the vehicle.
                Dim Xo(3) As Double
                Dim Yo(3) As Double
                'Mult rot
                'The stiupid program assume point 1 is the centroid
                Xo(0) = S.X(N) + S.Width * 0.5
                Yo(0) = S.Y(N) + S.Lstart
                Xo(1) = S.X(N) - S.Width * 0.5
                Yo(1) = Yo(0)
                '2 and 3 can be Moved upts in the Partial truck bit
                'Which is now deprecated
                'Compute the wheels and their movement into side boxes (Ref Design truck plan
                Lo = 0
                For o = 0 To S.AxleOffset.GetUpperBound(0)
                    Lo = Lo + S.AxleOffset(o)
                Next
                Yo(2) = Yo(0) - Lo - S.Lstart - S.Lend
                Yo(3) = Yo(2)
                Xo(2) = Xo(1)
                Xo(3) = Xo(0)
                Lo = S.THETA(N) * Math.PI / 180
                ' The footprint is rotated by THETA about the vehicle's reference point before its
                ' extents are taken, so the test uses the rotated rectangle's bounding box.
                Rotate_CoordinatesMult(Xo, Yo, S.X(N), S.Y(N), Lo)
                Dim Xmin As Double
                Dim Xmax As Double
                ' For example, with THETA zero, X(N) = 0 and Width = 2.5, the extent is -1.25 to
                ' 1.25. A probe at X = 1.0 passes this test.
                Xmax = Array_FindMax(Xo)
                Xmin = Array_FindMin(Xo)
                'Now, Find o bject in the X-direction
                If X < Xmin Or X > Xmax Then
                    Exit Function
                End If
                ' Now in the y-direction
                'The Ypoint needs to be greater than the Xmax side of the object(SHould also be tested for water levels<1um
                Dim YMx As Double
                Dim YMn As Double
                YMx = Array_FindMax(Yo)
                YMn = Array_FindMin(Yo)
                ' These two tests check for overlap. With a body from -8.5 to 1 and a query range
                ' of 2 to 5, YMx = 1 is below Ymin = 2, so the result is False.
                If YMn > Ymax Then
                    Exit Function
                End If

                If YMx < Ymin Then
                    Exit Function
                End If
                ' This point is reached only when all three axis tests pass.
                Detect = True
            End If

        End Function
        ''' <summary>
        ''' Opens the vehicle editor for this index with a second argument of 0. This method neither
        ''' keeps nor shows the created instance.
        ''' </summary>
        Public Sub LaunchEdit(ByVal Index As Integer)
            Try
                ' Any exception raised while constructing the form is swallowed, so a failed
                ' editor launch leaves the caller unaffected.
                Dim MyNewFrm As New FRM_Vehicles(Index, 0)
            Catch ex As Exception

            End Try
        End Sub

    End Class

End Module
