Imports System.Drawing.Drawing2D

Namespace calnotoCad

    ''' <summary>
    ''' A point of the drawing (world units, Y up). Angles of themA_deg and ThemBproper are
    ''' surveying azimuths in degrees: measured clockwise from +Y, so 90 points to +X and 270 to -X.
    ''' </summary>
    Public Class sVertexType
        ''' <summary>
        ''' Plan coordinates are in world units with Y up. z is carried along by moves, clones,
        ''' projections and interpolation. distanceToVertex, checkCoincidence and ThemBproper ignore
        ''' it.
        ''' </summary>
        Public x As Double
        Public y As Double
        Public z As Double

        Public Sub New()
        End Sub
        Public Sub New(ByVal _x As Double, ByVal _y As Double)
            x = _x : y = _y
        End Sub
        Public Sub New(ByVal _x As Double, ByVal _y As Double, ByVal _z As Double)
            x = _x : y = _y : z = _z
        End Sub

        ''' <summary>
        ''' Returns a new, independent point, so entities that store a clone can't be changed
        ''' through the caller's reference. On an sPolylineVertexType held in an sVertexType
        ''' variable, this base method runs and the bulge is not copied.
        ''' </summary>
        Public Function clone() As sVertexType
            Return New sVertexType(x, y, z)
        End Function

        Public Sub move(ByVal dx As Double, ByVal dy As Double, Optional ByVal dz As Double = 0)
            x += dx : y += dy : z += dz
        End Sub

        ''' <summary>Rotates counter-clockwise about the origin.</summary>
        Public Sub rotateRad(ByVal angle As Double)
            ' Cosine and sine are computed once. The new x is held in nx because the new y must
            ' still be built from the old x. Example: (1, 0) rotated by pi/2 gives (0, 1).
            Dim c = Math.Cos(angle), s = Math.Sin(angle)
            Dim nx = x * c - y * s
            y = x * s + y * c
            x = nx
        End Sub

        ''' <summary>Rotates counter-clockwise about a centre point.</summary>
        Public Sub rotateDeg(ByVal angleDeg As Double, ByVal center As sVertexType)
            ' The point is shifted so the centre is at the origin, rotated about the origin, then
            ' shifted back; together these rotate it about the centre. Example: (2, 1) rotated 90
            ' degrees about (1, 1) becomes (1, 0), then (0, 1), then (1, 2).
            x -= center.x : y -= center.y
            rotateRad(angleDeg * Math.PI / 180)
            x += center.x : y += center.y
        End Sub

        ''' <summary>Plan distance.</summary>
        Public Function distanceToVertex(ByVal v As sVertexType) As Double
            ' Only x and y count, so two points that differ only in z are 0 apart.
            Return Math.Sqrt((v.x - x) ^ 2 + (v.y - y) ^ 2)
        End Function

        Public Function checkCoincidence(ByVal v As sVertexType, Optional ByVal tolerance As Double = 0.000001) As Boolean
            If v Is Nothing Then Return False
            ' Each plan axis must differ by at most the tolerance (inclusive). Nothing never
            ' coincides, and z is not compared.
            Return Math.Abs(v.x - x) <= tolerance And Math.Abs(v.y - y) <= tolerance
        End Function

        ''' <summary>The point at the given azimuth (degrees) and distance from this one.</summary>
        Public Function themA_deg(ByVal azimuthDeg As Double, ByVal distance As Double) As sVertexType
            ' The azimuth is clockwise from +Y, so sine gives the x step and cosine the y step,
            ' the reverse of a maths angle. Example: from (0, 0), azimuth 90 and distance 10 give
            ' (10, 0); azimuth 180 gives (0, -10). The new point keeps this point's z.
            Dim a = azimuthDeg * Math.PI / 180
            Return New sVertexType(x + distance * Math.Sin(a), y + distance * Math.Cos(a), z)
        End Function

        ''' <summary>Azimuth (0 to 360) and distance from this point to v.</summary>
        Public Function ThemBproper(ByVal v As sVertexType) As sPolar
            ' Atan2 gets (dx, dy) instead of (dy, dx), which yields the angle from +Y turning
            ' towards +X, i.e. an azimuth. Negative results are lifted by 360. Example: a point 1
            ' unit towards -X gives Atan2(-1, 0) = -90, returned as 270. A coincident point gives
            ' distance 0 and angle 0.
            Dim dx = v.x - x, dy = v.y - y
            Dim res As New sPolar
            res.distance = Math.Sqrt(dx * dx + dy * dy)
            Dim a = Math.Atan2(dx, dy) * 180 / Math.PI
            If a < 0 Then a += 360
            res.angle = a
            Return res
        End Function

        ''' <summary>Azimuth (-180 to 180) and distance from this point to v.</summary>
        Public Function ThemB(ByVal v As sVertexType) As sPolar
            ' Angles above 180 are moved down by 360, so 270 becomes -90. 180 itself is kept, so
            ' the range is -180 (exclusive) to 180.
            Dim res = ThemBproper(v)
            If res.angle > 180 Then res.angle -= 360
            Return res
        End Function

        ''' <summary>Foot of the perpendicular from this point on the (infinite) line.</summary>
        Public Function projectOnLine(ByVal line As slineType) As sVertexType
            ' t is this point's projection onto a to b, as a fraction of the line. It is not
            ' clamped, so the foot can lie beyond either end, and z is interpolated with the same
            ' t. A zero-length line returns a copy of its first point. Example: a (0, 0), b (10,
            ' 0), point (4, 3): t = 40 / 100 = 0.4, foot (4, 0).
            Dim a = line.vertex(0), b = line.vertex(1)
            Dim dx = b.x - a.x, dy = b.y - a.y
            Dim l2 = dx * dx + dy * dy
            If l2 = 0 Then Return a.clone
            Dim t = ((x - a.x) * dx + (y - a.y) * dy) / l2
            Return New sVertexType(a.x + t * dx, a.y + t * dy, a.z + t * (b.z - a.z))
        End Function

        Public Function toPointF() As PointF
            ' Negating y maps the Y-up world onto GDI's y-down space. The draw methods of this
            ' file all work in these flipped coordinates, which is why they pass -y and negate
            ' angles. Values are narrowed to Single here.
            Return New PointF(CSng(x), CSng(-y))
        End Function
    End Class

    ''' <summary>Polar coordinates: azimuth in degrees (clockwise from +Y) and distance.</summary>
    Public Class sPolar
        Public angle As Double
        Public distance As Double
        Public Function getAngleDeg() As Double
            Return angle
        End Function
        Public Function getAngleRad() As Double
            Return angle * Math.PI / 180
        End Function
    End Class

    ''' <summary>Vertex of a polyline: a point with the bulge of the segment that starts at it.</summary>
    Public Class sPolylineVertexType
        Inherits sVertexType
        ''' <summary>
        ''' Zero means a straight segment to the next vertex. Nonzero values are turned into an arc
        ''' by bulgePoints when the polyline is drawn.
        ''' </summary>
        Public bulge As Double

        Public Sub New()
        End Sub
        Public Sub New(ByVal _x As Double, ByVal _y As Double, ByVal _z As Double)
            MyBase.New(_x, _y, _z)
        End Sub
        ''' <summary>
        ''' The bulge is copied only when the source already is a polyline vertex, so plain points
        ''' can be converted too and get bulge 0.
        ''' </summary>
        Public Sub New(ByVal v As sVertexType)
            MyBase.New(v.x, v.y, v.z)
            If TypeOf v Is sPolylineVertexType Then bulge = DirectCast(v, sPolylineVertexType).bulge
        End Sub
        Public Sub New(ByVal v As sVertexType, ByVal _bulge As Double)
            MyBase.New(v.x, v.y, v.z)
            bulge = _bulge
        End Sub
        ''' <summary>
        ''' Declared with Overloads, so this hides the base clone instead of overriding it. The
        ''' bulge-keeping copy runs only when the variable's type is sPolylineVertexType, which is
        ''' why addVertex checks the type before cloning.
        ''' </summary>
        Public Overloads Function clone() As sPolylineVertexType
            Return New sPolylineVertexType(x, y, z) With {.bulge = bulge}
        End Function
    End Class

    ''' <summary>Moves, then scales, then rotates the view: screen = world * scale + (dx, dy).</summary>
    Public Class sTransform
        Public dx As Double
        Public dy As Double
        Public scale As Double = 1
        Public rot As Double
    End Class

    ''' <summary>A layer: name, AutoCAD colour index, lineweight (1/100 mm, negative = default), linetype, state.</summary>
    Public Class sLayerClass
        Public name As String = "0"
        Public acadColor As Integer = 7
        ''' <summary>
        ''' The default -3 is negative, so makePen gives entities that defer to this layer a 1 pixel
        ''' pen.
        ''' </summary>
        Public lineWeight As Integer = -3
        Public linetype As String = "Continuous"
        Public isLayerON As Boolean = True
        Public isLayerFrozen As Boolean = False
        Public isLayerLocked As Boolean = False

        Public Sub New()
        End Sub
        Public Sub New(ByVal _name As String, Optional ByVal _acadColor As Integer = 7)
            name = _name : acadColor = _acadColor
        End Sub
        Public Function isVisible() As Boolean
            Return isLayerON And Not isLayerFrozen
        End Function
    End Class

    ''' <summary>
    ''' Properties every entity shares. color is an AutoCAD colour index as text; "ByLayer" (or 256)
    ''' takes the layer's colour.
    ''' </summary>
    Public Class sEntityGeneric
        ''' <summary>
        ''' "ByLayer" gives Val 0, which is outside 1 to 255, so resolveAciColor falls through to
        ''' the layer's colour. "0", "256" and any text that doesn't start with a number do the
        ''' same.
        ''' </summary>
        Public color As String = "ByLayer"
        Public layer As String = "0"
        ''' <summary>
        ''' A negative value means makePen takes the layer's lineweight. A positive value is in
        ''' hundredths of a millimetre.
        ''' </summary>
        Public lineWeight As Integer = -1
        Public lineType As String = "ByLayer"
        Public lineTypeScale As Double = 1
        Public exportToDXF As Boolean = True

        ''' <summary>
        ''' The base draw, move and rotate do nothing, and the base boundPoints returns an empty
        ''' list. A subclass that doesn't override them is invisible, stays in place and adds
        ''' nothing to extents.
        ''' </summary>
        Public Overridable Sub draw(ByVal surf As Graphics, ByVal st As classDisplayState, ByVal ents As classEntitiesCollection)
        End Sub
        Public Overridable Sub move(ByVal dx As Double, ByVal dy As Double, Optional ByVal dz As Double = 0)
        End Sub
        ''' <summary>Counter-clockwise rotation in degrees about a point.</summary>
        Public Overridable Sub rotate(ByVal angleDeg As Double, ByVal center As sVertexType)
        End Sub
        ''' <summary>Points that bound the entity (for extents).</summary>
        Public Overridable Function boundPoints() As List(Of sVertexType)
            Return New List(Of sVertexType)
        End Function

        Protected Sub setLayerAndColor(ByVal _layer As String, ByVal _color As String)
            ' Nothing leaves the field at its default ("0" layer, "ByLayer" colour), so an
            ' optional argument passed as Nothing doesn't blank it.
            If _layer IsNot Nothing Then layer = _layer
            If _color IsNot Nothing Then color = _color
        End Sub

        Friend Function resolveColor(ByVal ents As classEntitiesCollection) As System.Drawing.Color
            Return resolveAciColor(color, layer, ents)
        End Function

        Friend Shared Function resolveAciColor(ByVal col As String, ByVal lay As String, ByVal ents As classEntitiesCollection) As System.Drawing.Color
            ' Val reads the leading number of the text. A colour outside 1 to 255 ("ByLayer", "0",
            ' "256") takes the layer's index, and with no collection or no such layer it falls
            ' back to 7, which aciToColor draws black. Example: "3" gives green directly;
            ' "ByLayer" on a layer with acadColor 1 gives red.
            Dim idx As Integer = CInt(Val(col))
            If idx < 1 Or idx > 255 Then
                idx = 7
                If ents IsNot Nothing Then
                    Dim l = ents.getLayer(lay)
                    If l IsNot Nothing Then idx = l.acadColor
                End If
            End If
            Return aciToColor(idx)
        End Function

        ''' <summary>
        ''' Pixels per drawing unit of the surface (from its transform, so images exported at
        ''' another scale than the view get the same line widths), else the view's scale.
        ''' </summary>
        Friend Shared Function pixelScale(ByVal surf As Graphics, ByVal st As classDisplayState) As Double
            ' The x-axis scale of the surface transform is the length of its first row (m11, m12),
            ' which rotation doesn't change. Example: a transform that scales by 4 and rotates 30
            ' degrees has elements 3.46 and 2, length 4.
            If surf IsNot Nothing Then
                Using m = surf.Transform
                    Dim el = m.Elements
                    Dim s As Double = Math.Sqrt(CDbl(el(0)) * el(0) + CDbl(el(1)) * el(1))
                    If s > 0 Then Return s
                End Using
            End If
            ' With no surface, or a zero transform scale, the view's textscale is used. A missing
            ' state or a value of 0 or below gives 1.
            Return If(st Is Nothing OrElse st.textscale <= 0, 1, st.textscale)
        End Function

        Friend Function makePen(ByVal st As classDisplayState, ByVal ents As classEntitiesCollection, Optional ByVal surf As Graphics = Nothing) As Pen
            ' The pen width is worked out in pixels and divided by the surface scale. It is
            ' therefore stored in world units and still renders at the same pixel width at any
            ' zoom.
            Dim sc As Double = pixelScale(surf, st)
            Dim lw As Integer = lineWeight
            ' A negative own weight defers to the layer. With no collection or no such layer it
            ' stays negative, which gives 1 pixel below.
            If lw < 0 And ents IsNot Nothing Then
                Dim l = ents.getLayer(layer)
                If l IsNot Nothing Then lw = l.lineWeight
            End If
            ' Hundredths of a millimetre map at 25 per pixel, with a 1 pixel minimum. Example: 50
            ' gives 2 pixels, and 13 gives 0.52, raised to 1. At a surface scale of 4 pixels per
            ' unit, the 2 pixel pen is 0.5 units wide.
            Dim px As Double = If(lw > 0, Math.Max(1, lw / 25.0), 1)
            Dim p As New Pen(resolveColor(ents), CSng(px / sc))
            Dim lt As String = lineType
            ' Nothing or "ByLayer" in any letter case takes the layer's linetype. Only names
            ' containing DASH or HIDDEN get GDI's dash style; every other linetype draws solid.
            If (lt Is Nothing OrElse lt.ToUpper = "BYLAYER") And ents IsNot Nothing Then
                Dim l = ents.getLayer(layer)
                If l IsNot Nothing Then lt = l.linetype
            End If
            If lt IsNot Nothing AndAlso (lt.ToUpper.Contains("DASH") Or lt.ToUpper.Contains("HIDDEN")) Then p.DashStyle = DashStyle.Dash
            Return p
        End Function

        ''' <summary>RGB of an AutoCAD colour index (7 is drawn black on the white sheet).</summary>
        Public Shared Function aciToColor(ByVal idx As Integer) As System.Drawing.Color
            ' Indexes 1 to 6, 8 and 9 are fixed colours. 7 is not listed, so it falls to Case Else
            ' and returns black, as does any index outside 1 to 255.
            Select Case idx
                Case 1 : Return System.Drawing.Color.FromArgb(255, 0, 0)
                Case 2 : Return System.Drawing.Color.FromArgb(255, 255, 0)
                Case 3 : Return System.Drawing.Color.FromArgb(0, 255, 0)
                Case 4 : Return System.Drawing.Color.FromArgb(0, 255, 255)
                Case 5 : Return System.Drawing.Color.FromArgb(0, 0, 255)
                Case 6 : Return System.Drawing.Color.FromArgb(255, 0, 255)
                Case 8 : Return System.Drawing.Color.FromArgb(128, 128, 128)
                Case 9 : Return System.Drawing.Color.FromArgb(192, 192, 192)
                Case 10 To 249
                    ' For 10 to 249, the tens set the hue in 15 degree steps (10 to 19 hue 0, 20
                    ' to 29 hue 15, up to 345). The units digit halved picks one of five
                    ' brightness levels, and odd indexes get half saturation. Example: 10 is (255,
                    ' 0, 0); 11 is hsv(0, 0.5, 1) = (255, 128, 128); 18 has shade 4, brightness
                    ' 0.15.
                    Dim hue As Double = ((idx \ 10) - 1) * 15
                    Dim shade As Integer = (idx Mod 10) \ 2
                    Dim pastel As Boolean = (idx Mod 2) = 1
                    Dim v As Double = {1.0, 0.65, 0.5, 0.3, 0.15}(shade)
                    Dim c = hsvToColor(hue, If(pastel, 0.5, 1.0), v)
                    Return c
                Case 250 To 255
                    ' 250 to 255 are six grey steps, running from dark grey to white.
                    Dim g As Integer = {51, 91, 132, 173, 214, 255}(idx - 250)
                    Return System.Drawing.Color.FromArgb(g, g, g)
                Case Else
                    Return System.Drawing.Color.Black
            End Select
        End Function

        Private Shared Function hsvToColor(ByVal h As Double, ByVal s As Double, ByVal v As Double) As System.Drawing.Color
            ' hi is the 60 degree sector of the hue and f the fraction within it. p is the lowest
            ' channel, and q and t are the falling and rising channels of that sector. Example: h
            ' 90, s 1, v 1 gives hi 1 and f 0.5, so q = 0.5 and the colour is (128, 255, 0).
            Dim hi As Integer = CInt(Math.Floor(h / 60)) Mod 6
            Dim f As Double = h / 60 - Math.Floor(h / 60)
            Dim p = v * (1 - s), q = v * (1 - f * s), t = v * (1 - (1 - f) * s)
            Dim r, g, b As Double
            Select Case hi
                Case 0 : r = v : g = t : b = p
                Case 1 : r = q : g = v : b = p
                Case 2 : r = p : g = v : b = t
                Case 3 : r = p : g = q : b = v
                Case 4 : r = t : g = p : b = v
                Case Else : r = v : g = p : b = q
            End Select
            ' CInt rounds halves to even, so 0.5 * 255 = 127.5 becomes 128.
            Return System.Drawing.Color.FromArgb(CInt(r * 255), CInt(g * 255), CInt(b * 255))
        End Function

        ''' <summary>Nearest AutoCAD colour index of an RGB colour.</summary>
        Public Shared Function closestAci(ByVal c As System.Drawing.Color) As Integer
            ' Every index is tried by squared RGB distance. Index 7 is skipped, so pure white
            ' matches 255 exactly and black matches a dark entry instead of 7. On a tie the lower
            ' index wins, because only a strictly smaller distance replaces the best.
            Dim best As Integer = 7, bestD As Double = Double.MaxValue
            For i = 1 To 255
                If i = 7 Then Continue For
                Dim a = aciToColor(i)
                Dim d As Double = (CInt(a.R) - c.R) ^ 2 + (CInt(a.G) - c.G) ^ 2 + (CInt(a.B) - c.B) ^ 2
                If d < bestD Then bestD = d : best = i
            Next
            Return best
        End Function
    End Class

    ''' <summary>A straight segment from vertex(0) to vertex(1).</summary>
    Public Class slineType
        Inherits sEntityGeneric
        ''' <summary>
        ''' A line always has exactly two vertices; every method here reads vertex(0) and vertex(1)
        ''' directly.
        ''' </summary>
        Public vertex() As sVertexType = {New sVertexType, New sVertexType}

        Public Sub New()
        End Sub
        Public Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, Optional ByVal _layer As String = "0", Optional ByVal _color As String = "ByLayer")
            ' Points built from plain coordinates get z = 0.
            vertex = {New sVertexType(x1, y1), New sVertexType(x2, y2)}
            setLayerAndColor(_layer, _color)
        End Sub
        Public Sub New(ByVal v1 As sVertexType, ByVal v2 As sVertexType, Optional ByVal _layer As String = "0", Optional ByVal _color As String = "ByLayer")
            ' Both points are cloned, so the line never shares vertex objects with the caller. A
            ' polyline vertex passed in goes through the base clone and loses its bulge.
            vertex = {v1.clone, v2.clone}
            setLayerAndColor(_layer, _color)
        End Sub

        Public Sub setFromPoints(ByVal v1 As sVertexType, ByVal v2 As sVertexType)
            vertex = {v1.clone, v2.clone}
        End Sub

        Public Function length() As Double
            Return vertex(0).distanceToVertex(vertex(1))
        End Function

        Public Function getMidPoint() As sVertexType
            Return getPointAtDistanceFraction(0.5)
        End Function

        Public Function getPointAtDistanceFraction(ByVal f As Double) As sVertexType
            ' f is not clamped: 0 gives vertex(0), 1 gives vertex(1), and other values extend the
            ' line. z is interpolated as well. Example: (0, 0)-(10, 4) at f 0.25 gives (2.5, 1).
            Return New sVertexType(vertex(0).x + (vertex(1).x - vertex(0).x) * f,
                                   vertex(0).y + (vertex(1).y - vertex(0).y) * f,
                                   vertex(0).z + (vertex(1).z - vertex(0).z) * f)
        End Function

        Friend Function copyProps(Of T As sEntityGeneric)(ByVal target As T) As T
            ' Copies every style field and leaves geometry alone. It returns the target so a New
            ' expression can be wrapped in one call.
            target.color = color : target.layer = layer : target.lineWeight = lineWeight
            target.lineType = lineType : target.lineTypeScale = lineTypeScale : target.exportToDXF = exportToDXF
            Return target
        End Function

        ''' <summary>The parallel line at distance d, to the right of the direction for d &gt; 0 (as the beam and sheet outlines offset their flanges inwards).</summary>
        Public Function calcOffset(ByVal d As Double) As slineType
            ' A zero-length line has no direction, so a styled copy of itself is returned
            ' unchanged.
            Dim l = length()
            If l = 0 Then Return copyProps(New slineType(vertex(0), vertex(1)))
            ' (nx, ny) is the unit direction turned a quarter clockwise, times d, i.e. the
            ' right-hand normal. Example: (0, 0)-(10, 0) with d 2 gives nx 0 and ny -2, so the
            ' offset line is (0, -2)-(10, -2), below a line drawn left to right.
            Dim nx = (vertex(1).y - vertex(0).y) / l * d
            Dim ny = -(vertex(1).x - vertex(0).x) / l * d
            Return copyProps(New slineType(vertex(0).x + nx, vertex(0).y + ny, vertex(1).x + nx, vertex(1).y + ny, layer, color))
        End Function

        ''' <summary>Intersection of the two infinite lines, Nothing when parallel.</summary>
        Public Function calcIntersectionWithLine(ByVal other As slineType) As sVertexType
            Dim t As Double, u As Double
            ' t is the fraction along this line, so the point returned may lie outside both
            ' segments.
            If Not intersectParams(other, t, u) Then Return Nothing
            Return getPointAtDistanceFraction(t)
        End Function

        ''' <summary>
        ''' Intersection that lies on both segments (ends included when includeEnds), rounded to the
        ''' given decimals; Nothing otherwise.
        ''' </summary>
        Public Function calcIntersectionWithLineContained(ByVal other As slineType, Optional ByVal includeEnds As Boolean = True, Optional ByVal decimals As Integer = 6) As sVertexType
            Dim t As Double, u As Double
            If Not intersectParams(other, t, u) Then Return Nothing
            ' The tolerance is 10 to the power of -decimals, e.g. 1e-6 for 6. With includeEnds, t
            ' and u may run from -1e-6 to 1 + 1e-6. Without it they must lie strictly within 1e-6
            ' to 1 - 1e-6, so segments meeting at an end are rejected.
            Dim eps As Double = 10 ^ (-decimals)
            Dim lo As Double = If(includeEnds, -eps, eps), hi As Double = If(includeEnds, 1 + eps, 1 - eps)
            If t < lo Or t > hi Or u < lo Or u > hi Then Return Nothing
            Dim p = getPointAtDistanceFraction(t)
            ' Only x and y are rounded; z keeps its interpolated value.
            p.x = Math.Round(p.x, decimals) : p.y = Math.Round(p.y, decimals)
            Return p
        End Function

        Friend Function intersectParams(ByVal other As slineType, ByRef t As Double, ByRef u As Double) As Boolean
            ' Solves p + t·r = q + u·s with 2D cross products. den = r × s is zero for parallel or
            ' collinear lines, and it is compared with 1e-12 absolutely, so its size grows with
            ' both segment lengths. Example: (0, 0)-(2, 0) against (1, -1)-(1, 1): r (2, 0), s (0,
            ' 2), den 4, t 0.5, u 0.5, meeting at (1, 0).
            Dim p = vertex(0), r1 = vertex(1), q = other.vertex(0), s1 = other.vertex(1)
            Dim rx = r1.x - p.x, ry = r1.y - p.y, sx = s1.x - q.x, sy = s1.y - q.y
            Dim den = rx * sy - ry * sx
            If Math.Abs(den) < 0.000000000001 Then Return False
            t = ((q.x - p.x) * sy - (q.y - p.y) * sx) / den
            u = ((q.x - p.x) * ry - (q.y - p.y) * rx) / den
            Return True
        End Function

        ''' <summary>This line cut (or stretched) so that it runs from line a to line b.</summary>
        Public Function calcExtendToMeetLines(ByVal a As slineType, ByVal b As slineType) As slineType
            ' Each end is replaced by the point where this infinite line meets a or b, so the
            ' result can be shorter or longer than the original. A bounding line that is parallel
            ' leaves that end unchanged. p1 always comes from a and p2 from b, whatever their
            ' order along the line.
            Dim p1 = calcIntersectionWithLine(a)
            Dim p2 = calcIntersectionWithLine(b)
            If p1 Is Nothing Then p1 = vertex(0)
            If p2 Is Nothing Then p2 = vertex(1)
            Return copyProps(New slineType(p1, p2, layer, color))
        End Function

        ''' <summary>
        ''' The rectangle swept by moving the line by d to its left (negative: right); with bothSides
        ''' it is centred on the line, and closed closes the polyline.
        ''' </summary>
        Public Function extrude(ByVal d As Double, Optional ByVal closed As Boolean = True, Optional ByVal bothSides As Boolean = False) As sPolylineType
            Dim a As slineType, b As slineType
            If bothSides Then
                ' Centred: half the width is offset to the right (positive) and half to the left.
                a = calcOffset(d / 2) : b = calcOffset(-d / 2)
            Else
                ' One-sided: the line itself is one long edge and its copy moved left by d is the
                ' other, so a negative d puts the rectangle on the right.
                a = copyProps(New slineType(vertex(0), vertex(1), layer, color)) : b = calcOffset(-d)
            End If
            Dim pl As New sPolylineType(layer, color)
            ' The order a0, a1, b1, b0 walks along one side and back along the other, so the
            ' outline doesn't cross itself. Example: (0, 0)-(10, 0) with d 2 gives (0, 0), (10,
            ' 0), (10, 2), (0, 2).
            pl.addVertex(a.vertex(0)) : pl.addVertex(a.vertex(1))
            pl.addVertex(b.vertex(1)) : pl.addVertex(b.vertex(0))
            pl.closed = closed
            pl.lineWeight = lineWeight
            Return pl
        End Function

        ''' <summary>A closed arrowhead triangle at vertex(1) of the given size and half-angle (degrees).</summary>
        Public Function getArrowHead(ByVal size As Double, Optional ByVal halfAngleDeg As Double = 20, Optional ByVal atEnd As Boolean = True) As sPolylineType
            ' atEnd False puts the tip at vertex(0), so the head points back towards the start.
            Dim tip = If(atEnd, vertex(1), vertex(0)), tail = If(atEnd, vertex(0), vertex(1))
            ' az is the azimuth from the tip back along the line, so the base corners lie behind
            ' the tip on the line's side.
            Dim az = tip.ThemBproper(tail).angle
            ' The result is an sHatchType returned as an sPolylineType, filled solid. Its fill
            ' colour is the line's colour text, so "ByLayer" resolves through the layer when it is
            ' drawn.
            Dim pl As New sHatchType(layer, color)
            pl.isSolid = True
            pl.addVertex(tip)
            ' The base corners lie at azimuths az - halfAngleDeg / 2 and az + halfAngleDeg / 2, at
            ' the given size from the tip, so the angle between the two sides at the tip equals
            ' halfAngleDeg. Example: az 270, halfAngleDeg 30, size 1 puts the corners at azimuths
            ' 255 and 285.
            pl.addVertex(tip.themA_deg(az - halfAngleDeg / 2, size))
            pl.addVertex(tip.themA_deg(az + halfAngleDeg / 2, size))
            pl.closed = True
            pl.fillColor = color
            Return pl
        End Function

        Public Overrides Sub draw(ByVal surf As Graphics, ByVal st As classDisplayState, ByVal ents As classEntitiesCollection)
            ' makePen runs on every draw, so changes to layer colour, weight or linetype show on
            ' the next draw. Using disposes the GDI pen.
            Using p = makePen(st, ents, surf)
                surf.DrawLine(p, vertex(0).toPointF, vertex(1).toPointF)
            End Using
        End Sub
        Public Overrides Sub move(ByVal dx As Double, ByVal dy As Double, Optional ByVal dz As Double = 0)
            ' The line's own vertex objects are moved in place.
            For Each v In vertex : v.move(dx, dy, dz) : Next
        End Sub
        Public Overrides Sub rotate(ByVal angleDeg As Double, ByVal center As sVertexType)
            For Each v In vertex : v.rotateDeg(angleDeg, center) : Next
        End Sub
        Public Overrides Function boundPoints() As List(Of sVertexType)
            ' A new list holding the same vertex objects, so changing a returned point moves the
            ' line.
            Return New List(Of sVertexType)(vertex)
        End Function
    End Class

    ''' <summary>A polyline of vertices with bulges (arc segments), open or closed.</summary>
    Public Class sPolylineType
        Inherits sEntityGeneric
        ''' <summary>
        ''' The polyline owns these vertices: both addVertex overloads store new objects rather than
        ''' the caller's.
        ''' </summary>
        Public vertex As New List(Of sPolylineVertexType)
        ''' <summary>
        ''' closed adds the last-to-first segment in segmentCount, getDrawPath and splitByLine.
        ''' signedArea and containsVertex always treat the vertices as a ring.
        ''' </summary>
        Public closed As Boolean
        ''' <summary>
        ''' Elevation is only carried over by newLike in this class.
        ''' </summary>
        Public elevation As Double

        Public Sub New()
        End Sub
        Public Sub New(ByVal _layer As String, Optional ByVal _color As String = "ByLayer")
            setLayerAndColor(_layer, _color)
        End Sub

        Public Function maxVertex() As Integer
            ' Returns -1 for an empty polyline.
            Return vertex.Count - 1
        End Function

        Public Function addVertex(ByVal v As sVertexType) As sPolylineVertexType
            ' Cloning through the derived type keeps the bulge, and a plain point is wrapped with
            ' bulge 0. The stored object is returned, so the caller can set its bulge afterwards.
            Dim pv As sPolylineVertexType = If(TypeOf v Is sPolylineVertexType, DirectCast(v, sPolylineVertexType).clone, New sPolylineVertexType(v))
            vertex.Add(pv)
            Return pv
        End Function
        Public Function addVertex(ByVal _x As Double, ByVal _y As Double, Optional ByVal _z As Double = 0, Optional ByVal _bulge As Double = 0) As sPolylineVertexType
            Dim pv As New sPolylineVertexType(_x, _y, _z) With {.bulge = _bulge}
            vertex.Add(pv)
            Return pv
        End Function
        Public Sub addVertexArray(ByVal verts As IEnumerable(Of sVertexType))
            If verts Is Nothing Then Exit Sub
            ' ToList snapshots the input first, so passing this polyline's own vertex list doesn't
            ' extend the list being enumerated. Nothing adds nothing.
            For Each v In verts.ToList
                addVertex(v)
            Next
        End Sub

        Public Function getLastVertex() As sPolylineVertexType
            ' Returns Nothing for an empty polyline instead of throwing.
            If vertex.Count = 0 Then Return Nothing
            Return vertex(vertex.Count - 1)
        End Function

        ''' <summary>Segment i, from vertex i to vertex i+1 (to vertex 0 for the closing segment).</summary>
        Public Function getSegmentFromIndex(ByVal i As Integer) As slineType
            ' An index past the last vertex wraps to 0, so i = maxVertex gives the closing segment
            ' even on an open polyline; callers bound i with segmentCount. The slineType clones
            ' the vertices as plain points, so the segment is the straight chord and the bulge is
            ' ignored.
            Dim j As Integer = If(i + 1 > maxVertex(), 0, i + 1)
            Return New slineType(vertex(i), vertex(j), layer, color)
        End Function

        Private Function segmentCount() As Integer
            ' Fewer than two vertices give no segments. Otherwise an open polyline has n - 1
            ' segments and a closed one n; four vertices give 3 or 4.
            If vertex.Count < 2 Then Return 0
            Return If(closed, vertex.Count, vertex.Count - 1)
        End Function

        Public Sub reverse()
            ' a bulge belongs to the segment that starts at its vertex: it moves one place and changes sign
            Dim n = vertex.Count
            If n = 0 Then Exit Sub
            ' The bulges are saved before reversing because each must move to the vertex that
            ' starts the same segment afterwards.
            Dim bulges = vertex.Select(Function(v) v.bulge).ToList
            vertex.Reverse()
            For i = 0 To n - 1
                ' New vertex i starts the segment that old vertex n-2-i started. The sign flips
                ' because the arc is now walked the other way. Example: open, n 3, bulges b0 b1
                ' b2: the new order v2 v1 v0 gets -b1, -b0, 0. Closed, the last gets -b2, from the
                ' closing segment v2-v0, now v0-v2.
                Dim src As Integer = n - 2 - i
                If src < 0 Then src = If(closed, n - 1, -1)
                vertex(i).bulge = If(src >= 0, -bulges(src), 0)
            Next
        End Sub

        Public Function calcVertexAverage() As sVertexType
            ' This is the plain mean of the vertices, not the area centroid. An empty polyline
            ' gives the origin.
            Dim r As New sVertexType
            If vertex.Count = 0 Then Return r
            For Each v In vertex
                r.x += v.x : r.y += v.y : r.z += v.z
            Next
            r.x /= vertex.Count : r.y /= vertex.Count : r.z /= vertex.Count
            Return r
        End Function

        ''' <summary>Signed area (positive when the vertices run counter-clockwise).</summary>
        Public Function signedArea() As Double
            ' Shoelace sum over the ring, including the last-to-first edge whether or not closed
            ' is set; bulges are ignored. Example: (0, 0), (1, 0), (1, 1), (0, 1) gives +1, and
            ' the reverse order gives -1. Fewer than three vertices give 0.
            Dim a As Double = 0
            For i = 0 To vertex.Count - 1
                Dim j = (i + 1) Mod vertex.Count
                a += vertex(i).x * vertex(j).y - vertex(j).x * vertex(i).y
            Next
            Return a / 2
        End Function

        Public Function isClockwise() As Boolean
            ' A zero area counts as not clockwise.
            Return signedArea() < 0
        End Function

        ''' <summary>Point in polygon (even-odd rule) over the closed vertex ring.</summary>
        Public Function containsVertex(ByVal p As sVertexType) As Boolean
            Dim inside As Boolean = False
            Dim n = vertex.Count
            ' Fewer than three vertices enclose nothing, so every point is outside.
            If n < 3 Then Return False
            Dim j = n - 1
            For i = 0 To n - 1
                Dim vi = vertex(i), vj = vertex(j)
                ' Casts a ray towards +X. An edge counts when one end is strictly above p and the
                ' other isn't, and the crossing lies right of p; each count flips inside. That
                ' test also keeps vj.y - vi.y nonzero in the division. Example: unit square, p
                ' (0.5, 0.5): only the edge x = 1 counts, so inside. A point exactly on an edge
                ' may go either way. Bulges are ignored.
                If ((vi.y > p.y) <> (vj.y > p.y)) AndAlso (p.x < (vj.x - vi.x) * (p.y - vi.y) / (vj.y - vi.y) + vi.x) Then inside = Not inside
                j = i
            Next
            Return inside
        End Function

        ''' <summary>The points where the (infinite) line crosses the polyline segments, in segment order.</summary>
        Public Function calcIntersectPointsWithLine(ByVal line As slineType) As List(Of sVertexType)
            Dim res As New List(Of sVertexType)
            ' t may go 1e-9 past either end so crossings at shared vertices aren't lost. u is
            ' unrestricted, so the line acts as infinite. A point within 1e-9 of the previous one
            ' is skipped, so a line through a vertex gives it once instead of once per adjacent
            ' segment.
            For i = 0 To segmentCount() - 1
                Dim sg = getSegmentFromIndex(i)
                Dim t As Double, u As Double
                If sg.intersectParams(line, t, u) Then
                    If t >= -0.000000001 And t <= 1 + 0.000000001 Then
                        Dim p = sg.getPointAtDistanceFraction(t)
                        If res.Count = 0 OrElse Not res(res.Count - 1).checkCoincidence(p, 0.000000001) Then res.Add(p)
                    End If
                End If
            Next
            Return res
        End Function

        ''' <summary>
        ''' Splits by the (infinite) line. An open polyline gives its pieces in order; a closed one
        ''' gives the closed part right of the line's direction first, then the part left of it.
        ''' </summary>
        Public Function splitByLine(ByVal line As slineType) As List(Of sPolylineType)
            ' Example, closed square (0, 0), (10, 0), (10, 10), (0, 10) cut by (0, 5)-(10, 5). The
            ' right-hand ring (0, 5), (0, 0), (10, 0), (10, 5) comes first. The left-hand ring
            ' (10, 5), (10, 10), (0, 10), (0, 5) comes second.
            Dim res As New List(Of sPolylineType)
            ' cur collects the current piece. Each crossing ends it at the crossing point and
            ' starts the next piece at that same point.
            Dim cur As sPolylineType = newLike()
            ' An empty polyline gives a list with one empty polyline.
            If vertex.Count = 0 Then res.Add(cur) : Return res
            cur.addVertex(vertex(0))
            Dim pieces As New List(Of sPolylineType)
            Dim a = line.vertex(0), b = line.vertex(1)
            ' Side is the cross product (b - a) × (v - a): positive left of the line's direction,
            ' negative right, 0 on it. Example: line (0, 0)-(10, 0) and v (5, 2) give 10 * 2 - 0 =
            ' 20, so v is on the left.
            Dim Side = Function(v As sVertexType) (b.x - a.x) * (v.y - a.y) - (b.y - a.y) * (v.x - a.x)
            For i = 0 To segmentCount() - 1
                Dim sg = getSegmentFromIndex(i)
                ' A vertex on the line counts as right of it, so an outline that meets the line at a vertex (the toe of
                ' a slope on a layer top) is cut there once.
                Dim s0 = Side(sg.vertex(0)), s1 = Side(sg.vertex(1))
                If (s0 > 0) <> (s1 > 0) Then
                    ' Side varies linearly along the segment, so it reaches 0 at fraction s0 / (s0
                    ' - s1). Example: s0 2 and s1 -1 give 2/3. The denominator can't be zero,
                    ' since exactly one of the two values is positive.
                    Dim p = sg.getPointAtDistanceFraction(s0 / (s0 - s1))
                    cur.addVertex(p)
                    pieces.Add(cur)
                    cur = newLike()
                    cur.addVertex(p)
                End If
                Dim nextV = vertex(If(i + 1 > maxVertex(), 0, i + 1))
                ' For the closing segment vertex 0 is added, so the last piece ends where the
                ' first began, which the join below relies on.
                If Not (closed And i = segmentCount() - 1) Then cur.addVertex(nextV) Else cur.addVertex(vertex(0))
            Next
            pieces.Add(cur)
            ' An open polyline returns its pieces in order along it, alternating sides at each
            ' crossing.
            If Not closed Then
                Return pieces
            End If
            ' closed: join the last piece with the first (they meet at vertex 0), then group by side
            If pieces.Count = 1 Then
                ' With no crossing there is one piece, and the whole ring is returned as a single
                ' closed polyline.
                Dim only = newLike() : only.addVertexArray(vertex) : only.closed = True
                res.Add(only) : Return res
            End If
            Dim first = pieces(0), last = pieces(pieces.Count - 1)
            ' The last piece ends at vertex 0 and the first starts there. Dropping that duplicate
            ' end and appending the first piece makes one piece through vertex 0, and the first
            ' piece is then removed.
            last.vertex.RemoveAt(last.vertex.Count - 1)
            last.vertex.AddRange(first.vertex)
            pieces.RemoveAt(0)
            Dim sideA = newLike(), sideB = newLike()
            For Each pc In pieces
                ' Both ends of a piece lie on the line, so its side is judged at its middle
                ' vertex. A two-vertex piece is judged at the midpoint of its two points instead.
                Dim m = pc.vertex(pc.vertex.Count \ 2)
                If pc.vertex.Count = 2 Then m = New sPolylineVertexType(New sVertexType((pc.vertex(0).x + pc.vertex(1).x) / 2, (pc.vertex(0).y + pc.vertex(1).y) / 2))
                ' Left (Side > 0) goes to sideA and everything else to sideB. Every piece on one
                ' side is appended to the same ring, so the result has at most two polygons, each
                ' possibly made of several parts joined along the line.
                Dim target = If(Side(m) > 0, sideA, sideB)
                target.addVertexArray(pc.vertex)
            Next
            ' the part right of the line's direction comes first (below a line drawn left to right)
            For Each s In {sideB, sideA}
                ' drop consecutive duplicates
                For i = s.vertex.Count - 1 To 1 Step -1
                    ' The loop runs backwards so RemoveAt doesn't shift indexes still to be
                    ' visited. Adjacent pieces share their crossing points, and these duplicates
                    ' are removed within 1e-9.
                    If s.vertex(i).checkCoincidence(s.vertex(i - 1), 0.000000001) Then s.vertex.RemoveAt(i)
                Next
                ' A last vertex equal to the first is dropped, since the closed flag already
                ' supplies the closing edge.
                If s.vertex.Count > 1 AndAlso s.vertex(0).checkCoincidence(s.vertex(s.vertex.Count - 1), 0.000000001) Then s.vertex.RemoveAt(s.vertex.Count - 1)
                s.closed = True
                ' A side with no vertices adds nothing, so the list may hold fewer than two
                ' polygons.
                If s.vertex.Count > 0 Then res.Add(s)
            Next
            Return res
        End Function

        ''' <summary>
        ''' The part of this closed polyline below the surface polyline (a polyline running left to
        ''' right). Nothing when no part lies below.
        ''' </summary>
        Public Function cutBySurfaceLine(ByVal surface As sPolylineType) As sPolylineType
            ' With no usable surface this same object is returned, not a copy.
            If surface Is Nothing OrElse surface.vertex.Count < 2 Then Return Me
            Dim res = newLike()
            res.closed = True
            Dim n = vertex.Count
            For i = 0 To n - 1
                Dim a = vertex(i), b = vertex((i + 1) Mod n)
                ' A vertex at or below the surface height at its x is kept. Vertices beyond either
                ' end of the surface are compared with that end's height.
                Dim aBelow = a.y <= surfaceY(surface, a.x)
                If aBelow Then res.addVertex(a)
                ' An open polyline has no edge from its last vertex back to the first.
                If Not closed And i = n - 1 Then Exit For
                ' crossings of segment a-b with the surface
                Dim seg As New slineType(a, b)
                Dim cuts As New List(Of KeyValuePair(Of Double, sVertexType))
                For j = 0 To surface.vertex.Count - 2
                    Dim t As Double, u As Double
                    ' Crossings must lie strictly inside this edge (its ends are handled by the
                    ' below test) and anywhere on a surface segment, ends included. Surface
                    ' segments run j to j+1 only, without wrapping. Sorting by t adds them in
                    ' walking order.
                    If seg.intersectParams(surface.getSegmentFromIndex(j), t, u) AndAlso t > 0 AndAlso t < 1 AndAlso u >= 0 AndAlso u <= 1 Then
                        cuts.Add(New KeyValuePair(Of Double, sVertexType)(t, seg.getPointAtDistanceFraction(t)))
                    End If
                Next
                For Each c In cuts.OrderBy(Function(k) k.Key)
                    res.addVertex(c.Value)
                Next
            Next
            ' add the surface vertices that lie inside this polygon, so the cut follows the surface
            If res.vertex.Count = 0 Then Return Nothing
            Dim withSurface = newLike()
            withSurface.closed = True
            For i = 0 To res.vertex.Count - 1
                withSurface.addVertex(res.vertex(i))
                Dim a = res.vertex(i), b = res.vertex((i + 1) Mod res.vertex.Count)
                ' Two consecutive result vertices that both lie on the surface (within 1e-6) mark
                ' an edge running along it. Surface vertices strictly between their x values and
                ' inside this polygon are inserted in the direction a to b, so the cut follows the
                ' surface's bends. Example: cut points at x 2 and 8 with a surface vertex at x 5
                ' inside give 2, 5, 8.
                If Math.Abs(a.y - surfaceY(surface, a.x)) < 0.000001 And Math.Abs(b.y - surfaceY(surface, b.x)) < 0.000001 Then
                    Dim inner = surface.vertex.Where(Function(sv) sv.x > Math.Min(a.x, b.x) And sv.x < Math.Max(a.x, b.x) And containsVertex(sv)).ToList
                    If b.x < a.x Then inner = inner.OrderByDescending(Function(sv) sv.x).ToList Else inner = inner.OrderBy(Function(sv) sv.x).ToList
                    For Each sv In inner : withSurface.addVertex(sv) : Next
                End If
            Next
            Return withSurface
        End Function

        Private Shared Function surfaceY(ByVal surface As sPolylineType, ByVal xx As Double) As Double
            Dim v = surface.vertex
            ' Height of the surface at xx: the first height left of the surface, linear
            ' interpolation within a segment, the last height right of it. The lookup takes the
            ' first vertex whose x is at least xx, so vertices must run by increasing x. Example:
            ' surface (0, 0), (10, 5): x 4 gives 2, x -3 gives 0, x 12 gives 5.
            If xx <= v(0).x Then Return v(0).y
            For i = 0 To v.Count - 2
                If xx <= v(i + 1).x Then
                    If v(i + 1).x = v(i).x Then Return Math.Max(v(i).y, v(i + 1).y)
                    Return v(i).y + (v(i + 1).y - v(i).y) * (xx - v(i).x) / (v(i + 1).x - v(i).x)
                End If
            Next
            Return v(v.Count - 1).y
        End Function

        ''' <summary>The polyline moved by d to the right of its direction (negative: left), corners mitred.</summary>
        Public Function calcOffset(ByVal d As Double) As sPolylineType
            ' The result keeps closed and the style fields but gets new vertices.
            Dim res = newLike()
            res.closed = closed
            Dim n = vertex.Count
            ' With fewer than two vertices there is no direction, so the vertices are copied
            ' unmoved.
            If n < 2 Then res.addVertexArray(vertex) : Return res
            Dim segs As New List(Of slineType)
            For i = 0 To segmentCount() - 1
                ' Each segment is offset on its own by the slineType rule, to the right for
                ' positive d. Bulged segments are offset as straight chords.
                segs.Add(getSegmentFromIndex(i).calcOffset(d))
            Next
            For i = 0 To n - 1
                Dim prevSeg As slineType = Nothing, nextSeg As slineType = Nothing
                If i < segs.Count Then nextSeg = segs(i)
                ' Vertex 0 of a closed polyline takes the closing segment as its previous one. On
                ' an open polyline the first vertex has no previous segment and the last has no
                ' next, since segs holds n - 1 entries.
                If i > 0 Then prevSeg = segs(i - 1) Else If closed Then prevSeg = segs(segs.Count - 1)
                Dim p As sVertexType
                If prevSeg Is Nothing Then
                    p = nextSeg.vertex(0)
                ElseIf nextSeg Is Nothing Then
                    p = prevSeg.vertex(1)
                Else
                    ' Meeting the two offset segments as infinite lines mitres the corner.
                    ' Parallel neighbours have no meeting point, so the start of the next offset
                    ' segment is used. Example: (0, 0), (10, 0), (10, 10) offset by 1 gives y = -1
                    ' and x = 11, so (0, -1), (11, -1), (11, 10).
                    p = prevSeg.calcIntersectionWithLine(nextSeg)
                    If p Is Nothing Then p = nextSeg.vertex(0)
                End If
                ' Each new vertex keeps the original vertex's bulge value.
                res.addVertex(New sPolylineVertexType(p, vertex(i).bulge))
            Next
            Return res
        End Function

        ''' <summary>Parallel hatch lines at the given azimuth and spacing, clipped to this closed polyline.</summary>
        Public Function renderLineHatch(ByVal spacing As Double, ByVal azimuthDeg As Double, ByVal hatchLayer As String) As sSimpleBlock
            Dim bl As New sSimpleBlock(hatchLayer, "ByLayer")
            ' Fewer than three vertices, or a spacing of 0 or less, give an empty block.
            If vertex.Count < 3 Or spacing <= 0 Then Return bl
            Dim c = calcVertexAverage()
            Dim r As Double = 0
            ' r is the radius, around the vertex average, of a circle holding every vertex; lines
            ' spread across it cover the shape.
            For Each v In vertex : r = Math.Max(r, c.distanceToVertex(v)) : Next
            ' Example: r 10 and spacing 3 give nLines 4, so k runs -4 to 4: nine lines at offsets
            ' -12 to 12.
            Dim nLines As Integer = CInt(Math.Ceiling(r / spacing))
            For k = -nLines To nLines
                ' mid moves across the hatch direction (azimuth + 90) by k spacings. Each line
                ' reaches 1.1 r both ways from mid along the azimuth.
                Dim mid = c.themA_deg(azimuthDeg + 90, k * spacing)
                Dim ln As New slineType(mid.themA_deg(azimuthDeg, -r * 1.1), mid.themA_deg(azimuthDeg, r * 1.1), hatchLayer, "ByLayer")
                ' Crossings are sorted along the line. By the even-odd rule, pairs 0-1, 2-3 and so
                ' on bound the stretches inside, and an odd leftover point is dropped. Crossings
                ' come from straight chords, so bulges are ignored.
                Dim pts = calcIntersectPointsWithLine(ln).OrderBy(Function(p) ln.vertex(0).distanceToVertex(p)).ToList
                For m = 0 To pts.Count - 2 Step 2
                    bl.addEntity(New slineType(pts(m), pts(m + 1), hatchLayer, "ByLayer"))
                Next
            Next
            Return bl
        End Function

        Friend Function newLike() As sPolylineType
            ' Copies layer, colour, lineweight, linetype, linetype scale, export flag and
            ' elevation, but no vertices and not closed.
            Dim p As New sPolylineType(layer, color)
            p.lineWeight = lineWeight : p.lineType = lineType : p.lineTypeScale = lineTypeScale : p.exportToDXF = exportToDXF
            p.elevation = elevation
            Return p
        End Function

        ''' <summary>The outline as world points flipped for drawing (y negated), arcs of bulged segments included.</summary>
        Friend Function getDrawPath() As GraphicsPath
            Dim gp As New GraphicsPath
            Dim n = segmentCount()
            ' A single vertex becomes a zero-length line, so the path still has a figure.
            If vertex.Count = 1 Then gp.AddLine(vertex(0).toPointF, vertex(0).toPointF)
            For i = 0 To n - 1
                Dim a = vertex(i), b = vertex(If(i + 1 > maxVertex(), 0, i + 1))
                ' A bulge below 1e-9 is treated as straight. Otherwise the arc is added as a chain
                ' of short lines, and AddLines continues the current figure so consecutive
                ' segments join.
                If Math.Abs(a.bulge) < 0.000000001 Then
                    gp.AddLine(a.toPointF, b.toPointF)
                Else
                    Dim pts = bulgePoints(a, b, a.bulge)
                    gp.AddLines(pts.Select(Function(p) p.toPointF).ToArray)
                End If
            Next
            ' For a closed polyline the segment back to vertex 0 is already in the path.
            ' CloseFigure marks the figure closed so GDI joins the corner at vertex 0 instead of
            ' leaving two line ends.
            If closed Then gp.CloseFigure()
            Return gp
        End Function

        ''' <summary>Points along the arc of a bulged segment (bulge = tan of a quarter of the included angle, positive counter-clockwise).</summary>
        Friend Shared Function bulgePoints(ByVal a As sVertexType, ByVal b As sVertexType, ByVal bulge As Double) As List(Of sVertexType)
            Dim res As New List(Of sVertexType)
            ' Included angle theta = 4 atan(bulge): bulge 1 gives pi, a half circle. A negative
            ' bulge gives a negative theta, a clockwise arc.
            Dim theta = 4 * Math.Atan(bulge)
            Dim chord = a.distanceToVertex(b)
            ' A zero-length chord has no arc; just the start point is returned.
            If chord = 0 Then res.Add(a) : Return res
            ' The radius comes from the chord and half the included angle. Example: chord 2 and
            ' bulge 1 give sin(pi / 2) = 1, so r = 1.
            Dim r = chord / (2 * Math.Sin(Math.Abs(theta) / 2))
            Dim mx = (a.x + b.x) / 2, my = (a.y + b.y) / 2
            ' h is signed. When more than a half circle is swept (|bulge| > 1), cos(theta / 2) is
            ' negative and the centre moves to the other side of the chord.
            Dim h = r * Math.Cos(theta / 2) ' distance from chord midpoint to centre
            Dim ux = (b.x - a.x) / chord, uy = (b.y - a.y) / chord
            Dim sgn = Math.Sign(bulge)
            ' (-uy, ux) is the chord direction turned left; h and the bulge's sign place the
            ' centre along it. Example: a (0, 0), b (2, 0), bulge 1: h 0, centre (1, 0). With
            ' bulge 0.5, theta ≈ 106.26 degrees, r 1.25, h 0.75, centre (1, 0.75).
            Dim cx = mx - uy * h * sgn, cy = my + ux * h * sgn
            Dim a0 = Math.Atan2(a.y - cy, a.x - cx)
            ' Steps are about 5 degrees (pi / 36), with at least 4 segments. A half circle gives
            ' 36 and a quarter arc 18.
            Dim nSeg As Integer = Math.Max(4, CInt(Math.Abs(theta) / (Math.PI / 36)))
            For k = 0 To nSeg
                ' Angles run from a's angle by theta, counter-clockwise for a positive bulge, so
                ' the last point falls on b up to rounding. The arc points have z 0.
                Dim ang = a0 + theta * k / nSeg
                res.Add(New sVertexType(cx + r * Math.Cos(ang), cy + r * Math.Sin(ang)))
            Next
            Return res
        End Function

        Public Overrides Sub draw(ByVal surf As Graphics, ByVal st As classDisplayState, ByVal ents As classEntitiesCollection)
            ' Fewer than two vertices draw nothing.
            If vertex.Count < 2 Then Exit Sub
            Using p = makePen(st, ents, surf), gp = getDrawPath()
                surf.DrawPath(p, gp)
            End Using
        End Sub
        Public Overrides Sub move(ByVal dx As Double, ByVal dy As Double, Optional ByVal dz As Double = 0)
            For Each v In vertex : v.move(dx, dy, dz) : Next
        End Sub
        Public Overrides Sub rotate(ByVal angleDeg As Double, ByVal center As sVertexType)
            For Each v In vertex : v.rotateDeg(angleDeg, center) : Next
        End Sub
        Public Overrides Function boundPoints() As List(Of sVertexType)
            ' Only the vertices are returned, so bulged arcs can extend past these extents.
            Return vertex.Cast(Of sVertexType).ToList
        End Function
    End Class

    ''' <summary>A filled area bounded by its (closed) vertex ring: solid colour or a pattern drawn as a light texture.</summary>
    Public Class sHatchType
        Inherits sPolylineType
        ''' <summary>
        ''' Only a numeric index from 1 to 255 is used for the fill. Anything else, "ByLayer"
        ''' included, falls back to the entity colour and through it to the layer.
        ''' </summary>
        Public fillColor As String = "ByLayer"
        Public isSolid As Boolean = True
        Public drawBoundary As Boolean = False
        Public pattern As String = "SOLID"
        Public textureScale As Double = 1
        Public fixedScale As Boolean = False
        ''' <summary>Opacity of the fill in the view, 0 to 255.</summary>
        Public fillAlpha As Integer = 255

        Public Sub New()
            ' Both constructors start the hatch closed, so its vertex ring always bounds an area.
            closed = True
        End Sub
        Public Sub New(ByVal _layer As String, Optional ByVal _color As String = "ByLayer")
            MyBase.New(_layer, _color)
            closed = True
        End Sub
        ''' <summary>A hatch over the outline of a polyline (its layer, colour and vertices).</summary>
        Public Sub New(ByVal outline As sPolylineType)
            MyBase.New(outline.layer, outline.color)
            lineWeight = outline.lineWeight
            ' The vertices are cloned, so the hatch and the outline don't share points. closed is
            ' forced even for an open outline.
            addVertexArray(outline.vertex)
            closed = True
        End Sub

        Public Overrides Sub draw(ByVal surf As Graphics, ByVal st As classDisplayState, ByVal ents As classEntitiesCollection)
            If vertex.Count < 3 Then Exit Sub
            ' Example: fillColor "5" fills blue. "ByLayer" uses color, which itself may be
            ' "ByLayer" and so ends at the layer's colour.
            Dim fc As System.Drawing.Color = resolveAciColor(If(Val(fillColor) >= 1 And Val(fillColor) <= 255, fillColor, color), layer, ents)
            ' fillAlpha is clamped to 0 to 255 first, since Color.FromArgb rejects an alpha
            ' outside that range.
            fc = System.Drawing.Color.FromArgb(Math.Max(0, Math.Min(255, fillAlpha)), fc)
            Using gp = getDrawPath()
                If isSolid Then
                    Using b As New SolidBrush(fc) : surf.FillPath(b, gp) : End Using
                Else
                    ' Any non-solid hatch is filled with a 20 percent HatchBrush in the fill
                    ' colour over transparent, whatever its pattern name.
                    Using b As New HatchBrush(HatchStyle.Percent20, fc, System.Drawing.Color.Transparent) : surf.FillPath(b, gp) : End Using
                End If
                ' The optional boundary is stroked after the fill, so it lies on top.
                If drawBoundary Then
                    Using p = makePen(st, ents, surf) : surf.DrawPath(p, gp) : End Using
                End If
            End Using
        End Sub
    End Class

    ''' <summary>A single-line text: insertion point, height (world units), rotation (degrees counter-clockwise) and alignment.</summary>
    Public Class sTextType
        Inherits sEntityGeneric
        ''' <summary>Alignments, numbered as the DXF text alignments.</summary>
        Public Enum sAlignmentType
            ''' <summary>
            ''' draw decodes a value two ways. Mod 3 gives the column (left, centre, right), and \ 3
            ''' gives the row (top, centre, bottom, baseline).
            ''' </summary>
            top_left = 0
            top_center = 1
            top_right = 2
            center_left = 3
            center_center = 4
            center_right = 5
            bottom_left = 6
            bottom_center = 7
            bottom_right = 8
            baseline_left = 9
            baseline_center = 10
            baseline_right = 11
        End Enum

        Public text As String = ""
        Public insertP As New sVertexType
        ''' <summary>
        ''' ht is the height of capital letters in world units; draw sizes the font so capitals
        ''' reach it.
        ''' </summary>
        Public ht As Double = 1
        Public rotation As Double
        ''' <summary>0 or below: the default (baseline left).</summary>
        Public alignment As Integer = 0
        ''' <summary>
        ''' Nothing falls back to the collection's default family.
        ''' </summary>
        Public fontFamily As String = Nothing

        Public Sub New()
        End Sub
        Public Sub New(ByVal _text As String, ByVal _x As Double, ByVal _y As Double, ByVal _ht As Double, Optional ByVal _rotation As Double = 0, Optional ByVal _layer As String = "0", Optional ByVal _color As String = "ByLayer")
            text = If(_text, "")
            insertP = New sVertexType(_x, _y)
            ht = _ht : rotation = _rotation
            setLayerAndColor(_layer, _color)
        End Sub

        Public Overrides Sub draw(ByVal surf As Graphics, ByVal st As classDisplayState, ByVal ents As classEntitiesCollection)
            ' Empty text or a height of 0 or below draws nothing.
            If String.IsNullOrEmpty(text) Or ht <= 0 Then Exit Sub
            ' The text's own family name comes first, then the collection's default. A private
            ' font family set on the collection overrides both.
            Dim famName As String = If(fontFamily, If(ents IsNot Nothing, ents.defaultFontFamily, Nothing))
            Dim fam As System.Drawing.FontFamily = If(ents IsNot Nothing AndAlso ents.privateFontFamily IsNot Nothing, ents.privateFontFamily, getFamily(famName))
            ' the em size is chosen so that the capital height equals ht; the outline is made at a
            ' large size and scaled down, as glyph outlines of tiny fonts lose their shape
            Const BASE_EM As Single = 100.0F
            ' Capitals are taken to be 0.72 em high, so the em is ht / 0.72, and k scales the
            ' 100-unit outline down to it. Example: ht 1.44 gives an em of 2, so k = 0.02.
            Dim k As Single = CSng(ht / 0.72) / BASE_EM
            Using gp As New GraphicsPath
                Dim sf As StringFormat = StringFormat.GenericTypographic
                gp.AddString(text, fam, FontStyle.Regular, BASE_EM, New PointF(0, 0), sf)
                ' asc is the cell ascent in outline units: the distance from the top of the layout
                ' cell (the path's origin) down to the baseline.
                Dim asc As Single = BASE_EM * fam.GetCellAscent(FontStyle.Regular) / fam.GetEmHeight(FontStyle.Regular)
                Dim capH As Single = BASE_EM * 0.72F
                Dim bnd = gp.GetBounds
                ' The width runs from the origin to the right edge of the glyph bounds, so it
                ' includes any left side bearing.
                Dim w As Single = bnd.Right
                Dim ox As Single = 0, oy As Single = -asc   ' baseline left
                Dim a As Integer = alignment
                ' 0 or below is treated as 9 (baseline left), so top_left, whose value is 0, is
                ' also drawn at baseline left.
                If a <= 0 Then a = 9
                ' Column 1 (centre) shifts the text left by half its width and column 2 (right) by
                ' the whole width.
                Select Case a Mod 3
                    Case 1 : ox = -w / 2
                    Case 2 : ox = -w
                End Select
                ' Row 0 puts the cap line at the insertion point and row 1 the middle of the
                ' capitals. Rows 2 and 3 (bottom and baseline) both use the baseline. Example:
                ' center_center, 4, is column 1, row 1.
                Select Case a \ 3
                    Case 0 : oy = -(asc - capH)   ' top: cap line at the insertion point
                    Case 1 : oy = -(asc - capH / 2)
                    Case Else : oy = -asc
                End Select
                ' Matrix calls prepend by default, so points undergo these steps in reverse order:
                ' alignment offset, scaling to world size, rotation, then the move to the
                ' insertion point in y-flipped space. Rotation is negated because a negative GDI
                ' angle in flipped space turns counter-clockwise in the world.
                Using m As New Matrix
                    m.Translate(CSng(insertP.x), CSng(-insertP.y))
                    m.Rotate(CSng(-rotation))
                    m.Scale(k, k)
                    m.Translate(ox, oy)
                    gp.Transform(m)
                End Using
                ' Glyphs are filled, not stroked, so lineweight has no effect on text.
                Using b As New SolidBrush(resolveColor(ents))
                    surf.FillPath(b, gp)
                End Using
            End Using
        End Sub
        ''' <summary>
        ''' One cache is shared by every text object, so lookups go through SyncLock in getFamily.
        ''' </summary>
        Private Shared families As New Dictionary(Of String, System.Drawing.FontFamily)
        ''' <summary>The installed family of that name, else the generic sans serif one (looked up once a name).</summary>
        Private Shared Function getFamily(ByVal famName As String) As System.Drawing.FontFamily
            If String.IsNullOrEmpty(famName) Then Return System.Drawing.FontFamily.GenericSansSerif
            SyncLock families
                Dim f As System.Drawing.FontFamily = Nothing
                If families.TryGetValue(famName, f) Then Return f
                ' A name that can't be created falls back to the generic sans serif family. The
                ' fallback is cached as well, so each missing name raises only one exception.
                Try
                    f = New System.Drawing.FontFamily(famName)
                Catch ex As Exception
                    f = System.Drawing.FontFamily.GenericSansSerif
                End Try
                families(famName) = f
                Return f
            End SyncLock
        End Function

        Public Overrides Sub move(ByVal dx As Double, ByVal dy As Double, Optional ByVal dz As Double = 0)
            insertP.move(dx, dy, dz)
        End Sub
        Public Overrides Sub rotate(ByVal angleDeg As Double, ByVal center As sVertexType)
            insertP.rotateDeg(angleDeg, center)
            rotation += angleDeg
        End Sub
        Public Overrides Function boundPoints() As List(Of sVertexType)
            ' Width is estimated as 0.6 ht per character along the rotation, and height is not
            ' included. Example: "ABCD" with ht 2 at rotation 0 puts the second point 4.8 to the
            ' right.
            Dim w = ht * 0.6 * text.Length
            Dim a = rotation * Math.PI / 180
            Return New List(Of sVertexType) From {insertP.clone, New sVertexType(insertP.x + w * Math.Cos(a), insertP.y + w * Math.Sin(a))}
        End Function
    End Class

    Public Class sCircleType
        Inherits sEntityGeneric
        Public center As New sVertexType
        Public radius As Double
        Public isFilled As Boolean
        ''' <summary>With isFilled: the radius of the filled disc (0: the whole circle).</summary>
        Public isFilledInsideRadius As Double

        Public Sub New()
        End Sub
        Public Sub New(ByVal _center As sVertexType, ByVal _radius As Double, Optional ByVal _layer As String = "0", Optional ByVal _color As String = "ByLayer")
            center = _center.clone : radius = _radius
            setLayerAndColor(_layer, _color)
        End Sub

        ''' <summary>The two points where this circle meets the other one (an empty list when they do not meet).</summary>
        Public Function intersectWithCirce(ByVal other As sCircleType) As List(Of sVertexType)
            Dim res As New List(Of sVertexType)
            ' Concentric circles (d = 0) give an empty list, as do circles too far apart or one
            ' inside the other.
            Dim d = center.distanceToVertex(other.center)
            If d = 0 Or d > radius + other.radius Or d < Math.Abs(radius - other.radius) Then Return res
            ' a is the distance from this centre, along the line to the other centre, to the chord
            ' through both meeting points; h is half that chord, clamped at 0 against rounding.
            ' Example: radii 5 and 5, centres (0, 0) and (6, 0): a 3, h 4, points (3, -4) then (3,
            ' 4). Touching circles give h 0 and the same point twice.
            Dim a = (radius * radius - other.radius * other.radius + d * d) / (2 * d)
            Dim h = Math.Sqrt(Math.Max(0, radius * radius - a * a))
            Dim px = center.x + a * (other.center.x - center.x) / d
            Dim py = center.y + a * (other.center.y - center.y) / d
            ' The first point lies right of the direction from this centre to the other one, the
            ' second left of it.
            res.Add(New sVertexType(px + h * (other.center.y - center.y) / d, py - h * (other.center.x - center.x) / d))
            res.Add(New sVertexType(px - h * (other.center.y - center.y) / d, py + h * (other.center.x - center.x) / d))
            Return res
        End Function

        Public Overrides Sub draw(ByVal surf As Graphics, ByVal st As classDisplayState, ByVal ents As classEntitiesCollection)
            Dim r = CSng(radius)
            If isFilled Then
                ' The filled disc is painted before the outline so the outline stays on top. An
                ' isFilledInsideRadius of 0 fills the whole circle.
                Dim fr = CSng(If(isFilledInsideRadius > 0, isFilledInsideRadius, radius))
                Using b As New SolidBrush(resolveColor(ents))
                    surf.FillEllipse(b, CSng(center.x) - fr, CSng(-center.y) - fr, 2 * fr, 2 * fr)
                End Using
            End If
            Using p = makePen(st, ents, surf)
                ' The outline is drawn whether or not the circle is filled.
                surf.DrawEllipse(p, CSng(center.x) - r, CSng(-center.y) - r, 2 * r, 2 * r)
            End Using
        End Sub
        Public Overrides Sub move(ByVal dx As Double, ByVal dy As Double, Optional ByVal dz As Double = 0)
            center.move(dx, dy, dz)
        End Sub
        Public Overrides Sub rotate(ByVal angleDeg As Double, ByVal c As sVertexType)
            ' Only the centre moves, since a rotated circle looks the same.
            center.rotateDeg(angleDeg, c)
        End Sub
        Public Overrides Function boundPoints() As List(Of sVertexType)
            ' The corners of the circle's axis-aligned box.
            Return New List(Of sVertexType) From {New sVertexType(center.x - radius, center.y - radius), New sVertexType(center.x + radius, center.y + radius)}
        End Function
    End Class

    ''' <summary>
    ''' An arc. Its angles are in degrees, measured clockwise from +X (the DXF export negates
    ''' them); the arc runs from startAngle to endAngle as the export writes it.
    ''' </summary>
    Public Class sArcType
        Inherits sEntityGeneric
        Public center As New sVertexType
        Public radius As Double
        Public startAngle As Double
        Public endAngle As Double

        Public Sub New()
        End Sub
        Public Sub New(ByVal _center As sVertexType, ByVal _radius As Double, ByVal _startAngle As Double, ByVal _endAngle As Double, Optional ByVal _layer As String = "0", Optional ByVal _color As String = "ByLayer")
            center = _center.clone : radius = _radius : startAngle = _startAngle : endAngle = _endAngle
            setLayerAndColor(_layer, _color)
        End Sub

        ''' <summary>Start and sweep (counter-clockwise, degrees from +X) as the DXF export writes them.</summary>
        Friend Sub dxfAngles(ByRef sa As Double, ByRef sweep As Double)
            ' Example: start 30 and end 90 give arcAngle 300, sa -30, ea -330. VB's Mod keeps the
            ' sign, so -300 Mod 360 is -300, and adding 360 then taking Mod again gives a sweep of
            ' 60. The arc runs 60 degrees counter-clockwise from -30.
            Dim arcAngle As Double = Math.Abs(360 + startAngle - endAngle) Mod 360
            sa = -(startAngle Mod 360)
            Dim ea As Double = -((startAngle + arcAngle) Mod 360)
            sweep = ((ea - sa) Mod 360 + 360) Mod 360
            ' Equal start and end angles give a sweep of 0, which is taken as a full circle.
            If sweep = 0 Then sweep = 360
        End Sub

        Public Overrides Sub draw(ByVal surf As Graphics, ByVal st As classDisplayState, ByVal ents As classEntitiesCollection)
            If radius <= 0 Then Exit Sub
            Dim sa As Double, sw As Double
            dxfAngles(sa, sw)
            Dim r = CSng(radius)
            ' drawing space has y flipped: a counter-clockwise world angle a is -a there
            Using p = makePen(st, ents, surf)
                ' In GDI space a world angle a is -a, so the example draws from 30 with sweep -60,
                ' which covers world angles -30 to 30.
                surf.DrawArc(p, CSng(center.x) - r, CSng(-center.y) - r, 2 * r, 2 * r, CSng(-sa), CSng(-sw))
            End Using
        End Sub
        Public Overrides Sub move(ByVal dx As Double, ByVal dy As Double, Optional ByVal dz As Double = 0)
            center.move(dx, dy, dz)
        End Sub
        Public Overrides Sub rotate(ByVal angleDeg As Double, ByVal c As sVertexType)
            center.rotateDeg(angleDeg, c)
            ' This arc's angles run clockwise, so a counter-clockwise turn of 30 lowers both
            ' angles by 30.
            startAngle -= angleDeg : endAngle -= angleDeg
        End Sub
        Public Overrides Function boundPoints() As List(Of sVertexType)
            ' The box of the full circle, which can be larger than the arc itself.
            Return New List(Of sVertexType) From {New sVertexType(center.x - radius, center.y - radius), New sVertexType(center.x + radius, center.y + radius)}
        End Function
    End Class

    Public Class sPointType
        Inherits sEntityGeneric
        Public position As New sVertexType

        Public Sub New()
        End Sub
        Public Sub New(ByVal p As sVertexType, Optional ByVal _layer As String = "0")
            ' The layer is set directly; the colour stays "ByLayer".
            position = p.clone : layer = _layer
        End Sub
        Public Overrides Sub draw(ByVal surf As Graphics, ByVal st As classDisplayState, ByVal ents As classEntitiesCollection)
            Dim sc As Double = pixelScale(surf, st)
            ' A radius of 2 / scale world units is 2 pixels at any zoom, giving a 4 pixel dot.
            Dim r = CSng(2 / sc)
            Using b As New SolidBrush(resolveColor(ents))
                surf.FillEllipse(b, CSng(position.x) - r, CSng(-position.y) - r, 2 * r, 2 * r)
            End Using
        End Sub
        Public Overrides Sub move(ByVal dx As Double, ByVal dy As Double, Optional ByVal dz As Double = 0)
            position.move(dx, dy, dz)
        End Sub
        Public Overrides Sub rotate(ByVal angleDeg As Double, ByVal center As sVertexType)
            position.rotateDeg(angleDeg, center)
        End Sub
        Public Overrides Function boundPoints() As List(Of sVertexType)
            Return New List(Of sVertexType) From {position.clone}
        End Function
    End Class

    ''' <summary>Something with a position that can be searched by coordinates.</summary>
    Public Interface searchableByPosition
        Function getPosition() As sVertexType
    End Interface

    ''' <summary>A surveyed point: position (z = elevation), name, point code, station flag.</summary>
    Public Class sTopoPointType
        Inherits sPointType
        Implements searchableByPosition
        Public name As String = ""
        Public pcode As String
        Public is_Station As Boolean

        Public Sub New()
        End Sub
        Public Sub New(ByVal p As sVertexType)
            ' Layer and colour keep their defaults.
            position = p.clone
        End Sub
        Public Function getPosition() As sVertexType Implements searchableByPosition.getPosition
            ' Returns the stored point itself, not a copy.
            Return position
        End Function
    End Class

    ''' <summary>
    ''' A dimension between vertex(0) and vertex(1). orientation: 1 vertical, 2 horizontal, any
    ''' other aligned. dimOffset places the dimension line from the middle of the measured points
    ''' as the DXF export writes it: +X for a vertical one, -Y for a horizontal one, to the right of
    ''' the direction p1 to p2 for an aligned one.
    ''' </summary>
    Public Class sLinearDimension
        Inherits sEntityGeneric
        Public vertex() As sVertexType = {New sVertexType, New sVertexType}
        Public orientation As Integer
        Public dimOffset As Double
        Public textHeight As Double = 1
        Public textOverride As String = Nothing
        Public textDecimals As Integer = 2
        Public useExtLines As Boolean = True
        Public useJagLine As Boolean = False
        ''' <summary>
        ''' Cached jag mark: built by render, rebuilt by draw when Nothing, moved by move and
        ''' cleared by rotate.
        ''' </summary>
        Public jagLine As sPolylineType = Nothing

        Public Sub New()
        End Sub
        Public Sub New(ByVal p1 As sVertexType, ByVal p2 As sVertexType, ByVal _orientation As Integer, ByVal _dimOffset As Double, ByVal _textHeight As Double, Optional ByVal _layer As String = "0", Optional ByVal _color As String = "ByLayer")
            vertex = {p1.clone, p2.clone}
            orientation = _orientation : dimOffset = _dimOffset : textHeight = _textHeight
            setLayerAndColor(_layer, _color)
        End Sub

        ''' <summary>The measured length (vertical / horizontal / aligned).</summary>
        Public Function length() As Double
            Select Case orientation
                ' Example: points (0, 0) and (3, 4) measure 4 vertical, 3 horizontal and 5
                ' aligned.
                Case 1 : Return Math.Abs(vertex(1).y - vertex(0).y)
                Case 2 : Return Math.Abs(vertex(1).x - vertex(0).x)
                Case Else : Return vertex(0).distanceToVertex(vertex(1))
            End Select
        End Function

        Public Function getText() As String
            If textOverride IsNot Nothing Then Return textOverride
            ' A set override is returned as is, even when empty. Otherwise the value is rounded
            ' and formatted with invariant culture, so the decimal separator is always a point.
            ' Example: 3.14159 with 2 decimals gives "3.14".
            Return Math.Round(length(), textDecimals).ToString("F" & textDecimals, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The two ends of the dimension line.</summary>
        Friend Sub dimLinePoints(ByRef d1 As sVertexType, ByRef d2 As sVertexType)
            Select Case orientation
                Case 1
                    ' Vertical: the line stands at the middle x plus dimOffset, from the first
                    ' point's y to the second's. Example: (0, 0) and (10, 2) with offset 3 give x
                    ' = 8, from (8, 0) to (8, 2).
                    Dim xx = (vertex(0).x + vertex(1).x) / 2 + dimOffset
                    d1 = New sVertexType(xx, vertex(0).y) : d2 = New sVertexType(xx, vertex(1).y)
                Case 2
                    ' Horizontal: the line lies at the middle y minus dimOffset. Example: (0, 0)
                    ' and (10, 2) with offset 3 give y = -2, from (0, -2) to (10, -2).
                    Dim yy = (vertex(0).y + vertex(1).y) / 2 - dimOffset
                    d1 = New sVertexType(vertex(0).x, yy) : d2 = New sVertexType(vertex(1).x, yy)
                Case Else
                    ' Aligned: the measured segment offset to its right by dimOffset. Example: (0,
                    ' 0)-(10, 0) with offset 2 gives (0, -2)-(10, -2).
                    Dim l = New slineType(vertex(0), vertex(1)).calcOffset(dimOffset)
                    d1 = l.vertex(0) : d2 = l.vertex(1)
            End Select
        End Sub

        ''' <summary>Makes the jag line (a break mark in the middle of the dimension line) when useJagLine is set.</summary>
        Public Sub render(ByVal ents As classEntitiesCollection)
            If Not useJagLine Then Exit Sub
            Dim d1 As sVertexType = Nothing, d2 As sVertexType = Nothing
            dimLinePoints(d1, d2)
            ' The zigzag is centred on the middle of the dimension line and runs one text height
            ' each way. Its inner points lie 0.3 text heights before and after the centre, pushed
            ' 0.5 text heights to the right, then to the left. Example: az 90, text height 1,
            ' middle (5, 0) give (4, 0), (4.7, -0.5), (5.3, 0.5), (6, 0).
            Dim m = New slineType(d1, d2).getMidPoint
            Dim az = d1.ThemBproper(d2).angle
            jagLine = New sPolylineType(layer, color)
            jagLine.addVertex(m.themA_deg(az, -textHeight))
            jagLine.addVertex(m.themA_deg(az, -textHeight * 0.3).themA_deg(az + 90, textHeight * 0.5))
            jagLine.addVertex(m.themA_deg(az, textHeight * 0.3).themA_deg(az - 90, textHeight * 0.5))
            jagLine.addVertex(m.themA_deg(az, textHeight))
        End Sub

        Public Overrides Sub draw(ByVal surf As Graphics, ByVal st As classDisplayState, ByVal ents As classEntitiesCollection)
            Dim d1 As sVertexType = Nothing, d2 As sVertexType = Nothing
            dimLinePoints(d1, d2)
            ' Every part is built anew on each draw and drawn straight away; none is kept or added
            ' to a collection.
            Dim parts As New List(Of sEntityGeneric)
            If useExtLines Then
                ' Extension lines run from each measured point to the matching end of the
                ' dimension line.
                parts.Add(New slineType(vertex(0), d1, layer, color))
                parts.Add(New slineType(vertex(1), d2, layer, color))
            End If
            Dim dl As New slineType(d1, d2, layer, color)
            parts.Add(dl)
            ' A dimension line of zero length has no direction, so it gets no arrowheads.
            ' Otherwise each end gets one, tip at that end, size 0.8 text heights.
            If d1.distanceToVertex(d2) > 0 Then
                Dim ah = textHeight * 0.8
                parts.Add(dl.getArrowHead(ah, 30, True))
                parts.Add(dl.getArrowHead(ah, 30, False))
            End If
            If useJagLine Then
                ' The jag mark is built on first draw, or again after rotate has cleared it.
                If jagLine Is Nothing Then render(ents)
                If jagLine IsNot Nothing Then parts.Add(jagLine)
            End If
            ' text above the middle of the dimension line, along it
            Dim m = dl.getMidPoint
            ' rot is the line's maths angle, folded into -90 (exclusive) to 90, so text reads left
            ' to right or bottom to top. Example: a line drawn right to left gives 180, folded to
            ' 0. A line pointing straight down gives -90, raised to 90.
            Dim rot As Double = Math.Atan2(d2.y - d1.y, d2.x - d1.x) * 180 / Math.PI
            If rot > 90 Then rot -= 180
            If rot <= -90 Then rot += 180
            ' With this setting, text along a vertical dimension is turned horizontal.
            If ents IsNot Nothing AndAlso ents.settingVertTextAlwaysHorizontal AndAlso Math.Abs(Math.Abs(rot) - 90) < 0.001 Then rot = 0
            Dim ra = rot * Math.PI / 180
            ' The text sits 0.3 text heights along the left normal (-sin, cos) of its direction,
            ' bottom centred, so it sits just above the line. At rot 0 that is 0.3 text heights
            ' straight above the midpoint.
            Dim t As New sTextType(getText(), m.x - Math.Sin(ra) * textHeight * 0.3, m.y + Math.Cos(ra) * textHeight * 0.3, textHeight, rot, layer, color) With {.alignment = sTextType.sAlignmentType.bottom_center}
            ' With inline text it is instead centred on the midpoint of the dimension line itself.
            If ents IsNot Nothing AndAlso ents.settingDimensionTextInline Then t.insertP = m : t.alignment = sTextType.sAlignmentType.center_center
            parts.Add(t)
            For Each p In parts
                ' Every part takes the dimension's lineweight. Layer and colour were already
                ' passed to their constructors.
                p.lineWeight = lineWeight
                p.draw(surf, st, ents)
            Next
        End Sub
        Public Overrides Sub move(ByVal dx As Double, ByVal dy As Double, Optional ByVal dz As Double = 0)
            For Each v In vertex : v.move(dx, dy, dz) : Next
            ' The cached jag mark is moved with the points so it stays in place.
            If jagLine IsNot Nothing Then jagLine.move(dx, dy, dz)
        End Sub
        Public Overrides Sub rotate(ByVal angleDeg As Double, ByVal center As sVertexType)
            For Each v In vertex : v.rotateDeg(angleDeg, center) : Next
            ' Rotating discards the cached jag mark; the next draw rebuilds it from the rotated
            ' points.
            jagLine = Nothing
        End Sub
        Public Overrides Function boundPoints() As List(Of sVertexType)
            Dim d1 As sVertexType = Nothing, d2 As sVertexType = Nothing
            dimLinePoints(d1, d2)
            ' Measured points and dimension line ends only; arrowheads and text are not included.
            ' The first two are the dimension's own vertex objects.
            Return New List(Of sVertexType) From {vertex(0), vertex(1), d1, d2}
        End Function
    End Class

    ''' <summary>The angle between the rays from angleVertex to ray1Vertex and to ray2Vertex, drawn as an arc of radius dimOffset.</summary>
    Public Class sAngularDimension
        Inherits sEntityGeneric
        Public angleVertex As New sVertexType
        Public ray1Vertex As New sVertexType
        Public ray2Vertex As New sVertexType
        Public dimOffset As Double
        Public textHeight As Double = 1
        Public textDecimals As Integer = 0

        Public Sub New()
        End Sub
        Public Sub New(ByVal _angleVertex As sVertexType, ByVal _ray1 As sVertexType, ByVal _ray2 As sVertexType, ByVal _textHeight As Double, ByVal _dimOffset As Double, Optional ByVal _layer As String = "0", Optional ByVal _color As String = "ByLayer")
            angleVertex = _angleVertex.clone : ray1Vertex = _ray1.clone : ray2Vertex = _ray2.clone
            ' A text height of 0 or less keeps the default of 1.
            If _textHeight > 0 Then textHeight = _textHeight
            dimOffset = _dimOffset
            setLayerAndColor(_layer, _color)
        End Sub

        ''' <summary>The angle in degrees, from ray 1 clockwise to ray 2 (0 to 360).</summary>
        Public Function angleDeg() As Double
            ' The clockwise azimuth difference, normalised with Mod, +360 and Mod again, since
            ' VB's Mod keeps the sign. Example: ray 1 at azimuth 10 and ray 2 at 100 give 90;
            ' swapped, they give 270.
            Dim a1 = angleVertex.ThemBproper(ray1Vertex).angle, a2 = angleVertex.ThemBproper(ray2Vertex).angle
            Return ((a2 - a1) Mod 360 + 360) Mod 360
        End Function

        Public Overrides Sub draw(ByVal surf As Graphics, ByVal st As classDisplayState, ByVal ents As classEntitiesCollection)
            Dim a1 = angleVertex.ThemBproper(ray1Vertex).angle
            Dim sweep = angleDeg()
            ' A sweep over 180 is replaced by the smaller angle, starting from ray 2. Example: ray
            ' 1 at 100 and ray 2 at 10 give 270, drawn from azimuth 10 with a sweep of 90.
            If sweep > 180 Then a1 = angleVertex.ThemBproper(ray2Vertex).angle : sweep = 360 - sweep
            Dim arc As New sPolylineType(layer, color)
            ' About 5 degrees per segment, at least 4; a sweep of 90 gives 18 segments.
            Dim nSeg As Integer = Math.Max(4, CInt(sweep / 5))
            For k = 0 To nSeg
                arc.addVertex(angleVertex.themA_deg(a1 + sweep * k / nSeg, dimOffset))
            Next
            arc.lineWeight = lineWeight
            arc.draw(surf, st, ents)
            ' The label sits at the middle azimuth, 0.8 text heights outside the arc, horizontal
            ' and centred. It shows the drawn sweep rounded to textDecimals, with a degree sign.
            Dim m = angleVertex.themA_deg(a1 + sweep / 2, dimOffset + textHeight * 0.8)
            Dim t As New sTextType(Math.Round(sweep, textDecimals).ToString(Globalization.CultureInfo.InvariantCulture) & "°", m.x, m.y, textHeight, 0, layer, color) With {.alignment = sTextType.sAlignmentType.center_center}
            t.draw(surf, st, ents)
        End Sub
        Public Overrides Sub move(ByVal dx As Double, ByVal dy As Double, Optional ByVal dz As Double = 0)
            angleVertex.move(dx, dy, dz) : ray1Vertex.move(dx, dy, dz) : ray2Vertex.move(dx, dy, dz)
        End Sub
        Public Overrides Sub rotate(ByVal angleDeg As Double, ByVal center As sVertexType)
            angleVertex.rotateDeg(angleDeg, center) : ray1Vertex.rotateDeg(angleDeg, center) : ray2Vertex.rotateDeg(angleDeg, center)
        End Sub
        Public Overrides Function boundPoints() As List(Of sVertexType)
            ' A square of half-side dimOffset around the vertex; ray points and the label are not
            ' included.
            Return New List(Of sVertexType) From {New sVertexType(angleVertex.x - dimOffset, angleVertex.y - dimOffset), New sVertexType(angleVertex.x + dimOffset, angleVertex.y + dimOffset)}
        End Function
    End Class

    ''' <summary>An insert of a named block definition: position, scale (x, y, z), rotation (degrees counter-clockwise).</summary>
    Public Class sBlockReference
        Inherits sEntityGeneric
        Public blockName As String = ""
        Public position As New sVertexType
        Public scale As New sVertexType(1, 1, 1)
        Public rotation As Double

        Public Sub New()
        End Sub
        Public Sub New(ByVal _blockName As String, ByVal _position As sVertexType, Optional ByVal _layer As String = "0")
            blockName = _blockName : position = _position.clone : layer = _layer
        End Sub

        ''' <summary>
        ''' Declared with Overloads and the same parameters as the base draw, so it hides that
        ''' method instead of overriding it. A call through an sEntityGeneric variable runs the
        ''' empty base draw. The third argument is the block's own definition, not the drawing.
        ''' </summary>
        Public Overloads Sub draw(ByVal surf As Graphics, ByVal st As classDisplayState, ByVal definition As classEntitiesCollection)
            If definition Is Nothing Then Exit Sub
            ' The saved transform is restored in Finally even if drawing throws, so later entities
            ' aren't drawn in the block's space.
            Dim saved = surf.Transform
            Try
                ' Graphics transform calls prepend by default. Definition points are therefore
                ' scaled first, then rotated (negated for the y flip), then moved to the insertion
                ' point. A zero scale is treated as 1, and scale.z is not used.
                surf.TranslateTransform(CSng(position.x), CSng(-position.y))
                surf.RotateTransform(CSng(-rotation))
                surf.ScaleTransform(CSng(If(scale.x = 0, 1, scale.x)), CSng(If(scale.y = 0, 1, scale.y)))
                definition.drawAll(surf, st)
            Finally
                surf.Transform = saved
            End Try
        End Sub
        Public Overrides Sub move(ByVal dx As Double, ByVal dy As Double, Optional ByVal dz As Double = 0)
            position.move(dx, dy, dz)
        End Sub
        Public Overrides Sub rotate(ByVal angleDeg As Double, ByVal center As sVertexType)
            position.rotateDeg(angleDeg, center)
            rotation += angleDeg
        End Sub
        Public Overrides Function boundPoints() As List(Of sVertexType)
            ' Only the insertion point; the block's contents don't add to the extents.
            Return New List(Of sVertexType) From {position.clone}
        End Function
    End Class

    ''' <summary>A group of entities drawn and moved together (not a block definition: its entities are exported one by one).</summary>
    Public Class sSimpleBlock
        Inherits sEntityGeneric
        Public entities As New List(Of sEntityGeneric)

        Public Sub New()
        End Sub
        Public Sub New(ByVal _layer As String, Optional ByVal _color As String = "ByLayer")
            setLayerAndColor(_layer, _color)
        End Sub

        ''' <summary>Adds an entity; unless keepOwnLayer it is put on the block's layer.</summary>
        Public Function addEntity(Of T As sEntityGeneric)(ByVal ent As T, Optional ByVal keepOwnLayer As Boolean = True) As T
            If ent Is Nothing Then Return ent
            ' The object itself is stored, not a copy. With keepOwnLayer False the entity's own
            ' layer field is changed. Nothing is ignored and returned.
            If Not keepOwnLayer Then ent.layer = layer
            entities.Add(ent)
            Return ent
        End Function

        ''' <summary>A rectangle from (x, y) of width w and height h (both may be negative).</summary>
        Public Function addRectangle(ByVal _x As Double, ByVal _y As Double, ByVal w As Double, ByVal h As Double, Optional ByVal layerName As String = Nothing) As sPolylineType
            ' The block's layer is used unless a layer name is given.
            Dim pl = classEntitiesCollection.makeRectangle(_x, _y, w, h, If(layerName, layer))
            entities.Add(pl)
            Return pl
        End Function

        ''' <summary>Copies the entities of another block into this one (onto this block's layer unless keepOwnLayer).</summary>
        Public Sub importFromSimpleBlock(ByVal other As sSimpleBlock, Optional ByVal keepOwnLayer As Boolean = True)
            If other Is Nothing Then Exit Sub
            For Each e In other.entities
                ' Entities are shared with the other block, not copied. Moving one here moves it
                ' there too, and with keepOwnLayer False the layer changes for both.
                addEntity(e, keepOwnLayer)
            Next
        End Sub

        Public Sub moveAll(ByVal dx As Double, ByVal dy As Double, Optional ByVal dz As Double = 0)
            For Each e In entities : e.move(dx, dy, dz) : Next
        End Sub
        ''' <summary>Rotates every entity counter-clockwise about the origin (or the given centre).</summary>
        Public Sub rotateAll(ByVal angleDeg As Double, Optional ByVal center As sVertexType = Nothing)
            ' With no centre given the rotation is about the origin.
            If center Is Nothing Then center = New sVertexType
            For Each e In entities : e.rotate(angleDeg, center) : Next
        End Sub

        Public Overrides Sub draw(ByVal surf As Graphics, ByVal st As classDisplayState, ByVal ents As classEntitiesCollection)
            For Each e In entities
                ' Each entity is checked against its own layer; with no collection every entity is
                ' drawn.
                If ents Is Nothing OrElse ents.layerVisible(e.layer) Then e.draw(surf, st, ents)
            Next
        End Sub
        Public Overrides Sub move(ByVal dx As Double, ByVal dy As Double, Optional ByVal dz As Double = 0)
            moveAll(dx, dy, dz)
        End Sub
        Public Overrides Sub rotate(ByVal angleDeg As Double, ByVal center As sVertexType)
            rotateAll(angleDeg, center)
        End Sub
        Public Overrides Function boundPoints() As List(Of sVertexType)
            Dim res As New List(Of sVertexType)
            ' Gathers the bound points of every entity, nested blocks included through their own
            ' boundPoints.
            For Each e In entities : res.AddRange(e.boundPoints) : Next
            Return res
        End Function
    End Class

    ''' <summary>
    ''' A table of text rows below an insertion point (its upper left corner). Column widths split
    ''' the total width equally; each row is 2 text heights high.
    ''' </summary>
    Public Class sTable
        Inherits sEntityGeneric
        Public insertionPt As New sVertexType
        Public txtHt As Double = 1
        Public totalWidth As Double = 10
        Public numColumns As Integer = 1
        Public title As String
        ''' <summary>
        ''' Each row is an array of cell texts. A one-cell row in a table of several columns spans
        ''' its full width.
        ''' </summary>
        Public rows As New List(Of String())
        Public drawLines As Boolean = True
        Public clearBack As Boolean = False
        ''' <summary>AutoCAD colour index of the background, as text.</summary>
        Public backColor As String = "7"
        Public backAlpha As Integer = 255

        Public Sub New()
        End Sub
        Public Sub New(ByVal _insertionPt As sVertexType, ByVal _txtHt As Double, ByVal _totalWidth As Double, ByVal _numColumns As Integer, ByVal _title As String, Optional ByVal _layer As String = "0", Optional ByVal _color As String = "ByLayer")
            insertionPt = _insertionPt.clone : txtHt = _txtHt : totalWidth = _totalWidth
            ' At least one column is kept, so the width division in renderToBlock never divides by
            ' zero.
            numColumns = Math.Max(1, _numColumns) : title = _title
            setLayerAndColor(_layer, _color)
            ' The title becomes the first row, a one-cell row spanning the width.
            If Not String.IsNullOrEmpty(title) Then rows.Add({title})
        End Sub

        Public Sub addRow(ByVal cells As String())
            rows.Add(cells)
        End Sub

        Public Function rowHeight() As Double
            Return txtHt * 2
        End Function

        ''' <summary>Renders the lines and labels of the table into a collection, at the given upper left corner.</summary>
        Public Sub renderToBlock(ByVal ents As classEntitiesCollection, ByVal insPt As sVertexType)
            ' Columns share the width equally, and rows are two text heights high. Example: width
            ' 12, 3 columns, text height 1: columns 4 wide, rows 2 high, labels starting at x +
            ' 0.5, 4.5 and 8.5, centred 1 below each row's top.
            Dim h = rowHeight(), colW = totalWidth / numColumns
            Dim y As Double = insPt.y
            For Each r In rows
                ' A spanning row gets one label and no inner separators.
                Dim spans As Boolean = r.Length = 1 And numColumns > 1
                ' Cells beyond numColumns are ignored, a short row leaves blanks, and a Nothing
                ' cell shows as empty text.
                For c = 0 To If(spans, 0, Math.Min(r.Length, numColumns) - 1)
                    Dim tx = insPt.x + c * colW + txtHt * 0.5
                    ents.addLabel(New sTextType(If(r(c), ""), tx, y - h / 2, txtHt, 0, layer, color) With {.alignment = sTextType.sAlignmentType.center_left})
                Next
                If drawLines Then
                    ' Each row draws its top border and, unless it spans, the column separators
                    ' down to its bottom.
                    ents.addLine(New slineType(insPt.x, y, insPt.x + totalWidth, y, layer, color))
                    If Not spans Then
                        For c = 1 To numColumns - 1
                            ents.addLine(New slineType(insPt.x + c * colW, y, insPt.x + c * colW, y - h, layer, color))
                        Next
                    End If
                End If
                y -= h
            Next
            If drawLines Then
                ' After the loop y is the table's bottom; the bottom border and both sides close
                ' the frame.
                ents.addLine(New slineType(insPt.x, y, insPt.x + totalWidth, y, layer, color))
                ents.addLine(New slineType(insPt.x, insPt.y, insPt.x, y, layer, color))
                ents.addLine(New slineType(insPt.x + totalWidth, insPt.y, insPt.x + totalWidth, y, layer, color))
            End If
        End Sub

        Public Overrides Sub draw(ByVal surf As Graphics, ByVal st As classDisplayState, ByVal ents As classEntitiesCollection)
            If clearBack Then
                ' Index 7 is painted white here, since aciToColor returns black for 7.
                Dim bc = If(Val(backColor) = 7, System.Drawing.Color.White, aciToColor(CInt(Val(backColor))))
                Using b As New SolidBrush(System.Drawing.Color.FromArgb(Math.Max(0, Math.Min(255, backAlpha)), bc))
                    ' The rectangle starts at the flipped insertion corner and is rows times row
                    ' height tall, so it extends downwards in the world, under the rows.
                    surf.FillRectangle(b, CSng(insertionPt.x), CSng(-insertionPt.y), CSng(totalWidth), CSng(rows.Count * rowHeight()))
                End Using
            End If
            ' The table is rendered into a temporary collection on each draw. That collection
            ' shares the drawing's layers and default font, so "ByLayer" colours and fonts resolve
            ' as in the drawing.
            Dim tmp As New classEntitiesCollection
            If ents IsNot Nothing Then tmp.layers = ents.layers : tmp.defaultFontFamily = ents.defaultFontFamily
            renderToBlock(tmp, insertionPt)
            tmp.drawGDI(surf, st)
        End Sub
        Public Overrides Sub move(ByVal dx As Double, ByVal dy As Double, Optional ByVal dz As Double = 0)
            insertionPt.move(dx, dy, dz)
        End Sub
        Public Overrides Sub rotate(ByVal angleDeg As Double, ByVal center As sVertexType)
            insertionPt.rotateDeg(angleDeg, center)
        End Sub
        Public Overrides Function boundPoints() As List(Of sVertexType)
            ' Upper left corner and lower right corner of the table's rows.
            Return New List(Of sVertexType) From {insertionPt.clone, New sVertexType(insertionPt.x + totalWidth, insertionPt.y - rows.Count * rowHeight())}
        End Function
    End Class

End Namespace

Namespace calnotoCad.Primitives
    ''' <summary>A box volume (min and max corners) of the drawing space.</summary>
    Public Class volume
        Public min As New sVertexType
        Public max As New sVertexType
        Public Function contains(ByVal p As sVertexType) As Boolean
            ' Bounds are inclusive on all three axes. If min exceeds max on any axis, no point is
            ' contained.
            Return p.x >= min.x And p.x <= max.x And p.y >= min.y And p.y <= max.y And p.z >= min.z And p.z <= max.z
        End Function
    End Class
End Namespace
