' Draws the plan view of a 3D model, sets up its default layout, finds what lies under a click,
' saves and loads it as text, and fills a tree view with its objects. All the drawing routines map
' model points to the screen the same way: a GraphSetting supplies Xmin, Ymax and the pixel scale,
' so screen x is Xo + (X − Xmin)·ScaleX and screen y is Yo + (Ymax − Y)·ScaleY, which turns the
' vertical axis upside down. Plan_Scales and the two zoom routines set those fields, so they must
' run before anything is drawn. The default setup builds fixed nodes, variable-elevation nodes, a
' wall perimeter, two perimeters and two surfaces, and later steps find earlier objects by index.
' Structures3D_ToString and StringToStructures3D write and read the same sections in the same
' order, with the reader moving one shared character cursor through the text.
Imports VALRANO.MODgraphs
Imports VALRANO.MOD_3D_Project
Imports VALRANO.ModMain
Imports VALRANO.MODprojectInfo
Imports VALRANO.Mod_Math
Imports VALRANO.MOD_Wales3D
Imports VALRANO.MOD_NewDrawingFunctions
Imports correlationControl

Module MOD_Draw2DPlan
    Public ApiKeyGMAPS As String = "YOUR_GOOGLE_MAPS_API_KEY"


    ''' <summary>
    ''' Sets the plan window around a centre point for a given scale in pixels per unit. The visible
    ''' width and height in model units are the picture size divided by SCLP, and the window is
    ''' centred on (Xc, Yc). Major grid spacing is a tenth of each span and minor spacing is half of
    ''' that. For example, an 800 by 600 picture at SCLP = 20 gives a 40 by 30 window; with centre
    ''' (100, 50) that is X 80 to 120 and Y 35 to 65, with major grid 4 and 3 and minor grid 2 and
    ''' 1.5.
    ''' </summary>
    Public Sub Plan_Scales(ByRef MyG As GraphSetting, ByRef Xc As Double, ByRef Yc As Double, ByRef SCLP As Double, ByRef MyWidth As Integer, ByRef MyHeight As Integer)

        'Xc=Center coordinate
        'Yc=Center coordinate
        'SCLP=scale (pixel/units)
        'MyWidth=PictureBox2.Width
        'MyHeight=PictureBox2.Height


        Dim MyAx As Double = MyWidth / SCLP
        Dim MyAy As Double = MyHeight / SCLP

        'SET PLAN VIEW SCALES
        MyG.Xmax = Xc + MyAx / 2
        MyG.Xmin = MyG.Xmax - MyAx
        MyG.Ymin = Yc - MyAy / 2
        MyG.Ymax = MyG.Ymin + MyAy

        MyG.MajorGridX = (MyG.Xmax - MyG.Xmin) / 10
        MyG.MajorGridY = (MyG.Ymax - MyG.Ymin) / 10

        MyG.UseMajorTickY = True
        MyG.UseMajorTickX = True
        MyG.Ytitle = "Y"
        MyG.Xtitle = "X"
        ' Both axes get the same scale, so plan distances are not stretched in either direction on
        ' screen.
        MyG.ScaleX = SCLP
        MyG.ScaleY = SCLP
        MyG.MinorGridX = MyG.MajorGridX / 2
        MyG.MinorGridY = MyG.MajorGridY / 2

    End Sub

    ''' <summary>
    ''' Draws one strip surcharge in plan as a hatched band that runs across the whole view. The
    ''' strip's two edges, S.X(0) and S.X(1), are placed at the first-stage wall Y and rotated about
    ''' the wall point by THETArad. They are then stretched to the view borders along the direction
    ''' set by DS.AngleFromY, so the band reaches the edges of the window. A strip that is inactive
    ''' at stage MyN is drawn in grey.
    ''' </summary>
    Public Sub DrawPlan_StripSurcharge(ByRef g As System.Drawing.Graphics, ByRef S As MOD_StripSurcharges.Surcharge, ByRef MyN As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSectionClass.DesignSection)
        Dim MyBrush As New System.Drawing.Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, System.Drawing.Color.OrangeRed, System.Drawing.Color.Khaki)
        Dim MyPen As New System.Drawing.Pen(Color.Red)
        Dim I As Integer
        Dim X(3) As Double, Y(3) As Double
        Dim SCLP As Double
        Dim xscr(3) As Integer, Yscr(3) As Integer
        Dim s1 As String
        Dim MyF As New System.Drawing.Font("Verdana", 10, FontStyle.Bold)
        Dim MySB As New System.Drawing.SolidBrush(Color.Black)

        ' For a strip that is inactive at stage MyN, the hatch and outline turn grey; the label
        ' brush is set twice and ends up BlanchedAlmond.
        If S.IsActive(MyN) = False Then
            ' The active brush is disposed before it is replaced, so the grey brush is the only
            ' one left to dispose at the end.
            MyBrush.Dispose()
            MyBrush = New System.Drawing.Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, Color.LightGray, Color.Khaki)
            MySB.Color = Color.Black
            MyPen.Color = Color.LightGray
            MySB.Color = Color.BlanchedAlmond
        End If
        SCLP = MyG.ScaleX

        ' SinBeta holds the tangent of AngleFromY after converting degrees to radians. It is the
        ' shift in X per unit of Y along the band edges, and it is divided by instead when the
        ' band is extended along X.
        Dim SinBeta As Double = Math.Tan(DS.AngleFromY * Math.PI / 180.0)

        ' Both edge points start at the wall's Y and differ only in X; rotating them about the
        ' wall point turns the section offsets into plan positions.
        Dim xp1 As Double = S.X(0)
        Dim xp2 As Double
        Dim yp1 As Double = DS.Staging(0).MyWall.Y
        Dim yp2 As Double = DS.Staging(0).MyWall.Y

        xp2 = S.X(1)

        Rotate_Coordinates(xp1, yp1, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, THETArad)
        Rotate_Coordinates(xp2, yp2, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, THETArad)

        ' When cos(THETArad) is within 0.1 of zero, the band is cut at the left and right view
        ' borders, and each edge's Y comes from dividing the X distance by SinBeta. Otherwise the
        ' band is cut at the bottom and top borders, and X is shifted by the Y distance times
        ' SinBeta. For example, with SinBeta = 0.5, xp1 = 10, yp1 = 0 and Ymin = −20, corner 0
        ' lands at X = 10 − (−20)·0.5 = 20.
        If Math.Abs(Math.Cos(THETArad)) < 0.1 Then
            X(0) = MyG.Xmin
            X(1) = MyG.Xmax
            X(2) = MyG.Xmax
            X(3) = MyG.Xmin
            Y(0) = yp1 + (MyG.Xmin - xp1) / SinBeta
            Y(1) = yp1 + (MyG.Xmax - xp1) / SinBeta
            Y(2) = yp2 + (MyG.Xmax - xp2) / SinBeta
            Y(3) = yp2 + (MyG.Xmin - xp2) / SinBeta
        Else
            X(0) = xp1 - (MyG.Ymin - yp1) * SinBeta
            X(1) = xp2 - (MyG.Ymin - yp2) * SinBeta
            X(2) = xp2 - (MyG.Ymax - yp2) * SinBeta
            X(3) = xp1 - (MyG.Ymax - yp1) * SinBeta
            Y(0) = MyG.Ymin
            Y(1) = MyG.Ymin
            Y(2) = MyG.Ymax
            Y(3) = MyG.Ymax
        End If

        'REMOVE DRAWING IF WITHOUT VIEW LIMITS
        If (X(0) <= MyG.Xmin And X(1) <= MyG.Xmin) Or (X(0) >= MyG.Xmax And X(1) >= MyG.Xmax) Then
            ' Reached when corners 0 and 1 both lie past the same X limit. In the branch that cuts
            ' at the left and right borders, those two corners are fixed at Xmin and Xmax, so this
            ' exit never happens there.
            MyBrush.Dispose() : MyPen.Dispose() : MyF.Dispose() : MySB.Dispose()
            Exit Sub
        End If

        Dim MyGRP As New Drawing2D.GraphicsPath

        ' Corners 0 and 1 lie on the first border cut and corners 2 and 3 on the second, so
        ' 0→1→2→3 goes round the band without crossing. With Xmin = 80, ScaleX = 20 and MyXo = 10,
        ' X = 90 maps to pixel 210.
        For I = 0 To 3
            xscr(I) = MyXo + (X(I) - MyG.Xmin) * MyG.ScaleX
            Yscr(I) = MyYo + (MyG.Ymax - Y(I)) * MyG.ScaleY
        Next

        ' Four edges close the quadrilateral, so FillPath and DrawPath treat it as one closed
        ' shape.
        MyGRP.AddLine(xscr(0), Yscr(0), xscr(1), Yscr(1))
        MyGRP.AddLine(xscr(1), Yscr(1), xscr(2), Yscr(2))
        MyGRP.AddLine(xscr(2), Yscr(2), xscr(3), Yscr(3))
        MyGRP.AddLine(xscr(3), Yscr(3), xscr(0), Yscr(0))

        ' The fill is drawn before the outline so the red or grey border stays visible over the
        ' hatch.
        g.FillPath(MyBrush, MyGRP)
        g.DrawPath(MyPen, MyGRP)

        s1 = "Surcharge"
        ' The title is centred roughly on the edge from corner 2 to corner 3 by moving 40 pixels
        ' left of its midpoint, and is drawn 15 pixels below that edge.
        Dim MyXS As Integer = 0.5 * (xscr(2) + xscr(3)) - 40
        g.DrawString(s1, MyF, MySB, MyXS, Yscr(2) + 15)

        ' Each label shows the stage-MyN value at one edge of the strip, rounded to two decimals
        ' with MyI.UnitS added: qZ(0, MyN) goes beside corner 3 and qZ(1, MyN) beside corner 2.
        s1 = Math.Round(S.qZ(0, MyN), 2) & " " & MyI.UnitS
        g.DrawString(s1, MyF, MySB, xscr(3) - 20, Yscr(3) + 40)

        s1 = Math.Round(S.qZ(1, MyN), 2) & " " & MyI.UnitS
        g.DrawString(s1, MyF, MySB, xscr(2) - 20, Yscr(2) + 40)
        MyBrush.Dispose() : MyPen.Dispose() : MyF.Dispose() : MySB.Dispose() : MyGRP.Dispose()

    End Sub


    ''' <summary>
    ''' Draws a line load as a thin band, using the same rotation, border stretching and corner
    ''' order as DrawPlan_StripSurcharge. The band is built 0.05 units either side of S.X instead of
    ''' between two strip edges. The label shows Pz at stage MyN in force-per-length units. This
    ''' routine has no early exit for bands past the X limits.
    ''' </summary>
    Public Sub DrawPlan_LineLoad(ByRef g As System.Drawing.Graphics, ByRef S As MOD_LineLoads.LineLoad, ByRef MyN As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSectionClass.DesignSection)
        Dim MyBrush As New System.Drawing.Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, System.Drawing.Color.OrangeRed, System.Drawing.Color.Khaki)

        Dim MyPen As New System.Drawing.Pen(Color.Red)
        Dim I As Integer
        Dim X(3) As Double, Y(3) As Double
        Dim SCLP As Double
        Dim xscr(3) As Integer, Yscr(3) As Integer
        Dim s1 As String
        Dim MyF As New System.Drawing.Font("Verdana", 10, FontStyle.Bold)
        Dim MySB As New System.Drawing.SolidBrush(Color.Black)

        ' A load that is inactive at stage MyN gets a grey hatch and outline, and BlanchedAlmond
        ' is the last text colour set.
        If S.IsActive(MyN) = False Then
            MyBrush = New System.Drawing.Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, Color.LightGray, Color.Khaki)
            MySB.Color = Color.Black
            MyPen.Color = Color.LightGray
            MySB.Color = Color.BlanchedAlmond
        End If
        SCLP = MyG.ScaleX

        Dim SinBeta As Double = Math.Tan(DS.AngleFromY * Math.PI / 180.0)

        ' The ±0.05 offsets give the line a drawn width of 0.1 model units before rotation.
        Dim xp1 As Double = S.X - 0.05
        Dim xp2 As Double
        Dim yp1 As Double = DS.Staging(0).MyWall.Y
        Dim yp2 As Double = DS.Staging(0).MyWall.Y

        xp2 = S.X + 0.05

        Rotate_Coordinates(xp1, yp1, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, THETArad)
        Rotate_Coordinates(xp2, yp2, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, THETArad)

        ' Same test as for the surcharge: within 0.1 of zero cosine the band is cut at the left
        ' and right borders, otherwise at the bottom and top borders.
        If Math.Abs(Math.Cos(THETArad)) < 0.1 Then
            X(0) = MyG.Xmin
            X(1) = MyG.Xmax
            X(2) = MyG.Xmax
            X(3) = MyG.Xmin
            Y(0) = yp1 + (MyG.Xmin - xp1) / SinBeta
            Y(1) = yp1 + (MyG.Xmax - xp1) / SinBeta
            Y(2) = yp2 + (MyG.Xmax - xp2) / SinBeta
            Y(3) = yp2 + (MyG.Xmin - xp2) / SinBeta
        Else
            X(0) = xp1 - (MyG.Ymin - yp1) * SinBeta
            X(1) = xp2 - (MyG.Ymin - yp2) * SinBeta
            X(2) = xp2 - (MyG.Ymax - yp2) * SinBeta
            X(3) = xp1 - (MyG.Ymax - yp1) * SinBeta
            Y(0) = MyG.Ymin
            Y(1) = MyG.Ymin
            Y(2) = MyG.Ymax
            Y(3) = MyG.Ymax
        End If

        Dim MyGRP As New Drawing2D.GraphicsPath

        For I = 0 To 3
            xscr(I) = MyXo + (X(I) - MyG.Xmin) * MyG.ScaleX
            Yscr(I) = MyYo + (MyG.Ymax - Y(I)) * MyG.ScaleY
        Next

        MyGRP.AddLine(xscr(0), Yscr(0), xscr(1), Yscr(1))
        MyGRP.AddLine(xscr(1), Yscr(1), xscr(2), Yscr(2))
        MyGRP.AddLine(xscr(2), Yscr(2), xscr(3), Yscr(3))
        MyGRP.AddLine(xscr(3), Yscr(3), xscr(0), Yscr(0))

        g.FillPath(MyBrush, MyGRP)
        g.DrawPath(MyPen, MyGRP)

        s1 = "Line Load"
        Dim MyXS As Integer = 0.5 * (xscr(2) + xscr(3)) - 40
        g.DrawString(s1, MyF, MySB, MyXS, Yscr(2) + 15)

        ' The load value is placed 20 pixels left of corner 1 and 20 pixels above corner 0, close
        ' to the first border cut.
        s1 = Math.Round(S.Pz(MyN), 2) & " " & MyI.UnitF & "/" & MyI.UnitL
        g.DrawString(s1, MyF, MySB, xscr(1) - 20, Yscr(0) - 20)
    End Sub

    ''' <summary>
    ''' Draws the reinforcement of a circular concrete section around a screen centre (Xc, Yc) given
    ''' in pixels. Section lengths become pixels through CONVD and then SCLP, while the bar symbols
    ''' use SCLR. The S.Rv ring is drawn first when S.Rv has area, then each bar layer in S.RStop is
    ''' placed on its own circle.
    ''' </summary>
    Public Sub Draw_CIRCOLreinf(ByRef g As System.Drawing.Graphics, Xc As Integer, Yc As Integer, ByRef S As MOD_ConcreteSections.ConcreteSection, ByRef CONVD As Double, ByRef SCLP As Double, ByRef SCLR As Double)
        Dim BV() As Double, BH() As Double
        Dim Nr As Integer, Dr As Double
        Dim I As Integer, II As Integer, X As Integer, Y As Integer
        Dim D As Integer, D2 As Integer
        Dim MyPen As Pen

        If S.Rv.Ast > 0 Then
            ' The pen width is the S.Rv bar diameter in pixels. Because it is an Integer, a
            ' diameter that rounds to zero pixels skips the ring.
            D = S.Rv.D * SCLP * CONVD
            If D > 0 Then
                ' H − 2·cover is the diameter of the circle through the first layer's bar centres.
                ' Adding half of each bar's diameter on both sides moves the ring out so its
                ' centre line touches the outside of those bars. For H = 24, C = 2, R.D = 1 and
                ' Rv.D = 0.5, the ring diameter D2 is 21.5 and the radius Dr is 10.75.
                Dr = (S.H - 2 * S.RStop(0).C + S.RStop(0).R.D + S.Rv.D) / 2
                D2 = S.H - 2 * S.RStop(0).C + S.RStop(0).R.D + S.Rv.D
                MyPen = New Pen(Color.DarkGray, D)
                ' DrawArc takes the top-left corner of the bounding square, so the centre is moved
                ' back by the radius in both directions.
                X = Xc - Dr * CONVD * SCLP
                Y = Yc - Dr * CONVD * SCLP
                D2 = D2 * CONVD * SCLP
                g.DrawArc(MyPen, X, Y, D2, D2, 0, 360)
            End If
        End If

        'go and draw normal rebar
        For II = 0 To S.RStop.GetUpperBound(0)
            ' Each layer uses its own bar count and cover; Dr is the radius of the circle through
            ' that layer's bar centres.
            Nr = S.RStop(II).N
            Dr = (S.H - 2 * S.RStop(II).C) / 2
            ' CONC_COL_DetRebarXY fills BV and BH with the offsets of Nr bars from the centre on
            ' radius Dr.
            CONC_COL_DetRebarXY(BV, BH, Nr, Dr)
            For I = 0 To BV.GetUpperBound(0)
                ' The offsets use the same CONVD·SCLP factor as the ring; BV is subtracted from
                ' screen x and BH is added to screen y.
                X = Xc - BV(I) * CONVD * SCLP
                Y = Yc + BH(I) * CONVD * SCLP
                ' An error while drawing one bar is swallowed, so the rest of the layer is still
                ' drawn.
                Try
                    Draw_Rebar(g, S.RStop(II).R, X, Y, SCLR, Color.Black)
                Catch ex As Exception
                End Try
            Next I
        Next II
    End Sub


    ''' <summary>
    ''' Fills and outlines a Width by Height rectangle centred at (Xc, Yc) and rotated by THETArad
    ''' about its centre. Nothing is drawn when the centre is outside the view, where Xmax counts as
    ''' inside and Ymax does not. A rectangle whose centre is just off-screen is therefore skipped
    ''' even if its corners would show.
    ''' </summary>
    Public Sub DrawPlan_Rect(ByRef g As System.Drawing.Graphics, ByRef Width As Double, ByRef Height As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double, ByRef MyG As MODgraphs.GraphSetting, Xo As Double, Yo As Double, ByRef MyPen As System.Drawing.Pen, ByRef MyB As System.Drawing.Brush)
        If Xc > MyG.Xmax Then Exit Sub
        If Xc < MyG.Xmin Then Exit Sub
        If Yc >= MyG.Ymax Then Exit Sub
        If Yc < MyG.Ymin Then Exit Sub

        Dim I As Integer
        Dim scx As Double = MyG.ScaleX
        Dim scy As Double = MyG.ScaleY
        Dim X(3) As Double, Y(3) As Double
        Dim xscr(3) As Integer, Yscr(3) As Integer
        Dim MyGRP As New Drawing2D.GraphicsPath

        ' Corners before rotation are 0 upper right, 1 upper left, 2 lower left and 3 lower right.
        ' A 4 by 2 rectangle at (10, 5) gives X = 12, 8, 8, 12 and Y = 6, 6, 4, 4.
        X(0) = Xc + Width * 0.5
        X(1) = Xc - Width * 0.5
        X(2) = X(1)
        X(3) = X(0)
        Y(0) = Yc + Height * 0.5
        Y(1) = Y(0)
        Y(2) = Y(0) - Height
        Y(3) = Y(2)

        ' Rotating about the centre leaves the centre in place, so the visibility test above also
        ' holds for the rotated shape.
        Rotate_CoordinatesMult(X, Y, Xc, Yc, THETArad)

        For I = 0 To 3
            xscr(I) = Xo + (X(I) - MyG.Xmin) * scx
            Yscr(I) = Yo + (MyG.Ymax - Y(I)) * scy
        Next


        ' The closing edge 3→0 is added first, then the loop adds 0→1, 1→2 and 2→3; together they
        ' still form one closed loop.
        MyGRP.AddLine(xscr(3), Yscr(3), xscr(0), Yscr(0))
        For I = 1 To 3
            MyGRP.AddLine(xscr(I - 1), Yscr(I - 1), xscr(I), Yscr(I))
        Next

        g.FillPath(MyB, MyGRP)
        g.DrawPath(MyPen, MyGRP)

    End Sub

    ''' <summary>
    ''' Draws a wheel section in elevation as two 12-segment circles of radius Diameter/2, one at
    ''' each face X = Xc ± Thick/2, with the bottom of each circle at Zc. Each face's X is rotated
    ''' in plan about (Xc, Yc) by THETArad, while the vertical screen position comes from Z. A
    ''' turned disc therefore shows as a narrower outline. The two faces are joined by rim lines and
    ''' painted in an order chosen from their rotated positions.
    ''' </summary>
    Public Sub Draw_WheelSection(ByRef g As System.Drawing.Graphics, ByRef Diameter As Double, ByRef Thick As Double, ByRef OpenDiam As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef Zc As Double, ByRef THETArad As Double, ByRef MyG As MODgraphs.GraphSetting, Xo As Double, Yo As Double, ByRef MyPen As System.Drawing.Pen, ByRef MyB As System.Drawing.Brush)
        If Xc > MyG.Xmax Then Exit Sub
        If Xc < MyG.Xmin Then Exit Sub
        ' Visibility is tested with Zc against the vertical limits, because this view plots Z
        ' upward.
        If Zc >= MyG.Ymax Then Exit Sub
        If Zc < MyG.Ymin Then Exit Sub

        Dim I As Integer, II As Integer
        Dim scx As Double = MyG.ScaleX
        Dim scy As Double = MyG.ScaleY
        Dim X() As Double, Z() As Double, Xi() As Double, Zi() As Double, Yi() As Double
        Dim xscr() As Integer, Yscr() As Integer, Zscr() As Integer, xscri() As Integer, Yscri() As Integer
        Dim MyGRP As New Drawing2D.GraphicsPath
        Dim MyGRPi As New Drawing2D.GraphicsPath

        Dim DR As Double = Diameter * 0.5
        ' Npts = 12 gives 30° steps. The arrays run from 0 to 12, so point 12 repeats point 0 and
        ' closes each ring.
        Dim Npts As Integer = 12
        Dim AlphaR = 2 * Math.PI / Npts

        ReDim X(Npts), Z(Npts), Xi(Npts), Yi(Npts), Zi(Npts)
        ReDim xscr(Npts), xscri(Npts), Yscr(Npts), Zscr(Npts), Yscri(Npts)

        ' Each ring point starts on a circle in the Y–Z plane: Y = Yc + R·cos and Z = Zc + R +
        ' R·sin, so Z runs from Zc to Zc + Diameter. The +Thick/2 face uses X with Yi and the
        ' −Thick/2 face uses Xi with Zi; Yi and Zi start equal and differ only after rotation.
        For I = 0 To Npts
            X(I) = Xc + Thick * 0.5
            Yi(I) = Yc + DR * Math.Cos(AlphaR * I)
            Xi(I) = Xc - Thick * 0.5
            Zi(I) = Yc + DR * Math.Cos(AlphaR * I)
            Z(I) = Zc + DR + DR * Math.Sin(AlphaR * I)
        Next

        ' Rotation in plan shifts X and Xi by each point's Y offset. The rotated Yi and Zi are
        ' used only to choose the painting order.
        Call Rotate_CoordinatesMult(X, Yi, Xc, Yc, THETArad)
        Call Rotate_CoordinatesMult(Xi, Zi, Xc, Yc, THETArad)

        ' Both faces share Zscr, because rotating in plan does not change elevation.
        For I = 0 To Npts
            xscr(I) = Xo + (X(I) - MyG.Xmin) * scx
            xscri(I) = Xo + (Xi(I) - MyG.Xmin) * scx
            Zscr(I) = Yo + (MyG.Ymax - Z(I)) * scy
        Next

        ' Segments 0→1 through 11→12 trace each ring. Since point 12 equals point 0, the extra
        ' 12→0 edge added below has zero length.
        For I = 0 To Npts - 1
            II = I + 1
            MyGRP.AddLine(xscr(I), Zscr(I), xscr(II), Zscr(II))
            MyGRPi.AddLine(xscri(I), Zscr(I), xscri(II), Zscr(II))
        Next

        I = Npts
        MyGRP.AddLine(xscr(I), Zscr(I), xscr(0), Zscr(0))
        MyGRPi.AddLine(xscri(I), Zscr(I), xscri(0), Zscr(0))
        ' The face whose first point ends up with the larger rotated Y is filled first, then the
        ' rim lines are drawn, and the other face is painted last on top of them. The face drawn
        ' on top therefore changes as THETArad turns the disc.
        If Zi(0) > Yi(0) Then
            g.FillPath(MyB, MyGRPi)
            g.DrawPath(MyPen, MyGRPi)
            For I = 0 To Npts
                g.DrawLine(MyPen, xscr(I), Zscr(I), xscri(I), Zscr(I))
            Next I
            g.FillPath(MyB, MyGRP)
            g.DrawPath(MyPen, MyGRP)
        Else
            g.FillPath(MyB, MyGRP)
            g.DrawPath(MyPen, MyGRP)
            For I = 0 To Npts
                g.DrawLine(MyPen, xscr(I), Zscr(I), xscri(I), Zscr(I))
            Next I
            g.FillPath(MyB, MyGRPi)
            g.DrawPath(MyPen, MyGRPi)
        End If

    End Sub


    ''' <summary>
    ''' Builds the same rotated rectangle as DrawPlan_Rect, with the same centre-in-view test, but
    ''' adds its four edges to the caller's GRP instead of painting them. Several shapes can then be
    ''' drawn or hit-tested as one path. Nothing is added when the centre is outside the view.
    ''' </summary>
    Public Sub PassDrawPlan_RectToGRP(ByRef GRP As Drawing2D.GraphicsPath, ByRef Width As Double, ByRef Height As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double, ByRef MyG As MODgraphs.GraphSetting, Xo As Double, Yo As Double)
        If Xc > MyG.Xmax Then Exit Sub
        If Xc < MyG.Xmin Then Exit Sub
        If Yc >= MyG.Ymax Then Exit Sub
        If Yc < MyG.Ymin Then Exit Sub

        Dim I As Integer
        Dim scx As Double = MyG.ScaleX
        Dim scy As Double = MyG.ScaleY
        Dim X(3) As Double, Y(3) As Double
        Dim xscr(3) As Integer, Yscr(3) As Integer

        X(0) = Xc + Width * 0.5
        X(1) = Xc - Width * 0.5
        X(2) = X(1)
        X(3) = X(0)
        Y(0) = Yc + Height * 0.5
        Y(1) = Y(0)
        Y(2) = Y(0) - Height
        Y(3) = Y(2)

        Rotate_CoordinatesMult(X, Y, Xc, Yc, THETArad)

        For I = 0 To 3
            xscr(I) = Xo + (X(I) - MyG.Xmin) * scx
            Yscr(I) = Yo + (MyG.Ymax - Y(I)) * scy
        Next

        GRP.AddLine(xscr(3), Yscr(3), xscr(0), Yscr(0))
        For I = 1 To 3
            GRP.AddLine(xscr(I - 1), Yscr(I - 1), xscr(I), Yscr(I))
        Next

    End Sub

    ''' <summary>
    ''' Builds the two face rings of Draw_WheelSection and adds them to grp as two separate figures;
    ''' the rim lines and the painting order are not part of the path.
    ''' </summary>
    Public Sub PassDraw_WheelSectionToGRP(ByRef grp As Drawing2D.GraphicsPath, ByRef Diameter As Double, ByRef Thick As Double, ByRef OpenDiam As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef Zc As Double, ByRef THETArad As Double, ByRef MyG As MODgraphs.GraphSetting, Xo As Double, Yo As Double)
        If Xc > MyG.Xmax Then Exit Sub
        If Xc < MyG.Xmin Then Exit Sub
        If Zc >= MyG.Ymax Then Exit Sub
        If Zc < MyG.Ymin Then Exit Sub

        Dim I As Integer, II As Integer
        Dim scx As Double = MyG.ScaleX
        Dim scy As Double = MyG.ScaleY
        Dim X() As Double, Z() As Double, Xi() As Double, Zi() As Double, Yi() As Double
        Dim xscr() As Integer, Yscr() As Integer, Zscr() As Integer, xscri() As Integer, Yscri() As Integer
        Dim MyGRP As New Drawing2D.GraphicsPath
        Dim MyGRPi As New Drawing2D.GraphicsPath

        Dim DR As Double = Diameter * 0.5
        Dim Npts As Integer = 12
        Dim AlphaR = 2 * Math.PI / Npts

        ReDim X(Npts), Z(Npts), Xi(Npts), Yi(Npts), Zi(Npts)
        ReDim xscr(Npts), xscri(Npts), Yscr(Npts), Zscr(Npts), Yscri(Npts)

        For I = 0 To Npts
            X(I) = Xc + Thick * 0.5
            Yi(I) = Yc + DR * Math.Cos(AlphaR * I)
            Xi(I) = Xc - Thick * 0.5
            Zi(I) = Yc + DR * Math.Cos(AlphaR * I)
            Z(I) = Zc + DR + DR * Math.Sin(AlphaR * I)
        Next

        Call Rotate_CoordinatesMult(X, Yi, Xc, Yc, THETArad)
        Call Rotate_CoordinatesMult(Xi, Zi, Xc, Yc, THETArad)

        For I = 0 To Npts
            xscr(I) = Xo + (X(I) - MyG.Xmin) * scx
            xscri(I) = Xo + (Xi(I) - MyG.Xmin) * scx
            Zscr(I) = Yo + (MyG.Ymax - Z(I)) * scy
        Next

        For I = 0 To Npts - 1
            II = I + 1
            MyGRP.AddLine(xscr(I), Zscr(I), xscr(II), Zscr(II))
            MyGRPi.AddLine(xscri(I), Zscr(I), xscri(II), Zscr(II))
        Next

        I = Npts
        MyGRP.AddLine(xscr(I), Zscr(I), xscr(0), Zscr(0))
        MyGRPi.AddLine(xscri(I), Zscr(I), xscri(0), Zscr(0))
        ' AddPath with connect set to False keeps each ring as its own closed figure instead of
        ' joining it to what grp already holds.
        grp.AddPath(MyGRP, False)
        grp.AddPath(MyGRPi, False)

    End Sub


    ''' <summary>
    ''' Finds what lies under a click in plan and reports it through SEL_T, SEL_N, SEL_i and SEL_j.
    ''' The categories are tried in a fixed order: borings, buildings active at stage MyN, footings,
    ''' then extruded structures. The first three stop at the first hit, but the extruded-structure
    ''' loop keeps going, so the last matching structure wins. SEL_T is reset to −1 first, and the
    ''' other outputs stay unchanged when nothing matches.
    ''' </summary>
    Public Sub DetectPlan_MouseDown(ByRef MyN As Integer, ByRef X As Double, ByRef Y As Double, ByRef BLDG As List(Of Building), ByRef myI As MODprojectInfo.ProjectInformation, ByRef SEL_T As Integer, ByRef SEL_N As Integer, ByRef SEL_i As Integer, ByRef SEL_j As Integer, LaunchDialogs As Boolean, nSectionCur1 As Integer, ByRef MouseCur As Point, ByRef P3 As Project3D_Deep)
        'SEL_T = selection type (-1=none), (0=building, 1=footing, 2=Perimeter, 3=Wells, 4=Piles/Micropiles, 4=Liner) 
        'SEL_I = column  (for Building)
        'SEL_J = row  (for for Building)
        'SEL_N= Index  (for footing/perimeter)
        Dim I As Integer, II As Integer, J1 As Integer, K As Integer, J As Integer
        Dim I1 As Integer, J2 As Integer
        Dim b As Boolean
        Dim MyS As String = ""
        Dim XY(1) As Double
        SEL_T = -1

        'detect an historical borings
        Try


            ' The borings loop starts at index 1, so Borings(0) is not tested; each boring answers
            ' from its own plan detection path.
            For II = 1 To P3.Borings.Count - 1
                b = P3.Borings(II).DetectPathPlan.IsSelected()
                If b Then
                    SEL_T = 2
                    SEL_i = -1
                    SEL_j = -1
                    SEL_N = II
                    Exit Sub
                End If
            Next II

        Catch ex As Exception
        End Try


        'detect a building
        Try


            'Cycle through buildings and detect the forms
            For II = 0 To BLDG.Count - 1
                If BLDG(II).IsActive(MyN) Then
                    b = BLDG(II).DetectPlan_BuildingFootings(MyN, X, Y, I, J)
                    If b Then
                        SEL_T = 0
                        SEL_i = I
                        SEL_j = J
                        SEL_N = II
                        Exit Sub
                    End If
                End If
            Next II

        Catch ex As Exception
            ' Each category has its own Try, so an exception in one still lets the later
            ' categories be tried.
            MyS = ""
        End Try

        'detect a footing
        Try
            ' Footings are tested against the model point (X, Y) at stage MyN.
            For II = 0 To P3.Footings.Count - 1
                b = P3.Footings(II).DetectPlan(X, Y, MyN)
                If b Then
                    SEL_T = 1
                    SEL_i = -1
                    SEL_j = -1
                    SEL_N = II
                    Exit Sub
                End If
            Next II
        Catch ex As Exception
        End Try

        'Detect a 3D EXTRUDED STRUCTURE
        Try
            'Cycle through extruded structures and check if the mouse is over the path
            If P3.ExtrudedStructures.Count > 0 Then
                ' Extruded structures are tested against the mouse position in pixels (MouseCur),
                ' not model coordinates, through their own detection object.
                For II = 0 To P3.ExtrudedStructures.Count - 1
                    b = P3.ExtrudedStructures(II).MyDetect.IsDetected(MouseCur.X, MouseCur.Y)
                    ' There is no Exit Sub here, so a later structure that also matches overwrites
                    ' SEL_N.
                    If b = True Then
                        SEL_T = 2
                        SEL_i = -1
                        SEL_j = -1
                        SEL_N = II
                    End If
                Next II
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Replaces NN with four nodes forming a 30-unit square whose first corner is at (X0, Y0), all
    ''' at elevation Z0, named N0 to N3, with Index equal to position. The corners run (X0, Y0),
    ''' (X0, Y0+30), (X0+30, Y0+30), (X0+30, Y0), which is the order the default wall perimeter's
    ''' segments follow.
    ''' </summary>
    Public Sub SetDefault_NODES(ByRef NN() As NODE, ByRef X0 As Double, ByRef Y0 As Double, Z0 As Double)
        Dim I As Integer
        ReDim NN(3)

        ' The loop first stacks all four nodes along Y, 30 units apart; nodes 2 and 3 are moved
        ' afterwards.
        For I = 0 To 3
            NN(I).IsSurface = False
            NN(I).Name = "N" & CStr(I)
            NN(I).Index = I
            NN(I).X = X0
            NN(I).Y = Y0 + (I * 30)
            NN(I).Z = Z0
        Next I

        ' Node 2 takes node 1's Y and node 3 takes node 0's Y, both moved 30 units in X. This
        ' replaces the Y0+60 and Y0+90 values the loop left.
        NN(2).X = X0 + 30
        NN(2).Y = NN(1).Y
        NN(3).X = NN(2).X
        NN(3).Y = NN(0).Y

    End Sub
    ''' <summary>
    ''' Replaces NN with four variable-elevation corners of the rectangle X0..X1 by Y0..Y1, in the
    ''' order (X0, Y0), (X0, Y1), (X1, Y1), (X1, Y0), named NV0 to NV3. Each corner gets nS + 1
    ''' elevations, one for each stage index 0 to nS, all set to Z0.
    ''' </summary>
    Public Sub SetDefault_NODES_VAR(ByRef NN() As NODE_VAR, ByRef X0 As Double, ByRef Y0 As Double, ByRef Z0 As Double, ByRef X1 As Double, ByRef Y1 As Double, nS As Integer)
        Dim I As Integer
        ReDim NN(3)

        I = 0
        NN(I).Name = "NV" & CStr(I)
        NN(I).X = X0
        NN(I).Y = Y0
        ' A ReDim on a field of a structure array element creates a new Z array for that corner
        ' only.
        ReDim NN(I).Z(nS)


        I = 1
        NN(I).Name = "NV" & CStr(I)
        NN(I).X = X0
        NN(I).Y = Y1
        ReDim NN(I).Z(nS)


        I = 2
        NN(I).Name = "NV" & CStr(I)
        NN(I).X = X1
        NN(I).Y = Y1
        ReDim NN(I).Z(nS)

        I = 3
        NN(I).Name = "NV" & CStr(I)
        NN(I).X = X1
        NN(I).Y = Y0
        ReDim NN(I).Z(nS)

        For I = 0 To nS
            NN(0).Z(I) = Z0
            NN(1).Z(I) = Z0
            NN(2).Z(I) = Z0
            NN(3).Z(I) = Z0
        Next


    End Sub

    ''' <summary>
    ''' Clears WP and adds one wall perimeter, "Perimeter 0", tied to design section 0 and wall 0,
    ''' with four straight segments joining nodes 0→1, 1→2, 2→3 and 3→0. The segments refer to nodes
    ''' by their index in P3.NODES, so those nodes must already exist in that order; NN is not read
    ''' here. The perimeter is active at every stage of design section 0, and UserActive is set to
    ''' False.
    ''' </summary>
    Public Sub SetDefault_WallPerimeters(ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter), ByRef NN() As NODE, ByRef P3 As Project3D_Deep)
        Dim I As Integer
        Dim WPnew As New MOD_WallPerimeters.WallPerimeter(True, P3)

        WP.Clear()
        'set perimeter all active
        WPnew.Name = "Perimeter 0"
        WPnew.DS_Index = 0
        WPnew.W_Index = 0

        ' The segment list is emptied before AddNewSegment is called, so the four new segments
        ' take indices 0 to 3, which the assignments below rely on.
        WPnew.SEGS.Clear()
        For I = 0 To 3
            WPnew.AddNewSegment()
        Next
        WPnew.SEGS(0).Name = "WN1"
        WPnew.SEGS(0).ToeType = WallTOE.Straight
        WPnew.SEGS(0).N1 = 0
        WPnew.SEGS(0).N2 = 1
        WPnew.SEGS(0).L1 = 1
        WPnew.SEGS(0).L2 = 1

        WPnew.SEGS(1).Name = "WN2"
        WPnew.SEGS(1).ToeType = WallTOE.Straight
        WPnew.SEGS(1).N1 = 1
        WPnew.SEGS(1).N2 = 2
        WPnew.SEGS(1).L1 = 1
        WPnew.SEGS(1).L2 = 1


        WPnew.SEGS(2).Name = "WN3"
        WPnew.SEGS(2).ToeType = WallTOE.Straight
        WPnew.SEGS(2).N1 = 2
        WPnew.SEGS(2).N2 = 3
        WPnew.SEGS(2).L1 = 1
        WPnew.SEGS(2).L2 = 1

        WPnew.SEGS(3).Name = "WN4"
        WPnew.SEGS(3).ToeType = WallTOE.Straight
        WPnew.SEGS(3).N1 = 3
        WPnew.SEGS(3).N2 = 0
        WPnew.SEGS(3).L1 = 1
        WPnew.SEGS(3).L2 = 1

        WPnew.UserActive = False
        ' IsActive gets Ns + 1 entries, one for each stage index 0 to Ns.
        Dim Ns As Integer = P3.DesignSections(0).GetNumberOfStages
        ReDim WPnew.IsActive(Ns)

        For I = 0 To Ns
            WPnew.IsActive(I) = True
        Next I

        WP.Add(WPnew)


    End Sub
    ''' <summary>
    ''' Places the default square of fixed nodes at the first-stage wall point and wall top, then
    ''' builds the wall perimeter on them. The order matters because the perimeter's segments point
    ''' at node indices 0 to 3.
    ''' </summary>
    Public Sub SetDefault_WallPerimeter_Nodes(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef P3 As Project3D_Deep)
        'set default positions
        SetDefault_NODES(P3.NODES, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, DS.Staging(0).MyWall.Top)
        'set default wall perimeter
        SetDefault_WallPerimeters(P3.WallPerimeters, P3.NODES, P3)

    End Sub


    ''' <summary>
    ''' Makes P visit every variable node once in array order, with each vertex flagged IsVAR and
    ''' given zero offset, and names it "Project Perimeter". If NN is Nothing, GetUpperBound throws
    ''' before anything is changed.
    ''' </summary>
    Public Sub SetDefault_PER(ByRef P As MOD_Perimeters3D.Perimeter3D, ByRef NN() As NODE_VAR)
        Dim I As Integer
        Dim J As Integer = NN.GetUpperBound(0)
        ReDim P.IsVAR(J)
        ReDim P.N1(J)
        ReDim P.OFF(J)

        For I = 0 To J
            P.Name = "Project Perimeter"
            P.IsVAR(I) = True
            P.N1(I) = I
            P.OFF(I) = 0
        Next I
    End Sub

    ''' <summary>
    ''' Same one-vertex-per-node layout for fixed nodes, with IsVAR set to False; a non-empty MyName
    ''' replaces the default name.
    ''' </summary>
    Public Sub SetDefault_PER(ByRef P As MOD_Perimeters3D.Perimeter3D, ByRef NN() As NODE, Optional MyName As String = "")
        Dim I As Integer
        Dim J As Integer = NN.GetUpperBound(0)
        ReDim P.IsVAR(J)
        ReDim P.N1(J)
        ReDim P.OFF(J)

        For I = 0 To J
            P.IsVAR(I) = False
            P.N1(I) = I
            P.OFF(I) = 0
        Next I

        P.Name = "Project Perimeter"
        If MyName <> "" Then P.Name = MyName
    End Sub


    ''' <summary>
    ''' Rebuilds the default 3D layout from the first stage of DS. It creates the fixed wall nodes
    ''' and wall perimeter, four variable-elevation corners, perimeter 0 on the variable nodes,
    ''' perimeter 1 on the fixed nodes, and a natural and an excavation surface. Each step has its
    ''' own Try, so a failure still lets the later steps run with whatever the earlier ones
    ''' produced.
    ''' </summary>
    Public Sub SetDefault3D(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef P3 As Project3D_Deep)
        'set the project perimeter as the wall perimeter (one stage only) and set the default surfaces
        Dim x1, x2 As Double

        Try
            Call SetDefault_WallPerimeter_Nodes(DS, P3)
        Catch ex As Exception
        End Try

        Try
            ' The variable-node box extends past the first left surface point by that point's
            ' distance from the wall, and past the last right surface point in the same way. With
            ' the wall at X = 0, the first left point at −50 and the last right point at 60, x1 =
            ' −100 and x2 = 120.
            x1 = DS.Staging(0).S(0).SurfaceL(0).X - (DS.Staging(0).MyWall.X - DS.Staging(0).S(0).SurfaceL(0).X)
            x2 = DS.Staging(0).S(0).SurfaceR(DS.Staging(0).S(0).SurfaceR.GetUpperBound(0)).X + (DS.Staging(0).S(0).SurfaceR(DS.Staging(0).S(0).SurfaceR.GetUpperBound(0)).X - DS.Staging(0).MyWall.X)

            ' The box spans Y from −400 to 400, starts at the wall top for every stage, and gets
            ' one elevation per stage of DS.
            Call SetDefault_NODES_VAR(P3.NODES_VAR, x1, -400, DS.Staging(0).MyWall.Top, x2, 400, DS.GetNumberOfStages)
        Catch ex As Exception
        End Try

        'Set Perimeters
        P3.Perimeters3D.Clear()
        ' Two empty perimeters are added before they are filled, so indices 0 and 1 exist even if
        ' a fill step fails.
        P3.Perimeters3D.Add(New MOD_Perimeters3D.Perimeter3D)
        P3.Perimeters3D.Add(New MOD_Perimeters3D.Perimeter3D)

        Try
            Call SetDefault_PER(P3.Perimeters3D(0), P3.NODES_VAR)
        Catch ex As Exception
        End Try
        Try
            Call SetDefault_PER(P3.Perimeters3D(1), P3.NODES, "Excavation Perimeter")
        Catch ex As Exception
        End Try

        P3.Surfaces3D.Clear()
        Try
            Dim MySur As New MOD_Surfaces3D.Surface3D
            MySur = MySur.SetDefault_NaturalSurface(P3.NODES_VAR, DS)
            P3.Surfaces3D.Add(MySur)
        Catch ex As Exception
        End Try

        Try
            Dim MySur As New MOD_Surfaces3D.Surface3D
            ' The excavation surface is built from perimeter 1. The rename targets index 1, which
            ' is this surface only when the natural surface was added first.
            MySur = MySur.SetDefault_ExcavationSurface(P3.NODES_VAR, DS, P3.NODES, P3.Perimeters3D(1), 1, 1)
            P3.Surfaces3D.Add(MySur)
            P3.Surfaces3D(1).Name = "Excavation Surface"
        Catch ex As Exception
        End Try

        'Clear other 3D Structures
        P3.WaleSegments.Clear()
        ' The remaining 3D member lists are emptied, so the default model starts with no wale
        ' segments, struts, anchors or slabs.
        P3.Struts3D.Clear()
        P3.Anchors3D.Clear()
        P3.Slabs3D.Clear()

    End Sub

    Public Function Lnodes3D(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE) As Double

        Lnodes3D = Math.Sqrt((N2.X - N1.X) ^ 2 + (N2.Y - N1.Y) ^ 2 + (N2.Z - N1.Z) ^ 2)

    End Function

    ''' <summary>
    ''' Draws every node of N with DrawNode3D; a Nothing array draws nothing. Each element is passed
    ''' by reference, so the detection path set while drawing is stored back in the array.
    ''' </summary>
    Public Sub DrawNodes3D(ByRef N() As NODE, ByRef g As System.Drawing.Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer)
        Dim I As Integer
        If Not N Is Nothing Then
            For I = 0 To N.GetUpperBound(0)
                DrawNode3D(N(I), g, MyG, MyXo, MyYo)
            Next I
        End If
    End Sub

    ''' <summary>
    ''' Draws a node's marker at its plan screen position and labels it with its name, adding
    ''' rounded coordinates when Show_XY is on. A new DetectionPath is created on every draw and the
    ''' marker is written into its GRP, so hit-testing a node uses the position where it was last
    ''' drawn.
    ''' </summary>
    Public Sub DrawNode3D(ByRef N As NODE, ByRef g As System.Drawing.Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer)
        Dim thisX As Integer = MyXo + (N.X - MyG.Xmin) * MyG.ScaleX
        Dim thisY As Integer = MyYo + (MyG.Ymax - N.Y) * MyG.ScaleY
        N.DetectPath = New DetectionPath(0, 0, 0, 0)
        ' The marker shape is written into N.DetectPath.GRP as it is drawn, and later selection
        ' tests read that path.
        DrawSimpleMark(g, thisX, thisY, 4, True, 10, Pens.Green, Brushes.Yellow, N.DetectPath.GRP)

        Dim S As String = N.Name
        If Show_XY Then S = S & " (" & Math.Round(N.X, 3) & ", " & Math.Round(N.Y, 3) & ")"
        ' The label starts 5 pixels to the right of the node centre.
        thisX = thisX + 5
        g.DrawString(S, MyFontMedium, Brushes.Black, thisX, thisY)
    End Sub


    ''' <summary>
    ''' Version that takes the pen and brush from the caller; it also skips the label when the name
    ''' is empty and Show_XY is off.
    ''' </summary>
    Public Sub DrawNode3D(ByRef N As NODE, ByRef g As System.Drawing.Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, MyPen As System.Drawing.Pen, MyBrush As System.Drawing.Brush)
        Dim thisX As Integer = MyXo + (N.X - MyG.Xmin) * MyG.ScaleX
        Dim thisY As Integer = MyYo + (MyG.Ymax - N.Y) * MyG.ScaleY
        N.DetectPath = New DetectionPath(0, 0, 0, 0)
        DrawSimpleMark(g, thisX, thisY, 4, True, 10, MyPen, MyBrush, N.DetectPath.GRP)

        Dim S As String = N.Name
        If Show_XY Then S = S & " (" & Math.Round(N.X, 3) & ", " & Math.Round(N.Y, 3) & ")"
        thisX = thisX + 5
        If S <> "" Then g.DrawString(S, MyFontMedium, Brushes.Black, thisX, thisY)

    End Sub

    ''' <summary>
    ''' Draws a steel member in plan between NN1 and NN2 as a band whose width comes from the
    ''' section seen at angle BETA. It can have angled ends and draws two inner lines for the web or
    ''' flanges. The shape is built in a local frame where the member runs along X from NN1, offset
    ''' sideways by C. It is then rotated about NN1 to point at NN2 and mapped with SCLP. The
    ''' outline is added to GRPD for hit-testing, optionally after clearing it so several members
    ''' can share one path.
    ''' </summary>
    Public Sub DrawPlan_Beam(ByRef g As System.Drawing.Graphics, ByRef MyBM As MOD_SteelBeams.SteelBeam, Xo As Integer, Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef SCLP As Double, ByRef SCL As Double, ByRef NN1 As MOD_Draw2DPlan.NODE, ByRef NN2 As MOD_Draw2DPlan.NODE, ByRef BETA As Double, ByRef C_Off As Double, ByRef AutoC_off As Boolean, ByRef THETA1 As Double, ByRef THETA2 As Double, ByRef GRPD As System.Drawing.Drawing2D.GraphicsPath, ByRef MyFillBrush As System.Drawing.Brush, Optional ResetPath As Boolean = True)
        'NN1 is the key to rotation

        'Xo and Yo are the apex coordinates
        'CR() are the coordinates of the rectangle (INITIALLY PARALLEL TO Y AXIS


        'Bm.TipH = beam depth (SECTIONAL SCALING)
        'Bm.BW = beam width  (SECTIONAL SCALING)
        'THETA1 is the sloping of the bottom of each beam
        'THETA2 is the sloping of the top of each beam

        'MyG.theta= section angle (References to pixels if beta = 90deg)

        'SCL can be =  MyNewCol.H / MyG.ScaleX  (accounts for true section scale vs. screen scale)

        'SCL=Scalling factor for the beam depth with respect to the screen scale
        'Only with TipH (column depth dimension)


        If GRPD Is Nothing Then GRPD = New System.Drawing.Drawing2D.GraphicsPath
        Dim MyPen As New System.Drawing.Pen(Color.DimGray)
        Dim MyPen1 As New System.Drawing.Pen(Color.Black)
        Dim MyBrush As New System.Drawing.SolidBrush(Color.LightGray)

        Dim S As Double, I As Integer, II As Integer
        Dim T As Double, L As Double, C As Double
        Dim Y() As Double, x() As Double
        Dim BETArad As Double = BETA * Math.PI / 180.0
        Dim XS() As Integer, YS() As Integer
        Dim d As Integer, E As Integer
        Dim ALPHA1 As Double, ALPHA2 As Double

        ALPHA1 = THETA1 * Math.PI / 180.0
        ALPHA2 = THETA2 * Math.PI / 180.0

        Dim H As Double, TW As Double

        ' For types 0, 3 and 6, and for type 2, the band width depends on BETA: at 90 it is D, at
        ' 0 it is bf, and in between it is D·|sin β| + bf·|cos β|. The inner lines are solid only
        ' at 90. Type 1 always uses width D, with inner lines set in by tP. Any other type leaves
        ' H and TW at zero.
        If MyBM.Type = 0 Or MyBM.Type = 3 Or MyBM.Type = 6 Then
            If BETA = 90 Then
                H = MyBM.D
                TW = MyBM.D - 2 * MyBM.tf
                MyPen1.DashStyle = Drawing2D.DashStyle.Solid
            ElseIf BETA = 0 Then
                ' At BETA = 0 these types use tw itself as the inner spacing, while type 2 below
                ' uses bf − 2·tw.
                H = MyBM.bf
                TW = MyBM.tw
                MyPen1.DashStyle = Drawing2D.DashStyle.Dash
            Else
                ' For BETA = 30 with D = 12 and bf = 8, the width is 12·0.5 + 8·0.866 ≈ 12.93.
                H = MyBM.D * Math.Abs(Math.Sin(BETArad)) + MyBM.bf * Math.Abs(Math.Cos(BETArad))

                TW = H - 2 * MyBM.tw
                MyPen1.DashStyle = Drawing2D.DashStyle.Dash
            End If
        ElseIf MyBM.Type = 1 Then
            H = MyBM.D
            TW = H - 2 * MyBM.tP
            MyPen1.DashStyle = Drawing2D.DashStyle.Dash
        ElseIf MyBM.Type = 2 Then
            If BETA = 90 Then
                H = MyBM.D
                TW = MyBM.D - 2 * MyBM.tw
                MyPen1.DashStyle = Drawing2D.DashStyle.Solid
            ElseIf BETA = 0 Then
                H = MyBM.bf
                TW = MyBM.bf - 2 * MyBM.tw
                MyPen1.DashStyle = Drawing2D.DashStyle.Dash
            Else
                H = MyBM.D * Math.Abs(Math.Sin(BETArad)) + MyBM.bf * Math.Abs(Math.Cos(BETArad))
                TW = H - 2 * MyBM.tw
                MyPen1.DashStyle = Drawing2D.DashStyle.Dash
            End If
        End If

        ' Both sizes become half-widths in plan units: they are multiplied by SCL, divided by the
        ' plan scale SCLP and halved. D = 12 with SCL = 1 and SCLP = 10 gives H = 0.6 on each side
        ' of the centre line.
        H = H * SCL / SCLP / 2
        TW = TW * SCL / SCLP / 2

        ' S first holds the plan length between the nodes; it is reused below for the rotation
        ' angle.
        S = Math.Sqrt((NN1.X - NN2.X) ^ 2 + (NN1.Y - NN2.Y) ^ 2)

        ReDim Y(7), x(7)
        ReDim XS(7), YS(7)

        ' With AutoC_off set, the band is moved a full half-width toward the sign of C_Off, so one
        ' long side runs along the node line. A C_Off of exactly zero leaves C at 0. Without
        ' AutoC_off, C_Off is used directly as a plan distance.
        If AutoC_off Then
            If C_Off > 0 Then
                C = H
            ElseIf C_Off < 0 Then
                C = -H
            End If
        Else
            'Offset fromm node
            C = C_Off
        End If

        ' In the local frame, array Y holds positions along the member (plan X before rotation)
        ' and x holds positions across it (plan Y). Points 0–3 are the outer band and points 4–7
        ' are the two inner lines.
        Y(0) = NN1.X      'order of the points for proper draw
        Y(1) = NN1.X + S  'order of the points for proper draw
        Y(2) = Y(1)  'order of the points for proper draw
        Y(3) = Y(0)  'order of the points for proper draw
        Y(4) = Y(0)  'order of the points for proper draw
        Y(5) = Y(1)  'order of the points for proper draw
        Y(6) = Y(1)  'order of the points for proper draw
        Y(7) = Y(0)  'order of the points for proper draw

        x(0) = NN1.Y + H + C  'order of the points for proper draw
        x(1) = x(0)   'order of the points for proper draw
        x(2) = NN1.Y - H + C  'order of the points for proper draw
        x(3) = x(2)   'order of the points for proper draw

        x(4) = NN1.Y - TW + C  'order of the points for proper draw
        x(5) = x(4)   'order of the points for proper draw
        x(6) = NN1.Y + TW + C  'order of the points for proper draw
        x(7) = x(6)   'order of the points for proper draw

        ' A non-zero THETA1 angles the NN1 end: one outer corner moves back by H·tan θ and the
        ' other forward by the same amount, and the inner lines move by TW·tan θ. For θ = 45° and
        ' H = 0.6, the two outer corners end up 1.2 apart along the member.
        If ALPHA1 <> 0 Then

            L = Math.Tan(ALPHA1)
            Y(0) = Y(0) + -H * L
            Y(3) = Y(3) + (H) * L
            Y(4) = Y(4) + TW * L
            Y(7) = Y(7) + -TW * L

        End If

        ' A non-zero THETA2 angles the NN2 end in the same way.
        If ALPHA2 <> 0 Then

            L = Math.Tan(ALPHA2)
            Y(1) = Y(1) + (-H) * L
            Y(2) = Y(2) + (H) * L
            Y(5) = Y(5) + TW * L
            Y(6) = Y(6) + -TW * L

        End If

        ' The angle from NN1 toward NN2 is found after the ends are angled, so the whole local
        ' shape turns together about NN1.
        S = FindAnglefromX(NN2.X, NN2.Y, NN1.X, NN1.Y)

        If S <> 0 Then

            ' Skipped when the angle is zero, because the local frame already matches the plan
            ' axes.
            Rotate_CoordinatesMult(Y, x, NN1.X, NN1.Y, S)

        End If

        Dim myGRP As New Drawing2D.GraphicsPath

        For I = 0 To Y.GetUpperBound(0)

            ' Both axes use SCLP rather than MyG.ScaleX and ScaleY, so SCLP must equal the view
            ' scale for the member to line up with other plan drawings.
            XS(I) = Xo + SCLP * (Y(I) - MyG.Xmin)
            YS(I) = Yo + SCLP * (MyG.Ymax - x(I))
        Next
        ' Only points 0–3 form the filled outline; the edge 3→0 closes it.
        For I = 0 To 2
            myGRP.AddLine(XS(I), YS(I), XS(I + 1), YS(I + 1))
        Next

        d = XS(0)
        E = YS(0)
        I = XS(3)
        II = YS(3)
        myGRP.AddLine(I, II, d, E)
        g.FillPath(MyFillBrush, myGRP)
        g.DrawPath(Pens.Black, myGRP)
        If MyBM.Type <> 6 Then
            g.DrawLine(MyPen1, XS(7), YS(7), XS(6), YS(6))
            g.DrawLine(MyPen1, XS(4), YS(4), XS(5), YS(5))

        End If
        ' With ResetPath set to False, the outline is added to whatever GRPD already holds.
        If ResetPath Then GRPD.Reset()

        GRPD.AddPath(myGRP, False)
        myGRP.Dispose() : MyPen.Dispose() : MyPen1.Dispose() : MyBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Concrete version of DrawPlan_Beam, using the section's H, Bf, Tf and Tw. It uses the same
    ''' BETA width rule, sideways offset, angled ends, rotation about NN1 and SCLP mapping. Only the
    ''' outer band is drawn, filled with MyBR, and MyGRP is always cleared so it holds just this
    ''' member's outline.
    ''' </summary>
    Public Sub DrawPlan_ConcreteBeam(ByRef g As System.Drawing.Graphics, ByRef MyBM As MOD_ConcreteSections.ConcreteSection, Xo As Integer, Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef SCLP As Double, ByRef SCL As Double, ByRef NN1 As MOD_Draw2DPlan.NODE, ByRef NN2 As MOD_Draw2DPlan.NODE, ByRef BETA As Double, ByRef C_off As Double, ByRef AutoC_Off As Boolean, ByRef THETA1 As Double, ByRef THETA2 As Double, ByRef MyGRP As System.Drawing.Drawing2D.GraphicsPath, ByRef MyBR As Brush)
        'NN1 is the key to rotation

        'Xo and Yo are the apex coordinates
        'CR() are the coordinates of the rectangle (INITIALLY PARALLEL TO X AXIS


        'Bm.TipH = beam depth (SECTIONAL SCALING)
        'Bm.BW = beam width  (SECTIONAL SCALING)
        'THETA1 is the sloping of the bottom of each beam
        'THETA2 is the sloping of the top of each beam

        'MyG.theta= section angle (References to pixels if beta = 90deg)

        'SCL can be =  MyNewCol.H / MyG.ScaleX  (accounts for true section scale vs. screen scale)

        'SCL=Scalling factor for the beam depth with respect to the screen scale
        'Only with TipH (column depth dimension)


        Dim MyPen As New System.Drawing.Pen(Color.DimGray)
        Dim MyPen1 As New System.Drawing.Pen(Color.Black)
        Dim MyBrush As New System.Drawing.SolidBrush(Color.LightGray)


        Dim S As Double, I As Integer, II As Integer
        Dim T As Double, L As Double, C As Double
        Dim Y() As Double, x() As Double
        Dim BETArad As Double = BETA * Math.PI / 180.0
        Dim XS() As Integer, YS() As Integer
        Dim d As Integer, E As Integer, THETA1rad As Double, THETA2rad As Double

        Dim H As Double, TW As Double
        ' The width depends on BETA: H at 90, Bf at 0, and H·|sin β| + Bf·|cos β| in between. TW
        ' is computed, but only the four outer points are drawn here.
        If BETA = 90 Then
            H = MyBM.H
            TW = MyBM.H - 2 * MyBM.Tf
            MyPen1.DashStyle = Drawing2D.DashStyle.Solid
        ElseIf BETA = 0 Then
            H = MyBM.Bf
            TW = MyBM.Tw
            MyPen1.DashStyle = Drawing2D.DashStyle.Dash
        Else
            H = MyBM.H * Math.Abs(Math.Sin(BETArad)) + MyBM.Bf * Math.Abs(Math.Cos(BETArad))

            TW = H - 2 * MyBM.Tw
            MyPen1.DashStyle = Drawing2D.DashStyle.Dash
        End If

        H = H * SCL / SCLP / 2
        TW = TW * SCL / SCLP / 2
        S = Math.Sqrt((NN1.X - NN2.X) ^ 2 + (NN1.Y - NN2.Y) ^ 2)

        ReDim Y(3), x(3)
        ReDim XS(3), YS(3)

        THETA1rad = THETA1 * Math.PI / 180.0
        THETA2rad = THETA2 * Math.PI / 180.0

        ' Same automatic offset rule as the steel member: ±H, or zero when C_off is zero.
        If AutoC_Off Then
            If C_off > 0 Then
                C = H    'C is the transverse offset
            ElseIf C_off < 0 Then
                C = -H
            End If
        Else
            C = C_off
        End If

        ' As in DrawPlan_Beam, Y holds positions along the member and x holds positions across it.
        Y(0) = NN1.X      'order of the points for proper draw
        Y(1) = NN1.X + S  'order of the points for proper draw
        Y(2) = Y(1)  'order of the points for proper draw
        Y(3) = Y(0)  'order of the points for proper draw

        x(0) = NN1.Y + (H) + C  'order of the points for proper draw
        x(1) = x(0)   'order of the points for proper draw
        x(2) = NN1.Y - H + C  'order of the points for proper draw
        x(3) = x(2)   'order of the points for proper draw

        If THETA1rad <> 0 Then
            L = Math.Tan(THETA1rad)
            Y(0) = Y(0) + (-H) * L
            Y(3) = Y(3) + (H) * L

        End If

        If THETA2rad <> 0 Then
            L = Math.Tan(THETA2rad)
            Y(1) = Y(1) + (-H) * L
            Y(2) = Y(2) + (H) * L

        End If

        S = FindAnglefromX(NN2.X, NN2.Y, NN1.X, NN1.Y)

        If S <> 0 Then

            Rotate_CoordinatesMult(Y, x, NN1.X, NN1.Y, S)

        End If
        Dim myGRP2 As New Drawing2D.GraphicsPath

        For I = 0 To Y.GetUpperBound(0)

            XS(I) = Xo + SCLP * (Y(I) - MyG.Xmin)
            YS(I) = Yo + SCLP * (MyG.Ymax - x(I))
        Next
        For I = 0 To 2
            myGRP2.AddLine(XS(I), YS(I), XS(I + 1), YS(I + 1))
        Next

        d = XS(0)
        E = YS(0)
        I = XS(3)
        II = YS(3)
        myGRP2.AddLine(I, II, d, E)
        g.FillPath(MyBR, myGRP2)
        g.DrawPath(Pens.Black, myGRP2)


        ' The caller's path is created if missing and then reset, so after the call it holds only
        ' this outline.
        If MyGRP Is Nothing Then MyGRP = New Drawing2D.GraphicsPath
        MyGRP.Reset()

        MyGRP.AddPath(myGRP2, False)

    End Sub

    ''' <summary>
    ''' Has the perimeter build its own screen path from the fixed and variable nodes, then outlines
    ''' and fills it in MyColor. Any error while building or painting is swallowed, so a perimeter
    ''' that cannot be traced is simply not shown.
    ''' </summary>
    Public Sub DrawPlan_PerimeterSurface(ByRef g As System.Drawing.Graphics, ByRef PER As MOD_Perimeters3D.Perimeter3D, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef MyG As MODgraphs.GraphSetting, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLP As Double, ByRef MyColor As Color, ByRef MyOffset As Double)
        Dim J = PER.N1.GetUpperBound(0)

        Dim grp As New Drawing2D.GraphicsPath
        Dim MyB As New SolidBrush(MyColor)

        Try
            PER.GenerateGraphicsPath(NN, NV, MyG, MyI, Xo, Yo, SCLP, grp, MyOffset)
            ' The fill is painted after the outline, so where they overlap the fill colour shows.
            g.DrawPath(Pens.Black, grp)
            g.FillPath(MyB, grp)
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Decides orientation by adding up AreaUnderLineSegment over every edge of the closed polygon,
    ''' including the edge from the last point back to the first. A total of zero or more counts as
    ''' clockwise. A single-point path returns True without any summing.
    ''' </summary>
    Public Function Path_IsClockWise(ByRef x() As Double, ByRef y() As Double) As Boolean
        'X() AND Y() ARE THE PATH COORDINATES
        'RETURN TRUE IF THE PATH IS CLOCKWISE
        Dim I As Integer, A As Double, B As Double
        Dim X0 As Double, Y0 As Double, x1 As Double, y1 As Double
        Path_IsClockWise = True
        Dim N As Integer = x.GetUpperBound(0)
        If N = 0 Then Exit Function

        I = 0
        X0 = x(I)
        Y0 = y(I)
        For I = 1 To N
            x1 = x(I)
            y1 = y(I)
            A = AreaUnderLineSegment(X0, Y0, x1, y1)
            ' B is a local Double, so the running total starts at zero.
            B = B + A
            X0 = x1
            Y0 = y1

        Next I
        B = B + AreaUnderLineSegment(X0, Y0, x(0), y(0))
        Path_IsClockWise = (B >= 0)

    End Function

    ''' <summary>
    ''' Turns a perimeter's vertex list into coordinate arrays for stage MyN. Fixed vertices read X,
    ''' Y and Z from NN; variable vertices read X and Y from NV and the elevation stored for that
    ''' stage. Closed perimeters get the first point repeated at the end. On any error, control
    ''' jumps to L0 and the arrays stay as filled so far.
    ''' </summary>
    Public Sub PassPerimeter3D_ToPoints(ByRef MyN As Integer, ByRef PER As MOD_Perimeters3D.Perimeter3D, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef XP() As Double, ByRef YP() As Double, ByRef ZP() As Double)
        On Error GoTo L0
        Dim II As Integer, I As Integer
        Dim J = PER.N1.GetUpperBound(0)
        ReDim XP(J)
        ReDim YP(J)
        ReDim ZP(J)

        For II = 0 To J
            If Not PER.IsVAR(II) Then
                XP(II) = NN(PER.N1(II)).X
                YP(II) = NN(PER.N1(II)).Y
                ZP(II) = NN(PER.N1(II)).Z
            Else
                ' A stage past a node's last stored elevation reuses that last elevation: with
                ' elevations for stages 0 to 3 and MyN = 5, the node takes Z(3).
                I = Math.Min(MyN, NV(PER.N1(II)).Z.GetUpperBound(0))
                XP(II) = NV(PER.N1(II)).X
                YP(II) = NV(PER.N1(II)).Y
                ZP(II) = NV(PER.N1(II)).Z(I)
            End If
        Next

        ' For a closed perimeter with four vertices, the arrays grow to five entries, with entry 4
        ' equal to entry 0.
        If PER.IsOpen = False Then
            ReDim Preserve XP(J + 1)
            ReDim Preserve YP(J + 1)
            ReDim Preserve ZP(J + 1)
            XP(J + 1) = XP(0)
            YP(J + 1) = YP(0)
            ZP(J + 1) = ZP(0)
        End If
        Exit Sub

L0:
        I = I
    End Sub

    ''' <summary>
    ''' Returns True only after the frame has been calculated and at least one result view is on:
    ''' any of the three ratio flags, or MyDrawResults entry 8, 3, 28, 9 or 13. MyDrawResults needs
    ''' at least 29 entries because index 28 is read.
    ''' </summary>
    Public Function Frame3D_ResultsAreVisible(ByRef MyDrawResults() As Boolean, ByRef Frame3DIsCalculated As Boolean) As Boolean
        Frame3D_ResultsAreVisible = False
        If Frame3DIsCalculated = False Then Exit Function

        If Show_Ratio_Combined Or Show_Ratio_Moment Or Show_Ratio_Shear Then Frame3D_ResultsAreVisible = True
        If MyDrawResults(8) = True Then Frame3D_ResultsAreVisible = True
        If MyDrawResults(3) = True Then Frame3D_ResultsAreVisible = True
        If MyDrawResults(28) = True Then Frame3D_ResultsAreVisible = True
        If MyDrawResults(9) = True Then Frame3D_ResultsAreVisible = True
        If MyDrawResults(13) = True Then Frame3D_ResultsAreVisible = True

    End Function

    ''' <summary>
    ''' Fits the plan view to the bounding box of the perimeter vertices, looked up in P3.NODES,
    ''' plus a margin, using one scale for both axes. The axis that needs fewer pixels per unit
    ''' takes that scale and spans the box exactly. The other axis is centred on the box midpoint
    ''' and widened to fill the picture.
    ''' </summary>
    Public Sub SetPlan_ZoomReasonableScale(ByRef MyG As MODgraphs.GraphSetting, ByRef PER As List(Of MOD_Perimeters3D.Perimeter3D), ByRef MyWidth As Double, ByRef MyHeight As Integer, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        'THIS ROUTINE FOCUSES ON THE PERIMETER OF THE MODEL (AS THE THIRD IN THE SERIES)
        Dim I As Integer, J As Integer


        Dim xm, ym, dy, dx, XMin, XMax, YMin, Ymax, A, B, C, D, DMarg As Double
        ' The first node of perimeter 1, or of perimeter 0 when there is only one, seeds the box.
        ' An empty list makes J = −1, and the lookup then fails.
        J = Math.Min(1, PER.Count - 1) 'set the perimeter that is going to be used as reference for the zoom function
        A = P3.NODES(PER(J).N1(0)).X
        C = P3.NODES(PER(J).N1(0)).X
        B = P3.NODES(PER(J).N1(0)).Y
        D = P3.NODES(PER(J).N1(0)).Y

        ' Only perimeters from index 1 onward widen the box, and every vertex is read from
        ' P3.NODES whatever its IsVAR flag.
        For I = 1 To PER.Count - 1
            For J = 0 To PER(I).N1.GetUpperBound(0)
                A = Math.Min(A, P3.NODES(PER(I).N1(J)).X)
                C = Math.Max(C, P3.NODES(PER(I).N1(J)).X)
                B = Math.Min(B, P3.NODES(PER(I).N1(J)).Y)
                D = Math.Max(D, P3.NODES(PER(I).N1(J)).Y)
            Next
        Next

        ' The margin is 10 units, or 3 when the unit system code is above 1.
        DMarg = 10
        If P3.GeneralInfo.UnitSystem > 1 Then DMarg = 3
        ym = (D + B) / 2
        xm = (C + A) / 2
        A = A - DMarg 'margin
        C = C + DMarg 'margin
        B = B - DMarg 'margin
        D = D + DMarg 'margin
        ' The usable pixels exclude the offsets MyXo and MyYo. For example, 800 by 600 usable
        ' pixels with a box of X 0 to 80 and Y 0 to 40 become X −10 to 90 and Y −10 to 50 after
        ' the margin, giving dx = 8 and dy = 10.
        dx = (MyWidth - MyXo) / (C - A)
        dy = (MyHeight - MyYo) / (D - B)

        ' In that example dx is smaller, so the scale is 8 and X spans −10 to 90. Y is centred on
        ' 20 with a half-span of 600 / 8 / 2 = 37.5, giving −17.5 to 57.5.
        If dx <= dy Then
            MyG.ScaleX = dx
            MyG.ScaleY = dx
            MyG.Xmax = C
            MyG.Xmin = A
            MyG.Ymax = ym + 0.5 * (MyHeight - MyYo) / dx
            MyG.Ymin = ym - 0.5 * (MyHeight - MyYo) / dx
        Else
            MyG.ScaleX = dy
            MyG.ScaleY = dy
            MyG.Ymax = D
            MyG.Ymin = B
            MyG.Xmax = xm + 0.5 * (MyWidth - MyXo) / dy
            MyG.Xmin = xm - 0.5 * (MyWidth - MyXo) / dy
        End If
    End Sub


    ''' <summary>
    ''' Same fit as SetPlan_ZoomReasonableScale, but the box is a user window of ViewWindowX by
    ''' ViewWindowY centred on (Xc, Yc), padded by the same unit-dependent margin.
    ''' </summary>
    Public Sub SetPlan_ZoomReasonableScaleUser(ByRef MyG As MODgraphs.GraphSetting, ByRef ViewWindowX As Double, ByRef ViewWindowY As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef MyWidth As Double, ByRef MyHeight As Integer, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation)
        Dim xmin, Ymin, xm, ym, dy, dx, XMax, Ymax, A, B, C, D, DMarg As Double

        A = Xc - ViewWindowX / 2
        C = Xc + ViewWindowX / 2
        D = Yc + ViewWindowY / 2
        B = Yc - ViewWindowY / 2

        DMarg = 10
        If MyI.UnitSystem > 1 Then DMarg = 3
        ym = (D + B) / 2
        xm = (C + A) / 2
        A = A - DMarg 'margin
        C = C + DMarg 'margin
        B = B - DMarg 'margin
        D = D + DMarg 'margin
        dx = (MyWidth - MyXo) / (C - A)
        dy = (MyHeight - MyYo) / (D - B)

        If dx <= dy Then
            MyG.ScaleX = dx
            MyG.ScaleY = dx
            MyG.Xmax = C
            MyG.Xmin = A
            MyG.Ymax = ym + 0.5 * (MyHeight - MyYo) / dx
            MyG.Ymin = ym - 0.5 * (MyHeight - MyYo) / dx
        Else
            MyG.ScaleX = dy
            MyG.ScaleY = dy
            MyG.Ymax = D
            MyG.Ymin = B
            MyG.Xmax = xm + 0.5 * (MyWidth - MyXo) / dy
            MyG.Xmin = xm - 0.5 * (MyWidth - MyXo) / dy
        End If
    End Sub

    ''' <summary>
    ''' Writes the 3D model as text in a fixed section order: nodes, variable nodes, wall
    ''' perimeters, struts, anchors, slabs, wale segments, surfaces and perimeters. Each section is
    ''' a header line, a line with the upper bound (−1 when empty), and then the records.
    ''' StringToStructures3D reads them back in the same order. Empty node arrays, slab lists and
    ''' perimeter lists are also reset in the caller's data.
    ''' </summary>
    Public Function Structures3D_ToString(ByVal DIVS As String, ByRef N3D() As NODE, ByRef N3D_Var() As NODE_VAR, ByRef WP3D As List(Of MOD_WallPerimeters.WallPerimeter), ByRef STR3D As List(Of MOD_Struts3D.Strut3DD), ByRef ANCH3D As List(Of MOD_Anchors3D.Anchor3D), ByRef SLB3D As List(Of MOD_Slabs3D.Slab3D), ByRef WALE3D As List(Of MOD_Wales3D.WaleSegment), ByRef SUR3D As List(Of MOD_Surfaces3D.Surface3D), ByRef PER3D As List(Of MOD_Perimeters3D.Perimeter3D), ByRef MyVER As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep) As String
        Dim I, J As Integer
        Dim s1 As String

        Structures3D_ToString += "** 3D NODE DATA **" & vbCrLf
        'deposit the number of N3D
        Try
            ' A Nothing array makes GetUpperBound throw, which is recorded as −1, the same as an
            ' empty array.
            J = N3D.GetUpperBound(0)
        Catch ex As Exception
            J = -1
        End Try
        ' The count line holds the upper bound, not the number of items: three nodes write 2.
        Structures3D_ToString += CStr(J) & vbCrLf

        If J >= 0 Then
            For I = 0 To J
                s1 = D3_NodeToString(N3D(I), DIVS)
                Structures3D_ToString += s1
            Next I
        Else
            Try
                N3D = Nothing
            Catch ex As Exception
            End Try
        End If

        Structures3D_ToString += "** 3D VARIABLE NODE DATA **" & vbCrLf
        'deposit the number of N3D_Var
        Try
            J = N3D_Var.GetUpperBound(0)
        Catch ex As Exception
            J = -1
        End Try
        Structures3D_ToString += CStr(J) & vbCrLf

        If J >= 0 Then
            For I = 0 To J
                s1 = D3_NodeVarTostring(N3D_Var(I), DIVS)
                Structures3D_ToString += s1
            Next I
        Else
            Try
                N3D_Var = Nothing
            Catch ex As Exception
            End Try
        End If

        Structures3D_ToString += "** 3D WALL PERIMETER DATA **" & vbCrLf
        'deposit number of perimeters
        J = WP3D.Count - 1
        ' Wall perimeters, slabs and surfaces are counted without a Try, so those lists must not
        ' be Nothing.
        Structures3D_ToString += CStr(J) & vbCrLf

        If J >= 0 Then
            For I = 0 To J
                ' Each object writes its own record. The reader must consume exactly what these
                ' ToString methods produce, or every later section is read wrongly.
                s1 = (WP3D(I).ToString(DIVS, MyVER, P3))
                Structures3D_ToString += s1
            Next I
        End If

        Structures3D_ToString += "** 3D STRUT DATA **" & vbCrLf
        'deposit number of struts
        Try
            J = STR3D.Count - 1
        Catch ex As Exception
            J = -1
        End Try
        Structures3D_ToString += CStr(J) & vbCrLf

        If J >= 0 Then
            For I = 0 To J
                s1 = STR3D(I).ToString(DIVS, MyVER)
                Structures3D_ToString += s1
            Next I
        End If

        Structures3D_ToString += "** 3D ANCHOR DATA **" & vbCrLf
        'deposit number of anchors
        Try
            J = ANCH3D.Count - 1
        Catch ex As Exception
            J = -1
        End Try
        Structures3D_ToString += CStr(J) & vbCrLf

        If J >= 0 Then
            For I = 0 To J
                s1 = ANCH3D(I).ToString(DIVS, MyVER)
                Structures3D_ToString += s1
            Next I
        End If

        Structures3D_ToString += "** 3D SLAB DATA **" & vbCrLf
        'deposit number of slabs
        J = SLB3D.Count - 1
        Structures3D_ToString += CStr(J) & vbCrLf

        If J >= 0 Then
            For I = 0 To J
                s1 = D3_Slab3DToString(SLB3D(I), DIVS, MyVER)
                Structures3D_ToString += s1
            Next I
        Else
            ' Saving also clears an empty slab list in the caller's data.
            SLB3D.Clear()
        End If


        'deposit the 3D Wale segment data
        Structures3D_ToString += "** 3D WALE SEGMENTS DATA **" & vbCrLf
        'deposit number of wale segments
        Try
            J = WALE3D.Count - 1
        Catch ex As Exception
            J = -1
        End Try
        Structures3D_ToString += CStr(J) & vbCrLf

        If J >= 0 Then
            For I = 0 To J
                s1 = (WALE3D(I)).ToString(DIVS, MyVER)
                Structures3D_ToString += s1
            Next I
        End If

        'deposit the 3D surface data
        Structures3D_ToString += "** 3D SURFACE DATA **" & vbCrLf
        'deposit number of surfaces
        J = SUR3D.Count - 1
        Structures3D_ToString += CStr(J) & vbCrLf
        If J >= 0 Then
            For I = 0 To J
                s1 = (SUR3D(I)).ToString(DIVS, MyVER)
                Structures3D_ToString += s1
            Next I
        End If

        'deposit the 3D Perimeter data 
        Structures3D_ToString += "** 3D PERIMETER  DATA **" & vbCrLf
        'deposit number of perimeters
        Try
            J = PER3D.Count - 1
        Catch EX1 As Exception
            J = -1
        End Try
        Structures3D_ToString += CStr(J) & vbCrLf
        If J >= 0 Then
            For I = 0 To J
                s1 = D3_Perimeter3DToString(PER3D(I), DIVS)
                Structures3D_ToString += s1
            Next I
        Else
            Try
                PER3D.Clear()
            Catch ex As Exception
            End Try
        End If
    End Function

    ''' <summary>
    ''' Writes one line per node: name, X, Y, Z, Index and IsSurface joined by DIVS. The reader
    ''' splits at the first DIVS after each field, so DIVS must not appear inside the name.
    ''' </summary>
    Public Function D3_NodeToString(ByRef N As MOD_Draw2DPlan.NODE, ByVal DIVS As String) As String
        D3_NodeToString = N.Name & DIVS & N.X & DIVS & N.Y & DIVS & N.Z & DIVS & N.Index & DIVS & N.IsSurface & vbCrLf
    End Function
    ''' <summary>
    ''' Writes a header line with the name, X, Y and the elevation upper bound, then one line per
    ''' stage elevation. A node with no Z array writes −1 and no elevation lines, and is read back
    ''' with a single zero elevation.
    ''' </summary>
    Public Function D3_NodeVarTostring(ByRef N As MOD_Draw2DPlan.NODE_VAR, ByVal DIVS As String) As String
        Dim I As Integer, J As Integer

        Try
            J = N.Z.GetUpperBound(0)
        Catch ex As Exception
            J = -1
        End Try
        D3_NodeVarTostring = N.Name & DIVS & N.X & DIVS & N.Y & DIVS & J & vbCrLf

        If J >= 0 Then
            For I = 0 To J
                D3_NodeVarTostring += N.Z(I) & vbCrLf
            Next
        End If
    End Function
    ''' <summary>
    ''' Writes the name line, the IsOpen line, the vertex upper bound, and then one line per vertex
    ''' with node index, offset and IsVAR. OFF and IsVAR are read up to N1's upper bound, so all
    ''' three arrays must be the same length.
    ''' </summary>
    Public Function D3_Perimeter3DToString(ByRef P As MOD_Perimeters3D.Perimeter3D, ByVal DIVS As String) As String
        Dim I, J As Integer
        D3_Perimeter3DToString = P.Name & vbCrLf
        D3_Perimeter3DToString += P.IsOpen & vbCrLf

        Try
            J = P.N1.GetUpperBound(0)
        Catch ex As Exception
            J = -1
        End Try
        D3_Perimeter3DToString += J & vbCrLf

        If J >= 0 Then
            For I = 0 To J
                D3_Perimeter3DToString = D3_Perimeter3DToString & P.N1(I) & DIVS & P.OFF(I) & DIVS & P.IsVAR(I) & vbCrLf
            Next I
        End If

    End Function

    ''' <summary>
    ''' Writes a slab as two lines of fields joined by DIVS, then the IsActive upper bound and one
    ''' line per stage flag. The Tag line is added only when MyVER is 18.12 or later.
    ''' </summary>
    Public Function D3_Slab3DToString(ByRef S As MOD_Slabs3D.Slab3D, ByRef DIVS As String, ByRef MyVER As Double) As String
        Dim i As Integer, j As Integer

        D3_Slab3DToString += S.Name & DIVS & S.DS_Index & DIVS & S.SL_Index & DIVS & S.PER_Index & DIVS
        D3_Slab3DToString += S.ACT_SUR & DIVS & S.Allign & DIVS & S.AutoSupZ & DIVS
        D3_Slab3DToString += S.RelateToDS & DIVS & S.SUR_Index & DIVS & S.Type & DIVS & S.UserZ & DIVS & S.Z & DIVS & S.Zoff & vbCrLf
        D3_Slab3DToString += S.SP_Index & DIVS & S.UserActive & vbCrLf

        Try
            j = S.IsActive.GetUpperBound(0)
        Catch ex As Exception
            j = -1
        End Try
        D3_Slab3DToString += CStr(j) & vbCrLf

        If j >= 0 Then
            For i = 0 To j
                D3_Slab3DToString += S.IsActive(i) & vbCrLf
            Next i
        End If

        If MyVER >= 18.12 Then D3_Slab3DToString += S.Tag & vbCrLf
    End Function
    ''' <summary>
    ''' Reads the sections written by Structures3D_ToString from text e, starting at character n. It
    ''' moves n past each line, so the caller can continue reading after the 3D block. Header lines
    ''' are skipped without checking their text, so sections are recognised only by their position.
    ''' Each count line is an upper bound, and each list is cleared and refilled from its records.
    ''' </summary>
    Public Sub StringToStructures3D(ByRef e As String, ByRef n As Integer, ByVal DIVS As String, ByVal MyVER As Double, ByRef N3D() As NODE, ByRef N3D_Var() As NODE_VAR, ByRef WP3D As List(Of MOD_WallPerimeters.WallPerimeter), ByRef STR3D As List(Of MOD_Struts3D.Strut3DD), ByRef ANCH3D As List(Of MOD_Anchors3D.Anchor3D), ByRef SLB3D As List(Of MOD_Slabs3D.Slab3D), ByRef WALE3D As List(Of MOD_Wales3D.WaleSegment), ByRef SUR3D As List(Of MOD_Surfaces3D.Surface3D), ByRef PER3D As List(Of MOD_Perimeters3D.Perimeter3D), ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim I, J As Integer
        Dim a1 As Integer
        Dim s1 As String

        'skip the 3D node data header
        a1 = e.IndexOf(vbCrLf, n)
        ' Each line is read up to the next CRLF, and n moves past the line plus the two CRLF
        ' characters. If no CRLF remains, IndexOf returns −1 and Substring throws.
        s1 = e.Substring(n, a1 - n)
        n = n + s1.Length + 2

        'get the 3d NOdes information
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        ' CInt turns the stored upper bound into J; −1 means the section has no records.
        J = CInt(s1)
        n = n + s1.Length + 2

        If J >= 0 Then
            ReDim N3D(J)
            For I = 0 To J
                Call D3_StringToNode(e, n, N3D(I), DIVS)
            Next
        Else
            Try
                N3D = Nothing
            Catch ex As Exception
            End Try
        End If


        'skip the 3D variable node data header
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        n = n + s1.Length + 2


        'get the 3d variable nodes information
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        J = CInt(s1)
        n = n + s1.Length + 2


        If J >= 0 Then
            ReDim N3D_Var(J)
            For I = 0 To J
                Call D3_StringToNodeVar(e, n, N3D_Var(I), DIVS)
            Next
        Else
            Try
                N3D_Var = Nothing
            Catch EX1 As Exception
                J = J
            End Try
        End If

        ' For files at version 8.071 or earlier, the first four variable nodes are moved to the
        ' corners of a square running from −400 to 400. The Try absorbs files with fewer variable
        ' nodes.
        If MyVER <= 8.071 Then
            Try
                N3D_Var(0).X = -400
                N3D_Var(0).Y = -400
                N3D_Var(1).X = -400
                N3D_Var(1).Y = 400
                N3D_Var(2).X = 400
                N3D_Var(2).Y = 400
                N3D_Var(3).X = 400
                N3D_Var(3).Y = -400
            Catch ex As Exception
            End Try
        End If

        'skip the 3D wall perimeter data header
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        n = n + s1.Length + 2

        'now get the 3d Wall perimeters
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        J = CInt(s1)
        n = n + s1.Length + 2
        WP3D.Clear()
        ' The wall-perimeter counter is reset, then set after loading to one past the last index,
        ' so three perimeters leave it at 3.
        P3.CounterNextWallPerimeter = 0

        If J >= 0 Then
            For I = 0 To J
                ' Each wall perimeter is created with False and Nothing and then filled from the
                ' text, with P3 passed to its reader.
                WP3D.Add(New MOD_WallPerimeters.WallPerimeter(False, Nothing))
                WP3D(I).StringToWallPerimeter(e, n, DIVS, MyVER, P3)
            Next

            P3.CounterNextWallPerimeter = J + 1

        End If


        'DESIGN 3D STRUTS INPUT
        'skip the 3D strut data header
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        n = n + s1.Length + 2

        'now get the 3d struts input
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        J = CInt(s1)
        n = n + s1.Length + 2

        STR3D.Clear()
        If J >= 0 Then
            For I = 0 To J
                STR3D.Add(New MOD_Struts3D.Strut3DD)
                STR3D(I).FromString(e, n, DIVS, MyVER)
            Next
        End If

        'DESIGN 3D ANCHORS INPUT
        'skip the 3D anchor data header
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        n = n + s1.Length + 2

        'now get the 3d anchors input
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        J = CInt(s1)
        n = n + s1.Length + 2

        ANCH3D.Clear()
        If J >= 0 Then
            For I = 0 To J
                ANCH3D.Add(New MOD_Anchors3D.Anchor3D(False, P3))
                ANCH3D(I).FromString(e, n, DIVS, MyVER)
            Next
        End If

        'DESIGN 3D slabs3D input
        'skip the 3D slab data header
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        n = n + s1.Length + 2

        'now get the 3d slabs input
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        J = CInt(s1)
        n = n + s1.Length + 2


        SLB3D.Clear()
        If J >= 0 Then
            For I = 0 To J
                SLB3D.Add(New VALRANO.MOD_Slabs3D.Slab3D(False, P3))
                SLB3D(I).StringToSlab3D(e, n, DIVS, MyVER)
            Next
        End If


        'skip the 3D wale segments data header
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        n = n + s1.Length + 2

        'get the 3d Wale segment information
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        J = CInt(s1)
        n = n + s1.Length + 2


        WALE3D.Clear()
        If J >= 0 Then
            For I = 0 To J
                WALE3D.Add(New MOD_Wales3D.WaleSegment(False, Nothing))
                WALE3D(I).FromString(e, n, DIVS, MyVER, P3)
            Next
        End If

        'skip the 3D surface data header
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        n = n + s1.Length + 2

        'get the number of 3D surfaces
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        J = CInt(s1)
        n = n + s1.Length + 2


        'now get the 3d SUrface input
        SUR3D.Clear()
        If J >= 0 Then
            For I = 0 To J
                Dim MySUR As New VALRANO.MOD_Surfaces3D.Surface3D
                MySUR.StringToSurface3D(e, n, DIVS, MyVER)
                SUR3D.Add(MySUR)
            Next
        End If


        'skip the 3D perimeter data header
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        n = n + s1.Length + 2

        'an now get the perimeters for each 3d design section (the original plan perimeter is the one that belongs to the design pSection 0
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        J = CInt(s1)
        n = n + s1.Length + 2


        'SET all the PErimeters
        PER3D.Clear()
        If J >= 0 Then
            For I = 0 To J
                PER3D.Add(New MOD_Perimeters3D.Perimeter3D)
                D3_StringToPerimeter3D(e, n, PER3D(I), DIVS, MyVER)
            Next
        Else
            Try
                PER3D.Clear()
            Catch EX1 As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Reads one node line in the D3_NodeToString layout and moves n to the start of the next line.
    ''' The cursor steps one character past each field, so DIVS must be a single character.
    ''' </summary>
    Public Sub D3_StringToNode(ByRef e As String, ByRef n As Integer, ByRef P As NODE, ByRef DIVS As String)
        Dim a1 As Integer
        Dim s1 As String
        a1 = e.IndexOf(DIVS, n)
        s1 = e.Substring(n, a1 - n)
        P.Name = s1
        n = n + s1.Length + 1

        a1 = e.IndexOf(DIVS, n)
        s1 = e.Substring(n, a1 - n)
        P.X = CDbl(s1)
        n = n + s1.Length + 1

        a1 = e.IndexOf(DIVS, n)
        s1 = e.Substring(n, a1 - n)
        P.Y = CDbl(s1)
        n = n + s1.Length + 1

        a1 = e.IndexOf(DIVS, n)
        s1 = e.Substring(n, a1 - n)
        P.Z = CDbl(s1)
        n = n + s1.Length + 1


        a1 = e.IndexOf(DIVS, n)
        s1 = e.Substring(n, a1 - n)
        P.Index = CInt(s1)
        n = n + s1.Length + 1

        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        P.IsSurface = CBool(s1)
        n = n + s1.Length + 2

    End Sub

    ''' <summary>
    ''' Reads a variable node's header line and its elevation lines; a negative count gives a
    ''' one-element Z array holding zero.
    ''' </summary>
    Public Sub D3_StringToNodeVar(ByRef e As String, ByRef n As Integer, ByRef P As NODE_VAR, ByRef DIVS As String)
        Dim a1 As Integer
        Dim J, I As Integer
        Dim s1 As String
        a1 = e.IndexOf(DIVS, n)
        s1 = e.Substring(n, a1 - n)
        P.Name = s1
        n = n + s1.Length + 1

        a1 = e.IndexOf(DIVS, n)
        s1 = e.Substring(n, a1 - n)
        P.X = CDbl(s1)
        n = n + s1.Length + 1

        a1 = e.IndexOf(DIVS, n)
        s1 = e.Substring(n, a1 - n)
        P.Y = CDbl(s1)
        n = n + s1.Length + 1

        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        J = CInt(s1)
        n = n + s1.Length + 2

        If J >= 0 Then
            ReDim P.Z(J)
            For I = 0 To J
                a1 = e.IndexOf(vbCrLf, n)
                s1 = e.Substring(n, a1 - n)
                P.Z(I) = CDbl(s1)
                n = n + s1.Length + 2
            Next
        Else
            ReDim P.Z(0)
        End If

    End Sub

    ''' <summary>
    ''' Reads one perimeter record. The IsOpen line is read only when MyVER is 8.066 or later, so
    ''' older records leave P.IsOpen unchanged. A negative vertex count sets N1, IsVAR and OFF to
    ''' Nothing.
    ''' </summary>
    Public Sub D3_StringToPerimeter3D(ByRef e As String, ByRef n As Integer, ByRef P As MOD_Perimeters3D.Perimeter3D, ByRef DIVS As String, MyVER As Double)
        Dim a1 As Integer
        Dim J, I As Integer
        Dim s1 As String
        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        P.Name = s1
        n = n + s1.Length + 2

        If MyVER >= 8.066 Then
            a1 = e.IndexOf(vbCrLf, n)
            s1 = e.Substring(n, a1 - n)
            P.IsOpen = CBool(s1)
            n = n + s1.Length + 2

        End If

        a1 = e.IndexOf(vbCrLf, n)
        s1 = e.Substring(n, a1 - n)
        J = CInt(s1)
        n = n + s1.Length + 2

        If J >= 0 Then
            ReDim P.N1(J)
            ReDim P.IsVAR(J)
            ReDim P.OFF(J)
            For I = 0 To J
                a1 = e.IndexOf(DIVS, n)
                s1 = e.Substring(n, a1 - n)
                P.N1(I) = CInt(s1)
                n = n + s1.Length + 1
                a1 = e.IndexOf(DIVS, n)
                s1 = e.Substring(n, a1 - n)
                P.OFF(I) = CDbl(s1)
                n = n + s1.Length + 1
                a1 = e.IndexOf(vbCrLf, n)
                s1 = e.Substring(n, a1 - n)
                P.IsVAR(I) = CBool(s1)
                n = n + s1.Length + 2
            Next
        Else
            P.N1 = Nothing
            P.IsVAR = Nothing
            P.OFF = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Copies the position from N1 to N2, and the name too when it is set; Index, IsSurface and
    ''' DetectPath are left as they were.
    ''' </summary>
    Public Sub Copy_Node3D(ByRef N1 As NODE, ByRef N2 As NODE)
        N2.X = N1.X
        N2.Y = N1.Y
        N2.Z = N1.Z
        If Not N1.Name Is Nothing Then N2.Name = N1.Name
    End Sub

    ''' <summary>
    ''' Removes the node at index N by shifting the later nodes down one place and shrinking the
    ''' array. Deleting N = 1 from four nodes copies 2→1 and 3→2 and keeps three. A one-node array
    ''' becomes Nothing, while a Nothing array or a negative N changes nothing.
    ''' </summary>
    Public Sub Delete_Nodes3d(ByRef NN() As NODE, ByRef N As Integer)
        'delete an item from a list of struct
        Dim I As Integer

        Try
            Dim MyU = NN.GetUpperBound(0)
            If MyU >= 0 Then
                If N >= 0 Then

                    If MyU = 0 Then
                        NN = Nothing

                    ElseIf N = MyU Then
                        'just redimension
                        ReDim Preserve NN(MyU - 1)

                    Else
                        'copying forward loop
                        For I = N To MyU - 1
                            Copy_Node3D(NN(I + 1), NN(I))
                            ' IsSurface is copied here because Copy_Node3D does not copy it. Index
                            ' is not copied, so each shifted node keeps the Index of the slot it
                            ' moves into.
                            NN(I).IsSurface = NN(I + 1).IsSurface
                        Next I
                        ReDim Preserve NN(MyU - 1)

                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies the name, position and all stage elevations. N2.Z is first resized to N1's length; if
    ''' N1.Z is Nothing, GetUpperBound throws and N2.Z is set to Nothing.
    ''' </summary>
    Public Sub Copy_NodeVar3D(ByRef N1 As NODE_VAR, ByRef N2 As NODE_VAR)
        Dim J As Integer, I As Integer

        N2.Name = N1.Name
        N2.X = N1.X
        N2.Y = N1.Y

        Try
            J = N1.Z.GetUpperBound(0)
            ReDim Preserve N2.Z(J)
            For I = 0 To J
                N2.Z(I) = N1.Z(I)
            Next

        Catch ex As Exception
            N2.Z = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Removes a variable-elevation node the same way as Delete_Nodes3d, copying each later node
    ''' down one place with all its elevations.
    ''' </summary>
    Public Sub Delete_NodesVar3d(ByRef NN() As NODE_VAR, ByRef N As Integer)
        'delete an item from a list of struct
        Dim I As Integer

        Try
            Dim MyU = NN.GetUpperBound(0)
            If MyU >= 0 Then
                If N >= 0 Then

                    If MyU = 0 Then
                        NN = Nothing

                    ElseIf N = MyU Then
                        'just redimension
                        ReDim Preserve NN(MyU - 1)

                    Else
                        'copying forward loop
                        For I = N To MyU - 1
                            Copy_NodeVar3D(NN(I + 1), NN(I))
                        Next I
                        ReDim Preserve NN(MyU - 1)

                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts from P3.MaxNumberOfStages and raises it to the largest stage count of any design
    ''' section. If reading the sections fails partway, the largest value found so far is returned.
    ''' </summary>
    Public Function GEN3D_MaxNoOfStages(ByRef P3 As Project3D_Deep) As Integer
        Dim I, J, JJ, ER As Integer

        'scan all the design sections and take the largest number of stages

        GEN3D_MaxNoOfStages = P3.MaxNumberOfStages
        Try
            JJ = P3.DesignSections.GetUpperBound(0)
            For I = 0 To JJ
                GEN3D_MaxNoOfStages = Math.Max(GEN3D_MaxNoOfStages, P3.DesignSections(I).GetNumberOfStages)
            Next I
        Catch EX1 As Exception
            ER = 9490
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the model tree from the global Project3D and ignores any error.
    ''' </summary>
    Public Sub Update_TreeALL_3D(ByRef TR As TreeView, UpdateALL As Boolean, updateItem1 As Integer, ByRef ExpandItem1 As Boolean)
        Try
            Update_GenTree_3D(TR, UpdateALL, updateItem1, ExpandItem1, Project3D)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Refills the category folders under the tree's first root node from the model. The folders
    ''' are 0 nodes, 1 variable nodes, 2 perimeters, 3 surfaces, 4 wall perimeters, 5 wale segments,
    ''' 6 anchors, 7 struts, 8 slabs, 9 utility networks and 10 basement walls. With UpdateALL every
    ''' folder is rebuilt; otherwise only folder number UpdateItem1 is. Each entry is labelled
    ''' "index: name" and takes its folder's icon, and each folder has its own Try, so a failure
    ''' leaves only that folder partly filled.
    ''' </summary>
    Public Sub Update_GenTree_3D(ByRef TR As TreeView, UpdateALL As Boolean, UpdateItem1 As Integer, ExpandItem1 As Boolean, ByRef P3 As Project3D_Deep)
        'update the treeview item pw all the objects
        Dim I, J, K, JJ, II As Integer
        Dim myS As String
        Dim ItemStartCode As Integer = 4 'item of the tree from which we write the program
        Dim ITEMSEC As Integer

        '3D NODES
        Try
            If UpdateALL = True Or UpdateItem1 = 0 Then
                ITEMSEC = 0
                Try
                    ' Clearing first keeps entry positions equal to model indices, which the icon
                    ' lines rely on when they address Nodes(I).
                    TR.Nodes(ITEMSEC).Nodes(0).Nodes.Clear()
                Catch ex As Exception
                End Try
                Try
                    JJ = P3.NODES.GetUpperBound(0)
                    For I = 0 To JJ
                        myS = CStr(I) & ": " & P3.NODES(I).Name
                        TR.Nodes(ITEMSEC).Nodes(0).Nodes.Add(myS)
                        TR.Nodes(ITEMSEC).Nodes(0).Nodes(I).ImageIndex = TR.Nodes(ITEMSEC).Nodes(0).ImageIndex
                        TR.Nodes(ITEMSEC).Nodes(0).Nodes(I).SelectedImageIndex = TR.Nodes(ITEMSEC).Nodes(0).ImageIndex
                    Next I
                Catch ex As Exception
                End Try


            End If
        Catch ex As Exception
        End Try

        '3D VARIABLE ELEVATION NODES
        Try
            ITEMSEC = 0
            If UpdateALL = True Or UpdateItem1 = 1 Then
                ITEMSEC = 0
                Try
                    TR.Nodes(ITEMSEC).Nodes(1).Nodes.Clear()
                Catch ex As Exception
                End Try
                Try
                    JJ = P3.NODES_VAR.GetUpperBound(0)
                    For I = 0 To JJ
                        myS = CStr(I) & ": " & P3.NODES_VAR(I).Name
                        TR.Nodes(ITEMSEC).Nodes(1).Nodes.Add(myS)
                        TR.Nodes(ITEMSEC).Nodes(1).Nodes(I).ImageIndex = TR.Nodes(ITEMSEC).Nodes(1).ImageIndex
                        TR.Nodes(ITEMSEC).Nodes(1).Nodes(I).SelectedImageIndex = TR.Nodes(ITEMSEC).Nodes(1).ImageIndex
                    Next I
                Catch ex As Exception
                End Try

            End If
        Catch ex As Exception
        End Try

        'DESIGN 3D PERIMETERS INPUT
        Try
            If UpdateALL = True Or UpdateItem1 = 2 Then
                ITEMSEC = 0
                Try
                    TR.Nodes(ITEMSEC).Nodes(2).Nodes.Clear()
                Catch ex As Exception
                End Try
                Try
                    JJ = P3.Perimeters3D.Count - 1
                    For I = 0 To JJ
                        myS = CStr(I) & ": " & P3.Perimeters3D(I).Name
                        TR.Nodes(ITEMSEC).Nodes(2).Nodes.Add(myS)
                        TR.Nodes(ITEMSEC).Nodes(2).Nodes(I).ImageIndex = TR.Nodes(ITEMSEC).Nodes(2).ImageIndex
                        TR.Nodes(ITEMSEC).Nodes(2).Nodes(I).SelectedImageIndex = TR.Nodes(ITEMSEC).Nodes(2).ImageIndex
                    Next I
                Catch ex As Exception
                End Try

            End If
        Catch ex As Exception
        End Try

        'DESIGN 3D SURFACES INPUT
        Try
            If UpdateALL = True Or UpdateItem1 = 3 Then
                ITEMSEC = 0
                Try
                    TR.Nodes(ITEMSEC).Nodes(3).Nodes.Clear()
                Catch ex As Exception
                End Try
                Try
                    JJ = P3.Surfaces3D.Count - 1
                    For I = 0 To JJ
                        myS = CStr(I) & ": " & P3.Surfaces3D(I).Name
                        TR.Nodes(ITEMSEC).Nodes(3).Nodes.Add(myS)
                        TR.Nodes(ITEMSEC).Nodes(3).Nodes(I).ImageIndex = TR.Nodes(ITEMSEC).Nodes(3).ImageIndex
                        TR.Nodes(ITEMSEC).Nodes(3).Nodes(I).SelectedImageIndex = TR.Nodes(ITEMSEC).Nodes(3).ImageIndex
                    Next I
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try

        'DESIGN 3D WALL PERIMETERS INPUT
        Try
            If UpdateALL = True Or UpdateItem1 = 4 Then
                ITEMSEC = 0
                Try
                    TR.Nodes(ITEMSEC).Nodes(4).Nodes.Clear()
                Catch ex As Exception
                End Try
                Try
                    J = P3.WallPerimeters.Count - 1

                    For I = 0 To J
                        myS = CStr(I) & ": " & P3.WallPerimeters(I).Name
                        TR.Nodes(ITEMSEC).Nodes(4).Nodes.Add(myS)
                        TR.Nodes(ITEMSEC).Nodes(4).Nodes(I).ImageIndex = TR.Nodes(ITEMSEC).Nodes(4).ImageIndex
                        TR.Nodes(ITEMSEC).Nodes(4).Nodes(I).SelectedImageIndex = TR.Nodes(ITEMSEC).Nodes(4).ImageIndex

                        ' Under each wall perimeter, every segment shows its own name and its two
                        ' node names. Each segment also gets a "Bracing levels" child at position
                        ' 0, which holds the names of its bracing lines.
                        K = P3.WallPerimeters(I).SEGS.Count - 1

                        TR.Nodes(ITEMSEC).Nodes(4).Nodes(I).Nodes.Clear()
                        For JJ = 0 To K
                            myS = CStr(JJ) & ": " & P3.WallPerimeters(I).SEGS(JJ).Name & " - " & P3.NODES(P3.WallPerimeters(I).SEGS(JJ).N1).Name & ", " & P3.NODES(P3.WallPerimeters(I).SEGS(JJ).N2).Name
                            TR.Nodes(ITEMSEC).Nodes(4).Nodes(I).Nodes.Add(myS)
                            'check the subfolder bracing levels
                            myS = "Bracing levels"
                            TR.Nodes(ITEMSEC).Nodes(4).Nodes(I).Nodes(JJ).Nodes.Add(myS)

                            If P3.WallPerimeters(I).SEGS(JJ).BracingLines.Count > 0 Then
                                For II = 0 To P3.WallPerimeters(I).SEGS(JJ).BracingLines.Count - 1
                                    myS = P3.WallPerimeters(I).SEGS(JJ).BracingLines(II).Name
                                    TR.Nodes(ITEMSEC).Nodes(4).Nodes(I).Nodes(JJ).Nodes(0).Nodes.Add(myS)
                                Next II
                            End If

                        Next JJ
                    Next I
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try


        'DESIGN 3D WALE SEGMENTS INPUT
        Try
            If UpdateALL = True Or UpdateItem1 = 5 Then
                ITEMSEC = 0
                Try
                    TR.Nodes(ITEMSEC).Nodes(5).Nodes.Clear()
                Catch ex As Exception
                End Try
                Try
                    J = P3.WaleSegments.Count - 1
                    For I = 0 To J
                        ' Wale labels include their end-node names, looked up in P3.NODES by the
                        ' segment's N1 and N2.
                        myS = CStr(I) & ": " & P3.WaleSegments(I).Name & " - " & P3.NODES(P3.WaleSegments(I).N1).Name & ", " & P3.NODES(P3.WaleSegments(I).N2).Name
                        TR.Nodes(ITEMSEC).Nodes(5).Nodes.Add(myS)
                        TR.Nodes(ITEMSEC).Nodes(5).Nodes(I).ImageIndex = TR.Nodes(ITEMSEC).Nodes(5).ImageIndex
                        TR.Nodes(ITEMSEC).Nodes(5).Nodes(I).SelectedImageIndex = TR.Nodes(ITEMSEC).Nodes(5).ImageIndex
                    Next I
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try

        'DESIGN 3D ANCHORS INPUT
        Try
            If UpdateALL = True Or UpdateItem1 = 6 Then
                ITEMSEC = 0
                Try
                    TR.Nodes(ITEMSEC).Nodes(6).Nodes.Clear()
                Catch ex As Exception
                End Try
                Try
                    J = P3.Anchors3D.Count - 1
                    For I = 0 To J
                        myS = CStr(I) & ": " & P3.Anchors3D(I).Name
                        TR.Nodes(ITEMSEC).Nodes(6).Nodes.Add(myS)
                        TR.Nodes(ITEMSEC).Nodes(6).Nodes(I).ImageIndex = TR.Nodes(ITEMSEC).Nodes(6).ImageIndex
                        TR.Nodes(ITEMSEC).Nodes(6).Nodes(I).SelectedImageIndex = TR.Nodes(ITEMSEC).Nodes(6).ImageIndex
                    Next I
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try

        'DESIGN 3D STRUTS INPUT
        Try
            If UpdateALL = True Or UpdateItem1 = 7 Then
                ITEMSEC = 0
                Try
                    TR.Nodes(ITEMSEC).Nodes(7).Nodes.Clear()
                Catch ex As Exception
                End Try
                Try
                    J = P3.Struts3D.Count - 1
                    For I = 0 To J
                        myS = CStr(I) & ": " & P3.Struts3D(I).Name
                        TR.Nodes(ITEMSEC).Nodes(7).Nodes.Add(myS)
                        TR.Nodes(ITEMSEC).Nodes(7).Nodes(I).ImageIndex = TR.Nodes(ITEMSEC).Nodes(7).ImageIndex
                        TR.Nodes(ITEMSEC).Nodes(7).Nodes(I).SelectedImageIndex = TR.Nodes(ITEMSEC).Nodes(7).ImageIndex
                    Next I
                Catch ex As Exception
                End Try

            End If
        Catch ex As Exception
        End Try

        'DESIGN 3D SLABS INPUT
        Try
            If UpdateALL = True Or UpdateItem1 = 8 Then
                ITEMSEC = 0
                Try
                    TR.Nodes(ITEMSEC).Nodes(8).Nodes.Clear()
                Catch ex As Exception
                End Try
                Try
                    ' An empty slab list leaves the folder cleared with no entries.
                    If P3.Slabs3D.Count = 0 Then Exit Try

                    J = P3.Slabs3D.Count - 1
                    For I = 0 To J
                        myS = CStr(I) & ": " & P3.Slabs3D(I).Name
                        TR.Nodes(ITEMSEC).Nodes(8).Nodes.Add(myS)
                        TR.Nodes(ITEMSEC).Nodes(8).Nodes(I).ImageIndex = TR.Nodes(ITEMSEC).Nodes(8).ImageIndex
                        TR.Nodes(ITEMSEC).Nodes(8).Nodes(I).SelectedImageIndex = TR.Nodes(ITEMSEC).Nodes(8).ImageIndex
                    Next I
                Catch ex As Exception
                End Try

            End If
        Catch ex As Exception
        End Try

        'UTILITY NETWORKS
        Try
            If UpdateALL = True Or UpdateItem1 = 9 Then
                ITEMSEC = 0
                Try
                    TR.Nodes(ITEMSEC).Nodes(9).Nodes.Clear()
                Catch ex As Exception
                End Try
                Try
                    If P3.UtilityNetworks Is Nothing = False Then
                        I = -1
                        For Each U In P3.UtilityNetworks
                            I = I + 1
                            myS = CStr(I) & ": " & P3.UtilityNetworks(I).NAME
                            TR.Nodes(ITEMSEC).Nodes(9).Nodes.Add(myS)
                            TR.Nodes(ITEMSEC).Nodes(9).Nodes(I).ImageIndex = TR.Nodes(ITEMSEC).Nodes(9).ImageIndex
                            TR.Nodes(ITEMSEC).Nodes(9).Nodes(I).SelectedImageIndex = TR.Nodes(ITEMSEC).Nodes(9).ImageIndex
                        Next
                    End If

                Catch ex As Exception
                End Try

            End If
        Catch ex As Exception
        End Try

        'DESIGN 3D Basement Walls
        Try
            If UpdateALL = True Or UpdateItem1 = 10 Then
                ITEMSEC = 0
                Try
                    TR.Nodes(ITEMSEC).Nodes(10).Nodes.Clear()
                    ' The folder caption is set back to "Basement walls" each time the folder is
                    ' rebuilt.
                    TR.Nodes(ITEMSEC).Nodes(10).Text = "Basement walls"
                Catch ex As Exception
                End Try
                Try
                    If P3.BasementWalls Is Nothing = False Then
                        I = -1
                        For Each U In P3.BasementWalls
                            I = I + 1
                            ' Basement-wall labels also show the top and base elevations, rounded
                            ' to three decimals.
                            myS = CStr(I) & ": " & P3.BasementWalls(I).NAME & ", EL. " & CStr(Math.Round(P3.BasementWalls(I).ZTOP, 3)) & " to " & CStr(Math.Round(P3.BasementWalls(I).ZBASE, 3))
                            TR.Nodes(ITEMSEC).Nodes(10).Nodes.Add(myS)
                            TR.Nodes(ITEMSEC).Nodes(10).Nodes(I).ImageIndex = TR.Nodes(ITEMSEC).Nodes(10).ImageIndex
                            TR.Nodes(ITEMSEC).Nodes(10).Nodes(I).SelectedImageIndex = TR.Nodes(ITEMSEC).Nodes(10).ImageIndex
                        Next
                    End If

                Catch ex As Exception
                End Try

            End If
        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' Returns at once for a Nothing list; otherwise passes each element to Node_ModifyUnits.
    ''' </summary>
    Public Sub NodeList_ModifyUnits(ByRef N As List(Of NODE), ByRef U As UnitConversion, ByRef DoRound As Boolean)
        If N Is Nothing Then Exit Sub

        For Each NN In N
            Node_ModifyUnits(NN, U, DoRound)
        Next

    End Sub

    ''' <summary>
    ''' Scales a node's coordinates by the length factor U.L and, when DoRound is set, rounds them
    ''' to U.rL decimals. With U.L = 2 and U.rL = 1, X = 1.26 becomes 2.52 and then 2.5.
    ''' </summary>
    Public Sub Node_ModifyUnits(ByRef N As NODE, ByRef U As UnitConversion, ByRef DoRound As Boolean)
        N.X *= U.L
        N.Y *= U.L
        N.Z *= U.L
        If DoRound Then
            N.X = Math.Round(N.X, U.rL)
            N.Y = Math.Round(N.Y, U.rL)
            N.Z = Math.Round(N.Z, U.rL)
        End If

    End Sub

    ''' <summary>
    ''' Same conversion for a variable-elevation node, applied to X, Y and every stage elevation; a
    ''' Nothing Z array is skipped.
    ''' </summary>
    Public Sub NodeVAR_ModifyUnits(ByRef N As NODE_VAR, ByRef U As UnitConversion, ByRef DoRound As Boolean)
        Dim I, J As Integer
        N.X *= U.L
        N.Y *= U.L

        If Not N.Z Is Nothing Then
            J = N.Z.GetUpperBound(0)
            For I = 0 To J
                N.Z(I) *= U.L
            Next
        End If

        If DoRound Then
            N.X = Math.Round(N.X, U.rL)
            N.Y = Math.Round(N.Y, U.rL)

            If Not N.Z Is Nothing Then
                J = N.Z.GetUpperBound(0)
                For I = 0 To J
                    N.Z(I) = Math.Round(N.Z(I), U.rL)
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Lists points from N1 to N2 at steps of DL, always including both end points. Z is
    ''' interpolated linearly using the same fraction as X and Y. For L = 10 and DL = 3, the points
    ''' are at distances 0, 3, 6, 9 and 10. The loop ends only when S reaches L, so DL must be
    ''' positive.
    ''' </summary>
    Public Function GenerateSettlementPointsAlongLinePlan(ByRef N1 As VALRANO.MOD_Draw2DPlan.NODE, ByRef N2 As VALRANO.MOD_Draw2DPlan.NODE, ByRef DL As Double) As List(Of MOD_SettlementSegment.SettlementPoint)
        Dim L As Double, X As Double, Y As Double, Z As Double, S As Double
        L = Node_DistancePlan(N1, N2)
        GenerateSettlementPointsAlongLinePlan = New List(Of MOD_SettlementSegment.SettlementPoint)
        GenerateSettlementPointsAlongLinePlan.Add(New MOD_SettlementSegment.SettlementPoint With {.x = N1.X, .y = N1.Y, .z = N1.Z})
        S = DL

        ' Only steps strictly below L are added, so the last interior point can be closer to N2
        ' than DL. When L is zero, just the two end points are returned.
        While S < L
            X = N1.X + S / L * (N2.X - N1.X)
            Y = N1.Y + S / L * (N2.Y - N1.Y)
            Z = N1.Z + S / L * (N2.Z - N1.Z)
            GenerateSettlementPointsAlongLinePlan.Add(New MOD_SettlementSegment.SettlementPoint With {.x = X, .y = Y, .z = Z})
            S = S + DL
        End While
        GenerateSettlementPointsAlongLinePlan.Add(New MOD_SettlementSegment.SettlementPoint With {.x = N2.X, .y = N2.Y, .z = N2.Z})
    End Function

    ''' <summary>
    ''' A fixed plan point with one elevation Z. Perimeters and segments refer to nodes by array
    ''' index, and DetectPath holds the marker drawn by DrawNode3D for selection.
    ''' </summary>
    Public Structure NODE
        Public Name As String
        Public Index As Integer
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public IsSurface As Boolean
        ''' <summary>
        ''' Created anew on every DrawNode3D call.
        ''' </summary>
        Public DetectPath As DetectionPath
    End Structure

    ''' <summary>
    ''' A plan point with one elevation per stage, where the Z index is the stage.
    ''' PassPerimeter3D_ToPoints uses the last entry for any later stage.
    ''' </summary>
    Public Structure NODE_VAR
        Public Name As String
        Public X As Double
        Public Y As Double
        ''' <summary>
        ''' SetDefault_NODES_VAR sizes this to nS + 1 entries, so index nS is the last stage.
        ''' </summary>
        Public Z() As Double
    End Structure

End Module
