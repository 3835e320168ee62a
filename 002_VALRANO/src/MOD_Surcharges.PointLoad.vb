' Holds part of an area surcharge class, a point load class and part of a surcharge grid class,
' all keeping per-stage data in arrays indexed by stage number. The area surcharge part finds
' where a horizontal or rotated line through a point crosses the closed X/Y outline, clamps those
' crossings to an X range, and picks a load factor from a soil code for a soil case. Point loads
' store a plan position plus per-stage depth, on/off flag and vertical load, and round-trip
' through XML and a delimited text format that share one field order. Point loads are also copied,
' shifted, unit-converted, drawn in plan and hit-tested against a picked point. The grid part
' stores origin, spacing, angle and per-stage activity and writes them to XML.
Option Strict Off
Option Explicit On
Imports VALRANO.calnotoCad
Partial Module MOD_Surcharges
    Partial Public Class UniformAreaSurcharge

        ''' <summary>
        ''' Returns False only when no crossing is found or an exception occurs before the result is
        ''' set; every other path returns True. xPoints is filled only when there are at least two
        ''' crossings and their span is not wholly at or beyond one side of [Xmin, Xmax]; otherwise
        ''' it is left as the caller passed it.
        ''' </summary>
        Public Function InteresectedPointList(ByRef MyN1 As Integer, ByRef Xint As Double, ByRef Yint As Double, ByRef THETArad As Double, ByRef Xmin As Double, ByRef Xmax As Double, ByRef xPoints() As Double) As Boolean
            Dim xCrossings() As Double
            Dim j As Integer
            Dim MyN As Integer = Math.Min(MyN1, IsActive.GetUpperBound(0))
            Try
                Dim NpointsX = X.GetUpperBound(0)
                ' One extra slot so the copied outline can be closed by repeating the first vertex
                ' at the end.
                Dim xtemp((NpointsX + 1)) As Double
                Dim ytemp((NpointsX + 1)) As Double
                For j = 0 To NpointsX
                    xtemp(j) = X(j)
                    ytemp(j) = Y(j)
                Next
                xtemp(NpointsX + 1) = X(0)
                ytemp(NpointsX + 1) = Y(0)

                If THETArad <> 0 Then 'RotatedWall
                    ' The cutting line reaches 10000 units each way from (Xint, Yint) along
                    ' THETArad, so crossings farther away than that are not found.
                    Dim TempLine As New slineType(Xint - 10000 * Math.Cos(THETArad), Yint - 10000 * Math.Sin(THETArad), Xint + 10000 * Math.Cos(THETArad), Yint + 10000 * Math.Sin(THETArad), "0", "ByLayer")
                    Dim XPss As New List(Of slineType)
                    Dim MyPolyline As New sPolylineType
                    For j = 0 To NpointsX
                        Dim MyVer As New sVertexType(xtemp(j), ytemp(j), 0)
                        MyPolyline.addVertex(MyVer)
                    Next
                    MyPolyline.closed = True
                    Dim Pint As List(Of sVertexType) = MyPolyline.calcIntersectPointsWithLine(TempLine)

                    If Pint Is Nothing Then Return False
                    If Pint.Count = 0 Then Return False
                    ReDim xCrossings(Pint.Count - 1)
                    For j = 0 To Pint.Count - 1
                        ' Move to the origin, rotate by THETArad, move back: this rotates each
                        ' crossing about (Xint, Yint), so its x value can be compared with Xmin
                        ' and Xmax like the horizontal case.
                        Pint(j).move((-Xint), (-Yint), 0)
                        Pint(j).rotateRad(THETArad)
                        Pint(j).move((Xint), (Yint), 0)
                        xCrossings(j) = Pint(j).x
                    Next
                    ' Only the first and last values are compared; reversing makes the list
                    ' ascending when it came back in descending order.
                    If xCrossings(0) > xCrossings(Pint.Count - 1) Then
                        Array_ReverseOrder(xCrossings)
                    End If
                    InteresectedPointList = True
                Else 'Horizontal Wall
                    ' For a horizontal line, the crossings of the closed outline at height Yint
                    ' are collected into xCrossings.
                    InteresectedPointList = Inter_ClosedPath_MultiYatX(ytemp, xtemp, xCrossings, Yint, True)
                End If
                If InteresectedPointList Then
                    ' Two equal leading crossings count as one and the first is dropped. With a
                    ' single crossing, xCrossings(1) throws; the empty Catch keeps the result
                    ' True, and the bound check below then leads to FinishSub.
                    If xCrossings(0) = xCrossings(1) Then
                        Dim p1 As Integer = 0
                        Array_RemoveItem(xCrossings, p1)
                    End If
                End If
            Catch ex As Exception
            End Try
            ' Also covers an exception raised before the result was assigned, since the function
            ' value is still False then.
            If InteresectedPointList = False Then Return False
            ' Fewer than two crossings gives no span to clamp, so True is returned with xPoints
            ' unchanged.
            If xCrossings.GetUpperBound(0) < 1 Then GoTo FinishSub
            Dim Myj As Integer = xCrossings.GetUpperBound(0)
            ' The whole span lies at or left of Xmin (or, next line, at or right of Xmax), so
            ' nothing falls inside the range.
            If xCrossings(0) <= Xmin And xCrossings(Myj) <= Xmin Then GoTo FinishSub
            If xCrossings(0) >= Xmax And xCrossings(Myj) >= Xmax Then GoTo FinishSub
            ReDim xPoints(Myj)
            For j = 0 To Myj
                ' Each crossing is clamped into [Xmin, Xmax]; for crossings 2 and 8 with Xmin 0
                ' and Xmax 5, xPoints becomes 2 and 5.
                xPoints(j) = Math.Max(Xmin, xCrossings(j))
                xPoints(j) = Math.Min(Xmax, xPoints(j))
            Next
FinishSub:
            Return True
        End Function

        ''------------------------------------------------------------------------------
        'Return Load factor for SOIL CASE
        '  [Generic function simplified for simpe stage FE calculations]
        '------------------------------------------------------------------------------
        '
        '
        Public Function ReturnLoadFactorSimpleFE(ByRef MyST As MOD_StageClass.Stage, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer)
            ' The factor comes from the soil case entry when soil codes are in use or multiple
            ' codes are set: F_LP if the load is permanent, F_LV if not. Only F_NAorP is returned,
            ' so the favourable value does not reach the caller.
            Dim F_NAorP As Double, F_NAorPfav As Double
            ' must find Load factor for current Case and NA or P
            ' Do we use eurocodes
            If MyST.SoilCode_Use Then
                If IsPerm = False Then
                    F_NAorP = tempUserCode.S(SoilCase1).F_LV
                    F_NAorPfav = tempUserCode.S(SoilCase1).F_LVfavor
                Else
                    F_NAorP = tempUserCode.S(SoilCase1).F_LP
                    F_NAorPfav = tempUserCode.S(SoilCase1).F_LPfavor
                End If
            Else ' no
                If MyST.UseMultipleCodes = True Then 'we have a double set (1+2)
                    If Me.IsPerm = False Then
                        F_NAorP = tempUserCode.S(SoilCase1).F_LV
                        F_NAorPfav = tempUserCode.S(SoilCase1).F_LVfavor
                    Else
                        F_NAorP = tempUserCode.S(SoilCase1).F_LP
                        F_NAorPfav = tempUserCode.S(SoilCase1).F_LPfavor
                    End If
                Else ' now just take a default size 1.0
                    ' Neither code option is active, so the load is used unfactored.
                    F_NAorP = 1
                End If
            End If
            Return F_NAorP
        End Function
    End Class
    ''' <summary>
    ''' Z, IsActive and Pz are parallel arrays indexed by stage; each method that resizes them does
    ''' so to one common upper bound.
    ''' </summary>
    Public Class PointLoad
        ' general
        Public Name As String
        Public X As Double
        Public Y As Double
        ' depth-dependent loads  (last number if from H)
        Public Z() As Double
        ''' <summary>
        ''' Indexed by stage number, with the same upper bound as Z and Pz.
        ''' </summary>
        Public IsActive() As Boolean ' Is this surcharge active at each stage ?
        ' loading values
        Public Pz() As Double
        Public IsPerm As Boolean
        Public Windex As Integer
        Public MyColor As System.Drawing.Color
        Public DetectPath As DetectionPath

        ''' <summary>
        ''' Sizes the per-stage arrays to nST + 1 entries (upper bound nST). All stages start
        ''' inactive with zero depth and load at plan position (0, 0).
        ''' </summary>
        Sub New(ByVal nST As Integer, ByVal tempS As String)
            ReDim IsActive(nST)
            ReDim Pz(nST)
            ReDim Z(nST)
            X = 0
            Y = 0
            Name = tempS
            Windex = 0
            IsPerm = False
            MyColor = Color.OrangeRed
        End Sub

        ''' <summary>
        ''' The Number element holds the array's upper bound, not its count: -1 for Nothing, so
        ''' ReadXMLArray can ReDim straight to it. Each item is written with its array index as ID.
        ''' </summary>
        Public Shared Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef U() As PointLoad, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim Nother = -1
            If Not U Is Nothing Then Nother = U.GetUpperBound(0)
            w.WriteElementString("Number", Nother)
            If Not Nother < 0 Then
                For i = 0 To Nother
                    U(i).WriteToXML(w, "PointLoad", i)
                Next
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The colour is stored as its ARGB integer, which ReadXML turns back into a Color with
        ''' Color.FromArgb.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("X", X)
            w.WriteElementString("Y", Y)
            WriteDoubleArrayToXM(w, "Z", Z, "array")
            WriteBooleanArrayToXM(w, "IsActive", IsActive, "array")
            WriteDoubleArrayToXM(w, "Pz", Pz, "array")
            w.WriteElementString("IsPerm", IsPerm)
            w.WriteElementString("Windex", Windex)
            w.WriteElementString("MyColor", MyColor.ToArgb)
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' The Number element must come before the PointLoad elements, because U is only allocated
        ''' there; until then U is Nothing and storing an item fails.
        ''' </summary>
        Public Shared Sub ReadXMLArray(ByRef wn As Xml.XmlNodeList, ByRef U() As PointLoad)
            Dim Mynumber As Integer = -1
            U = Nothing
            For Each chld As Xml.XmlNode In wn
                Select Case (chld.LocalName)
                    Case "Number"
                        ' Option Strict Off lets the element text convert to Integer implicitly; a
                        ' negative number leaves U as Nothing.
                        Dim nmOTHER As Integer = chld.InnerText
                        If nmOTHER >= 0 Then
                            ReDim U(nmOTHER)
                        End If
                    Case "PointLoad"
                        Mynumber += 1
                        ' The 0 passed for the name is converted to the string "0", and the name
                        ' is replaced when a Name element is read.
                        U(Mynumber) = New PointLoad(0, 0)
                        U(Mynumber).ReadXML(chld.ChildNodes)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Elements absent from the node list leave the matching field at its current value;
        ''' unknown element names are ignored.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each chld As Xml.XmlNode In wn
                Select Case (chld.LocalName)
                    Case "Name"
                        Name = chld.InnerText
                    Case "X"
                        X = CDbl(chld.InnerText)
                    Case "Y"
                        Y = CDbl(chld.InnerText)
                    Case "Z"
                        ReadDoubleArrayFromXML(chld, Z)
                    Case "IsActive"
                        ReadBooleanArrayFromXML(chld, IsActive)
                    Case "Pz"
                        ReadDoubleArrayFromXML(chld, Pz)
                    Case "IsPerm"
                        IsPerm = CBool(chld.InnerText)
                    Case "Windex"
                        Windex = chld.InnerText
                    Case "MyColor"
                        MyColor = Color.FromArgb(chld.InnerText)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Scalars are copied directly. Fresh arrays sized to this object's IsActive bound are
        ''' allocated on P2 and filled element by element. If IsActive is Nothing, or Z or Pz is
        ''' shorter, the empty Catch leaves P2's arrays unallocated or partly filled.
        ''' </summary>
        Public Sub CopyTo(ByRef P2 As PointLoad)
            P2.X = X
            P2.Y = Y
            P2.IsPerm = IsPerm
            P2.Name = Name
            P2.Windex = Windex
            P2.MyColor = MyColor
            Try
                Dim i As Integer
                Dim MyN = IsActive.GetUpperBound(0)
                ReDim P2.IsActive(MyN), P2.Pz(MyN), P2.Z(MyN)
                For i = 0 To MyN
                    P2.IsActive(i) = IsActive(i)
                    P2.Z(i) = Z(i)
                    P2.Pz(i) = Pz(i)
                Next
            Catch ex As Exception
            End Try
        End Sub
        ' ----------------------------------------------------------------------------
        '   Adds a movement to coordinates
        ' ----------------------------------------------------------------------------
        '
        Public Sub MoveCoordXY(ByVal DX As Double, ByVal DY As Double)
            Try
                X += DX
                Y += DY
            Catch ex As Exception
            End Try
        End Sub
        '
        ' ----------------------------------------------------------------------------
        '   modifies MyPoint npoint (i) according to CHANGE DZ
        '   depending on mode
        ' ----------------------------------------------------------------------------
        '
        Public Sub MoveZ(ByRef DZ As Double, ByRef MyN As Integer, ByRef MoveallB As Boolean)
            ' With MoveallB False only the depth at stage MyN is shifted; with True every stage
            ' depth is shifted by DZ. An out-of-range MyN is swallowed by the Catch and nothing
            ' changes.
            Try
                Dim i As Integer
                If MoveallB = False Then
                    Z(MyN) += DZ
                Else
                    For i = 0 To Z.GetUpperBound(0)
                        Z(i) += DZ
                    Next
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' The layout, in lines, is: Name, IsPerm and Windex; the ARGB colour; the stage upper
        ''' bound; one "IsActive, Z, Pz" line per stage; then X and Y. FromString reads exactly this
        ''' order back. An empty Name is replaced on the object itself by a single space.
        ''' </summary>
        Public Function ToString(ByVal DIVS As String) As String
            If Name = "" Then Name = " "
            ToString = ""
            ToString = ToString & Name & DIVS & IsPerm & DIVS & Windex & vbNewLine
            ToString = ToString & MyColor.ToArgb & vbNewLine
            Dim i As Integer, j As Integer
            Try
                ' When IsActive is Nothing the bound is written as -1 and no stage lines follow.
                j = IsActive.GetUpperBound(0)
            Catch ex As Exception
                j = -1
            End Try
            ToString = ToString & j & vbNewLine
            If j >= 0 Then
                For i = 0 To j
                    ToString = ToString & IsActive(i) & DIVS & Z(i) & DIVS & Pz(i) & vbNewLine
                Next
            End If
            ToString = ToString & X & DIVS & Y & vbNewLine
        End Function
        ''' <summary>
        ''' Parses from offset n and leaves n just past the consumed text, so several records can be
        ''' read in turn from one string. Fields end with DIVS (skipped as one character) or
        ''' vbNewLine (skipped as two), so DIVS must be a single character.
        ''' </summary>
        Public Sub FromString(ByRef n As Integer, ByRef E As String, MyVER As Double, ByVal DIVS As String)
            Dim i As Integer
            Dim MyI As Integer = E.IndexOf(DIVS, n)
            Dim TempS As String = E.Substring(n, MyI - n)
            Name = TempS
            n += TempS.Length + 1
            MyI = E.IndexOf(DIVS, n)
            TempS = E.Substring(n, MyI - n)
            IsPerm = CBool(TempS)
            n += TempS.Length + 1
            MyI = E.IndexOf(vbNewLine, n)
            TempS = E.Substring(n, MyI - n)
            Windex = CInt(TempS)
            n += TempS.Length + 2
            MyI = E.IndexOf(vbNewLine, n)
            TempS = E.Substring(n, MyI - n)
            ' The colour is written as a signed ARGB integer, so CInt restores it exactly.
            Dim tINT = CInt(TempS)
            MyColor = System.Drawing.Color.FromArgb(tINT)
            n += TempS.Length + 2

            Try
                MyI = E.IndexOf(vbNewLine, n)
                TempS = E.Substring(n, MyI - n)
                tINT = CInt(TempS)
                n += TempS.Length + 2
            Catch ex As Exception
            End Try

            ' A non-negative bound rebuilds the three per-stage arrays to that size; otherwise
            ' each gets a single element.
            If Not tINT < 0 Then
                ReDim IsActive(tINT), Z(tINT), Pz(tINT)
                For i = 0 To tINT
                    MyI = E.IndexOf(DIVS, n)
                    TempS = E.Substring(n, MyI - n)
                    IsActive(i) = CBool(TempS)
                    n += TempS.Length + 1
                    MyI = E.IndexOf(DIVS, n)
                    TempS = E.Substring(n, MyI - n)
                    Z(i) = CDbl(TempS)
                    n += TempS.Length + 1
                    MyI = E.IndexOf(vbNewLine, n)
                    TempS = E.Substring(n, MyI - n)
                    Pz(i) = CDbl(TempS)
                    n += TempS.Length + 2
                Next
            Else
                Try
                    ReDim IsActive(0), Z(0), Pz(0)
                Catch ex As Exception
                End Try
            End If
            ' The final line holds the plan coordinates X and Y.
            MyI = E.IndexOf(DIVS, n)
            TempS = E.Substring(n, MyI - n)
            X = CDbl(TempS)
            n += TempS.Length + 1
            MyI = E.IndexOf(vbNewLine, n)
            TempS = E.Substring(n, MyI - n)
            Y = CDbl(TempS)
            n += TempS.Length + 2
        End Sub

        ' -----------------------------------------------------------------------
        '   Draws surcharge in plan view
        '     in MyS(i)
        '
        ' ------------------------------------------------------------------------
        '
        Public Sub Draw_Plan(ByRef g As System.Drawing.Graphics, ByRef S As PointLoad, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyXo As Integer,
                          ByRef MyYo As Integer, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double, ByRef MyI As ProjectInformation)
            ' The drawn object is S, not Me. The stage index is clamped to S's last stage, so a
            ' later stage reuses the last stored state. An inactive load is drawn with a grey
            ' hatch, a grey pen and a BlanchedAlmond label.
            Dim SF1 As New System.Drawing.Drawing2D.HatchBrush(Drawing.Drawing2D.HatchStyle.Percent50, S.MyColor, Color.Empty)
            Dim P1 = New System.Drawing.Pen(System.Drawing.Color.Red)
            Dim MyTEXT As String
            Dim myFont1 As New System.Drawing.Font("Verdana", 7, FontStyle.Bold)
            Dim SB1 As New System.Drawing.SolidBrush(Color.Black)
            Dim i As Integer
            i = Math.Min(MyN, S.IsActive.GetUpperBound(0))
            If S.IsActive(i) = False Then
                SF1.Dispose()
                SF1 = New System.Drawing.Drawing2D.HatchBrush(Drawing.Drawing2D.HatchStyle.Percent50, Color.LightGray, Color.Empty)
                SB1.Color = Color.Black
                P1.Color = Color.LightGray
                SB1.Color = Color.BlanchedAlmond
            End If
            Dim RecGr As New RectangleF
            Dim myX, myy As Integer
            ' World to screen: x grows from MyG.Xmin and y is flipped from MyG.Ymax. For X = 12,
            ' Xmin = 10, ScaleX = 5 and MyXo = 20, the centre is at pixel 30.
            myX = (S.X - MyG.Xmin) * MyG.ScaleX
            myy = (MyG.Ymax - S.Y) * MyG.ScaleY
            ' The marker is an 8-pixel circle with a cross, centred on the load point.
            RecGr.X = MyXo + myX - 4
            RecGr.Y = MyYo + myy - 4
            RecGr.Width = 8
            RecGr.Height = 8
            myX = myX + MyXo
            myy = myy + MyYo
            Dim FRect As New Drawing2D.GraphicsPath
            FRect.AddEllipse(RecGr)
            FRect.AddLine(myX - 4, myy, myX + 4, myy)
            FRect.AddLine(myX, myy - 4, myX, myy + 4)
            g.FillPath(SF1, FRect)
            g.DrawPath(P1, FRect)
            ' The label shows the stage's load rounded to two decimals plus the force unit, placed
            ' just right of and below the centre.
            MyTEXT = S.Name & " P=" & Math.Round(S.Pz(i), 2) & " " & MyI.UnitF
            g.DrawString(MyTEXT, myFont1, SB1, myX + 1, myy + 4)
            FRect.Dispose()
            SF1.Dispose()
            P1.Dispose()
            myFont1.Dispose()
            SB1.Dispose()
        End Sub
        ' change units according to conversion xm


        Public Sub Modify_Units(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            Dim i, n As Integer
            Try
                ' Lengths (X, Y and each stage depth) scale by U.L and loads by U.F; rounding to
                ' U.rL or U.rF decimals is applied only after all conversions.
                X = X * U.L
                Y = Y * U.L
                n = IsActive.GetUpperBound(0)
                For i = 0 To n
                    Z(i) = Z(i) * U.L
                    Pz(i) = Pz(i) * U.F
                Next
            Catch ex As Exception
            End Try
            If DoRound Then
                X = Math.Round(X, U.rL)
                Y = Math.Round(Y, U.rL)
                For i = 0 To n
                    Z(i) = Math.Round(Z(i), U.rL)
                    Pz(i) = Math.Round(Pz(i), U.rF)
                Next
            End If
        End Sub

        ' -----------------------------------------------------------------------
        ' Detection of point load (vertical surface) by a point (xo,yo,zo)
        ' ------------------------------------------------------------------------
        '
        Function Detect(ByVal MyL As PointLoad, ByRef MyStage As Integer, ByRef X As Double, ByRef Y As Double, ByRef Z As Double,
                    ByRef MyU As Integer, ByRef Ymin As Double, ByRef Ymax As Double) As Boolean
            ' Hit test on MyL, not Me, and on its parameters X, Y, Z, which hide the fields of the
            ' same names. The load is hit when its Y lies in [Ymin, Ymax] and the picked X and Z
            ' both fall within Disp of its X and stage depth.
            Dim Zs, Xs, Ys As Double
            Dim Disp As Double = 1
            ' Default value is one meter but it is adjusted to coordinate modles
            ' Also to deal with screen pixels i.e. 5 meters may result only 3-4, there is an empirical distance added
            If MyU = 2 Then
                ' Tolerance is 1 when MyU is below 2 and 0.3 when MyU is 2. Above 2, the 0.3 is
                ' scaled by the ratio of UnitConvert(1).L to UnitConvert(MyU - 1).L.
                Disp = 0.3
            ElseIf MyU > 2 Then
                Disp = 0.3 * UnitConvert(1).L / (UnitConvert((MyU - 1)).L)
            End If
            Detect = False
            Try
                Zs = MyL.Z(MyStage)
                Xs = MyL.X
                Ys = MyL.Y
                If Ys < Ymin Or Ys > Ymax Then Exit Function
                ' For Xs = 5 and Disp = 1, any picked X from 4 to 6 passes; an out-of-range stage
                ' index throws inside the Try and leaves the result False.
                If X <= (Xs + Disp) And X >= (Xs - Disp) Then
                    If Z >= (Zs - Disp) And Z <= (Zs + Disp) Then
                        Detect = True
                    End If
                End If
            Catch ex As Exception
            End Try

        End Function

        Public Sub LaunchEdit(ByVal Index As Integer)
            Try
                ' Any exception from building the editor form is swallowed.
                Dim MyNew As New FRM_3DPointLoads(Index, 0)
            Catch ex As Exception
            End Try
        End Sub
    End Class

    ' grid can be rectangular or replicating retaining wall (for 3D FinD purposes)
    Partial Public Class SurchargeGrid
        Public Name As String
        '
        ' --------------------------
        '   RECTANGULAR grid
        ' --------------------------
        '
        ' grid lines spacing
        Public DX, DY As Double
        ' points of grid
        Public nX, nY As Integer

        '
        ' -------------------------------
        '   RECTANGULAR grid transform
        '   plus   Z moves vertical (cartesian)
        ' --------------------------------
        '
        ' linear transformation T before applying cartesian
        Public Xo, Yo, Zo As Double
        Public THETA As Double
        '
        ' ----------------------------------------------------------------------
        ' New section: Data for combination of a RECTANGULAR grid with
        '              a replicating wall (most common in 3D analysis)
        '   If the retaining wall is switched off (Horizontal Load)
        '   the bULK combination is lost: it cannot catch up slopes
        '          The result is the basic rect grid transformation
        ' ----------------------------------------------------------------------
        '
        Public IsRect As Boolean
        Public IsActive() As Boolean
        ' load grid [Pz by stage, Px Py ]
        Public x(,) As Double
        Public y(,) As Double
        Public z(,) As Double

        Public qZ(,,) As Double
        Public u(,,) As Double

        'Point displacement due to a Valid Triangle
        Public sVT(,,) As Double
        'Point displacement due to a Valid Edge triangle
        Public sVE(,,) As Double
        'Vertex node displacement (IN FULL LOAD)
        Public v(,) As Double

        ''' <summary>
        ''' Stores the grid origin, spacing, point counts and angle, marks the grid rectangular,
        ''' sizes its arrays through Resize, and builds the grid points only when GeneratePointsB is
        ''' True.
        ''' </summary>
        Sub New(ByVal tempS As String, ByVal MyN As Integer, ByVal nST As Integer, ByVal nX As Integer, ByVal ny As Integer, ByVal X1 As Double, ByVal Y1 As Double,
                ByVal Z1 As Double, ByVal DX1 As Double, ByVal DY1 As Double, ByVal THETA1 As Double, ByVal GeneratePointsB As Boolean)
            Name = tempS
            Me.nX = nX
            Me.nY = ny
            DX = DX1
            DY = DY1
            Xo = X1
            Yo = Y1
            Zo = Z1
            IsRect = True
            THETA = THETA1
            ' set dimensions
            Resize(nX, ny, nST)
            If GeneratePointsB Then
                GenerateRectGrid()
            End If
        End Sub

        ''' <summary>
        ''' Used by ReadXMLarray; fields stay at defaults until ReadXML fills them.
        ''' </summary>
        Sub New()
        End Sub

        ''' <summary>
        ''' The ID attribute is always "options", whatever ID is passed. Number is the upper bound,
        ''' -1 for Nothing, matching what ReadXMLarray ReDims to.
        ''' </summary>
        Public Shared Sub WriteXMLarray(ByRef w As System.Xml.XmlWriter, ByRef U() As SurchargeGrid, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "options")
            Dim Nother = -1
            If Not U Is Nothing Then Nother = U.GetUpperBound(0)
            w.WriteElementString("Number", Nother)
            If Not Nother < 0 Then
                For i = 0 To Nother
                    U(i).WriteToXML(w, "SurchargeGrid", i)
                Next
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' As for point loads, Number must precede the SurchargeGrid elements, or U is still
        ''' Nothing when the first grid is stored.
        ''' </summary>
        Public Shared Sub ReadXMLarray(ByRef wn As Xml.XmlNodeList, ByRef U() As SurchargeGrid)
            U = Nothing
            Dim Mynumber As Integer = -1
            For Each chld As Xml.XmlNode In wn
                Select Case (chld.LocalName)
                    Case "Number"
                        Dim nmOTHER As Integer = chld.InnerText
                        If Not nmOTHER < 0 Then
                            ReDim U(nmOTHER)
                        End If
                    Case "SurchargeGrid"
                        Mynumber += 1
                        U(Mynumber) = New SurchargeGrid()
                        U(Mynumber).ReadXML(chld.ChildNodes)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Only the grid settings and IsActive are written; the point, load and displacement arrays
        ''' are not written.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "options")
            w.WriteElementString("DX", DX)
            w.WriteElementString("DY", DY)
            w.WriteElementString("nX", nX)
            w.WriteElementString("nY", nY)
            w.WriteElementString("Xo", Xo)
            w.WriteElementString("Yo", Yo)
            w.WriteElementString("Zo", Zo)
            w.WriteElementString("THETA", THETA)
            w.WriteElementString("IsRect", IsRect)
            WriteBooleanArrayToXM(w, "IsActive", IsActive, "array")
            w.WriteEndElement()
        End Sub
    End Class

End Module
