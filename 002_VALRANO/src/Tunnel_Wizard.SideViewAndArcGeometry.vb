' Draws a longitudinal side view of a horseshoe tunnel's excavation sequence onto a
' graphicsSketch2D, and provides the circle and arc helpers that build such outlines as point
' lists. drawSEMsideHorseShoe reads its sizes from the form's text boxes. It builds one outline
' polygon whose face shape depends on the selected excavation-step option, and it calls
' Get3pointArc to append the curved face in the full-face case. The arc builders append to
' caller-owned xp/zp lists and never add the start point, so callers add it first. The remaining
' helpers compute a fitting scale, a radius, angles, arc lengths and points on circles.
Imports System.Drawing.Drawing2D
Imports System.Math

Partial Public Class Tunnel_Wizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the outline in model units, with x along the tunnel spanning widthL centred on zero
    ''' and z vertical. It then overlays gray support bands, dashed stage markers with labels and,
    ''' optionally, rock bolts. Offsets written as n / scale turn a fixed drawing distance into
    ''' model length, so they keep the same on-screen size at any zoom; scale must be nonzero.
    ''' </summary>
    Public Sub drawSEMsideHorseShoe(ByRef scale As Double, ByRef graphicssketch As MODULE_graphicsSketches.graphicsSketch2D, ByRef widthL As Double) 'slopingBase

        ' The text is converted to Double implicitly, so a non-numeric entry throws here before
        ' anything is drawn.
        Dim Height As Double = TXT_SEM_HS_H.Text
        Dim HeightBase As Double = TXT_SEM_HS_Hb.Text
        ' Width is the total vertical extent, so z runs from -Width/2 at the invert to +Width/2 at
        ' the crown; for example, H = 6 and Hb = 2 give z from -4 to 4.
        Dim Width As Double = Height + HeightBase

        Dim xp As New List(Of Double)
        Dim zp As New List(Of Double)
        Dim stroke As New Pen(Brushes.Black, 0.1)
        stroke.DashStyle = Drawing2D.DashStyle.Dash
        Dim edge As New Pen(Brushes.Black, 0.1)

        ' Option 0 is a single full face: the right end is a curved face from invert to crown, and
        ' the left end is square.
        If CBX_SEM_SH_ExcSteps.SelectedIndex = 0 Then
            ' The start point is added here because Get3pointArc appends only the points after its
            ' start.
            xp.Add(widthL / 2)
            zp.Add(-Width / 2)

            ' The interior point, 5% past widthL/2 and a quarter of the height above the
            ' centreline, sets how far the face bulges forward; with widthL = 0 the solver falls
            ' back to a single chord midpoint.
            Get3pointArc(xp, zp, (widthL / 2), (-Width / 2), (widthL / 2), (Width / 2), (1.05 * widthL / 2), (0.5 * Width / 2))

            xp.Add(-widthL / 2)
            zp.Add(Width / 2)

            xp.Add(-widthL / 2)
            zp.Add(-Width / 2)


        ElseIf CBX_SEM_SH_ExcSteps.SelectedIndex = 1 Then

            ' Option 1 traces a two-step face from the top right. The heading face at widthL/2
            ' drops h1, and the lower face stops at x = 0, so the heading leads by half the
            ' section length.
            xp.Add(widthL / 2)
            zp.Add(Width / 2)

            ' Each face leans back by 5/scale from its top to its foot instead of standing
            ' vertical.
            xp.Add(widthL / 2 - 5 / scale)
            zp.Add(Width / 2 - TXT_SEM_Seq_s_h1.Text)

            xp.Add(0)
            zp.Add(Width / 2 - TXT_SEM_Seq_s_h1.Text)

            xp.Add(0 - 5 / scale)
            zp.Add(-Width / 2)

            xp.Add(-widthL / 2)
            zp.Add(-Width / 2)

            xp.Add(-widthL / 2)
            zp.Add(Width / 2)


        ElseIf CBX_SEM_SH_ExcSteps.SelectedIndex = 2 Then


            ' Option 2 adds a bench: the heading face at widthL/2 drops h1, the bench face at
            ' widthL/6 drops to h2 below the crown, and the invert face at -widthL/6 reaches the
            ' bottom. For the outline not to cross itself, h2 must lie between h1 and the full
            ' height; with widthL = 30 the faces sit at 15, 5 and -5.
            xp.Add(widthL / 2)
            zp.Add(Width / 2)

            xp.Add(widthL / 2 - 5 / scale)
            zp.Add(Width / 2 - TXT_SEM_Seq_d_h1.Text)

            xp.Add(widthL / 6)
            zp.Add(Width / 2 - TXT_SEM_Seq_d_h1.Text)

            xp.Add(widthL / 6 - 5 / scale)
            zp.Add(Width / 2 - TXT_SEM_Seq_d_h2.Text)

            xp.Add(-widthL / 6)
            zp.Add(Width / 2 - TXT_SEM_Seq_d_h2.Text)

            xp.Add(-widthL / 6 - 5 / scale)
            zp.Add(-Width / 2)

            xp.Add(-widthL / 2)
            zp.Add(-Width / 2)

            xp.Add(-widthL / 2)
            zp.Add(Width / 2)

        End If

        ' The outline gets a white fill and black edge first, so the bands and markers drawn
        ' afterwards appear over it.
        graphicssketch.drawFillPolygon(edge, Brushes.White, xp, zp, scale, 0, 0)

        ' This second switch on the same option draws overlays that match the outline just built;
        ' an index outside 0 to 2 leaves xp and zp empty and draws no overlays.
        If CBX_SEM_SH_ExcSteps.SelectedIndex = 0 Then


            Dim shiftX As Double = -30 / scale
            Dim shiftZ As Double = (Width / 2) - 3 / scale

            ' The gray 6/scale bands along the crown and invert mark installed support; they are
            ' 60/scale shorter than the section and shifted back 30/scale so they stop short of
            ' the face.
            graphicssketch.drawFillRectangular(edge, Brushes.Gray, ((widthL) - (60 / scale)), 6 / scale, scale, scale, shiftX, shiftZ, True)

            shiftZ = (-Width / 2) + 3 / scale

            graphicssketch.drawFillRectangular(edge, Brushes.Gray, ((widthL) - (60 / scale)), 6 / scale, scale, scale, shiftX, shiftZ, True)

            ' Each stage marker is a dashed vertical line from 30/scale above the crown to
            ' 10/scale below its floor, with a two-line label under it; the second line sits
            ' 12/scale lower.
            graphicssketch.drawline(stroke, (widthL / 2) - 30 / scale, (widthL / 2) - 30 / scale, (Width / 2) + 30 / scale, (-Width / 2) - 10 / scale, scale, scale)
            graphicssketch.drawString((widthL / 2) - 30 / scale, (-Width / 2) - 20 / scale, "stage i+1:", scale)
            graphicssketch.drawString((widthL / 2) - 30 / scale, (-Width / 2) - 20 / scale - 12 / scale, "Total excavaction, PD=%", scale)


            ' The i+2 marker sits at x = -30/scale, the section's middle, shifted back like the
            ' bands.
            graphicssketch.drawline(stroke, (0 - 30 / scale), (0 - 30 / scale), (Width / 2) + 30 / scale, (-Width / 2) - 10 / scale, scale, scale)
            graphicssketch.drawString((0 - 30 / scale), (-Width / 2) - 20 / scale, "stage i+2:", scale)
            graphicssketch.drawString((0 - 30 / scale), (-Width / 2) - 20 / scale - 12 / scale, "support construction", scale)

        ElseIf CBX_SEM_SH_ExcSteps.SelectedIndex = 1 Then

            Dim shiftX As Double = -30 / scale
            Dim shiftZ As Double = (Width / 2) - 3 / scale

            graphicssketch.drawFillRectangular(edge, Brushes.Gray, ((widthL) - (60 / scale)), 6 / scale, scale, scale, shiftX, shiftZ, True)

            ' The heading band is widthL/2 - 60/scale long and placed at widthL/4. Its z is h1
            ' below the crown plus 3/scale, which is half the band thickness, so it follows the
            ' heading floor; the invert band mirrors it at -widthL/4 on the bottom.
            shiftX = ((widthL / 2) * 0.5) - 30 / scale
            shiftZ = (Width / 2) - TXT_SEM_Seq_s_h1.Text + 3 / scale

            graphicssketch.drawFillRectangular(edge, Brushes.Gray, ((widthL / 2) - (60 / scale)), 6 / scale, scale, scale, shiftX, shiftZ, True)

            shiftX = (-(widthL / 2) * 0.5) - 30 / scale
            shiftZ = (-Width / 2) + 3 / scale

            graphicssketch.drawFillRectangular(edge, Brushes.Gray, ((widthL / 2) - (60 / scale)), 6 / scale, scale, scale, shiftX, shiftZ, True)

            ' Markers over the heading end 10/scale below the heading floor, h1 under the crown,
            ' rather than below the invert.
            graphicssketch.drawline(stroke, (widthL / 2) - 30 / scale, (widthL / 2) - 30 / scale, (Width / 2) + 30 / scale, (Width / 2) - TXT_SEM_Seq_s_h1.Text - 10 / scale, scale, scale)
            graphicssketch.drawString((widthL / 2) - 30 / scale, (Width / 2) - TXT_SEM_Seq_s_h1.Text - 20 / scale, "stage i+1:", scale)
            graphicssketch.drawString((widthL / 2) - 30 / scale, (Width / 2) - TXT_SEM_Seq_s_h1.Text - 20 / scale - 12 / scale, "Top Heading exc., PD%", scale)


            graphicssketch.drawline(stroke, (widthL / 2 * 0.5) - 30 / scale, (widthL / 2 * 0.5) - 30 / scale, (Width / 2) + 30 / scale, (Width / 2) - TXT_SEM_Seq_s_h1.Text - 10 / scale, scale, scale)
            graphicssketch.drawString((widthL / 2 * 0.5) - 30 / scale, (Width / 2) - TXT_SEM_Seq_s_h1.Text - 20 / scale, "stage i+2:", scale)
            graphicssketch.drawString((widthL / 2 * 0.5) - 30 / scale, (Width / 2) - TXT_SEM_Seq_s_h1.Text - 20 / scale - 12 / scale, " lining cons.", scale)


            graphicssketch.drawline(stroke, (0 - 30 / scale), (0 - 30 / scale), (Width / 2) + 30 / scale, (-Width / 2) - 10 / scale, scale, scale)
            graphicssketch.drawString((0 - 30 / scale), (-Width / 2) - 20 / scale, "stage i+3:", scale)
            graphicssketch.drawString((0 - 30 / scale), (-Width / 2) - 20 / scale - 12 / scale, "Invert exc., PD%", scale)


            graphicssketch.drawline(stroke, (-widthL / 2 * 0.5) - 30 / scale, (-widthL / 2 * 0.5) - 30 / scale, (Width / 2) + 30 / scale, (-Width / 2) - 10 / scale, scale, scale)
            graphicssketch.drawString((-widthL / 2 * 0.5) - 30 / scale, (-Width / 2) - 20 / scale, "stage i+4:", scale)
            graphicssketch.drawString((-widthL / 2 * 0.5) - 30 / scale, (-Width / 2) - 20 / scale - 12 / scale, "Lining const.", scale)
        ElseIf CBX_SEM_SH_ExcSteps.SelectedIndex = 2 Then


            Dim shiftX As Double = -30 / scale
            Dim shiftZ As Double = (Width / 2) - 3 / scale

            graphicssketch.drawFillRectangular(edge, Brushes.Gray, ((widthL) - (60 / scale)), 6 / scale, scale, scale, shiftX, shiftZ, True)

            ' Option 2 splits the length into thirds: the heading and invert bands are each
            ' widthL/3 - 60/scale long, placed around +widthL/3 and -widthL/3.
            shiftX = ((widthL / 3)) - 30 / scale
            shiftZ = (Width / 2) - TXT_SEM_Seq_d_h1.Text + 3 / scale

            graphicssketch.drawFillRectangular(edge, Brushes.Gray, ((widthL / 3) - (60 / scale)), 6 / scale, scale, scale, shiftX, shiftZ, True)

            shiftX = (-(widthL / 3)) - 30 / scale
            shiftZ = (-Width / 2) + 3 / scale

            graphicssketch.drawFillRectangular(edge, Brushes.Gray, ((widthL / 3) - (60 / scale)), 6 / scale, scale, scale, shiftX, shiftZ, True)

            ' The six markers step leftward from widthL/2 to -widthL/3, each shifted back
            ' 30/scale; for widthL = 30 and scale = 10 they stand at 12, 7, 2, -3, -8 and -13.
            graphicssketch.drawline(stroke, (widthL / 2) - 30 / scale, (widthL / 2) - 30 / scale, (Width / 2) + 30 / scale, (Width / 2) - TXT_SEM_Seq_d_h1.Text - 10 / scale, scale, scale)
            graphicssketch.drawString((widthL / 2) - 30 / scale, (Width / 2) - TXT_SEM_Seq_d_h1.Text - 20 / scale, "stage i+1:", scale)
            graphicssketch.drawString((widthL / 2) - 30 / scale, (Width / 2) - TXT_SEM_Seq_d_h1.Text - 20 / scale - 12 / scale, "Heading exc., PD%", scale)


            graphicssketch.drawline(stroke, (widthL / 3) - 30 / scale, (widthL / 3) - 30 / scale, (Width / 2) + 30 / scale, (Width / 2) - TXT_SEM_Seq_d_h1.Text - 10 / scale, scale, scale)
            graphicssketch.drawString((widthL / 3) - 30 / scale, (Width / 2) - TXT_SEM_Seq_d_h1.Text - 20 / scale, "stage i+2:", scale)
            graphicssketch.drawString((widthL / 3) - 30 / scale, (Width / 2) - TXT_SEM_Seq_d_h1.Text - 20 / scale - 12 / scale, "support const.", scale)


            graphicssketch.drawline(stroke, (widthL / 6) - 30 / scale, (widthL / 6) - 30 / scale, (Width / 2) + 30 / scale, (Width / 2) - TXT_SEM_Seq_d_h2.Text - 10 / scale, scale, scale)
            graphicssketch.drawString((widthL / 6) - 30 / scale, (Width / 2) - TXT_SEM_Seq_d_h2.Text - 20 / scale, "stage i+3:", scale)
            graphicssketch.drawString((widthL / 6) - 30 / scale, (Width / 2) - TXT_SEM_Seq_d_h2.Text - 20 / scale - 12 / scale, "bench exc., PD%", scale)


            graphicssketch.drawline(stroke, (0 - 30 / scale), (0 - 30 / scale), (Width / 2) + 30 / scale, (Width / 2) - TXT_SEM_Seq_d_h2.Text - 10 / scale, scale, scale)
            graphicssketch.drawString((0 - 30 / scale), (Width / 2) - TXT_SEM_Seq_d_h2.Text - 20 / scale, "stage i+4:", scale)
            graphicssketch.drawString((0 - 30 / scale), (Width / 2) - TXT_SEM_Seq_d_h2.Text - 20 / scale - 12 / scale, "support const.", scale)


            graphicssketch.drawline(stroke, (-widthL / 6) - 30 / scale, (-widthL / 6) - 30 / scale, (Width / 2) + 30 / scale, (-Width / 2) - 10 / scale, scale, scale)
            graphicssketch.drawString((-widthL / 6) - 30 / scale, (-Width / 2) - 20 / scale, "stage i+5:", scale)
            graphicssketch.drawString((-widthL / 6) - 30 / scale, (-Width / 2) - 20 / scale - 12 / scale, "invert exc.  PD%", scale)


            graphicssketch.drawline(stroke, (-widthL / 3) - 30 / scale, (-widthL / 3) - 30 / scale, (Width / 2) + 30 / scale, (-Width / 2) - 10 / scale, scale, scale)
            graphicssketch.drawString((-widthL / 3) - 30 / scale, (-Width / 2) - 20 / scale, "stage i+6:", scale)
            graphicssketch.drawString((-widthL / 3) - 30 / scale, (-Width / 2) - 20 / scale - 12 / scale, "support const.", scale)

        End If


        If CHK_useRockbolts.Checked = True Then
            ' Assigning the Double quotient to an Integer rounds to the nearest whole number, with
            ' ties to even, rather than down. For widthL = 20, scale = 10 and Srb = 1.5 this gives
            ' 17 / 1.5 = 11.33, so 11 bolts. Srb must be positive, because zero gives an infinite
            ' quotient that cannot be converted.
            Dim nrockbolts As Integer = (widthL - 30 / scale) / CDbl(TXT_SEM_Srb.Text)
            Dim boltPen As New Pen(Brushes.Black, 0.3)
            For rockbolt = 0 To nrockbolts - 1
                ' Bolts start at x = widthL/2 - 30/scale and step left by Srb; each is a vertical
                ' line rising Lrb from the crown. With the numbers above they stand at 7, 5.5, and
                ' so on down to -8.
                graphicssketch.drawline(boltPen, (widthL / 2) - 30 / scale - rockbolt * CDbl(TXT_SEM_Srb.Text), (widthL / 2) - 30 / scale - rockbolt * CDbl(TXT_SEM_Srb.Text), (Width / 2), (Width / 2 + CDbl(TXT_SEM_Lrb.Text)), scale, scale)
            Next
            boltPen.Dispose()

            ' The label rounds Srb to the project's RoundDX digits and appends the project length
            ' unit, both read from the shared project settings.
            Dim sDimension As String = "Srb=" & Math.Round(CDbl(TXT_SEM_Srb.Text), MOD_3D_Project.Project3D.GeneralInfo.RoundDX) & MOD_3D_Project.Project3D.GeneralInfo.UnitL

            ' The dimension spans the first two bolt positions, 20/scale above the crown.
            graphicssketch.drawHorDim((widthL / 2) - 30 / scale - CDbl(TXT_SEM_Srb.Text), (Width / 2) + 20 / scale, (widthL / 2) - 30 / scale, (Width / 2) + 20 / scale, sDimension, 0, scale)

        End If

        ' stroke and edge are used by every branch and the bolt block, so they are released only
        ' after all drawing.
        stroke.Dispose()
        edge.Dispose()

    End Sub

    ''' <summary>
    ''' Appends the points of the circular arc from (xo, yo) to (x, y) through (xint, yint), leaving
    ''' out the start point. The centre comes from solving the two perpendicular-bisector equations
    ''' a·X + b·Y = e and c·X + d·Y = f, and dd is the radius.
    ''' </summary>
    Public Sub Get3pointArc(ByRef xp As List(Of Double), ByRef zp As List(Of Double), ByRef xo As Double, ByRef yo As Double, ByRef x As Double, ByRef y As Double, ByRef xint As Double, ByRef yint As Double)
        Dim a As Double = 2 * (xo - x)
        Dim b As Double = 2 * (yo - y)
        Dim c As Double = 2 * (xo - xint)
        Dim d As Double = 2 * (yo - yint)
        Dim e As Double = Math.Pow(xo, 2) - Math.Pow(x, 2) + Math.Pow(yo, 2) - Math.Pow(y, 2)
        Dim f As Double = Math.Pow(xo, 2) - Math.Pow(xint, 2) + Math.Pow(yo, 2) - Math.Pow(yint, 2)
        ' Y is found by eliminating X. When xo equals xint, c is zero, and when the three points
        ' are collinear the denominator is zero; in Double arithmetic either case gives NaN or
        ' Infinity rather than an exception.
        Dim Yint1 As Double = (e - a * f / c) / (b - a * d / c)
        Dim Xint1 As Double = (f - d * Yint1) / c : Dim r As Double = 0

        Dim dd As Double = Math.Sqrt(Math.Pow(xo - Xint1, 2) + Math.Pow(yo - Yint1, 2)) ' get radius R


        'find the total spanning angle
        'xo , yo is the first point
        ' x,y is the last point 
        ' xint is the point inside the arc

        Yint1 = (e - a * f / c) / (b - a * d / c)
        Xint1 = (f - d * Yint1) / c
        ' When the centre is undefined, a single point at the chord midpoint is added, so the
        ' caller's outline runs straight from start to end.
        If (Double.IsNaN(dd) Or Double.IsInfinity(dd)) Then
            xp.Add((xo + x) / 2)
            zp.Add((yo + y) / 2)

            Exit Sub
        Else
            ' All three angles are normalised to [0, 2π) so they can be compared directly.
            Dim phi1 As Double = Atan2(yo - Yint1, xo - Xint1)
            If (phi1 < 0) Then phi1 = phi1 + 2 * PI
            Dim phi2 As Double = Atan2(y - Yint1, x - Xint1)
            If (phi2 < 0) Then phi2 = phi2 + 2 * PI
            Dim phiInt As Double = Atan2(yint - Yint1, xint - Xint1)
            If (phiInt < 0) Then phiInt = phiInt + 2 * PI

            ' If the interior angle lies outside the range between the end angles, the arc goes
            ' the long way round with span 2π minus the direct difference. Example: start (0,-1),
            ' end (0,1) and interior (1,0) give centre (0,0), phi1 = 3π/2, phi2 = π/2 and phiInt =
            ' 0. Zero is outside that range, the span is π, and the sweep runs from 3π/2 through
            ' 2π to 5π/2, which lands on (0,1).
            If (phiInt > Max(phi2, phi1) Or phiInt < Min(phi2, phi1)) Then
                'the internal angle exists on the other side.
                ' in case of 90 deg h/5 minimum steps
                Dim stepCount As Integer = Max(15, Ceiling((2 * PI - Abs(phi2 - phi1)) / 2 / 3.14 * 360 / 15))
                ' The step count is roughly one per 15 degrees of span, with at least 15 on this
                ' path; the π span above gives ceil(12.006) = 13, which is raised to 15.
                For i = 1 To stepCount
                    Dim sweepDirection As Double = 1
                    ' Going the long way means moving opposite to the direct direction, so angles
                    ' decrease when phi2 is the larger.
                    If (phi2 > phi1) Then sweepDirection = -1
                    Dim phiNew As Double = phi1 + sweepDirection * (i / stepCount * (2 * PI - Abs(phi2 - phi1)))
                    xp.Add(Xint1 + Cos(phiNew) * dd)
                    zp.Add(Yint1 + Sin(phiNew) * dd)
                Next

            Else
                ' in case of 90 deg h/5 minimum steps
                Dim stepCount As Integer = Max(7, Ceiling(Abs(phi2 - phi1) / 2 / 3.14 * 360 / 15))
                'the internal angle exists between start and end angles
                'scale from Point1 to Point2
                'sweep out with the angle 
                For i = 1 To stepCount
                    ' This is the direct sweep, with at least 7 points; a 90° span gives 7.
                    ' Because i starts at 1, the start point is never repeated, and i =
                    ' stepCount lands exactly on the end point.
                    Dim phiNew As Double = phi1 + ((i / stepCount) * (phi2 - phi1))
                    xp.Add(Xint1 + Cos(phiNew) * dd)
                    zp.Add(Yint1 + Sin(phiNew) * dd)
                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Appends the points of an arc of radius R from (x1, y1) to (x2, y2), leaving out the start
    ''' point. CenterAbove picks which of the two possible centres, above or below the chord line,
    ''' is used, and arcAbove picks which arc around that centre is drawn. A vertical chord (x1 =
    ''' x2) adds nothing, because both the bisector and the chord line are written as functions of
    ''' x.
    ''' </summary>
    Public Sub Get2pointRadiusArc(ByRef xp As List(Of Double), ByRef zp As List(Of Double), ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef R As Double, ByRef CenterAbove As Boolean, ByRef arcAbove As Boolean)
        If (x1 = x2) Then

        Else

            'Find the two possible options for the center of the arc
            ' as a given the solution
            Dim slope As Double = (y1 - y2) / (x2 - x1)

            ' The chord's perpendicular bisector is X = slope·Y + mac. Substituting it into the
            ' circle through (x1, y1) gives k2·Y² + k1·Y + k0 = 0, whose two roots are the
            ' candidate centres. R must be at least half the chord length, otherwise the square
            ' root is NaN and so is every added point.
            Dim mac As Double = (y2 ^ 2 - y1 ^ 2 + x2 ^ 2 - x1 ^ 2) / (2 * x2 - 2 * x1)
            Dim k2 = 1 + slope ^ 2
            Dim k1 = 2 * slope * mac - 2 * y1 - 2 * x1 * slope
            Dim k0 = y1 ^ 2 + x1 ^ 2 - 2 * x1 * mac + mac ^ 2 - R ^ 2
            Dim Yc1 = (-k1 - Math.Sqrt(k1 ^ 2 - 4 * k2 * k0)) / (2 * k2)
            Dim Yc2 = (-k1 + Math.Sqrt(k1 ^ 2 - 4 * k2 * k0)) / (2 * k2)
            Dim Xc1 = Yc1 * slope + mac
            Dim Xc2 = Yc2 * slope + mac

            Dim myslope As Double = (y2 - y1) / (x2 - x1)
            Dim intercept = y1 - (myslope * x1)
            Dim xc As Double : Dim yc As Double
            ' Example: points (-1, 0) and (1, 0) with R = √2 give slope 0, mac 0, k2 = 1, k1 = 0
            ' and k0 = -1. The candidate centres are (0, -1) and (0, 1), and CenterAbove selects
            ' (0, 1).
            If (CenterAbove) Then
                If (Yc1 > myslope * Xc1 + intercept) Then
                    xc = Xc1 : yc = Yc1
                Else
                    xc = Xc2 : yc = Yc2
                End If
            Else
                If (Yc1 < myslope * Xc1 + intercept) Then
                    xc = Xc1 : yc = Yc1
                Else
                    xc = Xc2 : yc = Yc2
                End If

            End If

            'find the total spanning angle by deriving the middle arcpoint of the arc
            'angle1 from the center to point1, angle2 from the center to point2.
            Dim phi1 As Double = Atan2(y1 - yc, x1 - xc)
            If (phi1 < 0) Then phi1 = phi1 + 2 * PI
            Dim phi2 As Double = Atan2(y2 - yc, x2 - xc)
            If (phi2 < 0) Then phi2 = phi2 + 2 * PI

            ' midphi is halfway along the direct sweep from phi1 to phi2; which side of the chord
            ' that midpoint falls on decides the sweep.
            Dim midphi As Double = phi1 + 0.5 * (phi2 - phi1)
            Dim midXarc As Double = xc + Cos(midphi) * R
            Dim midYarc As Double = yc + Sin(midphi) * R

            ' CorrectArc is True when the direct midpoint lies on the side opposite the requested
            ' one, or on the line, and then the long way round is used. In the example, phi1 =
            ' 5π/4 and phi2 = 7π/4, so the midpoint is (0, 1 - √2), below the chord. arcAbove
            ' False therefore keeps the direct quarter-circle below, while arcAbove True sweeps
            ' 3π/2 the other way over the top.
            Dim CorrectArc As Boolean = True
            If (arcAbove) Then
                If (midYarc > myslope * midXarc + intercept) Then
                    CorrectArc = False
                Else
                    CorrectArc = True
                End If
            Else
                If (midYarc < myslope * midXarc + intercept) Then
                    CorrectArc = False
                Else
                    CorrectArc = True
                End If

            End If

            If (CorrectArc) Then
                'the internal angle exists on the other side.
                Dim stepCount As Integer = Max(15, Ceiling((2 * PI - Abs(phi2 - phi1)) / 2 / 3.14 * 360 / 15))
                ' In the example, the long 3π/2 sweep gives ceil(18.01) = 19 steps and the direct
                ' π/2 sweep gives 7.
                For i = 1 To stepCount
                    Dim sweepDirection As Double = 1
                    If (phi2 > phi1) Then sweepDirection = -1
                    Dim phiNew As Double = phi1 + sweepDirection * (i / stepCount * (2 * PI - Abs(phi2 - phi1)))
                    xp.Add(xc + Cos(phiNew) * R)
                    zp.Add(yc + Sin(phiNew) * R)
                Next

            Else
                ' in case of 90 deg h/5 minimum steps
                Dim stepCount As Integer = Max(7, Ceiling(Abs(phi2 - phi1) / 2 / 3.14 * 360 / 15))
                'the internal angle exists between start and end angles
                'scale from Point1 to Point2
                'sweep out with the angle 
                For i = 1 To stepCount
                    Dim phiNew As Double = phi1 + ((i / stepCount) * (phi2 - phi1))
                    xp.Add(xc + Cos(phiNew) * R)
                    zp.Add(yc + Sin(phiNew) * R)
                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Uses the same centre and arc selection as Get2pointRadiusArc, but instead of appending
    ''' points it writes the point halfway along the chosen arc into xint and zint; a vertical chord
    ''' leaves both unchanged. In that example, arcAbove False returns (0, 1 - √2) and arcAbove True
    ''' returns (0, 1 + √2).
    ''' </summary>
    Public Sub Get2pointRadiusArcMidPoint(ByRef xint As Double, ByRef zint As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef R As Double, ByRef CenterAbove As Boolean, ByRef arcAbove As Boolean)
        If (x1 = x2) Then

        Else

            'Find the two possible options for the center of the arc
            ' as a given the solution
            Dim slope As Double = (y1 - y2) / (x2 - x1)

            Dim mac As Double = (y2 ^ 2 - y1 ^ 2 + x2 ^ 2 - x1 ^ 2) / (2 * x2 - 2 * x1)
            Dim k2 = 1 + slope ^ 2
            Dim k1 = 2 * slope * mac - 2 * y1 - 2 * x1 * slope
            Dim k0 = y1 ^ 2 + x1 ^ 2 - 2 * x1 * mac + mac ^ 2 - R ^ 2
            Dim Yc1 = (-k1 - Math.Sqrt(k1 ^ 2 - 4 * k2 * k0)) / (2 * k2)
            Dim Yc2 = (-k1 + Math.Sqrt(k1 ^ 2 - 4 * k2 * k0)) / (2 * k2)
            Dim Xc1 = Yc1 * slope + mac
            Dim Xc2 = Yc2 * slope + mac

            Dim myslope As Double = (y2 - y1) / (x2 - x1)
            Dim intercept = y1 - (myslope * x1)
            Dim xc As Double : Dim yc As Double
            If (CenterAbove) Then
                If (Yc1 > myslope * Xc1 + intercept) Then
                    xc = Xc1 : yc = Yc1
                Else
                    xc = Xc2 : yc = Yc2
                End If
            Else
                If (Yc1 < myslope * Xc1 + intercept) Then
                    xc = Xc1 : yc = Yc1
                Else
                    xc = Xc2 : yc = Yc2
                End If

            End If

            'find the total spanning angle by deriving the middle arcpoint of the arc
            'angle1 from the center to point1, angle2 from the center to point2.
            Dim phi1 As Double = Atan2(y1 - yc, x1 - xc)
            If (phi1 < 0) Then phi1 = phi1 + 2 * PI
            Dim phi2 As Double = Atan2(y2 - yc, x2 - xc)
            If (phi2 < 0) Then phi2 = phi2 + 2 * PI

            Dim midphi As Double = phi1 + 0.5 * (phi2 - phi1)
            Dim midXarc As Double = xc + Cos(midphi) * R
            Dim midYarc As Double = yc + Sin(midphi) * R

            Dim CorrectArc As Boolean = True
            If (arcAbove) Then
                If (midYarc > myslope * midXarc + intercept) Then
                    CorrectArc = False
                Else
                    CorrectArc = True
                End If
            Else
                If (midYarc < myslope * midXarc + intercept) Then
                    CorrectArc = False
                Else
                    CorrectArc = True
                End If

            End If

            If (CorrectArc) Then
                'the internal angle exists on the other side.
                Dim stepCount As Integer = Max(15, Ceiling((2 * PI - Abs(phi2 - phi1)) / 2 / 3.14 * 360 / 15))
                Dim sweepDirection As Double = 1
                If (phi2 > phi1) Then sweepDirection = -1
                ' Takes half of the long span, in the same direction the full sweep in
                ' Get2pointRadiusArc would take.
                Dim phiNew As Double = phi1 + sweepDirection * 0.5 * (2 * PI - Abs(phi2 - phi1))
                xint = xc + Cos(phiNew) * R
                zint = yc + Sin(phiNew) * R
            Else
                ' in case of 90 deg h/5 minimum steps
                Dim stepCount As Integer = Max(7, Ceiling(Abs(phi2 - phi1) / 2 / 3.14 * 360 / 15))
                'the internal angle exists between start and end angles
                'scale from Point1 to Point2
                'sweep out with the angle 
                Dim phiNew As Double = phi1 + (0.5 * (phi2 - phi1))
                xint = xc + Cos(phiNew) * R
                zint = yc + Sin(phiNew) * R

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns the zoom factor, in picture-box pixels per model length unit, that fits the
    ''' horseshoe section, or 0 for any other shape index. Horizontally, the larger width goes into
    ''' 80% of the box, or that width plus two bolt lengths into 90% when bolts are shown.
    ''' Vertically, the total height, plus one bolt length with bolts, goes into 80%, and the
    ''' smaller factor is returned. Example: a 400 × 300 box, widths 10 and 12, heights 6 and 2, no
    ''' bolts gives min(320/12 = 26.67, 240/8 = 30) = 26.67.
    ''' </summary>
    Public Function SEM_getScale(ByRef illustrationobject As PictureBox)
        If CBX_SEM_shape.SelectedIndex = 0 Then
            Dim sngWantedScaleY As Double
            If CHK_useRockbolts.Checked Then
                sngWantedScaleY = Min(0.9 * illustrationobject.Width / (Max(CDbl(TXT_SEM_HS_Wb.Text), CDbl(TXT_SEM_HS_W.Text)) + 2 * CDbl(TXT_SEM_Lrb.Text)), 0.8 * illustrationobject.Height / (CDbl(TXT_SEM_HS_Hb.Text) + CDbl(TXT_SEM_HS_H.Text) + CDbl(TXT_SEM_Lrb.Text)))
            Else
                sngWantedScaleY = Min(0.8 * illustrationobject.Width / Max(CDbl(TXT_SEM_HS_Wb.Text), CDbl(TXT_SEM_HS_W.Text)), 0.8 * illustrationobject.Height / (CDbl(TXT_SEM_HS_Hb.Text) + CDbl(TXT_SEM_HS_H.Text)))
            End If

            Return sngWantedScaleY
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns the radius of the circle through three points, using the same bisector system as
    ''' Get3pointArc with (x1, y1) as reference. Example: (0, 1), (1, 0) and (0, -1) give centre (0,
    ''' 0) and radius 1. When x1 equals x2 or the points are collinear, the result is NaN or
    ''' Infinity.
    ''' </summary>
    Function getRfrom3points(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef x3 As Double, ByRef y3 As Double)

        Dim a As Double = 2 * (x1 - x3)
        Dim b As Double = 2 * (y1 - y3)
        Dim c As Double = 2 * (x1 - x2)
        Dim d As Double = 2 * (y1 - y2)
        Dim e As Double = Math.Pow(x1, 2) - Math.Pow(x3, 2) + Math.Pow(y1, 2) - Math.Pow(y3, 2)
        Dim f As Double = Math.Pow(x1, 2) - Math.Pow(x2, 2) + Math.Pow(y1, 2) - Math.Pow(y2, 2)
        Dim Yint1 As Double = (e - a * f / c) / (b - a * d / c)
        Dim Xint1 As Double = (f - d * Yint1) / c : Dim r As Double = 0

        Return Math.Sqrt(Math.Pow(x1 - Xint1, 2) + Math.Pow(y1 - Yint1, 2)) ' get radius R

    End Function

    Public Sub GetPointAtL(ByRef x As Double, ByRef y As Double, ByRef R As Double, ByVal L As Double) ' return x,y from length on arc
        Dim theta As Double = L / R

    End Sub

    ''' <summary>
    ''' Returns through x and y the point at angle theta on a circle of radius R centred on the
    ''' origin. An angle outside [0, 2π] is shifted by a single turn, which leaves its cosine and
    ''' sine unchanged.
    ''' </summary>
    Public Sub getPointAtPhi(ByRef x As Double, ByRef y As Double, ByRef R As Double, ByVal theta As Double) ' return x,y from arbitary angle
        If (theta >= 0 And theta <= 2 * PI) Then

        Else
            If (theta < 0) Then
                theta = 2 * PI + theta
            ElseIf (theta > 2 * PI) Then
                theta = theta - 2 * PI
            End If
        End If

        x = R * (Cos(theta))
        y = R * (Sin(theta))


    End Sub

    ''' <summary>
    ''' Returns the angle swept from point 1 to point 2 on an origin-centred circle of radius R, in
    ''' [0, 2π): clockwise when clockwise is nonzero, counter-clockwise otherwise. Example: (R, 0)
    ''' to (0, R) gives π/2 counter-clockwise and 3π/2 clockwise, and identical points give 0 either
    ''' way.
    ''' </summary>
    Public Function getThetaOverall(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef R As Double, ByRef clockwise As Double)

        Dim theta1 As Double = getPhiAtPoint(x1, y1, R)
        Dim theta2 As Double = getPhiAtPoint(x2, y2, R)
        If (clockwise <> 0) Then
            If (theta2 <= theta1) Then
                Return theta1 - theta2
            Else
                Return 2 * PI - (theta2 - theta1)
            End If
        Else
            If (theta2 >= theta1) Then
                Return theta2 - theta1
            Else
                Return 2 * PI - (theta1 - theta2)
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the polar angle in [0, 2π) of a point taken to lie on an origin-centred circle of
    ''' radius R. Acos gives 0 to π from x alone, and a negative y mirrors the angle to 2π minus
    ''' that value; for example, (0, -R) gives 3π/2. A point with |x| greater than R gives NaN.
    ''' </summary>
    Public Function getPhiAtPoint(ByRef x As Double, ByRef y As Double, ByRef R As Double)
        If Asin(y / R) >= 0 Then
            Return Math.Acos(x / R)
        Else
            Return 2 * PI - Math.Acos(x / R)
        End If
    End Function

    ''' <summary>
    ''' Returns the length of the shorter arc of radius R between two points, from their chord: the
    ''' central angle is 2·asin(chord / 2R), at most π. Example: a chord of √2 with R = 1 gives θ =
    ''' π/2 and a length of about 1.571. A chord longer than 2R gives NaN.
    ''' </summary>
    Public Function getArcLength(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef R As Double)
        Dim dist = System.Math.Sqrt(System.Math.Pow(x1 - x2, 2) + System.Math.Pow(y1 - y2, 2))
        Dim theta As Double = 2 * (System.Math.Asin(dist / 2 / R))
        Return theta * R
    End Function


    ''' <summary>
    ''' Returns the x on the right half of the circle (x ≥ xc) at height y; for R = 5, centre (0, 0)
    ''' and y = 3 it gives 4. A height farther than R from yc gives NaN.
    ''' </summary>
    Public Function getxFromY(ByRef y As Double, ByRef R As Double, ByRef xc As Double, ByRef yc As Double)
        ' (y - yc) ^ 2 + (x - xc) ^ 2 = R ^ 2
        Return (Math.Sqrt(Math.Pow(R, 2) - Math.Pow(y - yc, 2))) + xc

    End Function

End Class
