' Builds and sketches a horseshoe tunnel cross-section from the wizard's text boxes. The section
' has a crown arc through the apex, two walls that are straight or arcs of radius 1/Kb, and an
' invert that is flat or an arc of radius 1/Ki. SEMcreateGenericSectionHS turns these dimensions
' into the outline of a genericTunnelSection, adds horizontal excavation-stage cuts, subdivides
' the areas and attaches linings. The drawing methods recompute the same geometry as vertex lists
' for a graphicsSketch2D and add dimension labels, stage lines and, when checked, rockbolts; both
' views are drawn at the scale taken from the section box. Every input is read with CDbl, so each
' text box must hold a number.
Partial Public Class Tunnel_Wizard
    Inherits System.Windows.Forms.Form

#Region "semisector methods"

    ''' <summary>
    ''' Traces the outline in gene.ExPolUser: from the left springline over the crown, down the
    ''' right wall, across the invert and up the left wall, ending at its start point. It then
    ''' derives cut polylines for the excavation stages and adds one lining per controllable
    ''' segment.
    ''' </summary>
    Friend Sub SEMcreateGenericSectionHS(ByRef gene As genericTunnelSection)
        Dim tWidth = CDbl(TXT_SEM_HS_W.Text)
        Dim tHeight = CDbl(TXT_SEM_HS_H.Text)
        Dim bWidth = CDbl(TXT_SEM_HS_Wb.Text)
        Dim bHeight = CDbl(TXT_SEM_HS_Hb.Text)
        Dim r1 = CDbl(TXT_SEM_HS_Kb.Text)
        Dim r2 = CDbl(TXT_SEM_HS_Ki.Text)
        Dim y0 As Double = 0
        ' The section is centred vertically. The apex is at Ykr/2, the springline at Ykr/2 -
        ' tHeight and the wall feet at Ykr/2 - tHeight - bHeight = y0 - Ykr/2, so the lowest point
        ' of the invert lands at -Ykr/2.
        Dim Ykr = tHeight + bHeight


        If r2 > 0 Then
            ' y0 is the rise of an invert arc of radius 1/r2 over the chord tWidth; with r2 = 0.1
            ' and tWidth = 12 it gives 10 - Sqrt(100 - 36) = 2. The radius must be at least
            ' tWidth/2, otherwise Sqrt gets a negative argument and y0 becomes NaN.
            y0 = 1 / r2 - Math.Sqrt(1 / r2 ^ 2 - (tWidth / 2) ^ 2)
        End If

        Ykr = Ykr + y0


        ' bottom rectangle
        gene.ExPolUser.pointlist.Add(New VALRANO.userSegment(-bWidth / 2, Ykr / 2 - tHeight))
        ' The extra pair in a "3points" segment is a point on the arc, here the apex (0, Ykr/2),
        ' so this closing segment of the first pair forms the crown arc.
        gene.ExPolUser.pointlist.Add(
            New VALRANO.userSegment(bWidth / 2, Ykr / 2 - tHeight, 0, Ykr / 2, "3points"))


        'solo r1 maggiore di 0
        Dim tempX, tempy As Double
        Dim x1, y1, x2, y2, r As Double
        Dim clockwise1, clockwise2 As Boolean

        If r1 > 0 Then
            x1 = bWidth / 2
            y1 = Ykr / 2 - tHeight
            x2 = tWidth / 2
            y2 = Ykr / 2 - tHeight - bHeight
            r = 1 / r1
            clockwise1 = True
            clockwise2 = False
            ' Returns in tempX, tempy the point on the arc of radius 1/r1 between the springline
            ' and the wall foot, which the "3points" segment needs; every arc in this method
            ' passes the same flag values.
            Get2pointRadiusArcMidPoint(tempX, tempy, x1, y1, x2, y2, r, clockwise1, clockwise2)
            gene.ExPolUser.pointlist.Add(
                New VALRANO.userSegment(tWidth / 2, Ykr / 2 - tHeight - bHeight, tempX, tempy, "3points"))
        Else
            ' With r1 zero or negative, the wall is a straight segment to the foot.
            gene.ExPolUser.pointlist.Add(
                New VALRANO.userSegment(tWidth / 2, Ykr / 2 - tHeight - bHeight))
        End If


        ' The invert reads Ki from the box again, the same value as r2; a curved invert runs from
        ' the right foot to the left foot.
        If CDbl(TXT_SEM_HS_Ki.Text) > 0 Then
            x1 = tWidth / 2
            y1 = Ykr / 2 - tHeight - bHeight
            x2 = -tWidth / 2
            y2 = Ykr / 2 - tHeight - bHeight
            r = 1 / CDbl(TXT_SEM_HS_Ki.Text)
            clockwise1 = True
            clockwise2 = False
            Dim tempX2, tempy2 As Double
            Get2pointRadiusArcMidPoint(tempX2, tempy2, x1, y1, x2, y2, r, clockwise1, clockwise2)
            gene.ExPolUser.pointlist.Add(
                New VALRANO.userSegment(-tWidth / 2, Ykr / 2 - tHeight - bHeight, tempX2, tempy2, "3points"))
        Else
            gene.ExPolUser.pointlist.Add(
                New VALRANO.userSegment(-tWidth / 2, Ykr / 2 - tHeight - bHeight))
        End If

        'solo r1 maggiore di 0
        If r1 > 0 Then
            x1 = -tWidth / 2
            y1 = Ykr / 2 - tHeight - bHeight
            x2 = -bWidth / 2
            y2 = Ykr / 2 - tHeight
            r = 1 / r1
            clockwise1 = True
            clockwise2 = False
            Dim tempX3, tempy3 As Double
            Get2pointRadiusArcMidPoint(tempX3, tempy3, x1, y1, x2, y2, r, clockwise1, clockwise2)
            gene.ExPolUser.pointlist.Add(
                New VALRANO.userSegment(-bWidth / 2, Ykr / 2 - tHeight, tempX3, tempy3, "3points"))
        Else
            ' A straight left wall ends at (-bWidth/2, springline), the first point of the
            ' outline, which closes it.
            gene.ExPolUser.pointlist.Add(
                New VALRANO.userSegment(-bWidth / 2, Ykr / 2 - tHeight))
        End If

        ' Runs once the outline is complete; the stage cuts below intersect gene.polysegmentEx.
        gene.CreateExternalInternalPolys()

        If CBX_SEM_SH_ExcSteps.SelectedIndex = 1 Then
            'staw e half face 
            Dim excpoints1 As New List(Of MeshNode)
            Dim intpoints1 As List(Of MeshNode)
            ' The cut is a horizontal line h1 below the apex, spanning ±10·bWidth so that it
            ' reaches past both sides of the section.
            excpoints1.Add(
                New MeshNode(0, -10 * bWidth, Ykr / 2 - CDbl(TXT_SEM_Seq_s_h1.Text), 0))
            excpoints1.Add(
                   New MeshNode(0, 10 * bWidth, Ykr / 2 - CDbl(TXT_SEM_Seq_s_h1.Text), 0))

            intpoints1 = gene.getInterfaces(gene.polysegmentEx, New MeshPolySegment(excpoints1))
            ' Indexes 0 and 1 in this block assume that IntPolUser held no polylines on entry.
            gene.IntPolUser.Add(New UserPolyline("exc 1"))
            ' With two crossings, the cut polyline joins them directly.
            If intpoints1.Count = 2 Then
                gene.IntPolUser(0).pointlist.Add(New VALRANO.userSegment(intpoints1(0).x, intpoints1(0).y))
                gene.IntPolUser(0).pointlist.Add(New VALRANO.userSegment(intpoints1(1).x, intpoints1(1).y))
            ElseIf intpoints1.Count = 4 Then

                ' With four crossings, point 0 is kept, followed by point 1 or 2 (whichever comes
                ' first with an x different from point 0), otherwise point 3. Any other count
                ' leaves "exc 1" with no points.
                gene.IntPolUser(0).pointlist.Add(New VALRANO.userSegment(intpoints1(0).x, intpoints1(0).y))
                '"0_1   0_2     0_3
                If intpoints1(0).x <> intpoints1(1).x And intpoints1(0).x <> intpoints1(1).x Then
                    gene.IntPolUser(0).pointlist.Add(New VALRANO.userSegment(intpoints1(1).x, intpoints1(1).y))
                ElseIf intpoints1(0).x <> intpoints1(2).x And intpoints1(0).x <> intpoints1(2).x Then
                    gene.IntPolUser(0).pointlist.Add(New VALRANO.userSegment(intpoints1(2).x, intpoints1(2).y))
                Else
                    gene.IntPolUser(0).pointlist.Add(New VALRANO.userSegment(intpoints1(3).x, intpoints1(3).y))
                End If
            End If
        ElseIf CBX_SEM_SH_ExcSteps.SelectedIndex = 2 Then
            'staw e half face 
            Dim excpoints2 As New List(Of MeshNode)
            Dim intpoints2 As List(Of MeshNode)
            excpoints2.Add(
                New MeshNode(0, -10 * bWidth, Ykr / 2 - CDbl(TXT_SEM_Seq_d_h1.Text), 0))
            excpoints2.Add(
                  New MeshNode(0, 10 * bWidth, Ykr / 2 - CDbl(TXT_SEM_Seq_d_h1.Text), 0))

            intpoints2 = gene.getInterfaces(gene.polysegmentEx, New MeshPolySegment(excpoints2))
            gene.IntPolUser.Add(New UserPolyline("exc 1"))
            If intpoints2.Count = 2 Then
                gene.IntPolUser(0).pointlist.Add(New VALRANO.userSegment(intpoints2(0).x, intpoints2(0).y))
                gene.IntPolUser(0).pointlist.Add(New VALRANO.userSegment(intpoints2(1).x, intpoints2(1).y))
            End If

            'second stage
            excpoints2.Clear()
            ' The second stage reuses the list after Clear for the cut at depth h2, which becomes
            ' "exc 2" at index 1. In this mode only the two-crossing case fills a polyline.
            excpoints2.Add(
                New MeshNode(0, -10 * bWidth, Ykr / 2 - CDbl(TXT_SEM_Seq_d_h2.Text), 0))
            excpoints2.Add(
                  New MeshNode(0, 10 * bWidth, Ykr / 2 - CDbl(TXT_SEM_Seq_d_h2.Text), 0))

            intpoints2 = gene.getInterfaces(gene.polysegmentEx, New MeshPolySegment(excpoints2))
            gene.IntPolUser.Add(New UserPolyline("exc 2"))
            If intpoints2.Count = 2 Then
                gene.IntPolUser(1).pointlist.Add(New VALRANO.userSegment(intpoints2(0).x, intpoints2(0).y))
                gene.IntPolUser(1).pointlist.Add(New VALRANO.userSegment(intpoints2(1).x, intpoints2(1).y))
            End If
        End If

        ' Runs after the stage polylines are added; the lining loops then walk the segment lists
        ' of gene.
        gene.SubdivideAreas()

        'add segmentlining
        For n = 0 To gene.ControlableSegmentsEx.Count - 1
            ' Each exterior segment gets one lining named ExLining0, ExLining1, …, all using the
            ' section index chosen in CBX_SEM_liningsection.
            gene.ControlableSegmentsEx(n).linings.Add(New VALRANO.segmentLining("ExLining" & n, CBX_SEM_liningsection.SelectedIndex))
        Next

        For n = 0 To gene.ControlableSegmentsIn.Count - 1
            gene.ControlableSegmentsIn(n).linings.Add(
                New VALRANO.segmentLining("InLining" & n, CBX_SEM_liningsection.SelectedIndex))
        Next

    End Sub

#Region "semisector graphical representation"

    ''' <summary>
    ''' Redraws both views at once through CreateGraphics, for use outside a Paint event. Each
    ''' Graphics is disposed in Finally even if the drawing throws, and the side view reuses the
    ''' section box's scale.
    ''' </summary>
    Public Sub drawSEMsketches()

        Dim scale As Double
        scale = SEM_getScale(PCB_SEM_section)
        Dim sectionGraphics As Graphics = PCB_SEM_section.CreateGraphics
        Try
            drawSEMSection(PCB_SEM_section, sectionGraphics, scale)
        Finally
            sectionGraphics.Dispose()
        End Try
        Dim sideGraphics As Graphics = PCB_SEM_side.CreateGraphics
        Try
            drawSEMSide(PCB_SEM_side, sideGraphics, scale)
        Finally
            sideGraphics.Dispose()
        End Try


    End Sub

    ''' <summary>
    ''' e.Graphics belongs to the Paint event, so it is not disposed here.
    ''' </summary>
    Private Sub PCB_SEM_section_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PCB_SEM_section.Paint
        Dim scale As Double
        scale = SEM_getScale(PCB_SEM_section)
        drawSEMSection(PCB_SEM_section, e.Graphics, scale)
    End Sub

    Private Sub PCB_SEM_side_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PCB_SEM_side.Paint
        Dim scale As Double
        ' The scale comes from the section box, not the side box, so both views match
        ' drawSEMsketches.
        scale = SEM_getScale(PCB_SEM_section)
        drawSEMSide(PCB_SEM_side, e.Graphics, scale)

    End Sub

    Public Sub drawSEMSection(ByRef illustration As PictureBox, ByRef graphics As Graphics, ByRef scale As Double)
        Dim graphicssketch As New graphicsSketch2D
        graphicssketch.define(illustration, illustration.BackColor, False, 0)
        graphicssketch.clearBackGround()

        ' Only shape index 0 (horseshoe) draws a section; any other choice renders just the
        ' cleared background.
        If CBX_SEM_shape.SelectedIndex = 0 Then
            drawSEMsectionHorseShoe(scale, graphicssketch)
        End If
        graphicssketch.RenderInPicture(graphics)

    End Sub

    Public Sub drawSEMSide(ByRef illustration As PictureBox, ByRef graphics As Graphics, ByRef scale As Double)
        Dim graphicssketch As New graphicsSketch2D
        graphicssketch.define(illustration, illustration.BackColor, False, 0)
        graphicssketch.clearBackGround()
        ' meterlength is the length that the scale maps to 80% of the box width; with a width of
        ' 400 and a scale of 20 it is 16.
        Dim meterlength As Double = 0.8 * illustration.Width / scale

        If CBX_SEM_shape.SelectedIndex = 0 Then
            drawSEMsideHorseShoe(scale, graphicssketch, meterlength)
        End If
        graphicssketch.RenderInPicture(graphics)

    End Sub

    ''' <summary>
    ''' Recomputes the geometry of SEMcreateGenericSectionHS as xlist/ylist vertices, fills the
    ''' outline white with a thin black edge and then adds dimensions, stage lines and bolts.
    ''' </summary>
    Public Sub drawSEMsectionHorseShoe(ByRef scale As Double, ByRef graphicssketch As graphicsSketch2D)
        'dimensions
        Dim tWidth, tHeight, bWidth, bHeight, r1, r2, Lrb As Double
        tWidth = CDbl(TXT_SEM_HS_W.Text)
        tHeight = CDbl(TXT_SEM_HS_H.Text)
        bWidth = CDbl(TXT_SEM_HS_Wb.Text)
        bHeight = CDbl(TXT_SEM_HS_Hb.Text)
        r1 = CDbl(TXT_SEM_HS_Kb.Text)
        r2 = CDbl(TXT_SEM_HS_Ki.Text)
        Lrb = CDbl(TXT_SEM_Lrb.Text)

        Dim y0 As Double = 0
        Dim Ykr = tHeight + bHeight


        If r2 > 0 Then
            y0 = 1 / r2 - Math.Sqrt(1 / (r2 ^ 2) - (tWidth / 2) ^ 2)
        End If

        Ykr = Ykr + y0


        Dim sectionroof As Double = getRfrom3points(-bWidth / 2, 0, 0, tHeight, bWidth / 2, 0)
        'poligoni da disegnare
        Dim xlist, ylist As List(Of Double)
        xlist = New List(Of Double)
        ylist = New List(Of Double)
        Dim x1, x2, x3, y1, y2, y3, x0, y0_, x22, y22, r As Double
        Dim cascade, inverse As Boolean
        Dim text As String


        '''''''''''''''
        'upper cross'
        '''''''''''''''
        xlist.Add(-bWidth / 2)
        ylist.Add(Ykr / 2 - tHeight)
        x1 = -bWidth / 2
        y1 = Ykr / 2 - tHeight
        x2 = bWidth / 2
        y2 = Ykr / 2 - tHeight
        x3 = 0
        y3 = Ykr / 2
        ' Starts from the left springline vertex added above and appends vertices along the crown
        ' arc through the apex to the right springline.
        Get3pointArc(xlist, ylist, x1, y1, x2, y2, x3, y3)


        '''''''''''''''''
        ' right bottom'
        '''''''''''''''''
        If r1 > 0 Then
            x0 = bWidth / 2
            y0_ = Ykr / 2 - tHeight
            x22 = tWidth / 2
            y22 = Ykr / 2 - tHeight - bHeight
            r = 1 / r1
            cascade = True
            inverse = False
            ' Appends vertices of the wall arc with radius 1/r1 from the springline down to the
            ' right foot.
            Get2pointRadiusArc(xlist, ylist, x0, y0_, x22, y22, r, cascade, inverse)
        Else
            xlist.Add(tWidth / 2)
            ylist.Add(Ykr / 2 - tHeight - bHeight)
        End If

        '''''''''''''''''
        ' bottom
        '''''''''''''''''
        If r2 > 0 Then
            x0 = tWidth / 2
            y0_ = Ykr / 2 - tHeight - bHeight
            x22 = -tWidth / 2
            y22 = Ykr / 2 - tHeight - bHeight
            r = 1 / r2
            cascade = True
            inverse = False
            Get2pointRadiusArc(xlist, ylist, x0, y0_, x22, y22, r, cascade, inverse)
        Else
            xlist.Add(-tWidth / 2)
            ylist.Add(Ykr / 2 - tHeight - bHeight)
        End If


        '''''''''''''''''
        ' left bottom
        '''''''''''''''''
        If r1 > 0 Then
            x0 = -tWidth / 2
            y0_ = Ykr / 2 - tHeight - bHeight
            x22 = -bWidth / 2
            y22 = Ykr / 2 - tHeight
            r = 1 / r1
            cascade = True
            inverse = False
            Get2pointRadiusArc(xlist, ylist, x0, y0_, x22, y22, r, cascade, inverse)
        End If

        Dim edge As New Pen(Brushes.Black, 0.1)
        ' When r1 is 0 the left wall has no vertices of its own, and the polygon's closing edge
        ' back to the first vertex draws it straight.
        graphicssketch.drawFillPolygon(edge, Brushes.White, xlist, ylist, scale, 0, 0)
        edge.Dispose()


        text = "W=" & Math.Round(tWidth, Project3D.GeneralInfo.RoundDX) & Project3D.GeneralInfo.UnitL
        graphicssketch.drawHorDim(-tWidth / 2, -Ykr / 2, tWidth / 2, -Ykr / 2, text, -20 / scale, scale)

        text = "H=" & Math.Round(Ykr, Project3D.GeneralInfo.RoundDX) & Project3D.GeneralInfo.UnitL
        graphicssketch.drawVertDim(0, -Ykr / 2, 0, Ykr / 2, text, 0, scale)
        text = "Hc=" & Math.Round(tHeight, Project3D.GeneralInfo.RoundDX) & Project3D.GeneralInfo.UnitL
        graphicssketch.drawVertDim(0, Ykr / 2 - tHeight, 0, Ykr / 2, text, -30 / scale, scale)
        text = "Hb=" & Math.Round(bHeight, Project3D.GeneralInfo.RoundDX) & Project3D.GeneralInfo.UnitL
        graphicssketch.drawVertDim(0, Ykr / 2 - tHeight - bHeight, 0, Ykr / 2 - tHeight, text, -30 / scale, scale)

        ' Hi is drawn only for a curved invert; it measures the rise y0 from the lowest point of
        ' the invert.
        If y0 > 0 Then
            text = "Hi=" & Math.Round(y0, Project3D.GeneralInfo.RoundDX) & Project3D.GeneralInfo.UnitL
            graphicssketch.drawVertDim(0, -Ykr / 2, 0, y0 - Ykr / 2, text, -30 / scale, scale)

        End If

        text = "Wb=" & Math.Round(bWidth, Project3D.GeneralInfo.RoundDX) & Project3D.GeneralInfo.UnitL
        graphicssketch.drawHorDim(-bWidth / 2, bHeight - Ykr / 2, bWidth / 2, bHeight - Ykr / 2, text, 0, scale)

        If CBX_SEM_SH_ExcSteps.SelectedIndex = 1 Then
            Dim linept As New Pen(Brushes.Black, 0.1)
            linept.DashStyle = Drawing2D.DashStyle.Dash

            ' wmax is negated here, so the line runs from +half to -half of the wider of the two
            ' widths.
            Dim wmax = -Math.Max(tWidth, bWidth) / 2
            ' A zero k1 draws a straight stage line; any other value draws an arc of radius 1/k1.
            If CDbl(TXT_SEM_Seq_s_k1.Text) = 0 Then
                graphicssketch.drawline(linept, -wmax, wmax, Ykr / 2 - CDbl(TXT_SEM_Seq_s_h1.Text),
                                    Ykr / 2 - CDbl(TXT_SEM_Seq_s_h1.Text),
                                    scale, scale)
            Else
                xlist.Clear()
                ylist.Clear()
                xlist.Add(-wmax)
                ylist.Add(Ykr / 2 - CDbl(TXT_SEM_Seq_s_h1.Text))
                ' Variable names are reused: the arc runs from (-wmax, cut height) to (wmax, x0),
                ' where x0 holds the cut height and y0_ holds the radius 1/k1.
                x22 = -wmax
                y22 = Ykr / 2 - CDbl(TXT_SEM_Seq_s_h1.Text)
                x0 = Ykr / 2 - CDbl(TXT_SEM_Seq_s_h1.Text)
                y0_ = 1 / CDbl(TXT_SEM_Seq_s_k1.Text)
                cascade = True
                inverse = False
                Get2pointRadiusArc(xlist, ylist, x22, y22, wmax, x0, y0_, cascade, inverse)

                graphicssketch.polyline(linept, xlist, ylist, scale)
            End If


            text = "h1=" & Math.Round(CDbl(TXT_SEM_Seq_s_h1.Text), Project3D.GeneralInfo.RoundDX) & Project3D.GeneralInfo.UnitL
            ' The h1 label sits at an offset of 50/scale, and the h2 label below at 80/scale, so
            ' the two labels do not overlap.
            graphicssketch.drawVertDim(0, Ykr / 2 - CDbl(TXT_SEM_Seq_s_h1.Text), 0, Ykr / 2, text, 50 / scale, scale)
            linept.Dispose()

        ElseIf CBX_SEM_SH_ExcSteps.SelectedIndex = 2 Then

            Dim linept As New Pen(Brushes.Black, 0.1)
            linept.DashStyle = Drawing2D.DashStyle.Dash

            ' Two-stage mode draws two straight dashed lines at h1 and h2 below the apex; k values
            ' are not used.
            Dim wmax = Math.Max(tWidth, bWidth) / 2
            graphicssketch.drawline(linept, -wmax, wmax, Ykr / 2 - CDbl(TXT_SEM_Seq_d_h1.Text),
                                    Ykr / 2 - CDbl(TXT_SEM_Seq_d_h1.Text),
                                    scale, scale)


            text = "h1=" & Math.Round(CDbl(TXT_SEM_Seq_d_h1.Text), Project3D.GeneralInfo.RoundDX) & Project3D.GeneralInfo.UnitL
            graphicssketch.drawVertDim(0, Ykr / 2 - CDbl(TXT_SEM_Seq_d_h1.Text), 0, Ykr / 2, text, 50 / scale, scale)

            wmax = Math.Max(tWidth, bWidth) / 2
            graphicssketch.drawline(linept, -wmax, wmax, Ykr / 2 - CDbl(TXT_SEM_Seq_d_h2.Text),
                                    Ykr / 2 - CDbl(TXT_SEM_Seq_d_h2.Text),
                                    scale, scale)


            text = "h2=" & Math.Round(CDbl(TXT_SEM_Seq_d_h2.Text), Project3D.GeneralInfo.RoundDX) & Project3D.GeneralInfo.UnitL
            graphicssketch.drawVertDim(0, Ykr / 2 - CDbl(TXT_SEM_Seq_d_h2.Text), 0, Ykr / 2, text, 80 / scale, scale)
            linept.Dispose()
        End If

        If CHK_useRockbolts.Checked = True Then drawrockboltsHorseSHoe(graphicssketch, scale)

    End Sub
    ''' <summary>
    ''' Draws rockbolts of length Lrb as normal lines outward from the crown circle and, when they
    ''' reach deep enough, from straight walls, mirrored left and right.
    ''' </summary>
    Public Sub drawrockboltsHorseSHoe(ByRef graphicssketch As graphicsSketch2D, ByRef scale As Double)
        'dimensions
        Dim tWidth, tHeight, bWidth, bHeight, r1, r2, Lrb As Double
        tWidth = CDbl(TXT_SEM_HS_W.Text)
        tHeight = CDbl(TXT_SEM_HS_H.Text)
        bWidth = CDbl(TXT_SEM_HS_Wb.Text)
        bHeight = CDbl(TXT_SEM_HS_Hb.Text)
        r1 = CDbl(TXT_SEM_HS_Kb.Text)
        r2 = CDbl(TXT_SEM_HS_Ki.Text)
        Lrb = CDbl(TXT_SEM_Lrb.Text)

        Dim y0 As Double = 0
        Dim Ykr = tHeight + bHeight


        If r2 > 0 Then
            y0 = 1 / r2 - Math.Sqrt(1 / (r2 ^ 2) - (tWidth / 2) ^ 2)
        End If

        Ykr = Ykr + y0

        Dim rockboltDepth = CDbl(TXT_SEM_rockboltDepth.Text)
        Dim boltpen As New Pen(Brushes.Black, 0.3)

        ' Radius of the crown circle through both springlines and the apex; with bWidth = 10 and
        ' tHeight = 5 it is (25 + 25)/10 = 5, a semicircle.
        Dim sectionroof As Double = getRfrom3points(-bWidth / 2, 0, 0, tHeight, bWidth / 2, 0)

        Dim x0, x1, x2, y1, y2 As Double
        Dim ptx1, pty1, ptx2, pty2, LInterp As Double
        Dim step_b, horDistance, r0, t0, t1 As Double
        Dim stepsloped, t As Integer


        'parete verticale
        If rockboltDepth <= tHeight Then
            y2 = Ykr / 2 - rockboltDepth
            x2 = 0
            x1 = Ykr / 2 - sectionroof
            ' x0 is where the horizontal line at depth rockboltDepth below the apex meets the
            ' crown circle, whose centre lies at Ykr/2 - sectionroof.
            x0 = getxFromY(y2, sectionroof, x2, x1)

            'caso parete verticale
            x1 = sectionroof - rockboltDepth
            y1 = 0
            y2 = 0
            t0 = getThetaOverall(x0, x1, y1, sectionroof, sectionroof, y2)
            ' 2·t0·sectionroof is the bolted arc length, split into Nrb - 1 gaps; with Nrb = 5, t0
            ' = 1 and a radius of 5, the gap is 2.5.
            step_b = 2 * t0 * sectionroof / (CDbl(TXT_SEM_Nrb.Text) - 1)


            y2 = sectionroof - rockboltDepth

            t1 = getPhiAtPoint(x0, y2, sectionroof)
            stepsloped = CDbl(TXT_SEM_Nrb.Text) - 1

            ' Draws Nrb bolts, each from the crown radius out to sectionroof + Lrb along the same
            ' angle, with angles advancing by gap/radius.
            For t = 0 To stepsloped


                getPointAtPhi(ptx1, pty1, sectionroof, t1 + t * step_b / sectionroof)
                y2 = sectionroof + Lrb
                getPointAtPhi(ptx2, pty2, y2, t1 + t * step_b / sectionroof)
                ' Moves points from the circle's own frame up or down to the centre height Ykr/2 -
                ' sectionroof.
                pty1 = pty1 + Ykr / 2 - sectionroof
                pty2 = pty2 + Ykr / 2 - sectionroof
                graphicssketch.drawline(boltpen, ptx1, ptx2, pty1, pty2, scale, scale)
            Next


        Else
            Dim a0 As Double
            x2 = bWidth / 2
            y2 = sectionroof - tHeight
            x1 = 0
            y1 = 0
            ' a0 is the arc length from the right springline to the apex, one half of the crown.
            a0 = sectionroof * getThetaOverall(x2, y2, x1, sectionroof, sectionroof, y1)
            'distanza r1
            If r1 <> 0 Then
                x1 = bWidth / 2
                y1 = sectionroof - tHeight
                x2 = 0
                y2 = 0
                ' r0 equals a0 here, so the spacing splits both crown halves into Nrb - 1 gaps.
                r0 = sectionroof * getThetaOverall(x1, y1, x2, sectionroof, sectionroof, y2)
                ' Curved walls carry no bolts: N-1 gaps over both crown halves, as addAllRockbolts.
                horDistance = r0 / (CDbl(TXT_SEM_Nrb.Text) - 1) * 2
            Else
                'divisione parete vr1
                Dim rfill As Double = (bHeight + tHeight - rockboltDepth) / bHeight
                ' rfill is the unbolted fraction of the wall from its foot. With bHeight = 4,
                ' tHeight = 5 and a depth of 7 it is 0.5, and r0 is the slant length of the wall.
                r0 = Math.Sqrt((bWidth / 2 - tWidth / 2) ^ 2 + (bHeight) ^ 2)
                ' The bolted wall lengths and crown halves on both sides, shared by Nrb - 1 gaps.
                horDistance = ((1 - rfill) * r0 + a0) / (CDbl(TXT_SEM_Nrb.Text) - 1) * 2
                ' Components of Lrb along the wall normal: the offset (htstep, -hstep) is
                ' perpendicular to the wall direction (bWidth/2 - tWidth/2, bHeight).
                Dim hstep As Double = Lrb * (bWidth / 2 - tWidth / 2) / Math.Sqrt(bHeight ^ 2 + (bWidth / 2 - tWidth / 2) ^ 2)
                Dim htstep As Double = Lrb * (bHeight) / Math.Sqrt(bHeight ^ 2 + (bWidth / 2 - tWidth / 2) ^ 2)

                ' At t = 0 the bolt sits at y = Ykr/2 - tHeight - bHeight + rfill·bHeight = Ykr/2
                ' - rockboltDepth, the bolted depth; further bolts step up the wall by
                ' horDistance.
                For t = 0 To Math.Floor((1 - rfill) * r0 / horDistance)
                    t1 = t * horDistance / ((1 - rfill) * r0)
                    ' When rockboltDepth equals tHeight + bHeight, the bolted wall length is zero
                    ' and t1 above is 0/0, which is NaN. This resets t1 so the single bolt sits at
                    ' the wall foot.
                    If Math.Floor((1 - rfill) * r0 / horDistance) = 0 Then t1 = 0
                    ptx1 = tWidth / 2 + (rfill + t1 * (1 - rfill)) * (bWidth / 2 - tWidth / 2)
                    pty1 = Ykr / 2 - tHeight - bHeight + rfill * bHeight + t1 * (1 - rfill) * bHeight
                    LInterp = ptx1 + htstep

                    pty2 = pty1 - hstep
                    graphicssketch.drawline(boltpen, ptx1, LInterp, pty1, pty2, scale, scale)
                    ' Mirrors the bolt to the left wall by negating both x values.
                    ptx1 = -ptx1
                    LInterp = -LInterp
                    graphicssketch.drawline(boltpen, ptx1, LInterp, pty1, pty2, scale, scale)

                Next

                ' step_b carries the spacing across the wall-to-crown corner. With a bolted length
                ' of 3 and a spacing of 2, bolts stand at 0 and 2, the remainder is 1 and step_b =
                ' 1, so the first crown bolt lies 2 beyond the last wall bolt.
                step_b = horDistance - ((1 - rfill) * r0 - Math.Floor((1 - rfill) * r0 / horDistance) * horDistance)
            End If

            x1 = bWidth / 2
            y1 = sectionroof - tHeight

            ' On curved walls step_b keeps its initial 0, so the first crown bolt sits at the
            ' springline.
            t1 = getPhiAtPoint(x1, y1, sectionroof) + step_b / sectionroof
            ' Bolts fill the half crown from step_b up to a0 and are mirrored to the other side.
            stepsloped = Math.Floor((a0 - step_b) / horDistance)

            For t = 0 To stepsloped
                getPointAtPhi(ptx1, pty1, sectionroof, t1 + t * horDistance / sectionroof)
                y2 = sectionroof + Lrb
                getPointAtPhi(ptx2, pty2, y2, t1 + t * horDistance / sectionroof)
                pty1 = pty1 + Ykr / 2 - sectionroof
                pty2 = pty2 + Ykr / 2 - sectionroof
                graphicssketch.drawline(boltpen, ptx1, ptx2, pty1, pty2, scale, scale)
                'otherwise left
                ptx1 = -ptx1
                ptx2 = -ptx2
                graphicssketch.drawline(boltpen, ptx1, ptx2, pty1, pty2, scale, scale)

            Next

        End If

        boltpen.Dispose()
    End Sub
#End Region

#End Region


End Class
