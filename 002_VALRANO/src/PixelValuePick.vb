''' <summary>
''' Reads a value off a scanned design chart (a bitmap of curves such as the omega curves of a
''' column interaction diagram). The chart has sectors, one PixelValuePick each, calibrated by an
''' XML file: the sector's value (for example the axial load ratio), the pixel of its origin, its
''' axes (angle and pixels per unit) and the curves it holds (first value, step, colour). The curves
''' are nested around the origin, so along the ray from the origin through a point the k-th curve
''' crossed has the value First + (k - 1) * Step.
''' </summary>
Public Class PixelValuePick
    Public SectorValue As Double
    Public X0 As Double
    Public Y0 As Double
    ''' <summary>Direction of the sector's x axis in the image, degrees counter-clockwise from the image's x axis.</summary>
    Public AxisAngle As Double
    Public PixelsPerUnitX As Double = 1
    Public PixelsPerUnitY As Double = 1
    Public CurveFirst As Double
    Public CurveStep As Double = 0.1
    Public CurveColor As Color = Color.Black
    ''' <summary>Largest difference of a colour channel for a pixel to count as on a curve.</summary>
    Public ColorTolerance As Integer = 100

    ''' <summary>
    ''' Reads the calibration of the sectors, in file order, from the Sector elements of the file
    ''' (children Value, X0, Y0, Angle, PixelsPerUnitX, PixelsPerUnitY, CurveFirst, CurveStep,
    ''' CurveColor as ARGB). Sectors the file does not hold are dropped (set to Nothing), so a
    ''' chart of one sector is read from that sector alone.
    ''' </summary>
    Public Sub ReadXML(ByVal fileName As String, ByRef sectors() As PixelValuePick)
        Dim doc As New Xml.XmlDocument
        doc.Load(fileName)
        Dim nodes = doc.GetElementsByTagName("Sector")
        Dim inv = Globalization.CultureInfo.InvariantCulture
        For i As Integer = 0 To Math.Min(nodes.Count, sectors.Length) - 1
            If sectors(i) Is Nothing Then sectors(i) = New PixelValuePick
            Dim s = sectors(i), n = nodes(i)
            Dim num = Function(tag As String, def As Double) As Double
                          Dim e = n.Item(tag)
                          If e Is Nothing Then Return def
                          Return Double.Parse(e.InnerText, inv)
                      End Function
            s.SectorValue = num("Value", s.SectorValue)
            s.X0 = num("X0", s.X0)
            s.Y0 = num("Y0", s.Y0)
            s.AxisAngle = num("Angle", s.AxisAngle)
            s.PixelsPerUnitX = num("PixelsPerUnitX", s.PixelsPerUnitX)
            s.PixelsPerUnitY = num("PixelsPerUnitY", s.PixelsPerUnitY)
            s.CurveFirst = num("CurveFirst", s.CurveFirst)
            s.CurveStep = num("CurveStep", s.CurveStep)
            If n.Item("CurveColor") IsNot Nothing Then s.CurveColor = Color.FromArgb(CInt(num("CurveColor", 0)))
        Next
        For i As Integer = nodes.Count To sectors.Length - 1
            sectors(i) = Nothing
        Next
    End Sub

    ''' <summary>
    ''' The curve value at (xValue, yValue) for sectorValue: read in the two sectors whose values
    ''' bracket it and interpolated linearly between them. False when the point lies outside the
    ''' curves of the chart (result is then left as it was). echo gets a line on how it was read.
    ''' </summary>
    Public Function ReturnValueFromSectorVal(ByVal chart As Image, ByVal sectorValue As Double, ByVal xValue As Double, ByVal yValue As Double, ByRef sectors() As PixelValuePick, ByRef echo As String, ByRef result As Double) As Boolean
        Dim used = sectors.Where(Function(s) s IsNot Nothing).OrderBy(Function(s) s.SectorValue).ToList
        If used.Count = 0 Then Return False
        Dim lo = used.LastOrDefault(Function(s) s.SectorValue <= sectorValue)
        Dim hi = used.FirstOrDefault(Function(s) s.SectorValue >= sectorValue)
        If lo Is Nothing Or hi Is Nothing Then
            echo = String.Format("value {0} outside the chart's sectors", sectorValue)
            Return False
        End If
        Dim bm As Bitmap = TryCast(chart, Bitmap)
        If bm Is Nothing Then bm = New Bitmap(chart)
        Dim vLo As Double, vHi As Double
        If Not lo.ReadAt(bm, xValue, yValue, vLo) Then echo = "point outside the curves" : Return False
        If Not hi.ReadAt(bm, xValue, yValue, vHi) Then echo = "point outside the curves" : Return False
        Dim f As Double = If(hi.SectorValue = lo.SectorValue, 0, (sectorValue - lo.SectorValue) / (hi.SectorValue - lo.SectorValue))
        result = vLo + (vHi - vLo) * f
        echo = String.Format("sectors {0}-{1}: {2:0.000}-{3:0.000}", lo.SectorValue, hi.SectorValue, vLo, vHi)
        Return True
    End Function

    ''' <summary>The image pixel of a point of this sector.</summary>
    Public Function PixelOf(ByVal x As Double, ByVal y As Double) As PointF
        Dim a = AxisAngle * Math.PI / 180
        Dim px = x * PixelsPerUnitX, py = y * PixelsPerUnitY
        ' image y grows downward
        Return New PointF(CSng(X0 + px * Math.Cos(a) - py * Math.Sin(a)), CSng(Y0 - (px * Math.Sin(a) + py * Math.Cos(a))))
    End Function

    Private Function OnCurve(ByVal bm As Bitmap, ByVal x As Integer, ByVal y As Integer) As Boolean
        If x < 0 Or y < 0 Or x >= bm.Width Or y >= bm.Height Then Return False
        Dim c = bm.GetPixel(x, y)
        Return Math.Abs(CInt(c.R) - CurveColor.R) <= ColorTolerance And Math.Abs(CInt(c.G) - CurveColor.G) <= ColorTolerance And Math.Abs(CInt(c.B) - CurveColor.B) <= ColorTolerance
    End Function

    ''' <summary>
    ''' Walks the ray from the origin through the point's pixel, one pixel at a time, and notes
    ''' where it crosses curves (a run of curve pixels counts once, gaps of up to two pixels that
    ''' the rounding of a slanted ray leaves in a drawn curve included). The value is interpolated
    ''' between the crossings before and after the point (the origin counts as CurveFirst - Step).
    ''' </summary>
    Friend Function ReadAt(ByVal bm As Bitmap, ByVal x As Double, ByVal y As Double, ByRef value As Double) As Boolean
        Dim p = PixelOf(x, y)
        Dim dx = p.X - X0, dy = p.Y - Y0
        Dim dist = Math.Sqrt(dx * dx + dy * dy)
        If dist = 0 Then value = CurveFirst - CurveStep : Return True
        Dim ux = dx / dist, uy = dy / dist
        Dim crossings As New List(Of Double)
        Dim onRun As Boolean = False, runStart As Double = 0, lastOn As Double = 0
        Dim maxT As Double = bm.Width + bm.Height
        For t As Double = 1 To maxT
            Dim ix = CInt(Math.Round(X0 + ux * t)), iy = CInt(Math.Round(Y0 + uy * t))
            If ix < 0 Or iy < 0 Or ix >= bm.Width Or iy >= bm.Height Then Exit For
            If OnCurve(bm, ix, iy) Then
                If Not onRun Then runStart = t
                onRun = True : lastOn = t
            ElseIf onRun And t - lastOn > 2 Then
                crossings.Add((runStart + lastOn) / 2)
                onRun = False
            End If
            If crossings.Count > 0 AndAlso crossings(crossings.Count - 1) > dist Then Exit For
        Next
        Dim before = crossings.Where(Function(c) c <= dist).ToList
        Dim after = crossings.FirstOrDefault(Function(c) c > dist)
        If after = 0 Then Return False ' beyond the last curve
        Dim k = before.Count
        Dim d0 As Double = If(k = 0, 0, before(k - 1))
        Dim v0 As Double = CurveFirst + (k - 1) * CurveStep
        value = v0 + CurveStep * (dist - d0) / (after - d0)
        Return True
    End Function
End Class
