' Each Vehicle holds per-axle arrays (load, width, offset, tandem flag), per-station arrays
' (active flag, X, Y, Z, heading THETA), and wheel points xA/yA/zA indexed by axle, side (0 or 1)
' and station. Copy, Redimension, GenerateCoordinates, ToString, FromString and DrawPlan all work
' on these arrays. GenerateCoordinates derives the wheel points from the other arrays. FromString
' sizes the arrays through Redimension, fills them in the order ToString writes them, and then
' calls GenerateCoordinates. DrawPlan reads xA/yA, so the wheel points must have been generated
' before a vehicle is drawn.
Imports VALRANO.MOD_Draw2DPlan

Partial Module MOD_Surcharges
    Partial Class Vehicle
        ''' <summary>
        ''' The axle count comes from AxleOffset's upper bound and the station count from IsActive's
        ''' upper bound. The source's AxleLoad, AxleWidth and IsTandem must reach at least the axle
        ''' bound, X/Y/Z/THETA at least the station bound, and xA/yA/zA both. nAxles is copied as
        ''' stored, not recomputed.
        ''' </summary>
        Public Sub Copy(ByRef V2 As Vehicle)
            Dim i As Integer
            Dim j As Integer
            Dim jA As Integer
            Dim ii As Integer

            V2.name = name
            V2.Type = Type

            V2.Height = Height
            V2.Lend = Lend
            V2.Lfront = Lfront
            V2.Lstart = Lstart
            V2.Ltract = Ltract
            V2.Width = Width
            V2.WheelDiameter = WheelDiameter
            V2.WheelThick = WheelThick

            V2.nAxles = nAxles
            ' ii and jA are upper bounds, not counts: a vehicle with 2 axles and 3 stations gives
            ' jA = 1 and ii = 2.
            ii = IsActive.GetUpperBound(0)
            jA = AxleOffset.GetUpperBound(0)
            ReDim Preserve V2.AxleLoad(jA)
            ReDim Preserve V2.AxleWidth(jA)
            ReDim Preserve V2.AxleOffset(jA)
            ReDim Preserve V2.IsTandem(jA)
            ReDim Preserve V2.IsActive(ii)
            ReDim Preserve V2.X(ii)
            ReDim Preserve V2.Y(ii)
            ReDim Preserve V2.Z(ii)
            ReDim Preserve V2.THETA(ii)
            ' These are allocated without Preserve because both their first and last bounds may
            ' differ from V2's old shape. The nested loop below overwrites every element.
            ReDim V2.xA(jA, 1, ii)
            ReDim V2.yA(jA, 1, ii)
            ReDim V2.zA(jA, 1, ii)
            For i = 0 To jA
                V2.AxleLoad(i) = AxleLoad(i)
                V2.AxleOffset(i) = AxleOffset(i)
                V2.AxleWidth(i) = AxleWidth(i)
                V2.IsTandem(i) = IsTandem(i)
            Next
            For i = 0 To ii
                V2.IsActive(i) = IsActive(i)
                V2.X(i) = X(i)
                V2.Y(i) = Y(i)
                V2.Z(i) = Z(i)
                V2.THETA(i) = THETA(i)
            Next
            For j = 0 To jA
                For i = 0 To ii
                    V2.xA(j, 0, i) = xA(j, 0, i)
                    V2.xA(j, 1, i) = xA(j, 1, i)
                    V2.yA(j, 0, i) = yA(j, 0, i)
                    V2.yA(j, 1, i) = yA(j, 1, i)
                    V2.zA(j, 0, i) = zA(j, 0, i)
                    V2.zA(j, 1, i) = zA(j, 1, i)
                Next
            Next
        End Sub

        ''' <summary>
        ''' nA is an axle count, but nST is a station upper bound. Redimension(3, 5) gives axles
        ''' 0..2 and stations 0..5, which is six stations. An nA of 0 gives upper bound -1, which
        ''' makes the axle arrays empty.
        ''' </summary>
        Public Sub Redimension(ByRef nA As Integer, ByRef nST As Integer)
            Dim ii As Integer
            ii = nA - 1
            ' Preserve keeps existing values in the surviving slots. New slots start at 0 or
            ' False, so a new axle is not tandem until IsTandem is set.
            ReDim Preserve AxleLoad(ii)
            ReDim Preserve AxleWidth(ii)
            ReDim Preserve AxleOffset(ii)
            ReDim Preserve IsTandem(ii)

            ReDim Preserve IsActive(nST)
            ReDim Preserve X(nST)
            ReDim Preserve Y(nST)
            ReDim Preserve Z(nST)
            ReDim Preserve THETA(nST)

            ' ReDim Preserve on a multidimensional array may change only its last bound. When the
            ' axle count changes, the wheel points are reallocated empty and must be rebuilt by
            ' GenerateCoordinates.
            If xA Is Nothing OrElse xA.GetUpperBound(0) = ii Then
                ReDim Preserve xA(ii, 1, nST)
                ReDim Preserve yA(ii, 1, nST)
                ReDim Preserve zA(ii, 1, nST)
            Else
                ReDim xA(ii, 1, nST)
                ReDim yA(ii, 1, nST)
                ReDim zA(ii, 1, nST)
            End If
        End Sub
        ''' <summary>
        ''' For each station, the axles are stacked backwards from the station point by cumulative
        ''' offsets. With offsets 1.2 and 3.0 and Y = 0, axle 0 sits at y = -1.2 and axle 1 at y =
        ''' -4.2. Each axle's two sides lie half its width either side of X: width 2.0 at X = 10
        ''' gives 9 and 11. Each station's points are then rotated about its own (X, Y) by THETA
        ''' degrees.
        ''' </summary>
        Public Sub GenerateCoordinates()
            Dim jA As Integer
            Dim j As Integer
            Dim i As Integer
            Dim ri As Double
            Dim nST As Integer
            jA = AxleOffset.GetUpperBound(0)
            nST = IsActive.GetUpperBound(0)
            ' The arrays are reallocated on every call, so any earlier points are discarded and
            ' the shape always matches the current axle and station bounds.
            ReDim zA(jA, 1, nST)
            ReDim xA(jA, 1, nST)
            ReDim yA(jA, 1, nST)
            For i = 0 To nST
                ri = 0
                For j = 0 To jA
                    ' ri is reset per station and accumulates, so axle j lies at the sum of
                    ' offsets 0..j behind Y, not at its own offset alone.
                    ri = ri + AxleOffset(j)
                    yA(j, 0, i) = Y(i) - ri
                    yA(j, 1, i) = Y(i) - ri
                    xA(j, 0, i) = X(i) - AxleWidth(j) * 0.5
                    xA(j, 1, i) = X(i) + AxleWidth(j) * 0.5
                    zA(j, 0, i) = Z(i)
                    zA(j, 1, i) = Z(i)
                Next
            Next


            'rotate
            Dim xx(,) As Double
            Dim yy(,) As Double
            Dim tha As Double
            ReDim xx(jA, 1)
            ReDim yy(jA, 1)

            For i = 0 To nST
                ' THETA is stored in degrees and converted to radians for the rotation helper.
                tha = THETA(i) * Math.PI / 180
                For j = 0 To jA
                    xx(j, 0) = xA(j, 0, i)
                    xx(j, 1) = xA(j, 1, i)
                    yy(j, 0) = yA(j, 0, i)
                    yy(j, 1) = yA(j, 1, i)
                    ' The code reads xx and yy back after these calls, so it relies on
                    ' Rotate_Coordinates to update them through its arguments. The pivot is the
                    ' station point, which leaves the centre of rotation fixed.
                    Rotate_Coordinates(xx(j, 0), yy(j, 0), X(i), Y(i), tha)
                    Rotate_Coordinates(xx(j, 1), yy(j, 1), X(i), Y(i), tha)
                Next
                For j = 0 To jA
                    xA(j, 0, i) = xx(j, 0)
                    xA(j, 1, i) = xx(j, 1)
                    yA(j, 0, i) = yy(j, 0)
                    yA(j, 1, i) = yy(j, 1)
                Next
            Next
        End Sub


        Public Function ToString(ByRef DIVS As String) As String
            Dim i As Integer
            Dim jA As Integer
            Dim ii As Integer
            ToString = ""

            ToString = ToString & name & DIVS & Type & vbCrLf
            ToString = ToString & Lstart & DIVS & Lend & DIVS & Lfront & DIVS & Ltract & DIVS & Width & DIVS & Height & vbCrLf
            ' As a side effect, nAxles is overwritten here from AxleOffset, so the written axle
            ' count always matches the number of axle lines that follow.
            nAxles = AxleOffset.GetUpperBound(0) + 1
            ToString = ToString & WheelDiameter & DIVS & WheelThick & DIVS & nAxles & vbCrLf

            ii = IsActive.GetUpperBound(0)
            ' The upper bound is written, not the count: three stations write 2. FromString passes
            ' this value straight on as the station bound.
            ToString = ToString & ii & vbCrLf

            jA = AxleOffset.GetUpperBound(0)
            For i = 0 To jA
                ToString = ToString & AxleLoad(i) & DIVS & AxleOffset(i) & DIVS & AxleWidth(i) & vbCrLf
            Next
            For i = 0 To ii
                ToString = ToString & IsActive(i) & DIVS & X(i) & DIVS & Y(i) & DIVS & Z(i) & DIVS & THETA(i) & vbCrLf
            Next

        End Function
        ''' <summary>
        ''' Reading starts at position n. n is passed by reference and is left just past the last CR
        ''' LF consumed, so a caller can read the next record from the same string. Each field is
        ''' cut from n up to the next DIVS or CR LF and converted. n then advances by the field
        ''' length plus 1 for DIVS or 2 for CR LF. That skip assumes DIVS is exactly one character
        ''' and that the name contains no DIVS.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)
            Dim i As Integer
            Dim jA As Integer
            Dim II As Integer
            Dim ri As Integer
            Dim ei As String
            ri = e.IndexOf(DIVS, n)
            ' If the delimiter is not found, IndexOf returns -1 and Substring receives a negative
            ' length, which throws. A non-numeric field makes CInt, CDbl or CBool throw. In either
            ' case n and the fields already read stay changed.
            ei = e.Substring(n, ri - n)
            name = ei
            n = n + ei.Length + 1
            ri = e.IndexOf(vbCrLf, n)
            ei = e.Substring(n, ri - n)
            Type = CInt(ei)
            n = n + ei.Length + 2

            ri = e.IndexOf(DIVS, n)
            ei = e.Substring(n, ri - n)
            Lstart = CDbl(ei)
            n = n + ei.Length + 1
            ri = e.IndexOf(DIVS, n)
            ei = e.Substring(n, ri - n)
            Lend = CDbl(ei)
            n = n + ei.Length + 1
            ri = e.IndexOf(DIVS, n)
            ei = e.Substring(n, ri - n)
            Lfront = CDbl(ei)
            n = n + ei.Length + 1
            ri = e.IndexOf(DIVS, n)
            ei = e.Substring(n, ri - n)
            Ltract = CDbl(ei)
            n = n + ei.Length + 1
            ri = e.IndexOf(DIVS, n)
            ei = e.Substring(n, ri - n)
            Width = CDbl(ei)
            n = n + ei.Length + 1
            ri = e.IndexOf(vbCrLf, n)
            ei = e.Substring(n, ri - n)
            Height = CDbl(ei)
            n = n + ei.Length + 2

            ri = e.IndexOf(DIVS, n)
            ei = e.Substring(n, ri - n)
            WheelDiameter = CDbl(ei)
            n = n + ei.Length + 1
            ri = e.IndexOf(DIVS, n)
            ei = e.Substring(n, ri - n)
            WheelThick = CDbl(ei)
            n = n + ei.Length + 1
            ri = e.IndexOf(vbCrLf, n)
            ei = e.Substring(n, ri - n)
            nAxles = CInt(ei)
            n = n + ei.Length + 2

            ' nAxles is a count here, so the axle loop below runs from 0 to nAxles - 1.
            jA = nAxles - 1

            ri = e.IndexOf(vbCrLf, n)
            ei = e.Substring(n, ri - n)
            II = CInt(ei)
            n = n + ei.Length + 2
            ' The arrays must be sized before the loops below index them. IsTandem values for
            ' surviving axles are kept from before the read, because the text carries no tandem
            ' flag.
            Redimension(nAxles, II)

            For i = 0 To jA
                ri = e.IndexOf(DIVS, n)
                ei = e.Substring(n, ri - n)
                AxleLoad(i) = CDbl(ei)
                n = n + ei.Length + 1
                ri = e.IndexOf(DIVS, n)
                ei = e.Substring(n, ri - n)
                AxleOffset(i) = CDbl(ei)
                n = n + ei.Length + 1
                ri = e.IndexOf(vbCrLf, n)
                ei = e.Substring(n, ri - n)
                AxleWidth(i) = CDbl(ei)
                n = n + ei.Length + 2
            Next
            For i = 0 To II
                ri = e.IndexOf(DIVS, n)
                ei = e.Substring(n, ri - n)
                IsActive(i) = CBool(ei)
                n = n + ei.Length + 1
                ri = e.IndexOf(DIVS, n)
                ei = e.Substring(n, ri - n)
                X(i) = CDbl(ei)
                n = n + ei.Length + 1
                ri = e.IndexOf(DIVS, n)
                ei = e.Substring(n, ri - n)
                Y(i) = CDbl(ei)
                n = n + ei.Length + 1
                ri = e.IndexOf(DIVS, n)
                ei = e.Substring(n, ri - n)
                Z(i) = CDbl(ei)
                n = n + ei.Length + 1
                ri = e.IndexOf(vbCrLf, n)
                ei = e.Substring(n, ri - n)
                THETA(i) = CDbl(ei)
                n = n + ei.Length + 2
            Next
            ' Redimension may leave the wheel points empty or stale, so they are rebuilt from the
            ' freshly read stations and axles.
            GenerateCoordinates()
        End Sub
        '
        ' GRAPHICS ROUTINES
        '
        Public Sub DrawPlan(ByRef g As Drawing.Graphics, ByRef S As Vehicle, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Xc As Double, ByRef Yc As Double, ByRef MyI As ProjectInformation)
            ' Draws station MyN of S, not of Me. MyN is clamped to S's last station, but a
            ' negative MyN is not clamped. World coordinates map to pixels as MyXo + (x -
            ' Xmin)·ScaleX and MyYo + (Ymax - y)·ScaleY, so the y axis is flipped to grow downward
            ' on screen.
            Dim i As Integer, j As Integer
            Dim aa As Drawing.Drawing2D.HatchBrush = New Drawing.Drawing2D.HatchBrush(Drawing.Drawing2D.HatchStyle.Percent80, Color.Yellow, Color.OrangeRed)
            Dim bb As Pen = New Pen(Color.Red)
            Dim fo As New Font("Verdana", 8, FontStyle.Bold)
            Dim SBR As New SolidBrush(Color.LightGray)
            Dim ii As Integer
            Dim tha As Double
            Dim Xd2() As Integer, Yd2() As Integer
            Dim xDD() As Double
            Dim yDD() As Double
            Dim H2 As Double
            Dim iw As Integer
            '******  DRAW PLAN VIEW OF THE VEHICLE ******************
            ii = Math.Min(MyN, S.IsActive.GetUpperBound(0))
            ' this revision represents a check if the variable is active
            If S.IsActive(ii) = False Then
                ' The first brush is disposed before being replaced so it is not left undisposed.
                ' For an inactive station the body uses a grey dotted hatch and a grey outline.
                ' The last assignment below makes the wheel fill BlanchedAlmond.
                aa.Dispose()
                aa = New System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.DottedDiamond, System.Drawing.Color.LightGray, System.Drawing.Color.Empty)
                SBR.Color = System.Drawing.Color.Black
                bb.Color = System.Drawing.Color.LightGray
                SBR.Color = Color.BlanchedAlmond
            End If
            Dim p1 As New Drawing2D.GraphicsPath, p2 As New Drawing2D.GraphicsPath

            Select Case S.Type
                ' Types 0 and 2 draw one body rectangle from Lstart ahead of the station point to
                ' Lend behind the last axle. With Y = 0, Lstart = 1, offsets summing to 4.2 and
                ' Lend = 0.8, the front edge is at y = 1 and the rear at 1 - 4.2 - 1 - 0.8 = -5.
                Case 0
                    ReDim Xd2(3), Yd2(3), xDD(3), yDD(3)
                    xDD(0) = S.X(ii) + S.Width * 0.5
                    yDD(0) = S.Y(ii) + S.Lstart
                    xDD(1) = S.X(ii) - S.Width * 0.5
                    yDD(1) = yDD(0)
                    H2 = 0
                    For i = 0 To S.AxleOffset.GetUpperBound(0)
                        H2 = H2 + S.AxleOffset(i)
                    Next
                    yDD(2) = yDD(0) - H2 - S.Lstart - S.Lend
                    yDD(3) = yDD(2)
                    xDD(2) = xDD(1)
                    xDD(3) = xDD(0)
                    tha = S.THETA(ii) * Math.PI / 180
                    ' The four corners are rotated about the station point with the same heading
                    ' used for the wheel points, so the body and wheels stay aligned.
                    Rotate_CoordinatesMult(xDD, yDD, S.X(ii), S.Y(ii), tha)
                    For i = 0 To 3
                        ' The results are stored in Integer arrays, so the scaled positions are
                        ' rounded to whole pixels.
                        Xd2(i) = MyXo + (xDD(i) - MyG.Xmin) * MyG.ScaleX
                        Yd2(i) = MyYo + (MyG.Ymax - yDD(i)) * MyG.ScaleY
                    Next
                    i = 0 : p1.AddLine(Xd2(i), Yd2(i), Xd2(i + 1), Yd2(i + 1))
                    i = 1 : p1.AddLine(Xd2(i), Yd2(i), Xd2(i + 1), Yd2(i + 1))
                    i = 2 : p1.AddLine(Xd2(i), Yd2(i), Xd2(i + 1), Yd2(i + 1))
                    i = 3 : p1.AddLine(Xd2(i), Yd2(i), Xd2(0), Yd2(0))
                    g.FillPath(aa, p1)
                    g.DrawPath(bb, p1)

                ' Type 1 draws a cab rectangle Lfront long from the front edge, and then a
                ' separate rear deck Ltract long that ends Lend behind the last axle.
                Case 1
                    ReDim Xd2(3), Yd2(3), xDD(3), yDD(3)
                    xDD(0) = S.X(ii) + S.Width * 0.5
                    yDD(0) = S.Y(ii) + S.Lstart
                    xDD(1) = S.X(ii) - S.Width * 0.5
                    yDD(1) = yDD(0)
                    yDD(2) = yDD(0) - S.Lfront
                    yDD(3) = yDD(2)
                    xDD(2) = xDD(1)
                    xDD(3) = xDD(0)
                    tha = S.THETA(ii) * Math.PI / 180
                    Rotate_CoordinatesMult(xDD, yDD, S.X(ii), S.Y(ii), tha)
                    For i = 0 To 3
                        Xd2(i) = MyXo + (xDD(i) - MyG.Xmin) * MyG.ScaleX
                        Yd2(i) = MyYo + (MyG.Ymax - yDD(i)) * MyG.ScaleY
                    Next
                    i = 0 : p1.AddLine(Xd2(i), Yd2(i), Xd2(i + 1), Yd2(i + 1))
                    i = 1 : p1.AddLine(Xd2(i), Yd2(i), Xd2(i + 1), Yd2(i + 1))
                    i = 2 : p1.AddLine(Xd2(i), Yd2(i), Xd2(i + 1), Yd2(i + 1))
                    i = 3 : p1.AddLine(Xd2(i), Yd2(i), Xd2(0), Yd2(0))
                    g.FillPath(aa, p1)
                    g.DrawPath(bb, p1)
                    ' The path is cleared so that the deck's fill and outline do not repaint the
                    ' cab a second time.
                    p1.Reset()
                    ' rear deck
                    H2 = 0
                    For i = 0 To S.AxleOffset.GetUpperBound(0)
                        H2 = H2 + S.AxleOffset(i)
                    Next
                    xDD(0) = S.X(ii) + S.Width * 0.5
                    yDD(0) = S.Y(ii) - H2 + S.Ltract - S.Lend
                    xDD(1) = S.X(ii) - S.Width * 0.5
                    yDD(1) = yDD(0)
                    yDD(2) = S.Y(ii) - H2 - S.Lend
                    yDD(3) = yDD(2)
                    xDD(2) = xDD(1)
                    xDD(3) = xDD(0)
                    tha = S.THETA(ii) * Math.PI / 180
                    Rotate_CoordinatesMult(xDD, yDD, S.X(ii), S.Y(ii), tha)
                    For i = 0 To 3
                        Xd2(i) = MyXo + (xDD(i) - MyG.Xmin) * MyG.ScaleX
                        Yd2(i) = MyYo + (MyG.Ymax - yDD(i)) * MyG.ScaleY
                    Next
                    i = 0 : p1.AddLine(Xd2(i), Yd2(i), Xd2(i + 1), Yd2(i + 1))
                    i = 1 : p1.AddLine(Xd2(i), Yd2(i), Xd2(i + 1), Yd2(i + 1))
                    i = 2 : p1.AddLine(Xd2(i), Yd2(i), Xd2(i + 1), Yd2(i + 1))
                    i = 3 : p1.AddLine(Xd2(i), Yd2(i), Xd2(0), Yd2(0))
                    g.FillPath(aa, p1)
                    g.DrawPath(bb, p1)

                Case 2
                    ReDim Xd2(3), Yd2(3), xDD(3), yDD(3)
                    xDD(0) = S.X(ii) + S.Width * 0.5
                    yDD(0) = S.Y(ii) + S.Lstart
                    xDD(1) = S.X(ii) - S.Width * 0.5
                    yDD(1) = yDD(0)
                    H2 = 0
                    For i = 0 To S.AxleOffset.GetUpperBound(0)
                        H2 = H2 + S.AxleOffset(i)
                    Next
                    yDD(2) = yDD(0) - H2 - S.Lstart - S.Lend
                    yDD(3) = yDD(2)
                    xDD(2) = xDD(1)
                    xDD(3) = xDD(0)
                    tha = S.THETA(ii) * Math.PI / 180
                    Rotate_CoordinatesMult(xDD, yDD, S.X(ii), S.Y(ii), tha)
                    For i = 0 To 3
                        Xd2(i) = MyXo + (xDD(i) - MyG.Xmin) * MyG.ScaleX
                        Yd2(i) = MyYo + (MyG.Ymax - yDD(i)) * MyG.ScaleY
                    Next
                    i = 0 : p1.AddLine(Xd2(i), Yd2(i), Xd2(i + 1), Yd2(i + 1))
                    i = 1 : p1.AddLine(Xd2(i), Yd2(i), Xd2(i + 1), Yd2(i + 1))
                    i = 2 : p1.AddLine(Xd2(i), Yd2(i), Xd2(i + 1), Yd2(i + 1))
                    i = 3 : p1.AddLine(Xd2(i), Yd2(i), Xd2(0), Yd2(0))
                    g.FillPath(aa, p1)
                    g.DrawPath(bb, p1)

            End Select
            tha = S.THETA(ii) * Math.PI / 180
            ' The tandem branch reuses xDD, which only the Select cases above allocate, so it
            ' relies on Type being 0, 1 or 2.
            For j = 0 To S.AxleOffset.GetUpperBound(0)
                'draw single tires
                If S.IsTandem(j) = False Then
                    ' A single axle is drawn as a thin bar, 0.1 of the wheel diameter thick,
                    ' centred between its two wheel points, with one wheel rectangle at each end.
                    DrawPlan_Rect(g, S.AxleWidth(j), S.WheelDiameter * 0.1, 0.5 * (S.xA(j, 0, ii) + S.xA(j, 1, ii)), 0.5 * (S.yA(j, 0, ii) + S.yA(j, 1, ii)), tha, MyG, MyXo, MyYo, bb, Brushes.Crimson)
                    DrawPlan_Rect(g, S.WheelThick, S.WheelDiameter, S.xA(j, 0, ii), S.yA(j, 0, ii), tha, MyG, MyXo, MyYo, bb, SBR)
                    DrawPlan_Rect(g, S.WheelThick, S.WheelDiameter, S.xA(j, 1, ii), S.yA(j, 1, ii), tha, MyG, MyXo, MyYo, bb, SBR)
                Else
                    'draw couple tires
                    xDD(0) = S.xA(j, 0, ii) + 0.6 * S.WheelThick * Math.Cos(tha)
                    yDD(0) = S.yA(j, 0, ii) + 0.6 * S.WheelThick * Math.Sin(tha)
                    xDD(1) = S.xA(j, 0, ii) - 0.6 * S.WheelThick * Math.Cos(tha)
                    yDD(1) = S.yA(j, 0, ii) - 0.6 * S.WheelThick * Math.Sin(tha)
                    xDD(2) = S.xA(j, 1, ii) + 0.6 * S.WheelThick * Math.Cos(tha)
                    yDD(2) = S.yA(j, 1, ii) + 0.6 * S.WheelThick * Math.Sin(tha)
                    xDD(3) = S.xA(j, 1, ii) - 0.6 * S.WheelThick * Math.Cos(tha)
                    yDD(3) = S.yA(j, 1, ii) - 0.6 * S.WheelThick * Math.Sin(tha)
                    ' The bar is widened by 0.2·WheelThick for tandem axles.
                    DrawPlan_Rect(g, S.AxleWidth(j) + 0.2 * S.WheelThick, S.WheelDiameter * 0.1, 0.5 * (S.xA(j, 0, ii) + S.xA(j, 1, ii)), 0.5 * (S.yA(j, 0, ii) + S.yA(j, 1, ii)), tha, MyG, MyXo, MyYo, bb, Brushes.Crimson)
                    For iw = 0 To 3
                        DrawPlan_Rect(g, S.WheelThick, S.WheelDiameter, xDD(iw), yDD(iw), tha, MyG, MyXo, MyYo, bb, SBR)
                    Next
                End If
            Next
            ' The brushes, pen, font and paths created here are disposed. Brushes.Crimson is a
            ' shared system brush and is not disposed.
            aa.Dispose()
            bb.Dispose()
            fo.Dispose()
            SBR.Dispose()
            p1.Dispose()
            p2.Dispose()
        End Sub
    End Class


End Module
