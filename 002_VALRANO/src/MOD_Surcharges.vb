' Keeps a list of uniform area surcharges: it saves and loads the list as text, adds and removes
' items, sums the stresses they cause at given points, and draws them in plan and in section. Each
' surcharge is a polygon (U.X, U.Y) with per-index arrays IsActive, qZ and Z. The stress routines
' split the polygon's bounding box into a grid of cells. They keep the cells whose centres fall
' between pairs of boundary crossings and treat each kept cell as a point load. The results are
' added into caller-owned arrays scaled by LF, so callers must zero those arrays first.
Imports VALRANO.MODprojectInfo
Imports System.Drawing.Drawing2D
Imports System.Math

Partial Module MOD_Surcharges

    Public Const ElasticityEquation_Default As Integer = 0                  'Default It is elasticity equation (Look Cband Eurocode for more details)
    Public Const ElasticityEquation_Boussinesq As Integer = 1               'Boussinesq's equation
    Public Const ElasticityEquation_Terzaghi As Integer = 2                 'Terzaghi's
    Public Const ElasticityEquation_DB33T1008_2014 As Integer = 3           'ȠΑΣ Β33Τ-1008-2014


    ''' <summary>
    ''' Writes a header line, then the array's upper bound (not its length), then each item's own
    ''' text, then a footer line. An empty or Nothing array writes -1 and no items.
    ''' </summary>
    Public Function UniformAreaSurcharges_ToString(ByRef U() As UniformAreaSurcharge, ByRef DIVS As String) As String
        Dim S As String
        Dim Un As String
        Dim N As Integer
        Dim i As Integer

        Try
            N = U.GetUpperBound(0)
        Catch ex As Exception
            N = -1
        End Try

        S = S + "*** UNIFORM AREA SURCHARGES ***" + vbNewLine
        ' Writing the upper bound lets the reader loop 0 To N directly; one item writes 0.
        S = S + CStr(N) + vbNewLine
        If N >= 0 Then
            For i = 0 To N
                Un = U(i).ToString(DIVS)
                S = S + Un
            Next i
        End If
        S = S + "*** END UNIFORM AREA SURCHARGES ***" + vbNewLine

        Return S
    End Function
    ''' <summary>
    ''' Reads the block written by UniformAreaSurcharges_ToString starting at character offset n,
    ''' and leaves n just past the footer line. Each step advances n by the line length plus 2, the
    ''' two characters of vbNewLine.
    ''' </summary>
    Public Sub UniformAreaSurcharges_FromString(ByRef e As String, ByRef n As Integer, ByRef U() As UniformAreaSurcharge, ByRef DIVS As String, ByRef MyVER As Double)

        Dim Line As String
        Dim i As Integer
        Dim n1 As Integer

        Dim NumItems As Integer

        ' The header line is read only to step past it.
        n1 = e.IndexOf(vbNewLine, n)
        Line = e.Substring(n, (n1 - n))
        n = n + Line.Length + 2

        n1 = e.IndexOf(vbNewLine, n)
        Line = e.Substring(n, (n1 - n))
        ' The count is an upper bound: "2" gives three items (0..2), and "-1" leaves U as Nothing.
        NumItems = CInt(Line)
        n = n + Line.Length + 2
        Try
            If NumItems < 0 Then
                U = Nothing
            Else
                ' Placeholder items are created first because each item fills itself from the text
                ' through its own FromString.
                ReDim Preserve U(NumItems)
                Dim A(0) As Double
                For i = 0 To NumItems
                    U(i) = New UniformAreaSurcharge(0, 0, 0, 0, A, 0, 1, CStr(i))
                Next i
            End If
        Catch ex As Exception
            NumItems = -1
        End Try

        If NumItems >= 0 Then
            Try
                ' If any item throws, the rest are not read and the error is passed on.
                For i = 0 To NumItems
                    Call U(i).FromString(n, e, MyVER, DIVS)
                Next i
            Catch ex As Exception
                Throw
            End Try
        End If
        ' Skips the footer line.
        n1 = e.IndexOf(vbNewLine, n)
        Line = e.Substring(n, (n1 - n))
        n = n + Line.Length + 2

    End Sub
    ''' <summary>
    ''' Appends one surcharge at the end of U, growing the array by one. The upper bound of Z1 is
    ''' passed to the constructor as the item's size. Any exception is swallowed, and U may then be
    ''' left already resized.
    ''' </summary>
    Public Sub UniformAreaSurcharge_Add(ByRef U() As UniformAreaSurcharge, ByRef MyN As Integer, ByRef Z1() As Double, ByRef X1 As Double, ByRef Y1 As Double)
        Dim i As Integer
        Dim N As Integer

        Try
            N = U.GetUpperBound(0)
        Catch ex As Exception
            N = -1
        End Try

        Try
            ' With an empty or Nothing array N starts at -1, so the first item lands at index 0.
            N = N + 1
            ReDim Preserve U(N)
            i = Z1.GetUpperBound(0)
            If N = 0 Then
                U(N) = New UniformAreaSurcharge(MyN, i, X1, Y1, Z1, 1, 1, ":Area Surcharge " + CStr(N))
            Else
                U(N) = New UniformAreaSurcharge(MyN, i, X1, Y1, Z1, 1, 1, ":Area Surcharge" + CStr(N))
                ' A later item is built, then CopyTo from the previous item is applied, and then
                ' its name is set to "Area surcharge N".
                U(N - 1).CopyTo(U(N))
                U(N).Name = "Area surcharge " + CStr(N)
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Removes the item at index MyN by shifting later items down one place and trimming the last
    ''' slot. Removing the only item sets U to Nothing.
    ''' </summary>
    Public Sub UniformAreaSurcharge_Delete(ByRef U() As UniformAreaSurcharge, ByRef MyN As Integer)
        Dim j As Integer
        Dim N As Integer

        Try
            N = U.GetUpperBound(0)
        Catch ex As Exception
            N = -1
        End Try

        Try
            If N = 0 Then
                U = Nothing
            ElseIf N > 0 Then
                If N = MyN Then
                    ReDim Preserve U(N - 1)
                Else
                    ' For example, with N = 3 and MyN = 1, items 2 and 3 are copied into slots 1
                    ' and 2, and the array is then cut to 0..2.
                    For j = (MyN + 1) To N
                        U(j).CopyTo(U(j - 1))
                    Next j
                    ReDim Preserve U(N - 1)
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Adds the horizontal stress from one area surcharge at every point i into qX(i). The result
    ''' is measured along a direction rotated by THETArad about the first point (X(0), Y(0)). Each
    ''' grid cell of the surcharge is lumped into a point load and passed to
    ''' Point_Load_Boussinesq_Sx_3D with the point's rotated coordinates.
    ''' </summary>
    Public Sub CALC_UniformAreaSurchargeQx(ByRef MyN1 As Integer, ByRef qX() As Double, ByRef X() As Double, ByRef Y() As Double, ByRef Z() As Double, ByRef v() As Double, ByRef U As UniformAreaSurcharge, ByRef DXmin As Double, ByRef nMin As Double, ByRef LF As Double, Optional ByVal THETArad As Double = 0)
        Dim Nj As Integer
        Dim j As Integer

        Dim XminU As Double, XmaxU As Double, YminU As Double, YmaxU As Double
        Dim qJ As Double
        Dim DYs As Double
        Dim DY As Double
        Dim dxs As Double
        Dim Ns As Double
        Dim Nz1 As Integer
        Dim AreaP As Double
        Dim g As Integer
        Dim NN2 As Integer
        Dim i As Integer
        Dim B As Boolean
        Dim Ys() As Double
        Dim X1() As Double
        Dim Y1() As Double
        Dim qx1 As Double
        Dim DY1 As Double
        Dim DX1 As Double
        Dim Xc As Double
        Dim Yc As Double
        ' Clamps the index used for IsActive, qZ and Z to the last available entry, so a larger
        ' MyN1 uses the last values.
        If MyN1 > U.IsActive.GetUpperBound(0) Then
            Nz1 = U.IsActive.GetUpperBound(0)
        Else
            Nz1 = MyN1
        End If

        ' A polygon with zero area adds nothing and leaves qX untouched.
        AreaP = Abs(Region_Area(U.X, U.Y, True))
        If AreaP = 0 Then Exit Sub

        'TRANSFORM COORDINATES
        '------------------------------------------------------------
        Call Array_Copy(U.X, X1, -1)
        Call Array_Copy(U.Y, Y1, -1)

        ' Works on copies of the polygon so that U itself is not moved into the rotated frame; the
        ' angle is passed in degrees.
        Call TransformCoordinatesXref(X1, Y1, X(0), Y(0), THETArad * 180 / PI, True)

        '-----------------------------------------------------------------
        Call FindMaxMinOfArray(X1, XmaxU, XminU)
        Call FindMaxMinOfArray(Y1, YmaxU, YminU)

        ' The cell width is DXmin unless that gives fewer than nMin cells. For example, a width of
        ' 10 with DXmin 0.5 gives 20 cells of 0.5, but with nMin 30 it gives 30 cells of about
        ' 0.333.
        Ns = (XmaxU - XminU) / DXmin
        dxs = (XmaxU - XminU) / Ns
        If Ns < nMin Then
            Ns = nMin
            dxs = (XmaxU - XminU) / Ns
        End If

        DYs = (YmaxU - YminU) / DXmin
        DY = (YmaxU - YminU) / DYs
        If DYs < nMin Then
            DYs = nMin
            DY = (YmaxU - YminU) / DYs
        End If

        ' Load of one cell, its area times the surface pressure; with cells of 0.5 by 0.5 and qZ =
        ' 10 this is 2.5.
        qx1 = dxs * DY * U.qZ(Nz1)

        NN2 = X.GetUpperBound(0)

        ' Steps through cell-centre X positions across the polygon's width.
        For DX1 = XminU + dxs / 2 To XmaxU - dxs / 2 Step dxs
            Try
                ' Ys receives the Y values where the polygon boundary crosses the vertical line at
                ' DX1. If the call fails, that column is skipped.
                B = Inter_ClosedPath_MultiYatX(X1, Y1, Ys, DX1, True, True)
            Catch ex As Exception
                B = False
            End Try

            If B = False Then
                GoTo NextDX
            End If
            Try
                Nj = Ys.GetUpperBound(0)
            Catch ex As Exception
                Nj = -1
            End Try

            ' At least two crossings are needed to form an inside span.
            If Nj < 1 Then GoTo NextDX

            For j = 0 To Nj Step 2
                ' Steps downward, so it runs only when Ys(j) is the upper crossing. For example,
                ' Ys = {5, 1} with DY = 1 gives cell centres at 4.5, 3.5, 2.5 and 1.5.
                For DY1 = (Ys(j) - DY / 2) To (Ys(j + 1) + DY / 2) Step -DY
                    g = g + 1

                    For i = 0 To NN2
                        Try
                            qJ = 0
                            ' Expresses point i relative to (X(0), Y(0)) in axes rotated by
                            ' THETArad, matching the frame of the transformed polygon.
                            Xc = (X(i) - X(0)) * Cos(THETArad) + (Y(i) - Y(0)) * Sin(THETArad)
                            Yc = -(X(i) - X(0)) * Sin(THETArad) + (Y(i) - Y(0)) * Cos(THETArad)
                            qJ = Point_Load_Boussinesq_Sx_3D(qx1, DX1, DY1, U.Z(Nz1), Xc, Yc, Z(i), v(i), 0)
                        Catch ex As Exception
                            qJ = 0
                        End Try
                        ' A failed point evaluation adds 0 rather than stopping the sum.
                        qX(i) = qX(i) + qJ * LF
                    Next i

                Next DY1
            Next j
NextDX:
        Next DX1

    End Sub
    ''' <summary>
    ''' Adds the vertical stress from one area surcharge at every point i into qZ(i), using the same
    ''' cell grid as the horizontal routine but in unrotated plan coordinates.
    ''' </summary>
    Public Sub CALC_UniformAreaSurchargeQz(ByRef MyN1 As Integer, ByRef qZ() As Double, ByRef X() As Double, ByRef Y() As Double, ByRef Z() As Double, ByRef v() As Double, ByRef U As UniformAreaSurcharge, ByRef DXmin As Double, ByRef nMin As Double, ByRef LF As Double)
        Dim Nj As Integer
        Dim j As Integer
        Dim XminU As Double, XmaxU As Double, YminU As Double, YmaxU As Double
        Dim qJ As Double
        Dim DYs As Double
        Dim DY As Double
        Dim dxs As Double
        Dim Ns As Double
        Dim Nz1 As Integer
        Dim AreaP As Double
        Dim g As Integer
        Dim NN2 As Integer
        Dim i As Integer
        Dim B As Boolean
        Dim Ys() As Double
        Dim qZ1 As Double
        Dim DY1 As Double
        Dim DX1 As Double
        If MyN1 > U.IsActive.GetUpperBound(0) Then
            Nz1 = U.IsActive.GetUpperBound(0)
        Else
            Nz1 = MyN1
        End If
        AreaP = Abs(Region_Area(U.X, U.Y, True))
        If AreaP = 0 Then Exit Sub
        Call FindMaxMinOfArray(U.X, XmaxU, XminU)
        Call FindMaxMinOfArray(U.Y, YmaxU, YminU)

        Ns = (XmaxU - XminU) / DXmin
        dxs = (XmaxU - XminU) / Ns
        If Ns < nMin Then
            Ns = nMin
            dxs = (XmaxU - XminU) / Ns
        End If

        DYs = (YmaxU - YminU) / DXmin
        DY = (YmaxU - YminU) / DYs
        If DYs < nMin Then
            DYs = nMin
            DY = (YmaxU - YminU) / DYs
        End If

        ' Lumped point load for one cell, as in the horizontal routine.
        qZ1 = dxs * DY * U.qZ(Nz1)

        NN2 = X.GetUpperBound(0)

        For DX1 = XminU + dxs / 2 To XmaxU - dxs / 2 Step dxs
            Try
                B = Inter_ClosedPath_MultiYatX(U.X, U.Y, Ys, DX1, True, True)
            Catch ex As Exception
                B = False
            End Try

            If B = False Then
                GoTo NextDX
            End If
            Try
                Nj = Ys.GetUpperBound(0)
            Catch ex As Exception
                Nj = -1
            End Try

            If Nj < 1 Then GoTo NextDX

            For j = 0 To Nj Step 2
                For DY1 = (Ys(j) - DY / 2) To (Ys(j + 1) + DY / 2) Step -DY
                    g = g + 1
                    For i = 0 To NN2
                        qJ = 0
                        ' A point at exactly the surcharge level gets the surface pressure
                        ' directly, but only from the cell that contains it in plan.
                        If Z(i) = U.Z(Nz1) Then
                            ' The cell bounds are half-open, so a point lying on a shared cell
                            ' edge is counted in one cell only.
                            If Y(i) <= (DY1 + DY / 2) And Y(i) > (DY1 - DY / 2) Then
                                If X(i) > (DX1 - dxs / 2) And X(i) <= (DX1 + dxs / 2) Then
                                    qJ = U.qZ(Nz1)
                                End If
                            End If
                        Else
                            Try
                                ' Points at any other level get the point-load contribution of
                                ' this cell.
                                qJ = Point_Load_Boussinesq_Sz_3D(qZ1, DX1, DY1, U.Z(Nz1), X(i), Y(i), Z(i), v(i), 0)
                            Catch ex As Exception
                                qJ = 0
                            End Try
                        End If
                        qZ(i) = qZ(i) + qJ * LF
                    Next i
                Next DY1
            Next j
NextDX:
        Next DX1

    End Sub
    ''' <summary>
    ''' Same as CALC_UniformAreaSurchargeQz but for a two-dimensional grid of points, where every
    ''' (i, ju) entry of X, Y, Z, v and qZ describes one point.
    ''' </summary>
    Public Sub CALC_UniformAreaSurchargeQzArray(ByRef MyN1 As Integer, ByRef qZ(,) As Double, ByRef X(,) As Double, ByRef Y(,) As Double, ByRef Z(,) As Double, ByRef v(,) As Double, ByRef U As UniformAreaSurcharge, ByRef DXmin As Double, ByRef nMin As Double, ByRef LF As Double)
        Dim Nj As Integer
        Dim j As Integer
        Dim XminU As Double, XmaxU As Double, YminU As Double, YmaxU As Double
        Dim qJ As Double
        Dim DYs As Double
        Dim DY As Double
        Dim dxs As Double
        Dim Ns As Double
        Dim Nz1 As Integer
        Dim AreaP As Double
        Dim g As Integer
        Dim NN2 As Integer
        Dim NNu As Integer
        Dim i As Integer
        Dim ju As Integer
        Dim B As Boolean
        Dim Y1() As Double
        Dim qZ1 As Double
        Dim DY1 As Double
        Dim DX1 As Double

        If MyN1 > U.IsActive.GetUpperBound(0) Then
            Nz1 = U.IsActive.GetUpperBound(0)
        Else
            Nz1 = MyN1
        End If

        AreaP = Abs(Region_Area(U.X, U.Y, True))
        If AreaP = 0 Then Exit Sub
        Call FindMaxMinOfArray(U.X, XmaxU, XminU)
        Call FindMaxMinOfArray(U.Y, YmaxU, YminU)

        Ns = (XmaxU - XminU) / DXmin
        dxs = (XmaxU - XminU) / Ns
        If Ns < nMin Then
            Ns = nMin
            dxs = (XmaxU - XminU) / Ns
        End If

        DYs = (YmaxU - YminU) / DXmin
        DY = (YmaxU - YminU) / DYs
        If DYs < nMin Then
            DYs = nMin
            DY = (YmaxU - YminU) / DYs
        End If

        qZ1 = dxs * DY * U.qZ(Nz1)

        NN2 = X.GetUpperBound(0)
        ' The second dimension of X sets the inner loop range, so all the point arrays must share
        ' X's bounds.
        NNu = X.GetUpperBound(1)

        For DX1 = XminU + dxs / 2 To XmaxU - dxs / 2 Step dxs
            Try
                B = Inter_ClosedPath_MultiYatX(U.X, U.Y, Y1, DX1, True, True)
            Catch ex As Exception
                B = False
            End Try

            If B = False Then
                GoTo NextDX
            End If
            Try
                Nj = Y1.GetUpperBound(0)
            Catch ex As Exception
                Nj = -1
            End Try

            If Nj < 1 Then GoTo NextDX

            For j = 0 To Nj Step 2
                For DY1 = (Y1(j) - DY / 2) To (Y1(j + 1) + DY / 2) Step -DY
                    g = g + 1
                    For i = 0 To NN2
                        For ju = 0 To NNu
                            qJ = 0
                            If Z(i, ju) = U.Z(Nz1) Then
                                If Y(i, ju) <= (DY1 + DY / 2) And Y(i, ju) > (DY1 - DY / 2) Then
                                    If X(i, ju) > (DX1 - dxs / 2) And X(i, ju) <= (DX1 + dxs / 2) Then
                                        qJ = U.qZ(Nz1)
                                    End If
                                End If
                            Else
                                Try
                                    qJ = Point_Load_Boussinesq_Sz_3D(qZ1, DX1, DY1, U.Z(Nz1), X(i, ju), Y(i, ju), Z(i, ju), v(i, ju), 0)
                                Catch ex As Exception
                                    qJ = 0
                                End Try
                            End If
                            qZ(i, ju) = qZ(i, ju) + qJ * LF
                        Next ju
                    Next i
                Next DY1
            Next j
NextDX:
        Next DX1

    End Sub
    ''' <summary>
    ''' Draws one surcharge in plan as a hatched, outlined polygon, with a label giving its name and
    ''' rounded pressure in the project's units.
    ''' </summary>
    Public Sub UniformSurcharge_DrawPlan(ByRef g As Graphics, ByRef S As UniformAreaSurcharge, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double, ByRef MyI As ProjectInformation)

        Dim MyHatch As New System.Drawing.Drawing2D.HatchBrush(HatchStyle.DottedDiamond, S.MyColor, Color.Empty)
        Dim myPen As Pen = New Pen(Drawing.Color.Red)

        Dim i As Integer
        Dim N1z As Integer
        Dim NLast As Integer
        Dim X() As Integer
        Dim Y() As Integer

        Dim fontZ As New Font("Verdana", 8, FontStyle.Bold)
        Dim blackBr As New SolidBrush(Color.Black)

        ' Uses the last available entry when MyN exceeds the per-index arrays.
        N1z = Min(MyN, S.IsActive.GetUpperBound(0))

        ' Inactive surcharges are drawn with a grey hatch and a grey outline, and their label
        ' brush colour is changed.
        If S.IsActive(N1z) = False Then
            MyHatch.Dispose()
            MyHatch = New HatchBrush(HatchStyle.DottedDiamond, Color.LightGray, Color.Empty)
            blackBr.Color = Color.Black
            myPen.Color = Color.LightGray
            blackBr.Color = Color.BlanchedAlmond
        End If

        '___________________________________________________________________
        Dim MyPath As System.Drawing.Drawing2D.GraphicsPath

        Dim MyText As String
        MyPath = New GraphicsPath

        NLast = S.X.GetUpperBound(0)
        ReDim X(NLast)
        ReDim Y(NLast)
        For i = 0 To NLast
            ' World to pixel mapping; Y is measured down from Ymax so that larger Y values appear
            ' higher. For example, x = 2.5 with Xmin 0, ScaleX 20 and MyXo 10 gives pixel 60.
            X(i) = MyXo + (S.X(i) - MyG.Xmin) * MyG.ScaleX
            Y(i) = MyYo + (MyG.Ymax - S.Y(i)) * MyG.ScaleY
        Next i

        For i = 0 To NLast - 1
            MyPath.AddLine(X(i), Y(i), X(i + 1), Y(i + 1))
        Next i
        ' Closes the outline back to the first vertex, since the stored polygon does not repeat
        ' it.
        MyPath.AddLine(X(NLast), Y(NLast), X(0), Y(0))

        g.FillPath(MyHatch, MyPath)
        g.DrawPath(myPen, MyPath)

        Dim Xl As Integer
        Xl = 0.5 * (X(0) + X(1)) - 40

        MyText = S.Name + " q=" + CStr(Round(S.qZ(N1z), 2)) + " " + MyI.UnitS
        ' The label sits 20 pixels left of the first vertex.
        g.DrawString(MyText, fontZ, blackBr, CSng(X(0) - 20), CSng(Y(0)))

        MyHatch.Dispose()
        myPen.Dispose()
        fontZ.Dispose()
        blackBr.Dispose()
        MyPath.Dispose()


    End Sub
    ''' <summary>
    ''' Draws where a surcharge meets a vertical section through (Xint, Yint): a load block of
    ''' height qZ times SCLload at the surcharge level over each span inside the polygon. Returns
    ''' False only when no crossing is found. A surcharge outside the view is skipped but still
    ''' returns True.
    ''' </summary>
    Public Function UniformSurcharge_Draw(ByRef MyN1 As Integer, ByRef g As Graphics, ByRef MySU As UniformAreaSurcharge, ByRef Yint As Double, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByVal SCLload As Double, ByRef MyFont As Drawing.Font, ByRef THETArad As Double, ByRef Xint As Double, Optional ByVal OptDrawText As Boolean = True) As Boolean

        Dim Ns As Integer
        Dim ii As Integer
        Dim X1 As Integer
        Dim X2 As Integer
        Dim Y1 As Integer
        Dim Y2 As Integer
        Dim ll As Integer
        Dim B As Boolean
        Dim X() As Double
        Dim SCL As Double
        Dim RADl As Integer
        Dim myPen As Pen = New Pen(Drawing.Color.DimGray)
        Dim MyHatch As SolidBrush = New SolidBrush(Color.Red)
        Dim F As Double
        Dim Dtext As String
        Dim FZ As Double
        Dim N1z As Integer

        SCL = SCLload
        RADl = 8

        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY

        '___________________________________________________________________--
        '___________________________________________________________________--
        Dim xp() As Double
        Dim yp() As Double
        Dim N1 As Integer

        N1z = Min(MyN1, MySU.IsActive.GetUpperBound(0))

        Try
            N1 = MySU.X.GetUpperBound(0)

            ' Closed copy of the polygon, with the first vertex repeated at the end.
            ReDim xp(N1 + 1)
            ReDim yp(N1 + 1)
            For ii = 0 To N1
                xp(ii) = MySU.X(ii)
                yp(ii) = MySU.Y(ii)
            Next ii

            xp(N1 + 1) = MySU.X(0)
            yp(N1 + 1) = MySU.Y(0)

            If Not THETArad = 0 Then
                'change coordinate system to create intersection line
                Dim IntersectionLine As New calnotoCad.slineType(Xint - 10000 * Cos(THETArad), Yint - 10000 * Sin(THETArad), Xint + 10000 * Cos(THETArad), Yint + 10000 * Sin(THETArad), "0", "ByLayer")
                Dim ilineList As New List(Of calnotoCad.slineType)

                Dim polyUs As New calnotoCad.sPolylineType
                Dim aVertex As calnotoCad.sVertexType
                For ii = 0 To N1
                    aVertex = New calnotoCad.sVertexType(xp(ii), yp(ii), 0)
                    polyUs.addVertex(aVertex)
                Next ii
                polyUs.closed = True


                Dim vertices As List(Of calnotoCad.sVertexType) = polyUs.calcIntersectPointsWithLine(IntersectionLine)
                If vertices Is Nothing Then myPen.Dispose() : MyHatch.Dispose() : Return False
                If vertices.Count = 0 Then myPen.Dispose() : MyHatch.Dispose() : Return False
                ReDim X(vertices.Count - 1)
                For ii = 0 To vertices.Count - 1
                    ' Each crossing is rotated by THETArad about (Xint, Yint), and its x becomes
                    ' the position along the section.
                    vertices(ii).move(-Xint, -Yint, 0)
                    vertices(ii).rotateRad(THETArad)
                    vertices(ii).move(Xint, Yint, 0)
                    X(ii) = vertices(ii).x
                Next ii

                ' Crossings are put in ascending order so that consecutive pairs form spans from
                ' left to right.
                If X(0) > X(vertices.Count - 1) Then Array_ReverseOrder(X)
                B = True
            Else
                ' With the X and Y arrays swapped, this finds the X values where the polygon
                ' crosses the horizontal line Y = Yint.
                B = Inter_ClosedPath_MultiYatX(yp, xp, X, Yint, True)
            End If


            If B Then
                ' A repeated first crossing is dropped so that it does not form a zero-width span.
                If X(0) = X(1) Then
                    Array_RemoveItem(X, 0)
                End If
            End If
        Catch ex As Exception

        End Try

        If Not B Then
            myPen.Dispose()
            MyHatch.Dispose()
            UniformSurcharge_Draw = False
            Exit Function
        End If
        '___________________________________________________________________--
        '___________________________________________________________________--

        If X.GetUpperBound(0) < 1 Then
            GoTo NOINT
        End If

        ' Surcharge levels outside the drawn Ymin..Ymax range, or spans lying wholly beyond one
        ' side of the X range, are not drawn.
        If MySU.Z(N1z) >= MyG.Ymax Then GoTo NOINT
        If MySU.Z(N1z) < MyG.Ymin Then GoTo NOINT
        Ns = X.GetUpperBound(0)
        If X(0) <= MyG.Xmin And X(Ns) <= MyG.Xmin Then GoTo NOINT
        If X(0) >= MyG.Xmax And X(Ns) >= MyG.Xmax Then GoTo NOINT

        Dim CX As Integer
        Dim CY As Integer
        Dim XBase As Double
        Dim YBase As Double
        ' Reversed axes measure from the far edge with a negative sign. For example, with
        ' ReverseX, Xmax 20, X 15 and ScaleX 10, the offset is (15 - 20) * -1 * 10 = 50 pixels.
        If Not MyG.ReverseX Then
            CX = 1
            XBase = MyG.Xmin
        Else
            CX = -1
            XBase = MyG.Xmax
        End If
        If Not MyG.ReverseY Then
            CY = 1
            YBase = MyG.Ymin
        Else
            CY = -1
            YBase = MyG.Ymax
        End If

        myPen.Width = 1

        X1 = Xo + (X(0) - XBase) * CX * ScaleX

        Y1 = Yo + (MySU.Z(N1z) - YBase) * CY * ScaleY

        myPen.Color = MySU.MyColor

        If MySU.IsActive(N1z) Then
            myPen.Color = MySU.MyColor
            myPen.Width = 2
            myPen.DashStyle = Drawing.Drawing2D.DashStyle.Solid
            MyHatch.Color = Drawing.Color.DimGray
        Else
            myPen.Color = Drawing.Color.DimGray
            myPen.Width = 1
            myPen.DashStyle = Drawing.Drawing2D.DashStyle.Dash
        End If
        FZ = Round(MySU.qZ(N1z), 3)

        Dtext = CStr(FZ)

        If OptDrawText = False Then
            Dtext = " "
        End If

        ' Block height in pixels is the pressure rounded to three decimals times SCLload; Y2 is
        ' the top of the block.
        F = Round(MySU.qZ(N1z), 3) * SCL
        Y2 = Y1 - F

        ' Crossings are taken in pairs (entry, exit), each pair giving one loaded span.
        For ii = 0 To X.GetUpperBound(0) Step 2
            X1 = Xo + (X(ii) - XBase) * CX * ScaleX
            X2 = Xo + (X(ii + 1) - XBase) * CX * ScaleX

            DrawLeader(g, X1, Y1, F, PI / 2, RADl, 0, Dtext, myPen, MyFont)
            DrawLeader(g, X2, Y1, F, PI / 2, RADl, 0, Dtext, myPen, MyFont)

            If Abs(X2 - X1) > 50 Then
                ' Long spans get extra arrows every 50 pixels. For example, a span from 100 to 230
                ' gets arrows at 100, 150 and 200, besides its end arrows.
                For ll = Min(X1, X2) To Max(X1, X2) Step 50
                    DrawLeader(g, CSng(ll), Y1, F, PI / 2, RADl, 0, Dtext, myPen, MyFont)
                Next ll
            End If

            g.DrawLine(myPen, X1, Y2, X2, Y2)
            g.DrawLine(myPen, X1, Y1, X2, Y1)

        Next ii

NOINT:

        ' The pen and brush are released on every exit path, including the early returns above.
        myPen.Dispose()
        MyHatch.Dispose()
        UniformSurcharge_Draw = True
    End Function


End Module
